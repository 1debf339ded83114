/*
 * Writes any object to a console-style output.
 */
namespace Element.Common.Interfaces
{
    public interface IConsoleService
    {
        void WriteLine(object text);
    }
}
