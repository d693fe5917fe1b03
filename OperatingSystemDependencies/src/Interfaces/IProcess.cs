namespace OperatingSystemDependencies.Interfaces
{
    /// <summary>
    /// Exposes only read-only process facts; killing goes through IProcessManager.
    /// </summary>
    public interface IProcess
    {
        string Name { get; }
        string MainWindowTitle { get; }
    }//End of interface IProcess
}//End of namespace OperatingSystemDependencies.Interfaces
