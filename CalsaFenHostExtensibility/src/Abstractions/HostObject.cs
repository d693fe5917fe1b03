namespace CalsaFen.HostExtensibility.Abstractions
{
    /// <summary>
    /// The host an extension belongs to; every concrete add-in host derives from it.
    /// </summary>
    public abstract class HostObject
    {
    }//End of class HostObject
}//End of namespace CalsaFen.HostExtensibility.Abstractions
