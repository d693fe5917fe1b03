/*
 * Groups the file system, registry, process, clock and clipboard abstractions behind one object,
 * so a caller depends on a single IOperatingSystem, which RealOperatingSystem backs with the real
 * system.
 */
namespace OperatingSystemDependencies.Interfaces
{
    public interface IOperatingSystem
    {
        IFileSystem FileSystem { get; }
        IRegistry Registry { get; }
        IProcessManager ProcessManager { get; }
        IClock Clock { get; }
        IClipboard Clipboard { get; }
        string NetRuntimeDirectory { get; }
        int CodePage { get; set; }
    }//End of interface IOperatingSystem
}//End of namespace OperatingSystemDependencies.Interfaces
