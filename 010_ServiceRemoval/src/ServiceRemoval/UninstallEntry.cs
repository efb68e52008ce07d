/*
 * Asks the user to confirm removal of the NTFS Listener Service. It then checks whether uninstall
 * conditions allow it and, if so, passes the fixed product code to an msiexec wrapper. Exceptions
 * from these steps are logged with the VB error number and shown in a message box.
 */
namespace ServiceRemoval {
    using System;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using NTFSChangeAuditorAnalyser;
    using NTFSChangeAuditorUtility;
    using NTFSSecurityManagementSuiteCommon;
    using System.Threading;
    using System.Windows.Forms;
    
    
    [StandardModule()]
    sealed class UninstallEntry {
        private const string ModuleName = "ServiceUninstaller.mMain";
        
        /// <summary>
        /// Installer product code that the msiexec wrapper receives to identify the package to
        /// remove.
        /// </summary>
        private const string ProductCode = "{FB875923-4E15-491D-AD16-F463495F9C2C}";

        [STAThread()]
        public static void Main() {
            try {
                bool flag;
                flag = (DialogResult.Yes == MessageBox.Show(String.Format("Are you sure you want to uninstall \'{0}\' ?", "NTFS Listener Service"), "PelveraNTFSSecurityManagementSuite", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk));
                if (flag) {
                    Console.WriteLine("Checking for the service - NTFS Listener Service ...");
                    // The confirmation flag is reused; when conditions are unsuitable, the program
                    // ends without any message.
                    flag = Audit.IsServiceUninstallConditionsSuitable();
                    if (flag) {
                        Console.WriteLine("Uninstalling the service - NTFS Listener Service ...");
                        Thread.Sleep(200);
                        MsiexecInstallUtility objMsiexec = new MsiexecInstallUtility();
                        objMsiexec.UnInstall(ProductCode);
                    }
                }
            } catch (Exception ex) {
                // Registering the exception first makes Information.Err().Number below report this
                // exception's error number.
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                mGlob.WriteToLog(Information.Err().Number, e.Message, ModuleName, "Main");
                MessageBox.Show(e.Message, "PelveraNTFSSecurityManagementSuite", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                ProjectData.ClearProjectError();
            }
        }
    }
}
