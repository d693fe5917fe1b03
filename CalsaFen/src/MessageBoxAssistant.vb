' Opens a dialog for building a message box call in the active, editable text window. Configure
' stores the replace mode, caption, comment settings, buttons, icon, default button and options,
' and Execute hands all of them to the dialog. Without a Configure call, the field defaults below
' are used.
Imports System.Windows.Forms

Friend Class MessageBoxAssistant
    Inherits CommandBase

    ''' <summary>
    ''' Defaults are full replace, an empty caption, no comment, an OK button, no icon, and the
    ''' first button as the default; _options starts at its zero value.
    ''' </summary>
    Private _replaceModeArg As Definitions.MessageBoxSource = Definitions.MessageBoxSource.FullReplace
    Private _caption As String = ""
    Private _insertComment As Boolean = False
    Private _commentStart As String = ""
    Private _buttons As MessageBoxButtons = MessageBoxButtons.OK
    Private _icon As MessageBoxIcon = MessageBoxIcon.None
    Private _defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1
    Private _options As MessageBoxOptions

    Friend Sub New(ByVal app As AddInHost)
        MyBase.New(app, "MessageBoxAssistant", 116, AddInSupport.CommandFlags2.RequireActiveTextWindow Or _
                       AddInSupport.CommandFlags2.RequiresEditable, AddInSupport.CommandFlags2.ShowsDialog, SearchOptions.Option1, AddInSupport.CommandCategory.General)
    End Sub

    ''' <summary>
    ''' Set the parameters of the command
    ''' </summary>
    Friend Sub Configure(ByVal replaceMode As Definitions.MessageBoxSource, ByVal caption As String, ByVal insertComment As Boolean, ByVal commentStart As String, _
                              ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultButton As MessageBoxDefaultButton, ByVal options As MessageBoxOptions)
        _replaceModeArg = replaceMode
        _caption = caption
        _insertComment = insertComment
        _commentStart = commentStart
        _buttons = buttons
        _icon = icon
        _defaultButton = defaultButton
        _options = options
    End Sub

    ''' <summary>
    ''' Execute the command
    ''' </summary>
    ''' <returns>True if the dialog has been accepted</returns>
    Protected Overrides Function Execute() As Boolean
        Dim res As Boolean = False

        ' With no active document, the policy shows a message and the command returns False.
        Dim document As DocumentWrapper = DocumentFactory.GetDocument(Host, Definitions.ElementSource.ActiveDocument, ExecutionFlags.Option1, Definitions.ErrorPolicy.ShowMessage)
        If Not document Is Nothing Then
            Using displayForm As New MessageBoxDialog
                ' Only an OK result counts as accepted; any other dialog result returns False.
                If displayForm.Initialize(Host, document, _replaceModeArg, _caption, _insertComment, _commentStart, _buttons, _icon, _defaultButton, _options) = Windows.Forms.DialogResult.OK Then
                    res = True
                Else
                    res = False
                End If
            End Using
        End If

        Return res
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandMessageBoxAssistant")
        End Get
    End Property

End Class
