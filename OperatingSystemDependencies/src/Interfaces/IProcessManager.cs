using System.Collections.Generic;
namespace OperatingSystemDependencies.Interfaces
{
    /// <summary>
    /// KillProcess only accepts IProcess instances that this same manager returned.
    /// </summary>
    public interface IProcessManager
    {
        List<IProcess> GetProcessesByName(string processName);
        void ShellExecute(string command, string verb, string arguments);
        void KillProcess(IProcess process);
    }//End of interface IProcessManager
}//End of namespace OperatingSystemDependencies.Interfaces
