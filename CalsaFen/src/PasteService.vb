Imports System.ComponentModel
Imports System.ComponentModel.Design

''' <summary>
''' Paste controls with code: pastes into the active designer (Edit.Paste) and wires each pasted
''' component to the event handlers its original had when it was copied with CodeViewService.
''' </summary>
Friend NotInheritable Class PasteService

    Private Sub New()
    End Sub

    Friend Shared Sub PasteWithCode(ByVal host As AddInHost)
        Dim window As WindowWrapper = DocumentFactory.GetWindow(host, Definitions.ElementSource.ActiveWindow, ExecutionFlags.Option1, Definitions.ErrorPolicy.ShowMessage)
        If window Is Nothing Then Return
        Dim context As DesignerContext = window.Context()
        If context Is Nothing Then Return

        Dim before As New List(Of Object)
        For Each component As ControlWrapper In context.GetComponents
            before.Add(component.Component)
        Next

        If Not CommandBarHelper.ExecuteCommandByName(host, "Edit.Paste", Definitions.ErrorPolicy.ShowMessage) Then Return

        ' The pasted components are the new ones, in the order of the copied ones; a pasted copy
        ' may have been renamed, so it is matched by its position among the copies of its type.
        Dim pasted As New List(Of ControlWrapper)
        For Each component As ControlWrapper In context.GetComponents
            If Not before.Contains(component.Component) Then pasted.Add(component)
        Next
        If pasted.Count = 0 Then Return

        Dim transaction As DesignerTransaction = context.CreateTransaction(StringHelpers.RemoveAccelerators(host.GetString("TextPasteWithCode")))
        Dim success As Boolean = False
        Try
            For Each handler As CodeViewService.CopiedHandler In CodeViewService.CopiedHandlers
                Dim target As ControlWrapper = FindPastedCopy(pasted, handler)
                If target Is Nothing Then Continue For
                Dim instance As Object = target.Component
                Dim descriptor As EventDescriptor = TypeDescriptor.GetEvents(instance)(handler.EventName)
                If descriptor Is Nothing Then Continue For
                Dim eventProperty As PropertyDescriptor = context.GetEventProperty(descriptor)
                If eventProperty IsNot Nothing AndAlso Not eventProperty.IsReadOnly Then
                    eventProperty.SetValue(instance, handler.MethodName)
                End If
            Next
            success = True
        Finally
            If transaction IsNot Nothing Then
                If success Then
                    transaction.Commit()
                Else
                    transaction.Cancel()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The pasted component that stands for the copied one of the handler: same name and type when
    ''' the paste kept the name, otherwise the pasted component of that type at the same rank.
    ''' </summary>
    Private Shared Function FindPastedCopy(ByVal pasted As List(Of ControlWrapper), ByVal handler As CodeViewService.CopiedHandler) As ControlWrapper
        For Each component As ControlWrapper In pasted
            If component.Name() = handler.ComponentName AndAlso component.Component.GetType() Is handler.ComponentType Then
                Return component
            End If
        Next
        Dim rank As Integer = handler.TypeRank
        For Each component As ControlWrapper In pasted
            If component.Component.GetType() Is handler.ComponentType Then
                If rank = 0 Then Return component
                rank -= 1
            End If
        Next
        Return Nothing
    End Function

End Class
