/*
 * Leveled logging; for Debug, the caller's member name fills functionName automatically when it is
 * omitted.
 */
using System.Runtime.CompilerServices;

namespace Element.Common.Interfaces
{
    public interface IRnblLoggerService
    {
        void Info(string message);

        void Warn(string message);

        void Error(string message);

        void Debug(object msg = null, [CallerMemberName] string functionName = null);
    }
}
