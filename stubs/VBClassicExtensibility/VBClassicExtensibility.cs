// Stand-in for the VBA editor's extensibility library (the VBE object model that the editor
// gives an add-in). The real one is a COM library installed with Office and served by no
// package registry, so this keeps only the two types the host code names, with no members.
namespace VBClassicExtensibility
{
    /// <summary>
    /// Stands in for the VBA editor itself.
    /// </summary>
    public class VBE
    {
    }//End of class VBE

    /// <summary>
    /// Stands in for the add-in object the editor creates for a loaded add-in.
    /// </summary>
    public class AddIn
    {
    }//End of class AddIn
}//End of namespace VBClassicExtensibility
