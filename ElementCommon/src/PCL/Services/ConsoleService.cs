/*
 * Implements IConsoleService with a WriteLine that ignores its argument and writes nothing.
 */
namespace Element.Common.PCL.Services
{
    using Element.Common.Interfaces;

    public class ConsoleService : IConsoleService
    {
        #region Methods

        public void WriteLine(object text)
        {
        }
        #endregion
    }
}
