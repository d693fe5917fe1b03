// Stand-in for Visual Studio's web-site project automation library (VsWebSite). The real one is
// a COM interop assembly installed with Visual Studio, absent from the 17.14 interop packages and
// served by no package registry, so this declares only the members the add-in calls.
using System.Collections;

namespace VsWebSite
{
    /// <summary>The automation object of a web-site project.</summary>
    public interface VSWebSite
    {
        AssemblyReferences References { get; }
    }

    /// <summary>The assembly references of a web site.</summary>
    public interface AssemblyReferences : IEnumerable
    {
        int Count { get; }
    }

    /// <summary>One assembly reference of a web site.</summary>
    public interface AssemblyReference
    {
        string Name { get; }
        AssemblyReferenceType ReferenceKind { get; }
        string StrongName { get; }
    }

    /// <summary>Where a web site's reference comes from.</summary>
    public enum AssemblyReferenceType
    {
        AssemblyReferenceBin = 0,
        AssemblyReferenceConfig = 1,
        AssemblyReferenceClientProject = 2,
    }
}
