' Manages RuleNode documents for the add-in host: registering and checking nodes, finding and
' selecting them by RuleKind, adding entries from loaded assemblies and filling a ComboBox.
Imports EnvDTE
Imports System.Windows.Forms

Friend Interface IDocumentManager
    Function IsRegistered(host As AddInHost) As Boolean
    Sub FillList(list As ComboBox)
    Function Register(node As RuleNode, flag As Boolean) As Boolean
    Function IsLoaded(node As RuleNode) As Boolean
    Sub Reset()
    Sub Activate(name As String)
    Function Find(locator As Definitions.RuleKind) As RuleNode
    Sub [Select](locator As Definitions.RuleKind, flag As Boolean)
    Sub AddEntry(assembly As LoadedAssembly, name As String, flag As Boolean)
    Function GetCurrentName() As String
    Sub Refresh()
End Interface
