/*
 * Assembles the real implementations into one IOperatingSystem. The constructor creates each
 * subsystem once and exposes it through a get-only property, so all callers of one instance share
 * the same objects.
 */
using OperatingSystemDependencies.Interfaces;
using OperatingSystemDependencies.Libraries;
using System.Runtime.InteropServices;
using System.Text;
namespace OperatingSystemDependencies.Systems.Real
{
    public class RealOperatingSystem : IOperatingSystem
    {
        public RealOperatingSystem()
        {
            FileSystem = new RealFileSystem();;
            Registry = new RealRegistry();;
            ProcessManager = new RealProcessManager();
            Clock = new RealClock();
            Clipboard = new RealClipboard();
        }
        #region Members of the IOperatingSystem interface
        public IFileSystem FileSystem { get; }
        public IRegistry Registry { get; }
        public IProcessManager ProcessManager { get; }
        public IClock Clock { get; }
        public IClipboard Clipboard { get; }

        public string NetRuntimeDirectory
        {
            get
            {
                string folder = RuntimeEnvironment.GetRuntimeDirectory(); //Returns null when the folder can not be determined
                if (!string.IsNullOrEmpty(folder))
                {
                    // Adds a trailing backslash so callers can append a file name directly; a null
                    // or empty folder is returned unchanged.
                    folder = PathLibrary.AddBackslash(folder);
                }
                return folder;
            }
        }

        public int CodePage
        {
            get
            {
                // Reports the code page of Encoding.Default on the running runtime.
                return Encoding.Default.CodePage;
            }
            set
            {
            }
        }
        #endregion
    }//End of class RealOperatingSystem
}//End of namespace OperatingSystemDependencies.Systems.Real
