using System.ServiceProcess;

namespace ReaderService
{
    internal static class Program
    {
        /// <summary>
        /// Main entry point of the ReaderService application. This method sets up and runs the service.
        /// </summary>
        private static void Main()
        {
            ServiceBase.Run(new ServiceBase[]
            {
                new ReaderService()
            });
        }
    }
}
