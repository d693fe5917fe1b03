' Options page panel whose one check box maps a command's ModifiedDocumentAction to
' DisplayMode.Default when checked and DisplayMode.Compact when unchecked. SetPageInfo supplies
' the values returned by HelpKeyword and Icon. Connect stores the host that Caption and
' LocalizeControls read, so it must run before either of them. Apply writes the check box state
' back to the command.
Imports System.Drawing

Partial Friend Class ModifiedDocumentOptionsPage
    Implements ICommandHost

    Private mHost As AddInHost
    Private mTooltip As String
    Private mIcon As Image

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Sub SetPageInfo(ByVal tooltip As String, ByVal icon As Image)
        mTooltip = tooltip
        mIcon = icon
    End Sub

    Private Sub Connect(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase, ByVal command As CodeCommand) Implements ICommandHost.Connect
        mHost = operation.Host()
        LocalizeControls()
        Dim action As DisplayMode = command.ModifiedDocumentAction
        ' Any value other than Default clears the box, and Apply then saves it as Compact. So a
        ' value that is neither of the two becomes Compact after a save.
        If action = DisplayMode.Default Then
            Me.KeepOpenCheckBox.Checked = True
        Else
            Me.KeepOpenCheckBox.Checked = False
        End If
    End Sub

    Private Sub Disconnect(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase, ByVal command As CodeCommand) Implements ICommandHost.Disconnect
    End Sub

    Friend Sub ApplySettings(ByVal command As CodeCommand, ByRef cancel As Boolean, ByRef message As String) Implements ICommandHost.Apply
        If Me.KeepOpenCheckBox.Checked Then
            command.ModifiedDocumentAction = DisplayMode.Default
        Else
            command.ModifiedDocumentAction = DisplayMode.Compact
        End If
    End Sub

    Private Sub Release() Implements ICommandHost.Release
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements ICommandHost.HelpKeyword
        Get
            ' The tooltip given to SetPageInfo also serves as the help keyword.
            Return mTooltip
        End Get
    End Property

    Private ReadOnly Property Caption() As String Implements ICommandHost.Caption
        Get
            Return mHost.GetString("TextSelectOperationScopeAndEnableUndo")
        End Get
    End Property

    Private ReadOnly Property Icon() As Image Implements ICommandHost.Icon
        Get
            Return mIcon
        End Get
    End Property

    Private Sub LocalizeControls()
        FormLayout.SetLocalizedCaption(mHost, Me.KeepOpenCheckBox, "TextKeepModifiedDocumentOpen")
    End Sub
End Class
