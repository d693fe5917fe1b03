Imports System.ComponentModel

''' <summary>
''' Copy controls with code: copies the selected components of the active designer and keeps, for
''' each of them, its event handlers, so that PasteService can wire the pasted copies to the same
''' handlers.
''' </summary>
Friend NotInheritable Class CodeViewService

    ''' <summary>
    ''' One event handler of a copied component.
    ''' </summary>
    Friend Class CopiedHandler
        Friend ComponentName As String
        Friend ComponentType As Type
        ''' <summary>
        ''' Rank of the component among the copied components of its type.
        ''' </summary>
        Friend TypeRank As Integer
        Friend EventName As String
        Friend MethodName As String
    End Class

    ''' <summary>
    ''' The handlers of the components copied last, in the order of the components.
    ''' </summary>
    Private Shared _copiedHandlers As New List(Of CopiedHandler)

    Private Sub New()
    End Sub

    Friend Shared ReadOnly Property CopiedHandlers() As List(Of CopiedHandler)
        Get
            Return _copiedHandlers
        End Get
    End Property

    ''' <summary>
    ''' Copies the selection of the active designer (Edit.Copy) and records its event handlers.
    ''' </summary>
    Friend Shared Sub CopyWithCode(ByVal host As AddInHost)
        Dim window As WindowWrapper = DocumentFactory.GetWindow(host, Definitions.ElementSource.ActiveWindow, ExecutionFlags.Option1, Definitions.ErrorPolicy.ShowMessage)
        If window Is Nothing Then Return
        Dim context As DesignerContext = window.Context()
        If context Is Nothing Then Return
        Dim selected As NamedItemList = context.GetSelectedComponents()
        If selected Is Nothing OrElse selected.Count = 0 Then Return

        Dim handlers As New List(Of CopiedHandler)
        Dim typeCounts As New Dictionary(Of Type, Integer)
        For Each component As ControlWrapper In selected
            Dim instance As Object = component.Component
            If instance Is Nothing Then Continue For
            Dim rank As Integer = 0
            typeCounts.TryGetValue(instance.GetType(), rank)
            typeCounts(instance.GetType()) = rank + 1
            For Each descriptor As EventDescriptor In TypeDescriptor.GetEvents(instance)
                Dim eventProperty As PropertyDescriptor = context.GetEventProperty(descriptor)
                If eventProperty IsNot Nothing Then
                    Dim methodName As String = TryCast(eventProperty.GetValue(instance), String)
                    If methodName <> "" Then
                        Dim handler As New CopiedHandler()
                        handler.ComponentName = component.Name()
                        handler.ComponentType = instance.GetType()
                        handler.TypeRank = rank
                        handler.EventName = descriptor.Name
                        handler.MethodName = methodName
                        handlers.Add(handler)
                    End If
                End If
            Next
        Next

        If CommandBarHelper.ExecuteCommandByName(host, "Edit.Copy", Definitions.ErrorPolicy.ShowMessage) Then
            _copiedHandlers = handlers
        End If
    End Sub

End Class
