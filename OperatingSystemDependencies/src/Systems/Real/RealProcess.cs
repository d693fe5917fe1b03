/*
 * Wraps a System.Diagnostics.Process behind IProcess, reading its name and the title text of its
 * main window. It owns the Process until Dispose releases it, and RealProcessManager.KillProcess
 * reaches Kill through it.
 */
using System;
using OperatingSystemDependencies.Interfaces;
using OperatingSystemDependencies.Libraries;
using System.Diagnostics;
namespace OperatingSystemDependencies.Systems.Real
{
    internal class RealProcess : IProcess, IDisposable
    {
        private Process process;
        internal RealProcess(Process process)
        {
            this.process = process;
        }
        #region Members of the IProcess interface
        public string Name
        {
            get
            {
                return process.ProcessName;
            }
        }

        public string MainWindowTitle
        {
            get
            {
                String windowText = "";

                var mainWindowHandle = process.MainWindowHandle;
                // A process without a main window has a zero handle, and the title then stays an
                // empty string.
                if (mainWindowHandle != IntPtr.Zero)
                {
                    windowText = NativeMethods.GetWindowTextByHwnd(mainWindowHandle);
                }
                return windowText;
            }
        }
        #endregion
        #region Auxiliary methods
        internal void Kill()
        {
            process.Kill();
        }

        public void Dispose()
        {
            if (process != null)
            {
                process.Dispose();
                // Clearing the field makes a second Dispose call do nothing.
                process = null;
            }
        }
        #endregion
    }//End of class RealProcess
}//End of namespace OperatingSystemDependencies.Systems.Real
