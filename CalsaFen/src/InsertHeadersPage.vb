Imports System.Drawing
Imports System.Windows.Forms

Partial Friend Class InsertHeadersPage
    Implements ICommandHost

    Private _oConnect As AddInHost ' The Addin object
    Private sortableListView As CheckedListViewHandler

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Setup the page
    ''' </summary>
    ''' <param name="operation">The operation that shows the page</param>
    ''' <param name="page">The options page</param>
    ''' <param name="command">The object that contains the options</param>
    ''' <remarks>
    ''' The controls are set to implement the options
    ''' </remarks>
    Private Sub Setup(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase, ByVal command As CodeCommand) Implements ICommandHost.Connect
        ' Fills the page from the options object; Apply writes the same values back.
        Dim currentOption As ListViewHelper.ElementListItem

        Dim options = DirectCast(command, InsertHeadersOptions)
        _oConnect = operation.Host

        SetupText()

        ' Setup "Keep modified document open" checkbox
        Dim currentMode As DisplayMode = options.ModifiedDocumentAction
        ' The Display mode carries the keep-open flag: Default means checked, any other mode
        ' unchecked.
        If currentMode = DisplayMode.Default Then
            KeepOpenCheckBox.Checked = True
        Else
            KeepOpenCheckBox.Checked = False
        End If

        ' Kept in a field so Kill can release it; Kill does nothing if it was never created.
        sortableListView = New CheckedListViewHandler(_oConnect, ElementList, "CheckedListViewCodeElementHeadersInsertion", Nothing, Nothing)

        ' Add the element kinds
        ListViewHelper.AddHeaderKinds(_oConnect, ElementList)

        ' Take the current values
        For Each currentOption In ElementList.Items
            ' An item is checked when its option shares a bit with the stored kinds; the rest
            ' keep their state as added.
            If (options.HeaderKinds And currentOption.LanguageElement) <> 0 Then
                currentOption.Checked = True
            End If
        Next currentOption
    End Sub

    ''' <summary>
    ''' Ends the page. Implements the options.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Apply(ByVal command As CodeCommand, ByRef cancel As Boolean, ByRef errorMessage As String) Implements ICommandHost.Apply

        ' Rebuilds the kinds from checked items only, so unchecking every item stores None and
        ' no element gets a header.
        Dim options = DirectCast(command, InsertHeadersOptions)

        ' Collect all options
        Dim selectedKinds As AddInSupport.HeaderKinds = AddInSupport.HeaderKinds.None
        Dim currentOption As ListViewHelper.ElementListItem
        For Each currentOption In ElementList.Items
            If (currentOption.Checked) Then
                selectedKinds = selectedKinds Or currentOption.LanguageElement
            End If
        Next currentOption

        ' Update the options
        options.HeaderKinds = selectedKinds

        ' Update "Keep modified document open" option
        If (KeepOpenCheckBox.Checked) Then
            ' Checked maps to Default and unchecked to Compact, the reverse of the mapping in
            ' Setup.
            options.ModifiedDocumentAction = DisplayMode.Default
        Else
            options.ModifiedDocumentAction = DisplayMode.Compact
        End If
    End Sub

    Private Sub Kill() Implements ICommandHost.Release
        If (Me.sortableListView IsNot Nothing) Then
            sortableListView.Release()
        End If
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements ICommandHost.HelpKeyword
        Get
            ' A fixed identifier, unlike the other texts, which come from localized resources.
            Return ("Insert_Code_Element_Headers")
        End Get
    End Property

    Private ReadOnly Property TextExplanation() As String Implements ICommandHost.Caption
        Get
            Return (_oConnect.GetString("TextInsertCodeElementHeadersExplanation"))
        End Get
    End Property

    Private ReadOnly Property resImage() As Image Implements ICommandHost.Icon
        Get
            Return (_oConnect.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images.Item(35))
        End Get
    End Property

    Private Sub Disconnect(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase, ByVal command As CodeCommand) Implements ICommandHost.Disconnect
    End Sub

    Private Sub SetupText()
        FormLayout.SetLocalizedCaption(_oConnect, KeepOpenCheckBox, "TextKeepModifiedDocumentOpen")
    End Sub

End Class
