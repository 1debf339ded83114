/*
 * Runs one firmware update pass: the manager opens its log, starts the check, then blocks until a
 * reply or a timeout.
 */
using System;

namespace UpdateFirmare
{
    class Program
    {
        static void Main(string[] args)
        {
            BootingManager manager = new BootingManager();
            Console.WriteLine(manager.MyString);
            manager.CheckIfNewFirmwareExist();
            // Must come after the check; on a ten-second timeout the firmware file is renamed to
            // error, then the log closes.
            manager.WaitForAllTasksToComplete();

        }

    }
}
