/*
 * Registers a Windows service named ReaderService that runs under the LocalSystem account and
 * starts automatically.
 */
using System.ComponentModel;
using System.Configuration.Install;
using System.ServiceProcess;

namespace ReaderService
{
    /// <summary>
    /// RunInstaller(true) lets the install utility discover and run this installer.
    /// </summary>
    [RunInstaller(true)]
    public class ProjectInstaller : Installer
    {
        private IContainer components;
        private ServiceProcessInstaller readerServiceProcess;
        private ServiceInstaller readerService;

        public ProjectInstaller()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Credentials stay null because LocalSystem needs none.
        /// </summary>
        private void InitializeComponent()
        {
            readerServiceProcess = new ServiceProcessInstaller();
            readerService = new ServiceInstaller();

            readerServiceProcess.Account = ServiceAccount.LocalSystem;
            readerServiceProcess.Password = null;
            readerServiceProcess.Username = null;

            readerService.Description = "Smart Card Reader Web Browser Service";
            readerService.DisplayName = "Smart Card Reader Service";
            readerService.ServiceName = "ReaderService";
            readerService.StartType = ServiceStartMode.Automatic;

            Installers.AddRange(new Installer[] { readerServiceProcess, readerService });
        }
    }
}
