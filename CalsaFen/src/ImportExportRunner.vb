Imports System.Xml

''' <summary>
''' Exports items of a collection editor to an XML file, or imports items from one into it. The
''' dialog holds the control of the collection's export or import type (an ICommandRunner, such as
''' FileFilterControl) over a checked list of the items; only the checked items are taken.
''' </summary>
Friend Class ImportExportRunner
    Inherits Form

    ''' <summary>
    ''' Run stores the host and source here because OnHelpRequested runs while the dialog is open
    ''' and needs both to pick the help topic.
    ''' </summary>
    Private _host As AddInHost
    Private _source As Definitions.TemplateSource2

    ''' <summary>
    ''' The whole dialog is built in code and shown modally over owner. It acts only after OK: an
    ''' export writes the checked items to the file that the runner control names, and an import
    ''' adds each checked item that matches no existing item of owner.
    ''' </summary>
    Friend Sub Run(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal owner As CollectionEditorControl, ByVal exportImportType As Type, ByVal editorType As Type, ByVal itemType As Type, ByVal imageList As ImageList, ByVal items As List(Of IExportable), ByVal exportFileType As String, ByVal style As Definitions.EditorStyle, ByVal factory As CollectionEditorControl.NodeItemFactory, ByVal source As Definitions.TemplateSource2)
        _host = host
        _source = source
        ' Any source other than Export is handled as an import.
        Dim isExport As Boolean = (source = Definitions.TemplateSource2.Export)
        Dim itemList As New CheckedListBox()
        Dim context As New CommandContext(itemList)
        Dim runnerControl As Control = Nothing

        itemList.Dock = DockStyle.Fill
        itemList.CheckOnClick = True
        ' Without a type that implements ICommandRunner, the dialog shows only the list. An export
        ' then ends without a file, because fileName stays empty.
        If exportImportType IsNot Nothing AndAlso GetType(ICommandRunner).IsAssignableFrom(exportImportType) Then
            runnerControl = DirectCast(Activator.CreateInstance(exportImportType), Control)
            runnerControl.Dock = DockStyle.Top
        End If
        ' Only an export fills the list from items here, and EndLoading follows after the last
        ' item is added. On an import the list starts empty and items is not read.
        If isExport Then
            For Each item As IExportable In items
                context.AddItem(item, Nothing, -1, AddInSupport.ItemHandle.il_AtBottom, Definitions.ItemOrigin.Loaded, Definitions.ItemSelection.None)
            Next
            context.EndLoading()
        End If

        Dim okButton As New Button()
        okButton.Text = host.GetString("TextOK")
        okButton.DialogResult = DialogResult.OK
        Dim cancelButton As New Button()
        cancelButton.Text = host.GetString("TextCancel")
        cancelButton.DialogResult = DialogResult.Cancel
        Dim buttons As New FlowLayoutPanel()
        buttons.FlowDirection = FlowDirection.RightToLeft
        buttons.Dock = DockStyle.Bottom
        ' Docking is laid out from the last added control back to the first. The buttons therefore
        ' take the bottom, the runner the top, and the list, which is added first, fills the rest.
        buttons.Height = 36
        ' In a RightToLeft flow the first control added sits at the far right, so Cancel ends up
        ' right of OK.
        buttons.Controls.Add(cancelButton)
        buttons.Controls.Add(okButton)

        If isExport Then
            Me.Text = host.GetString("TextExport")
        Else
            Me.Text = host.GetString("TextImport")
        End If
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.HelpButton = True
        Me.ClientSize = New Size(440, 340)
        Me.Controls.Add(itemList)
        If runnerControl IsNot Nothing Then
            Me.Controls.Add(runnerControl)
            ' An import without a factory could read nothing, so it gets none only on export.
            If isExport Then
                DirectCast(runnerControl, ICommandRunner).Run(host, flags, context, AddInSupport.CommandScope.None, exportFileType, Nothing)
            Else
                DirectCast(runnerControl, ICommandRunner).Run(host, flags, context, AddInSupport.CommandScope.None, exportFileType, factory)
            End If
        End If
        Me.Controls.Add(buttons)
        Me.AcceptButton = okButton
        Me.CancelButton = cancelButton

        ' Any result other than OK ends Run without writing a file or adding items.
        If Me.ShowDialog(owner) <> DialogResult.OK Then
            Return
        End If

        If isExport Then
            Dim fileName As String = ""
            If runnerControl IsNot Nothing Then
                fileName = DirectCast(runnerControl, ICommandRunner).GetFileName()
            End If
            If fileName = "" Then
                Return
            End If
            ' The file is written indented as UTF-8 with no byte order mark; False turns the mark
            ' off.
            Using writer As New XmlTextWriter(fileName, New Text.UTF8Encoding(False))
                writer.Formatting = Formatting.Indented
                writer.WriteStartDocument()
                FilterHelper.WriteItems(writer, CheckedItems(itemList), exportFileType)
                writer.WriteEndDocument()
            End Using
        Else
            Dim existing As New List(Of IExportable)
            ' The items already in owner are collected once, before the loop, and existing is not
            ' updated inside it. Two checked items that match each other but nothing already in
            ' owner are therefore both added.
            owner.FilterCollectionItems(existing, Definitions.ItemRemoval.Default)
            For Each item As IExportable In CheckedItems(itemList)
                If Not existing.Exists(Function(other) other.Matches(item)) Then owner.AddItem(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A new list is built on each call, in list order. It is empty when nothing is checked.
    ''' </summary>
    Private Shared Function CheckedItems(ByVal itemList As CheckedListBox) As List(Of IExportable)
        Dim result As New List(Of IExportable)
        For Each item As IExportable In itemList.CheckedItems
            result.Add(item)
        Next
        Return result
    End Function

    ''' <summary>
    ''' The help topic follows the source that Run stored: Export opens ExportingLists and any other
    ''' source opens ImportingLists.
    ''' </summary>
    Protected Overrides Sub OnHelpRequested(ByVal hevent As HelpEventArgs)
        If _source = Definitions.TemplateSource2.Export Then
            HelpService.HandleHelpRequested(_host, HelpService.ExportingLists, hevent)
        Else
            HelpService.HandleHelpRequested(_host, HelpService.ImportingLists, hevent)
        End If
    End Sub

End Class
