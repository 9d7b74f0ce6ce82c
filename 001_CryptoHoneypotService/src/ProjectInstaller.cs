/*
 * Registers the service with Windows at install time: install tools find this class through
 * RunInstaller, and the two installers added in InitializeComponent run the process as LocalSystem
 * and install it as the automatically starting CryptoHoneypot service.
 */
using System.ComponentModel;
using System.Configuration.Install;
using System.ServiceProcess;

namespace Crypto_Honeypot_Service
{
    [RunInstaller(true)]
    public class ProjectInstaller : Installer
    {
        private IContainer components;

        public ProjectInstaller()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                    components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        private void InitializeComponent()
        {
            ServiceProcessInstaller1 = new ServiceProcessInstaller();
            CryptoHoneypotInstaller = new ServiceInstaller();

            ServiceProcessInstaller1.Account = ServiceAccount.LocalSystem;
            ServiceProcessInstaller1.Password = null;
            ServiceProcessInstaller1.Username = null;

            CryptoHoneypotInstaller.Description = "A service that monitors decoy files on the system, and shuts down file sharing if they are modified.";
            CryptoHoneypotInstaller.DisplayName = "Crypto Honeypot";
            CryptoHoneypotInstaller.ServiceName = "CryptoHoneypot";
            CryptoHoneypotInstaller.StartType = ServiceStartMode.Automatic;

            Installers.AddRange(new Installer[] { ServiceProcessInstaller1, CryptoHoneypotInstaller });
        }

        internal virtual ServiceProcessInstaller ServiceProcessInstaller1 { get; set; }
        internal virtual ServiceInstaller CryptoHoneypotInstaller { get; set; }
    }
}
