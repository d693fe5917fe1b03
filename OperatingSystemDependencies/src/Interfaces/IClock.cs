namespace OperatingSystemDependencies.Interfaces
{
    using System;
    /// <summary>
    /// Lets callers get the time through an interface instead of calling DateTime directly, so
    /// tests can fix it.
    /// </summary>
    public interface IClock
    {
        DateTime Now { get; }
        DateTime Today { get; }
    }//End of interface IClock
}//End of namespace OperatingSystemDependencies.Interfaces
