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
    Friend Shared Sub RefreshDocumentCombo(ByVal host As AddInHost, ByVal cmbAssembly As ComboBox, ByVal cmbType As ComboBox)

        'Save the new Item
        Dim aItm As LoadedAssembly
        Dim oldCursor As Cursor
        Try
            oldCursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor()

            'Close the dropdown list and refresh the screen. 
            cmbAssembly.DroppedDown = False
            ' FindForm returns Nothing when the combo is not on a form; the resulting
            ' exception is displayed like any other non-fatal one.
            cmbAssembly.FindForm().Refresh()

            ' Cleared even when nothing is selected, so the target never keeps items from the
            ' previous selection.
            cmbType.Items.Clear()

            If Not cmbAssembly.SelectedItem Is Nothing Then
                ' SelectedItem must be a LoadedAssembly; any other item throws
                ' InvalidCastException, which is displayed.
                aItm = cmbAssembly.SelectedItem
                ReflectionHelper.AddAssemblyTypeItems(host, cmbType, aItm, Definitions.TypeFilter.Assembly)
            End If

        Catch ex As System.Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            host.ShowException(ex, "")
        Finally
            ' Restores the cursor found on entry; the other helpers reset to the default
            ' cursor.
            Cursor.Current = oldCursor
        End Try
    End Sub

    ''' <summary>
    ''' Update the third combo box from the item selected in the second one.
    ''' </summary>
    Friend Shared Sub RefreshTwoLevelCombo(ByVal host As AddInHost, ByVal cmbAssembly As ComboBox, ByVal cmbType As ComboBox, ByVal cmbProperty As ComboBox, ByVal tabIndexMode As Definitions.TabIndexMode, ByVal mode As Definitions.PropertyScope, ByVal expansionMode As Definitions.ExpansionMode)

        Try
            Cursor.Current = Cursors.WaitCursor()

            'Close the dropdown list and refresh the screen.
            cmbType.DroppedDown = False
            cmbType.FindForm().Refresh()

            ' Cleared before the check, so no selection leaves the namespace list empty.
            cmbProperty.Items.Clear()

            If Not cmbType.SelectedItem Is Nothing Then
                Dim aItm As ComboSource = cmbType.SelectedItem
                FillComboFromSource(host, cmbProperty, aItm, tabIndexMode, mode, expansionMode)
            End If
        Catch ex As System.Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            host.ShowException(ex, "")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Show the selected item in the property value editor.
    ''' </summary>
    Friend Shared Sub RefreshBoundCombo(ByVal host As AddInHost, ByVal cmbType As ComboBox, ByVal editor As PropertyValueEditor)
        Dim aItm As PropertyDescriptorItem

        Try
            Cursor.Current = Cursors.WaitCursor()

            'Close the dropdown list and refresh the screen.
            cmbType.DroppedDown = False
            cmbType.FindForm().Refresh()

            ' With no selection the editor keeps what it showed before.
            If Not cmbType.SelectedItem Is Nothing Then
                aItm = cmbType.SelectedItem
                editor.ShowPropertyItem(aItm.TypeInfo)
            End If
        Catch ex As System.Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            host.ShowException(ex, "")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Clears the target itself. Exceptions are not caught here and reach the caller; a Nothing
    ''' dictionary leaves the combo empty.
    ''' </summary>
    Friend Shared Sub FillComboFromSource(ByVal host As AddInHost, ByVal cmbProperty As ComboBox, ByVal typeSource As ComboSource, ByVal tabIndexMode As Definitions.TabIndexMode, ByVal mode As Definitions.PropertyScope, ByVal expansionMode As Definitions.ExpansionMode)
        cmbProperty.Items.Clear()

        'Load members
        Dim aDic As Dictionary(Of String, PropertyDescriptorItem) = typeSource.GetProperties(mode, Definitions.PropertyFilter.All, Definitions.NamesMode.Include, tabIndexMode, expansionMode)

        If Not aDic Is Nothing Then
            For Each aItem As PropertyDescriptorItem In aDic.Values
                cmbProperty.Items.Add(aItem)
            Next
        End If
    End Sub

End Class
