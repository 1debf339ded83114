/*
 * Writes text to the process console behind IConsoleService.
 */
using Element.Common.Interfaces;
using System;
using System.Windows.Threading;

namespace Element.Net.Services
{
    public class ConsoleService : IConsoleService
    {
        public void WriteLine(object text)
        {
            Console.WriteLine(text);
        }
    }
}
