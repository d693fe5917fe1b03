''' <summary>
''' Options page for Default properties options of controls
''' </summary>
''' <remarks></remarks>
Friend Class ComponentDefaultPropertiesPropertyPage
    Implements IOptionsPage

    ''' <summary>
    ''' Set in LoadOptions; IOptionsPage_EnableControls checks it for Nothing, while LoadModifiers
    ''' and the CheckedChanged handler use it directly, so they depend on LoadOptions having run
    ''' first.
    ''' </summary>
    Private m_host As AddInHost
    Private m_pageItems As List(Of LoadedAssembly) = New List(Of LoadedAssembly)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Implements DisposePage by emptying the property editor's collection.
    ''' </summary>
    Private Sub IOptionsPage_ClearOptions() Implements IOptionsPage.DisposePage
        Me.PropertyEditor.ClearCollection()
    End Sub

    Private ReadOnly Property IOptionsPage_Description() As String Implements IOptionsPage.Description
        Get
            ' The localized command text is passed as an argument to the explanation text.
            Return m_host.GetString("TextApplyControlDefaultPropertiesExplanation", m_host.GetString("TextCommandApplyDefaultProperties"))
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Control_Default_Properties_Options"
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_ConditionType(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            ' The same condition type is returned for every request.
            Return Definitions.ConditionTypes.Standard
        End Get
    End Property

    Private Sub IOptionsPage_LoadOptions(ByVal page As OptionsPageBase) Implements IOptionsPage.LoadOptions
        ' The cast throws unless the page is a ComponentDefaultPropertiesOptions.
        Dim options As ComponentDefaultPropertiesOptions = DirectCast(page, ComponentDefaultPropertiesOptions)

        Me.m_host = options.Host
        FormLayout.SetLocalizedCaption(Me.m_host, Me.ExplanationLabel, "TextApplyDefaultPropertiesToNewControl")
        ' Computed after the caption is set, so the combo sits 10 pixels right of the label's
        ' right edge at that moment.
        Me.ApplyComboBox.Left = Me.ExplanationLabel.Right + 10
        ComboBoxHelper2.FillYesNoOptions(Me.m_host, Me.ApplyComboBox, Definitions.YesNoAskMode.YesNoAsk, options.ApplyOption)

        Me.PropertyGroup.Text = Me.m_host.GetString("TextControlDefaultProperties")
        ' The editor gets options.PropertyList, creates new entries through
        ' DefaultPropertyItem.CreateItem, and Save later writes the edited items back into that
        ' list.
        Me.PropertyEditor.DisplayCollection(options.Host, ExecutionFlags.Option1, Me, "ComponentDefaultPropertiesAdminOptionsPropertyPage", Me.m_host.GetString("TextControlDefaultProperty"), Me.m_host.GetString("TextControlDefaultPropertyExplanation"), GetType(DefaultPropertyItem), "ComponentDefaultProperties", "ComponentDefaultProperties", Definitions.EditorStyle.NodeTree, options.PropertyList, Definitions.ConditionTypes.Standard, options.Host.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList, GetType(StringTypeEditor), GetType(FileFilterControl), GetType(FileFilterControl), AddressOf DefaultPropertyItem.CreateItem)
        LoadModifiers(options)
    End Sub

    ''' <summary>
    ''' Locking disables every input, including the modifier combo even when the box is checked;
    ''' unlocking enables the combo whatever the check box state is.
    ''' </summary>
    Private Sub IOptionsPage_EnableControls(ByVal locked As Boolean) Implements IOptionsPage.SetReadOnly
        If m_host IsNot Nothing Then
            m_host.ThemeManager.SetControlEnabled(Me.ExplanationLabel, Not locked)
            m_host.ThemeManager.SetControlEnabled(Me.ApplyComboBox, Not locked)
            Me.PropertyEditor.SetEditable(Not locked)

            m_host.ThemeManager.SetControlEnabled(Me.ApplyCheckBox, Not locked)
            m_host.ThemeManager.SetControlEnabled(Me.ModifierComboBox, Not locked)
        End If
    End Sub

    ''' <summary>
    ''' Adds the five choices in a fixed order, so index 0 is private, the one CheckedChanged picks
    ''' when nothing is selected. NotSet leaves the box unchecked and the combo disabled; otherwise
    ''' the entry whose Value equals DefaultAccess is selected, and a level with no entry, such as
    ''' Unknown or NoModifier, matches nothing in the loop.
    ''' </summary>
    Private Sub LoadModifiers(ByVal options As ComponentDefaultPropertiesOptions)
        FormLayout.SetCaption(Me.ApplyCheckBox, Me.m_host.GetString("TextApplyDefaultControlModifier"))
        Me.ModifierComboBox.Left = Me.ApplyCheckBox.Right + 10
        Me.ModifierComboBox.Items.Add(New NameValuePair("private", AddInSupport.AccessLevel.PrivateAccess))
        Me.ModifierComboBox.Items.Add(New NameValuePair("internal (C#), Friend (VB.NET)", AddInSupport.AccessLevel.FriendAccess))
        Me.ModifierComboBox.Items.Add(New NameValuePair("public", AddInSupport.AccessLevel.PublicAccess))
        Me.ModifierComboBox.Items.Add(New NameValuePair("protected", AddInSupport.AccessLevel.ProtectedAccess))
        Me.ModifierComboBox.Items.Add(New NameValuePair("protected internal (C#), Protected Friend (VB.NET)", AddInSupport.AccessLevel.ProtectedFriendAccess))

        If options.DefaultAccess = AddInSupport.AccessLevel.NotSet Then
            Me.ApplyCheckBox.Checked = False
            Me.m_host.ThemeManager.SetControlEnabled(Me.ModifierComboBox, False)
        Else
            ' Setting Checked can raise CheckedChanged, which selects index 0 when nothing is
            ' selected; the loop below then selects the entry that matches, if there is one.
            Me.ApplyCheckBox.Checked = True
            For Each item As NameValuePair In Me.ModifierComboBox.Items
                If item.Value = options.DefaultAccess Then
                    Me.ModifierComboBox.SelectedItem = item
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' ApplyOption comes from the Kind of the selected Yes/No/Ask entry. The edited items are
    ''' written back into PropertyList with ItemRemoval.Replace. DefaultAccess is reset to NotSet
    ''' and takes the combo's value only when the box is checked and an item is selected: checked
    ''' with public selected saves PublicAccess, while unchecked saves NotSet whatever the combo
    ''' shows.
    ''' </summary>
    Private Sub Save(ByVal page As OptionsPageBase, ByRef modified As Boolean, ByRef info As String) Implements IOptionsPage.SaveOptions
        Dim options As ComponentDefaultPropertiesOptions = DirectCast(page, ComponentDefaultPropertiesOptions)
        options.ApplyOption = DirectCast(Me.ApplyComboBox.SelectedItem, TypedNameEntry).Kind
        Me.PropertyEditor.FilterCollectionItems(options.PropertyList, Definitions.ItemRemoval.Replace)
        options.DefaultAccess = AddInSupport.AccessLevel.NotSet
        If Me.ApplyCheckBox.Checked AndAlso Me.ModifierComboBox.SelectedItem IsNot Nothing Then
            options.DefaultAccess = DirectCast(Me.ModifierComboBox.SelectedItem, NameValuePair).Value
        End If
    End Sub

    ''' <summary>
    ''' Ties the combo to the box: checking enables it and selects private (index 0) if nothing is
    ''' selected, and unchecking disables it and clears the selection, matching Save storing NotSet
    ''' for an unchecked box.
    ''' </summary>
    Private Sub ApplyControlDefaultPropertiesCheckedChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplyCheckBox.CheckedChanged
        Me.m_host.ThemeManager.SetControlEnabled(Me.ModifierComboBox, Me.ApplyCheckBox.Checked)
        If Me.ApplyCheckBox.Checked Then
            If Me.ModifierComboBox.SelectedIndex = -1 Then
                Me.ModifierComboBox.SelectedIndex = 0
            End If
        Else
            Me.ModifierComboBox.SelectedIndex = -1
        End If
    End Sub

    Private Sub IOptionsPage_InitializeControls(ByVal controls As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub IOptionsPage_SetContainer(ByVal container As Object) Implements IOptionsPage.Navigate
    End Sub

    Friend ReadOnly Property PageItems() As System.Collections.Generic.List(Of LoadedAssembly)
        Get
            Return m_pageItems
        End Get
    End Property

    ''' <summary>
    ''' Handle the action on an item of the property editor
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="action"></param>
    ''' <param name="arg"></param>
    ''' <remarks></remarks>
    Private Sub PropertyEditor_ItemAction(ByVal sender As Object, ByVal action As Definitions.ItemActionKind, ByRef arg As Object) Handles PropertyEditor.ItemAction
        ' Acts only on Edit: a child node is replaced by its parent, and if that is a
        ' CommandTreeNode, its tag is returned through arg as a ComponentEditorArgs; DirectCast
        ' throws if the tag is another type. Other actions and other senders leave arg unchanged.
        If action = Definitions.ItemActionKind.Edit Then
            If TypeOf sender Is IReviewChild Then
                sender = DirectCast(sender, IReviewChild).Parent
            End If
            If TypeOf sender Is CommandTreeNode Then
                Dim editorArgs As ComponentEditorArgs
                Dim node As CommandTreeNode = DirectCast(sender, CommandTreeNode)
                editorArgs = DirectCast(node.GetTag(), ComponentEditorArgs)
                arg = editorArgs
            End If
        End If
    End Sub

End Class
