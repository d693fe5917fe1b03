Imports System.Windows.Forms
Imports EnvDTE
Imports EnvDTE80

''' <summary>
''' Each method closes the dropdown and repaints the form before filling, so the closed list is
''' visible during the wait.
''' </summary>
Friend Class ComboBoxHelper

    ''' <summary>
    ''' Fill the second combo box with the types of the selected assembly.
    ''' </summary>
    Friend Shared Sub RefreshDocumentCombo(ByVal VBE As AddInHost, ByVal cmbFramework As ComboBox, ByVal cmbAssembly As ComboBox)

        'Save the new Item
        Dim aItm As LoadedAssembly
        Dim oldCursor As Cursor
        Try
            oldCursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor()

            'Close the dropdown list and refresh the screen. 
            cmbFramework.DroppedDown = False
            ' FindForm returns Nothing when the combo is not on a form; the resulting
            ' exception is displayed like any other non-fatal one.
            cmbFramework.FindForm().Refresh()

            ' Cleared even when nothing is selected, so the target never keeps items from the
            ' previous selection.
            cmbAssembly.Items.Clear()

            If Not cmbFramework.SelectedItem Is Nothing Then
                ' SelectedItem must be a LoadedAssembly; any other item throws
                ' InvalidCastException, which is displayed.
                aItm = cmbFramework.SelectedItem
                ReflectionHelper.AddAssemblyTypeItems(VBE, cmbAssembly, aItm, Definitions.TypeFilter.Assembly)
            End If

        Catch ex As System.Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            VBE.ShowException(ex, "")
        Finally
            ' Restores the cursor found on entry; the other helpers reset to the default
            ' cursor.
            Cursor.Current = oldCursor
        End Try
    End Sub

    ''' <summary>
    ''' Update the third combo box from the item selected in the second one.
    ''' </summary>
    Friend Shared Sub RefreshTwoLevelCombo(ByVal VBE As AddInHost, ByVal cmbFramework As ComboBox, ByVal cmbAssembly As ComboBox, ByVal cmbNamespace As ComboBox, ByVal filterType As Definitions.TabIndexMode, ByVal mode As Definitions.PropertyScope, ByVal filterNamespace As Definitions.ExpansionMode)

        Try
            Cursor.Current = Cursors.WaitCursor()

            'Close the dropdown list and refresh the screen.
            cmbAssembly.DroppedDown = False
            cmbAssembly.FindForm().Refresh()

            ' Cleared before the check, so no selection leaves the namespace list empty.
            cmbNamespace.Items.Clear()

            If Not cmbAssembly.SelectedItem Is Nothing Then
                Dim aItm As ComboSource = cmbAssembly.SelectedItem
                FillComboFromSource(VBE, cmbNamespace, aItm, filterType, mode, filterNamespace)
            End If
        Catch ex As System.Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            VBE.ShowException(ex, "")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Show the selected item in the property value editor.
    ''' </summary>
    Friend Shared Sub RefreshBoundCombo(ByVal vbe As AddInHost, ByVal cmbType As ComboBox, ByVal aBhv As PropertyValueEditor)
        Dim aItm As PropertyDescriptorItem

        Try
            Cursor.Current = Cursors.WaitCursor()

            'Close the dropdown list and refresh the screen.
            cmbType.DroppedDown = False
            cmbType.FindForm().Refresh()

            ' With no selection the editor keeps what it showed before.
            If Not cmbType.SelectedItem Is Nothing Then
                aItm = cmbType.SelectedItem
                aBhv.ShowPropertyItem(aItm.TypeInfo)
            End If
        Catch ex As System.Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            vbe.ShowException(ex, "")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Clears the target itself. Exceptions are not caught here and reach the caller; a Nothing
    ''' dictionary leaves the combo empty.
    ''' </summary>
    Friend Shared Sub FillComboFromSource(ByVal vbe As AddInHost, ByVal cmbTypesOrNamespace As ComboBox, ByVal FrameworkType As ComboSource, ByVal filterType As Definitions.TabIndexMode, ByVal mode As Definitions.PropertyScope, ByVal filterNamespace As Definitions.ExpansionMode)
        cmbTypesOrNamespace.Items.Clear()

        'Load members
        Dim aDic As Dictionary(Of String, PropertyDescriptorItem) = FrameworkType.GetProperties(mode, Definitions.PropertyFilter.All, Definitions.NamesMode.Include, filterType, filterNamespace)

        If Not aDic Is Nothing Then
            For Each aItem As PropertyDescriptorItem In aDic.Values
                cmbTypesOrNamespace.Items.Add(aItem)
            Next
        End If
    End Sub

End Class
