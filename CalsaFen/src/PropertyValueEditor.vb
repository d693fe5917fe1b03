' Shows one of three editors (a text box, a combo box or a colour selector) for a single property
' value, and reads or writes that value as a string. BindContext supplies the host needed by the
' combo lookups and the colour selector. ShowPropertyItem picks the editor through GetEditorKind,
' makes it the only visible one through ShowEditor and fills the combo where needed. The Value
' property then works on whichever editor is visible.
Option Strict On
Option Explicit On

Imports EnvDTE
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.CommandBars
Imports stdole
Imports System.Drawing
Imports System.Xml.Serialization

Friend Class PropertyValueEditor
    Private _host As AddInHost

    Friend Enum EditorKind
        None = 0
        TextInput = 1
        ComboInput = 2
        ColorInput = 3
    End Enum

#Region "New"

    Friend Sub BindContext(ByVal host As AddInHost)
        _host = host
        Me.ColorSelectorPropertyValue.SetImageManager(host)
    End Sub

#End Region

#Region "Private Events"

    ' Adjust controls inside when the user control is loaded
    Private Sub PropertyValueEditor_Load(ByVal Sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
        ' All three editors span the full client width because only one is visible at a time.
        Me.ColorSelectorPropertyValue.Width = Me.ClientSize.Width
        Me.TextBoxPropertyValue.Width = Me.ClientSize.Width
        Me.ComboBoxPropertyValue.Width = Me.ClientSize.Width
        ComboBoxHelper2.SetDropDownItemCount(Me.ComboBoxPropertyValue, 20)
        ResetEditor()
    End Sub

    ''' <summary>
    ''' Enter is marked as handled so the text box does not act on it.
    ''' </summary>
    Private Sub PropertyValueEditor_KeyPress(ByVal Sender As System.Object, ByVal e As KeyPressEventArgs) Handles TextBoxPropertyValue.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Friend"

    ''' <summary>
    ''' Visible reads False while any parent is hidden. If the control is not shown, neither
    ''' accessor reaches a branch, and the getter returns Nothing.
    ''' </summary>
    Friend Property Value() As String
        Get
            Dim selectedColor As Color
            Dim pair As NameValuePair
            Dim result As String = Nothing

            If (Me.ComboBoxPropertyValue.Visible) Then
                ' combo box
                If (TypeOf (Me.ComboBoxPropertyValue.SelectedItem) Is NameValuePair) Then
                    pair = CType(Me.ComboBoxPropertyValue.SelectedItem, NameValuePair)
                    ' For enumeration entries the pair's Name is returned; plain items, such as
                    ' the Boolean strings, return their own text.
                    result = pair.Name
                Else
                    result = Me.ComboBoxPropertyValue.SelectedItem.ToString
                End If

            ElseIf (Me.TextBoxPropertyValue.Visible) Then
                ' text box
                result = Me.TextBoxPropertyValue.Text

            ElseIf (Me.ColorSelectorPropertyValue.Visible) Then
                ' color
                selectedColor = Me.ColorSelectorPropertyValue.SelectedColor
                ' An empty colour, which ShowEditor sets, reads as Nothing. Otherwise the colour's
                ' Name is returned, for example "Red" for Color.Red.
                If (selectedColor.IsEmpty) Then
                    result = Nothing
                Else
                    result = selectedColor.Name
                End If

            End If
            Return result
        End Get

        Set(ByVal value As String)

            If (Me.ComboBoxPropertyValue.Visible) Then
                ' combo box
                If (TypeOf (Me.ComboBoxPropertyValue.Items(0)) Is NameValuePair) Then
                    ComboBoxHelper2.SelectByText(_host, ComboBoxPropertyValue, _host.GetString("TextValue"), value, Definitions.CommandBarLookupError.Ignore)
                Else
                    ComboBoxHelper2.SelectByStringValue(_host, ComboBoxPropertyValue, _host.GetString("TextValue"), value, Definitions.CommandBarLookupError.Ignore)
                End If

                Me.ComboBoxPropertyValue.Focus()

            ElseIf (Me.TextBoxPropertyValue.Visible) Then
                ' text
                Me.TextBoxPropertyValue.Text = value
                Me.TextBoxPropertyValue.SelectAll()
                Me.TextBoxPropertyValue.Focus()

            ElseIf (Me.ColorSelectorPropertyValue.Visible) Then
                ' color
                If (value <> "") Then
                    ' Color.FromName turns a name such as "Red" back into the colour the getter
                    ' produced. An empty string leaves the current colour selected.
                    Dim newColor As Color = Color.FromName(value)
                    Me.ColorSelectorPropertyValue.SelectedColor = newColor
                    Me.ColorSelectorPropertyValue.Focus()
                End If

            End If

        End Set

    End Property

    ''' <summary>
    ''' Also runs on load, so the text editor is the one shown before any item arrives.
    ''' </summary>
    Friend Sub ResetEditor()
        ShowEditor(EditorKind.TextInput)
        Me.TextBoxPropertyValue.Text = ""
    End Sub

    ''' <summary>
    ''' ShowEditor runs first because it clears the combo before it is refilled. Non-fatal
    ''' exceptions are swallowed and can leave the editor partly filled. A kind of None leaves the
    ''' previously visible editor showing.
    ''' </summary>
    Friend Sub ShowPropertyItem(ByVal metadata As ComboSource)

        Try
            Dim kind As EditorKind = GetEditorKind(metadata)
            ShowEditor(kind)

            ' The fill branches follow the same order as GetEditorKind, so an enumeration named
            ' FontName gets its enum members. A Boolean combo starts on "False".
            If (metadata.Kind = Definitions.NameSource.Enumeration) Then
                LoadPropertyEnum(_host, ComboBoxPropertyValue, metadata)
            ElseIf (metadata.TypeCode = TypeCode.Boolean) Then
                ComboBoxPropertyValue.Items.Clear()
                ComboBoxPropertyValue.Items.Add("False")
                ComboBoxPropertyValue.Items.Add("True")
                ComboBoxPropertyValue.SelectedIndex = 0
            ElseIf (metadata.Name = "FontName") Then
                ComboBoxHelper2.FillInstalledFonts(ComboBoxPropertyValue)
            End If

        Catch ex As Exception
            If (FilterHelper.IsFatalException(ex)) Then Throw
        End Try

    End Sub

    ''' <summary>
    ''' A Nothing member list leaves the combo empty with no selection; otherwise the first member
    ''' is selected.
    ''' </summary>
    Private Sub LoadPropertyEnum(ByVal host As AddInHost, ByVal comboBox As System.Windows.Forms.ComboBox, ByVal metadata As ComboSource)
        comboBox.Items.Clear()
        Dim values As List(Of NameValuePair) = metadata.GetEnumMembers()
        If (Not values Is Nothing) Then
            For Each value As NameValuePair In values
                comboBox.Items.Add(value)
            Next
        End If
        If (comboBox.Items.Count > 0) Then
            comboBox.SelectedIndex = 0
        End If
    End Sub

    ' Determine what type of control is appropriate for given metadata
    Friend Shared Function GetEditorKind(ByVal metadata As ComboSource) As EditorKind
        Dim kind As EditorKind = EditorKind.None

        If (metadata.Kind = Definitions.NameSource.Enumeration) Then
            ' enumeration
            kind = EditorKind.ComboInput

        ElseIf (metadata.Name = "FontName") Then
            kind = EditorKind.ComboInput

        ElseIf (metadata.Name = "Color") Then
            kind = EditorKind.ColorInput

        Else
            Select Case (metadata.TypeCode)
                Case TypeCode.Boolean
                    kind = EditorKind.ComboInput

                Case TypeCode.Char, TypeCode.Byte,
                     TypeCode.Int16, TypeCode.Int32, TypeCode.Int64,
                     TypeCode.Single, TypeCode.Double, TypeCode.Decimal,
                     TypeCode.String
                    kind = EditorKind.TextInput
            End Select

        End If

        Return kind
    End Function

    ''' <summary>
    ''' Each case shows one editor, hides the other two and empties the one it shows.
    ''' </summary>
    Private Sub ShowEditor(ByVal kind As EditorKind)
        Select Case kind
            Case EditorKind.TextInput
                Me.TextBoxPropertyValue.Visible = True
                Me.ComboBoxPropertyValue.Visible = False
                Me.ColorSelectorPropertyValue.Visible = False
                Me.TextBoxPropertyValue.Text = ""

            Case EditorKind.ComboInput
                Me.TextBoxPropertyValue.Visible = False
                Me.ComboBoxPropertyValue.Visible = True
                Me.ColorSelectorPropertyValue.Visible = False
                Me.ComboBoxPropertyValue.Items.Clear()

            Case EditorKind.ColorInput
                Me.TextBoxPropertyValue.Visible = False
                Me.ComboBoxPropertyValue.Visible = False
                Me.ColorSelectorPropertyValue.Visible = True
                Me.ColorSelectorPropertyValue.SelectedColor = Color.Empty

        End Select

    End Sub

#End Region

End Class
