/*
 * Wraps the operating system, VBE and add-in into a VbeAddInHost, which callers see only as
 * IAddInHost.
 */
using CalsaFen.HostExtensibility.Abstractions;
using OperatingSystemDependencies.Interfaces;
using VBClassicExtensibility;

namespace CalsaFen.HostExtensibility.Implementations
{
    public static class HostFactory
    {
        public static IAddInHost Create(IOperatingSystem operatingSystem, VBE vbe, AddIn addIn)
        {
            // No caching: every call returns a separate host instance.
            return new VbeAddInHost(operatingSystem, vbe, addIn);
        }
    }
}
