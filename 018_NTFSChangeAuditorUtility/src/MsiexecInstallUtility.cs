using NTFSSecurityManagementSuiteCommon.Channel.BaseClasses;
using System;
using System.ServiceProcess;
using System.Diagnostics;
using System.Windows.Forms;

namespace NTFSChangeAuditorUtility
{
    public class MsiexecInstallUtility : NTFSInstallUtility
    {
        private enum Action
        {
            /// <summary>
            /// InstallMsiPackage
            /// </summary>
            Install = 1,

            /// <summary>
            /// UninstallMsiPackage
            /// </summary>
            Uninstall = 2,

            /// <summary>
            /// RepairMsiPackage
            /// </summary>
            Repair = 3
        }

        protected string ErrorMsg = null;

        #region Properties

        private static string m_strCmdLine = "msiexec.exe";

        #endregion

        #region Extended Functions

        /// <summary>
        /// Install the package using MSIExec.
        /// </summary>
        /// <param name="MsiPackageAbsPath">Absolute path of the MSI package which needs to be installed</param>
            public override bool Install(string MsiPackageAbsPath)
        {
            return PerformAction(MsiexecInstallUtility.Action.Install, MsiPackageAbsPath);
        }

        /// <summary>
        /// Uninstall the given product using MSIExec.
        /// </summary>
        /// <param name="ProductCode">Product Code of the Product to be unisntalled</param>
            public override bool UnInstall(string ProductCode)
        {
            return PerformAction(MsiexecInstallUtility.Action.Uninstall, ProductCode);
        }

        /// <summary>
        /// Repair the installed software using MSIExec.
        /// </summary>
        /// <param name="ProductCode">Produce Code of the application which needs to be Repaired</param>
            public override bool Repair(string ProductCode)
        {
            return PerformAction(MsiexecInstallUtility.Action.Repair, ProductCode);
        }

        public override string ErrorMessage
        {
            get
            {
                return this.ErrorMsg;
            }
        }
        #endregion

        #region Helper Functions
        private bool PerformAction(MsiexecInstallUtility.Action InstallerAction, string RelativeArgumentinstance)
        {
            try
            {
                // No wait is made on the process, so the exit code is never seen.
                Process.Start(m_strCmdLine, GetCommandLineArgument(InstallerAction, RelativeArgumentinstance));
                return true;
            }
            catch (Exception ex)
            {
                ErrorMsg = ex.Message;
            }

            // False only when the process could not be started; the reason is in ErrorMessage.
            return false;
        }

        private string GetCommandLineArgument(MsiexecInstallUtility.Action InstallerAction, string RelativeArgumentinstance)
        {
            // Quotes are removed so the value stays a single quoted argument.
            string safeArgument = (RelativeArgumentinstance ?? string.Empty).Replace("\"", string.Empty);
            switch (InstallerAction)
            {
                case MsiexecInstallUtility.Action.Install:
                    // A space is placed before /qn, so the switch stays separate from the closing
                    // quote.
                    return String.Format("/i \"{0}\"" + " /qn", safeArgument);
                case MsiexecInstallUtility.Action.Uninstall:
                    // Uninstall uses /qr, a reduced UI, while install and repair use /qn, no UI.
                    return String.Format("/uninstall \"{0}\" /qr", safeArgument);
                case MsiexecInstallUtility.Action.Repair:
                    return String.Format("/f \"{0}\"" + " /qn", safeArgument);
            }
            // An unknown action runs msiexec with no arguments.
            return String.Empty;
        }
        #endregion
    }
}
