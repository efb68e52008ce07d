/*
 * Controls one named Windows service through a ServiceController: it starts, stops, pauses,
 * resumes or restarts it, optionally waiting up to one minute for the target status. Each step
 * raises Action_Performed with a progress message that ends with the service name. Existence
 * checks scan the installed services for a case-insensitive name match, and the description is
 * read through the WMI Win32_Service class. Failures in lookups and WMI reads are logged through
 * mGlob.WriteToLog, and handler exceptions are shown in a message box. Dispose releases the
 * controller.
 */
using System;
using System.Linq;
using System.ServiceProcess;
using System.Management;
using System.Windows.Forms;
using NTFSSecurityManagementSuiteCommon;
using NTFSSecurityManagementSuiteCommon.Channel;

namespace NTFSChangeAuditorUtility
{
    /// <summary>
    /// Provides control over a Windows Service.
    /// </summary>
    public class WindowsService : IDisposable, IWindowService
    {
        #region Constants

        /// <summary>
        /// Passed as the class argument of every log entry this class writes.
        /// </summary>
        const string className = "Utility.Equipments.WindowService";

        #endregion

        #region Private Variables

        private ServiceController winServiceController;
        private string serviceName = string.Empty;
        /// <summary>
        /// Set only by the array constructor, which leaves serviceName and winServiceController at
        /// their initial values.
        /// </summary>
        private string[] psCommandArgs = null;

        /// <summary>
        /// Backing delegate for Action_Performed; it stays null until the first handler subscribes.
        /// </summary>
        private event IWindowService.Action_PerformedEventHandler Action_PerformedEvent = null;
        private bool disposed = false;
        /// <summary>
        /// One minute (0 h, 1 m, 0 s) bounds every WaitForStatus call; when it is exceeded,
        /// WaitForStatus throws System.ServiceProcess.TimeoutException.
        /// </summary>
        private TimeSpan operationTimeout = new TimeSpan(0, 1, 0);

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="WindowsService"/> class.
        /// </summary>
        public WindowsService(string ServiceName)
        {
            // An empty string is rejected with the same ArgumentNullException as null.
            if (string.IsNullOrEmpty(ServiceName))
                throw new ArgumentNullException("ServiceName");

            serviceName = ServiceName;

            winServiceController = new ServiceController(ServiceName);
        }

        public WindowsService(string[] CommandLineArguements)
        {
            if (CommandLineArguements == null || CommandLineArguements.Length < 1)
                throw new ArgumentNullException("CommandLineArguements");

            psCommandArgs = CommandLineArguements;
        }

        #endregion

        #region Event

        /// <summary>
        /// Explicit accessors store handlers in the private field so OnActionPerformed can test it
        /// for null before invoking.
        /// </summary>
        public event IWindowService.Action_PerformedEventHandler Action_Performed
        {
            add { Action_PerformedEvent += value; }
            remove { Action_PerformedEvent -= value; }
        }

        #endregion

        #region IWindowService Method

        /// <summary>
        /// Performs the provide action against the Windows Service.
        /// </summary>
        /// <param name="Action">Action to be performed</param>
        /// <param name="IsWaitForAction">Wait for Action to complete.</param>
        /// <returns>true if the action performed successfully false otherwise.</returns>
        public bool PerformAction(WindowServiceAction Action, bool IsWaitForAction = false)
        {
            // Returns true whenever the controller call, and any wait, return without throwing.
            // Exceptions propagate, and the completion message is then never raised. Without
            // IsWaitForAction, the completion message fires before the service has necessarily
            // reached that state.
            switch (Action)
            {
                case WindowServiceAction.Start:
                    OnActionPerformed("Starting the service");
                    winServiceController.Start();

                    if (IsWaitForAction)
                        winServiceController.WaitForStatus(ServiceControllerStatus.Running, operationTimeout);

                    OnActionPerformed("Started");
                    return true;

                case WindowServiceAction.Stop:
                    OnActionPerformed("Stopping the service");
                    winServiceController.Stop();

                    if (IsWaitForAction)
                        winServiceController.WaitForStatus(ServiceControllerStatus.Stopped, operationTimeout);

                    OnActionPerformed("Stopped");
                    return true;

                case WindowServiceAction.Resume:
                    OnActionPerformed("Resuming the service");
                    winServiceController.Continue();

                    if (IsWaitForAction)
                        winServiceController.WaitForStatus(ServiceControllerStatus.Running, operationTimeout);

                    // Resume reports the same completion text as Start.
                    OnActionPerformed("Started");
                    return true;

                case WindowServiceAction.Pause:
                    OnActionPerformed("Pausing the service");
                    winServiceController.Pause();

                    if (IsWaitForAction)
                        winServiceController.WaitForStatus(ServiceControllerStatus.Paused, operationTimeout);

                    OnActionPerformed("Paused");
                    return true;

                // Both steps always wait, so Start is only issued once the service is Stopped. The
                // nested calls raise their own messages, giving "Restarting", "Stopping",
                // "Stopped", "Starting", "Started".
                case WindowServiceAction.Restart:
                    OnActionPerformed("Restarting the service");

                    if (PerformAction(WindowServiceAction.Stop, true))
                        return PerformAction(WindowServiceAction.Start, true);
                    break;
            }

            // Reached only for an action that matches no case, or for Restart when Stop returns
            // false.
            return false;
        }

