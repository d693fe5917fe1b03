' Edits a property condition's value as either one text value or a list of values, with two radio
' buttons choosing the mode. BindContext must run first: it stores the host, configures the
' collection editor, syncs the control states and creates the binder for the Insert button beside
' the text box. ApplyItem loads a PropertyValueSet into the controls, and CommitItem writes the
' chosen mode back. The flags set through SetValueSource and SetInsertVisibility are read each
' time a documentation builder is requested, so later changes apply to the next request.
Option Strict On
Option Explicit On

Imports EnvDTE
Imports System.Runtime.InteropServices
Imports Microsoft.VisualStudio.CommandBars
Imports stdole
Imports System.ComponentModel
Imports System.Drawing
Imports System.Xml.Serialization
Imports System.IO
Imports System.Collections.ObjectModel

Friend Class MultiValueEditor

    Private pHost As AddInHost
    Private pLinkControlVisibility As Definitions.ConditionFlags
    Private pValueType As Definitions.EditFlags
    Private WithEvents pInsertButtonHandler As DocumentationBinder

#Region "New"

    Friend Sub BindContext(ByVal host As AddInHost, ByVal controlName As String)
        pHost = host

        ' Setup main editor
        Me.CollectionEditorWithToolbarMultipleValues.DisplayCollection(pHost, _
                                                       ExecutionFlags.Option1, _
                                                       Nothing, controlName, _
                                                       pHost.GetString("TextValue"), _
                                                       pHost.GetString("TextValueEditorExplanation"), _
                                                       GetType(PropertyValue), "Values", "Values", _
                                                       Definitions.EditorStyle.List, Nothing, _
                                                       Definitions.ConditionTypes.Text, Nothing, _
                                                       GetType(ValueEditor), Nothing, Nothing, _
                                                       AddressOf PropertyValue.CreateFromXml)


        ' Setup controls state and behavior
        UpdateUseThisValueControlsState(Me.RadioButtonThisValue.Checked)
        ' Runs after pHost is assigned, so the text box and Insert button states are actually
        ' applied. With the designer defaults, the collection editor starts cleared and disabled.
        UpdateUseTheseValuesControlState(Me.RadioButtonTheseValues.Checked)
        pLinkControlVisibility = Definitions.ConditionFlags.None
        pValueType = Definitions.EditFlags.None
        ' The binder is named from controlName and works on the text box and the Insert button.
        pInsertButtonHandler = New DocumentationBinder(Me, pHost, "MultiValueEditorInsertButton" & controlName, _
                                          Me.TextBoxThisValue, Me.ButtonInsert)

    End Sub

#End Region

#Region "Internal"

    ''' <summary>
    ''' A non-empty MultipleValues list takes precedence over SingleValue. If metadata is Nothing,
    ''' or the single value or its text is Nothing, the controls keep what they already showed and
    ''' only the Browse-mode locking applies. The result is True on every path.
    ''' </summary>
    Friend Function ApplyItem(ByVal metadata As PropertyValueSet, ByVal mode As Definitions.EditMode) As Boolean
        Dim success As Boolean = True
        If (Not metadata Is Nothing) Then
            If (Not metadata.MultipleValues Is Nothing) AndAlso (metadata.MultipleValues.Count > 0) Then
                ' Multiple values
                Me.RadioButtonTheseValues.Checked = True
                Me.CollectionEditorWithToolbarMultipleValues.FillCollectionTreeview(metadata.MultipleValues)
            Else
                ' Single value
                Me.RadioButtonThisValue.Checked = True
                Dim value As Object
                Dim singleValue As PropertyValue = metadata.SingleValue
                If (Not singleValue Is Nothing) Then
                    value = singleValue.Text
                    If (Not value Is Nothing) Then
                        DocumentationBinder.SetText(pHost, Me.TextBoxThisValue, value.ToString, pInsertButtonHandler)
                    End If
                End If
            End If
        End If

        ' Set controls state and behavior
        If (mode = Definitions.EditMode.Browse) Then
            pHost.ThemeManager.SetControlEnabled(Me.RadioButtonThisValue, False)
            pHost.ThemeManager.SetControlEnabled(Me.TextBoxThisValue, False)
            pHost.ThemeManager.SetControlEnabled(Me.RadioButtonTheseValues, False)
            pHost.ThemeManager.SetControlEnabled(Me.CollectionEditorWithToolbarMultipleValues, False)
            pHost.ThemeManager.SetControlEnabled(Me.ButtonInsert, False)
        End If

        Return success
    End Function

    Friend Sub SetValueSource(ByVal newValue As Definitions.ConditionFlags)
        pLinkControlVisibility = newValue
    End Sub

    ''' <summary>
    ''' EditFlags.None hides the Insert button and widens the text box; any other value shows the
    ''' button.
    ''' </summary>
    Friend Sub SetInsertVisibility(ByVal value As Definitions.EditFlags)
        pValueType = value
        If (pValueType = Definitions.EditFlags.None) Then
            HideInsertButton()
        Else
            ShowInsertButton()
        End If

    End Sub

#End Region

#Region "Friend"

    ''' <summary>
    ''' Needs BindContext to have run, since it uses pHost and the insert binder.
    ''' </summary>
    Friend Sub RefreshLabels()
        ' Update controls
        FormLayout.SetCaption(Me.RadioButtonThisValue, pHost.GetString("TextThisValue"))
        FormLayout.SetCaption(Me.RadioButtonTheseValues, pHost.GetString("TextAnyOfTheseValues"))
        pInsertButtonHandler.UpdateTexts()
    End Sub

    Private Sub ShowInsertButton()
        Me.ButtonInsert.Visible = True
        ' Leaves a 10-pixel gap before the button. With the button at Left 300 and the text box at
        ' Left 80, the width becomes 210.
        Me.TextBoxThisValue.Width = Me.ButtonInsert.Left - 10 - Me.TextBoxThisValue.Left
    End Sub

    Private Sub HideInsertButton()
        Me.ButtonInsert.Visible = False
        ' Stretches the text box to 10 pixels short of the right edge. For example, a client width
        ' of 400 and a Left of 80 give 310.
        Me.TextBoxThisValue.Width = Me.ClientSize.Width - 10 - Me.TextBoxThisValue.Left
    End Sub

