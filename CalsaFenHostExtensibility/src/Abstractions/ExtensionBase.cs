namespace CalsaFen.HostExtensibility.Abstractions
{
    /// <summary>
    /// Common base of every extension description; derived classes carry the name, host and
    /// order themselves.
    /// </summary>
    public abstract class ExtensionBase
    {
    }//End of class ExtensionBase
}//End of namespace CalsaFen.HostExtensibility.Abstractions
