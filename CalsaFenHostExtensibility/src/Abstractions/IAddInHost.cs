using OperatingSystemDependencies.Interfaces;
using VBClassicExtensibility;
namespace CalsaFen.HostExtensibility.Abstractions
{
    /// <summary>
    /// What an add-in is given by its host: the operating system services, the VBA editor and
    /// the add-in object the editor loaded.
    /// </summary>
    public interface IAddInHost
    {
        IOperatingSystem OperatingSystem { get; }
        VBE Vbe { get; }
        AddIn AddIn { get; }
    }//End of interface IAddInHost
}//End of namespace CalsaFen.HostExtensibility.Abstractions
