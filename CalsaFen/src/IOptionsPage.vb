''' <summary>
''' The UserControl of an options page. The options dialog reaches it through PageHost.
''' </summary>
Friend Interface IOptionsPage

    ''' <summary>
    ''' Releases what LoadOptions set up; called before the control is disposed.
    ''' </summary>
    Sub DisposePage()

    ''' <summary>
    ''' Help topic id of the page.
    ''' </summary>
    ReadOnly Property HelpKeyword() As String

    ''' <summary>
    ''' Explanation shown above the page.
    ''' </summary>
    ReadOnly Property Description() As String

    ''' <summary>
    ''' Index of the page's icon in the options image list.
    ''' </summary>
    ReadOnly Property IconIndex(ByVal request As PageKindRequest) As Definitions.ConditionTypes

    Sub LoadOptions(ByVal options As OptionsPageBase)

    Sub SetReadOnly(ByVal isReadOnly As Boolean)

    ''' <summary>
    ''' Writes the controls back into options. A page that refuses its values sets cancel and
    ''' errorMessage.
    ''' </summary>
    Sub SaveOptions(ByVal options As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String)

    ''' <summary>
    ''' All loaded pages of the dialog, keyed by their XML key.
    ''' </summary>
    Sub SetPageHosts(ByVal pages As Dictionary(Of String, PageHost))

    ''' <summary>
    ''' Brings the item given by the opener of the dialog into view.
    ''' </summary>
    Sub Navigate(ByVal target As Object)

End Interface
