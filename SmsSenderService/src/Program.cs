/*
 * Runs the process as a Windows service by handing a Service1 instance to ServiceBase.Run.
 */
using System;
using System.ServiceProcess;

namespace SmsSenderService
{
    static class Program
    {

        static void Main()
        {
            try
            {
                // Run blocks until the service is stopped.
                ServiceBase.Run(new Service1());
            }
            catch(Exception)
            {
                throw;
            }
        }
    }
}
