using CalsaFen.HostExtensibility.Abstractions;
using OperatingSystemDependencies.Interfaces;
using VBClassicExtensibility;
namespace CalsaFen.HostExtensibility.Implementations
{
    /// <summary>
    /// Host for an add-in running inside the VBA editor; it only keeps the values it was given,
    /// unchecked, so a null argument is stored as it is.
    /// </summary>
    internal class VbeAddInHost : HostObject, IAddInHost
    {
        internal VbeAddInHost(IOperatingSystem operatingSystem, VBE vbe, AddIn addIn)
        {
            OperatingSystem = operatingSystem;
            Vbe = vbe;
            AddIn = addIn;
        }
        #region Members of the IAddInHost interface
        public IOperatingSystem OperatingSystem { get; }
        public VBE Vbe { get; }
        public AddIn AddIn { get; }
        #endregion
    }//End of class VbeAddInHost
}//End of namespace CalsaFen.HostExtensibility.Implementations
