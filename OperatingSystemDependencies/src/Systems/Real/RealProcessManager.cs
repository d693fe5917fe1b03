/*
 * Implements IProcessManager over System.Diagnostics.Process: lookups wrap each match in a
 * RealProcess, and KillProcess unwraps that wrapper again.
 */
using OperatingSystemDependencies.Interfaces;
using System.Diagnostics;
using System.Collections.Generic;
using OperatingSystemDependencies.Systems.Real;
namespace OperatingSystemDependencies.Systems.Real
{
    internal class RealProcessManager : IProcessManager
    {
        #region Members of the IProcessManager interface
        /// <summary>
        /// Each returned RealProcess holds an open Process, so the caller owns the list and should
        /// dispose the wrappers; no matches give an empty list.
        /// </summary>
        public List<IProcess> GetProcessesByName(string processName)
        {
            List<IProcess> processes = new List<IProcess>();
            foreach (Process process in Process.GetProcessesByName(processName))
            {
                RealProcess realProcess = new RealProcess(process);
                processes.Add(realProcess);
            }
            return processes;
        }

        public void ShellExecute(string command, string verb, string arguments)
        {
            Process process = null;
            ProcessStartInfo startInfo = new ProcessStartInfo
            {
                Verb = verb,
                Arguments = arguments,
                FileName = command,
                WindowStyle = ProcessWindowStyle.Normal,
                UseShellExecute = true
            };
            try
            {
                // With UseShellExecute, the shell resolves the file and a verb such as "open".
                // Process.Start can return null when no new process starts, hence the
                // null-conditional Dispose, which frees only the handle and leaves the process
                // running.
                process = Process.Start(startInfo);
            }
            finally
            {
                process?.Dispose();
            }
        }

        public void KillProcess(IProcess process)
        {
            // Only RealProcess instances are accepted; any other IProcess makes this cast throw
            // InvalidCastException.
            RealProcess realProcess = (RealProcess)process;
            realProcess.Kill();
        }
        #endregion
    }//End of class RealProcessManager
}//End of namespace OperatingSystemDependencies.Systems.Real