        private void OnActionPerformed(string message)
        {
            try
            {
                // Raising the event with no subscribers would dereference null, so it is skipped.
                if (Action_PerformedEvent != null)
                {
                    // For serviceName "MySvc", this sends "Stopped - MySvc".
                    Action_PerformedEvent(this, new CustomActionDenoterArgs(message + " - " + serviceName));
                }
            }
            catch (Exception e)
            {
                // A throwing handler is reported here instead of aborting the PerformAction call
                // that raised it.
                ShowException(e.Message);
            }
        }

        /// <summary>
        /// Check if the windows service exists
        /// </summary>
        /// <returns>True if the service exists, otherwise false.</returns>
        public bool IsExists()
        {
            return IsServiceExists(serviceName);
        }

        private static bool IsServiceExists(string serviceName)
        {
            try
            {
                // Win32 errors from enumeration are logged and then rethrown to the caller.
                ServiceController[] services = ServiceController.GetServices();

                // Passing true to string.Compare ignores case, so "mysvc" matches "MySvc".
                ServiceController service = services.FirstOrDefault(s =>
                               string.Compare(s.ServiceName, serviceName, true) == 0);

                return (service != null);
            }
            catch (System.ComponentModel.Win32Exception wE)
            {
                mGlob.WriteToLog(0, wE.Message, className, "IsServiceExists");
                throw;
            }
        }

        /// <summary>
        /// Check if the windows service exists
        /// </summary>
        /// <param name="ServiceName">Name of the service.</param>
        /// <returns>True if the service exists, otherwise false.</returns>
        public static bool IsExists(string ServiceName)
        {
            return IsServiceExists(ServiceName);
        }

        /// <summary>
        /// Gets the status <see cref="System.ServiceProcess.ServiceControllerStatus"/> of the window service.
        /// </summary>
        public ServiceControllerStatus Status
        {
            // Each read asks the controller for the current status rather than returning a stored
            // value.
            get { return winServiceController.Status; }
        }

        /// <summary>
        /// Gets the description of the window service.
        /// </summary>
        public string Description
        {
            get { return GetDescription(); }
        }

        public void ExecuteCustomCommand(int Command)
        {
            // The command code is passed unchanged to the service's custom command handler.
            winServiceController.ExecuteCommand(Command);
        }

        /// <summary>
        /// Gets a value indicating whether service is running.
        /// </summary>
        /// <param name="ServiceName">Name of the window service.</param>
        /// <returns>True if the window service is running, otherwise false.</returns>
        public static bool IsRunning(string ServiceName)
        {
            // A temporary instance is used. It is nulled right after disposal so the finally block
            // disposes it only when an exception skipped that step.
            WindowsService service = null;

            try
            {
                service = new WindowsService(ServiceName);
                var status = service.Status;
                service.Dispose();
                service = null;

                return (status == ServiceControllerStatus.Running);
            }
            catch (InvalidOperationException)
            {
                // Rethrown unchanged; the finally block still releases the temporary instance.
                throw;
            }
            catch (System.ComponentModel.Win32Exception)
            {
                throw;
            }
            finally
            {
                if (service != null)
                    service.Dispose();
            }
        }

        /// <summary>
        /// Close and Dispose have the same effect.
        /// </summary>
        public void Close()
        {
            Dispose();
        }

        #endregion

        #region IDisposable

        /// <summary>
        /// Releases all resource used by this class.
        /// </summary>
        public void Dispose()
        {
            // Passing true also disposes the managed ServiceController.
            Dispose(true); // dispose-only, i.e. non-finalizer thread 

            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases all resources used by this class.
        /// </summary>
        /// <param name="disposing">true to release both managed and unmanaged resources; false to release only unmanaged resources. </param>
        protected virtual void Dispose(bool disposing)
        {
            // With disposing false, only the disposed flag is set.
            if (winServiceController != null)
            {
                if (disposing)
                {
                    winServiceController.Dispose();
                }

                disposed = true;
            }
        }

        #endregion

        #region Helper Method

        private string GetDescription()
        {
            ManagementObject service = null;

            try
            {
                // Backslashes are doubled before quotes are escaped, because escaping quotes first
                // would have its added backslash doubled again. For example, a\b'c becomes a\\b\'c
                // inside the WMI object path.
                string escapedName = (serviceName ?? string.Empty).Replace("\\", "\\\\").Replace("'", "\\'");
                service = new ManagementObject(@"Win32_Service.Name='" + escapedName + "'");
                // Get loads the WMI properties. A failure, such as no matching service, is caught
                // below and yields an empty string.
                service.Get();

                return (string)service["Description"];
            }
            catch (Exception Ex)
            {
                // Any exception, not only WMI errors, is logged and swallowed here.
                mGlob.WriteToLog(0, Ex.Message, className, "GetDescription");
            }
            finally
            {
                if (service != null)
                    service.Dispose();
            }

            // Reached only after an exception was caught and logged.
            return string.Empty;
        }

        private void ShowException(string ex)
        {
            // MessageBox.Show blocks the calling thread until the user closes the box, which also
            // stalls PerformAction.
            MessageBox.Show(ex);
        }

        #endregion
    }
}