#End Region

#Region "Friend - ValidInput / Apply"

    ''' <summary>
    ''' Checking the single-value radio clears the tree through the other handler only if that radio
    ''' was not already checked. The explicit ClearTree covers the case where no CheckedChanged
    ''' fires.
    ''' </summary>
    Friend Sub ResetValue()
        Me.RadioButtonThisValue.Checked = True
        Me.CollectionEditorWithToolbarMultipleValues.ClearTree()
    End Sub

    ''' <summary>
    ''' In single-value mode, metadata.SingleValue must not be Nothing, and the text is stored as
    ''' both Value and Text. Otherwise the collection editor's items are copied into
    ''' metadata.MultipleValues with no item removal.
    ''' </summary>
    Friend Function CommitItem(ByVal metadata As PropertyValueSet) As Boolean
        Dim success As Boolean = True
        If (Me.RadioButtonThisValue.Checked) Then
            metadata.SingleValue.Value = Me.TextBoxThisValue.Text
            metadata.SingleValue.Text = Me.TextBoxThisValue.Text

        Else
            ' we have to copy collection from collection editor
            Me.CollectionEditorWithToolbarMultipleValues.FilterCollectionItems(metadata.MultipleValues, Definitions.ItemRemoval.None)
        End If
        Return success
    End Function

    Friend Sub ClearValues()
        ' The radio selection and the text box are left as they are.
        Me.CollectionEditorWithToolbarMultipleValues.ClearCollection()
        pInsertButtonHandler.Reset()
    End Sub

#End Region

#Region "Private"

    ''' <summary>
    ''' The null check matters because the designer's Checked = True fires this handler before
    ''' BindContext assigns pHost.
    ''' </summary>
    Private Sub UpdateUseThisValueControlsState(ByVal checked As Boolean)
        If (Not checked) Then
            Me.TextBoxThisValue.Text = ""
        End If

        If (Not pHost Is Nothing) Then
            ' this value control state
            pHost.ThemeManager.SetControlEnabled(Me.TextBoxThisValue, checked)
            pHost.ThemeManager.SetControlEnabled(Me.ButtonInsert, checked)
        End If
    End Sub

    ''' <summary>
    ''' Unchecking clears the tree so that switching modes discards the list. Editability follows
    ''' the radio state on every call.
    ''' </summary>
    Private Sub UpdateUseTheseValuesControlState(ByVal checked As Boolean)
        If (Not checked) Then
            Me.CollectionEditorWithToolbarMultipleValues.ClearTree()
        End If
        Me.CollectionEditorWithToolbarMultipleValues.SetEditable(checked)

    End Sub

    Private Sub RadioButtonThisValue_CheckedChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonThisValue.CheckedChanged
        UpdateUseThisValueControlsState(Me.RadioButtonThisValue.Checked)
    End Sub

    Private Sub RadioButtonTheseValues_CheckedChanged(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonTheseValues.CheckedChanged
        UpdateUseTheseValuesControlState(Me.RadioButtonTheseValues.Checked)
    End Sub

    ''' <summary>
    ''' Hands the collection editor a new builder seeded with the current source and value-type
    ''' flags, returned through the ByRef argument.
    ''' </summary>
    Private Sub CollectionEditorWithToolbarMultipleValues_CollectionEditorNeeded(ByVal Sender As Object, ByVal e As Definitions.ItemActionKind, ByRef builder As Object) Handles CollectionEditorWithToolbarMultipleValues.ItemAction
        Dim newBuilder As DocumentationBinder.DocumentationBuilder = New DocumentationBinder.DocumentationBuilder
        newBuilder.Add(pLinkControlVisibility)
        newBuilder.Add(pValueType)
        builder = newBuilder
    End Sub

    ''' <summary>
    ''' Adds the same two flags to the builder passed in by the Insert binder, so both builder paths
    ''' carry the same flags.
    ''' </summary>
    Private Sub pInsertButtonHandler_Changed(ByVal builder As DocumentationBinder.DocumentationBuilder) Handles pInsertButtonHandler.Populating
        builder.Add(pLinkControlVisibility)
        builder.Add(pValueType)
    End Sub

#End Region

End Class
