''' <summary>
''' Wraps an IDesignerHost to list, select, find and delete components. The selection service and
''' designer kind are fixed at construction.
''' </summary>
Friend Class DesignerContext

    ''' <summary>
    ''' Add-in host passed to every ControlWrapper and BuildItemList call, and used to report
    ''' non-fatal errors through ShowException and ShowMessage.
    ''' </summary>
    Private m_Addin As AddInHost
    Private m_Host As Global.System.ComponentModel.Design.IDesignerHost
    ''' <summary>
    ''' Set once in the constructor and Nothing when the host offers no ISelectionService. Every
    ''' selection method checks it, so those methods silently do nothing in that case.
    ''' </summary>
    Private m_SelectionService As Global.System.ComponentModel.Design.ISelectionService
    ''' <summary>
    ''' Lazily filled cache behind RootComponent. It stays Nothing until the host yields a root.
    ''' </summary>
    Private m_RootComponent As ControlWrapper
    ''' <summary>
    ''' Starts as None and is always overwritten by the constructor argument. It is only exposed
    ''' through Language and is not read elsewhere in this class.
    ''' </summary>
    Private m_Language As ExecutionFlags = ExecutionFlags.None
    ''' <summary>
    ''' Computed once from the root at construction. ExpandNested branches on it to decide which
    ''' components to keep and whether to scan nested containers.
    ''' </summary>
    Private m_DesignerKind As Definitions.DesignerKind

    ''' <summary>
    ''' The order of the steps is required. Services reads m_Host, and
    ''' DetectDesignerSupportedLanguage reads RootComponent. Both depend on the host being stored
    ''' first. As a result, the designer kind and the selection service are settled once here and
    ''' never refreshed.
    ''' </summary>
    Friend Sub New(ByVal Addin As AddInHost, ByVal Host As Global.System.ComponentModel.Design.IDesignerHost, ByVal Language As ExecutionFlags)
        m_Addin = Addin
        m_Host = Host
        ' m_Host must be set first, because Services reads it.
        m_SelectionService = Services()
        m_Language = Language
        ' Detection reads RootComponent, which needs m_Host and also caches the root wrapper.
        m_DesignerKind = DetectDesignerSupportedLanguage()
    End Sub

    ' ***********************************************************
    '  Addin property
    ' -----------------------------------------------------------
    Friend ReadOnly Property ServiceProvider() As AddInHost
        Get
            Return m_Addin
        End Get
    End Property

    ' ***********************************************************
    '  Selection service
    ' -----------------------------------------------------------
    Protected ReadOnly Property SelectionService() As Global.System.ComponentModel.Design.ISelectionService
        Get
            Return m_SelectionService
        End Get
    End Property

    ' ********************************************************
    '  Return the culture of the active designer
    ' --------------------------------------------------------
    Friend Function GetCulture() As System.Globalization.CultureInfo
        ' Reads the root component's "Language" property through TypeDescriptor. A culture is
        ' returned only when that property exists and its value is a CultureInfo. Otherwise the
        ' function falls through and returns Nothing.
        Dim root As ControlWrapper
        Dim component As Object
        Dim properties As Global.System.ComponentModel.PropertyDescriptorCollection
        Dim languageProperty As Global.System.ComponentModel.PropertyDescriptor
        root = RootComponent
        If Not root Is Nothing Then
            component = root.Component
            If Not component Is Nothing Then
                properties = Global.System.ComponentModel.TypeDescriptor.GetProperties(component)
                If Not properties Is Nothing Then
                    Try
                        ' Only fatal exceptions escape, and any other failure leaves
                        ' languageProperty Nothing.
                        languageProperty = properties("Language")
                    Catch ex As Exception
                        ' A missing property does not land here, because the collection's name
                        ' indexer returns Nothing for an unknown name.
                        If FilterHelper.IsFatalException(ex) Then Throw
                    End Try
                    If Not languageProperty Is Nothing Then
                        Dim value As Object
                        value = languageProperty.GetValue(component)
                        ' The type test guards against a Language property of another type, such
                        ' as a string, which would make DirectCast throw.
                        If TypeOf value Is System.Globalization.CultureInfo Then
                            GetCulture = DirectCast(value, System.Globalization.CultureInfo)
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns None without a root. Any root that is not a workflow activity counts as Windows
    ''' Forms.
    ''' </summary>
    Private Function DetectDesignerSupportedLanguage() As Definitions.DesignerKind
        ' None is kept when there is no root, so a host that fails to give a root yields
        ' DesignerKind None. With None, ExpandNested returns an empty list.
        DetectDesignerSupportedLanguage = Definitions.DesignerKind.None
        Dim root As ControlWrapper
        root = RootComponent
        If Not root Is Nothing Then
            ' WebForms and Reports are never produced here, so ExpandNested's branch for those
            ' kinds cannot be reached through detection alone.
            If root.IsWorkflowActivity Then
                DetectDesignerSupportedLanguage = Definitions.DesignerKind.Workflow
            Else
                DetectDesignerSupportedLanguage = Definitions.DesignerKind.WindowsForms
            End If
        End If
    End Function

    ' ********************************************************************************
    '  Kind of designer
    ' --------------------------------------------------------------------------------
    Friend ReadOnly Property DesignerKind() As Definitions.DesignerKind
        Get
            Return m_DesignerKind
        End Get
    End Property

    ' ********************************************************************************
    '  Current language
    ' --------------------------------------------------------------------------------
    Friend ReadOnly Property Language() As ExecutionFlags
        Get
            Return m_Language
        End Get
    End Property

    ' ********************************************************************************
    '  Host
    ' --------------------------------------------------------------------------------
    Friend ReadOnly Property DesignerHost() As Global.System.ComponentModel.Design.IDesignerHost
        Get
            Return m_Host
        End Get
    End Property

    ' ********************************************************************************
    '  Select a group of components
    ' --------------------------------------------------------------------------------
    Friend Sub SelectComponents(ByVal ComponentsToSelect As NamedItemList)
        ' Builds an IComponent list from the wrappers and replaces the whole current selection
        ' with it.
        Dim components As List(Of Global.System.ComponentModel.IComponent)
        Dim item As ControlWrapper
        Dim component As Global.System.ComponentModel.IComponent
        components = New List(Of Global.System.ComponentModel.IComponent)
        If Not m_SelectionService Is Nothing Then
            ' Wrappers whose AsComponent is Nothing are dropped. If none remain, an empty list is
            ' sent with Replace, which leaves nothing selected.
            For Each item In ComponentsToSelect
                component = item.AsComponent
                If Not component Is Nothing Then
                    components.Add(component)
                End If
            Next
            ' Any exception from the selection service, fatal or not, is caught here and the
            ' method returns normally.
            Try
                m_SelectionService.SetSelectedComponents(components, Global.System.ComponentModel.Design.SelectionTypes.Replace)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ' ********************************************************************************
    '  Select a component
    ' --------------------------------------------------------------------------------
    Friend Sub SelectComponent(ByVal ComponentToSelect As ControlWrapper)
        ' Unlike SelectComponents, this passes the raw Component object rather than AsComponent.
        ' It has no exception handling, so a service error reaches the caller.
        Dim components As List(Of Object)
        If Not m_SelectionService Is Nothing AndAlso Not ComponentToSelect Is Nothing Then
            components = New List(Of Object)
            components.Add(ComponentToSelect.Component)
            m_SelectionService.SetSelectedComponents(components, Global.System.ComponentModel.Design.SelectionTypes.Replace)
        End If
    End Sub

    ' ********************************************************************************
    '  Create a host transaction with a description
    ' ---------------------------------------------------------------------------------
    Friend Function CreateTransaction(ByVal Description As String) As Global.System.ComponentModel.Design.DesignerTransaction
        ' Returns Nothing when there is no host or when the host throws a non-fatal exception.
        ' Callers must check the result before committing or cancelling.
        If Not m_Host Is Nothing Then
            Try
                CreateTransaction = m_Host.CreateTransaction(Description)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
    End Function

    ' ********************************************************************************
    '  Return all components
    ' --------------------------------------------------------------------------------
    Friend ReadOnly Property GetComponents() As NamedItemList
        Get
            ' A new list is built on every read, so each access queries the host container again.
            ' Callers such as CollectComponents read it once and reuse the result.
            Dim components As Global.System.ComponentModel.ComponentCollection
            GetComponents = New NamedItemList()
            If Not m_Host Is Nothing Then
                Try
                    Dim container As Global.System.ComponentModel.IContainer
                    container = m_Host.Container
                    If Not container Is Nothing Then
                        components = container.Components
                    End If
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                    ' The error is shown to the user, and the code continues with whatever
                    ' components value was reached.
                    m_Addin.ShowException(ex, "")
                End Try
                ' Only top-level container components are wrapped here. Nested ones are added
                ' later by ExpandNested.
                GetComponents = ToolboxHelper.BuildItemList(m_Addin, components, Me)
            End If
        End Get
    End Property

    ' ********************************************************************************
    '  Delete a component
    ' --------------------------------------------------------------------------------
    Friend Sub DestroyComponent(ByVal ComponentToDelete As ControlWrapper)
        ' The host removes the component. Errors are shown as an error message box rather than
        ' thrown, unless they are fatal.
        If Not m_Host Is Nothing Then
            Dim component As Global.System.ComponentModel.IComponent
            component = ComponentToDelete.AsComponent
            If Not component Is Nothing Then
                Try
                    m_Host.DestroyComponent(component)
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                    m_Addin.ShowMessage(ex.Message, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End Try
            End If
        End If
    End Sub

    ' ********************************************************************************
    '  Clear previous selection
    ' --------------------------------------------------------------------------------
    Friend Sub ClearSelection()
        If Not m_SelectionService Is Nothing Then
            ' Passing Nothing with Replace empties the selection.
            m_SelectionService.SetSelectedComponents(Nothing, Global.System.ComponentModel.Design.SelectionTypes.Replace)
        End If
    End Sub

    ' ********************************************************************************
    '  Return the list of selected components
    ' --------------------------------------------------------------------------------
    Friend Function GetSelectedComponents() As NamedItemList
        ' Returns Nothing when there is no selection service. GetComponents returns an empty list
        ' in the matching case, so callers of this function must test for Nothing.
        If Not m_SelectionService Is Nothing Then
            Dim selection As Global.System.Collections.ICollection
            selection = m_SelectionService.GetSelectedComponents()
            GetSelectedComponents = ToolboxHelper.BuildItemList(m_Addin, selection, Me)
        End If
    End Function

    ' ********************************************************************************
    '  Select an arbitrary list of components (normally to do something)
    ' --------------------------------------------------------------------------------
    Friend Function CollectComponents(ByVal scope As Definitions.ChildScope, ByVal source As Definitions.SelectionSource, ByVal flags As Definitions.ArrangeFlags, ByVal sortMode As Definitions.SortMode) As NamedItemList
        ' Builds a result list from the root, from the components passed as the selection, or from
        ' both, according to the source bits. The same list object is passed down as the sibling
        ' list when scope is Selected.
        Dim allComponents, siblings As NamedItemList

        ' Starting with an empty list means a call with neither source bit set returns an empty
        ' list, not Nothing.
        CollectComponents = New NamedItemList()

        ' Read once here and passed to every ArrangeChildren call, so the host container is
        ' queried only once per collect.
        allComponents = GetComponents
        ' The expanded list, including nested components, goes in as the mandatory set, while
        ' allComponents stays the top-level list.
        Dim mandatoryComponents As NamedItemList = ExpandNested(allComponents)

        ' Root
        If (source And Definitions.SelectionSource.Root) = Definitions.SelectionSource.Root Then
            Dim startIndex As Integer
            Dim root As ControlWrapper = RootComponent
            If Not root Is Nothing Then
                ' Initialize component
                root.Children.Clear()

                ' With Methods the root itself is not added, so arranging starts at index 0 and
                ' the siblings are the result list itself.
                If (flags And Definitions.ArrangeFlags.Methods) <> 0 Then
                    startIndex = 0
                    siblings = CollectComponents
                Else
                    CollectComponents.Add(root)
                    ' The root occupies index 0, so arranged items start at index 1.
                    startIndex = 1
                    siblings = SelectComponents_GetSiblings(root, scope, CollectComponents)
                End If

                ' The root pass sorts with the caller's sortMode and recurses in All mode, with an
                ' empty string as the fifth argument. Items land in siblings from startIndex
                ' onward.
                root.ArrangeChildren(allComponents, mandatoryComponents, scope, flags, sortMode, Definitions.RecurseMode.All, "", startIndex, siblings)
            End If
        End If

        ' Selection
        If (source And Definitions.SelectionSource.Selection) = Definitions.SelectionSource.Selection Then
            ' Selection results are appended after any root results when both sources are
            ' requested.
            SelectComponents_ProcessSelectedComponents(allComponents, mandatoryComponents, scope, flags, CollectComponents)
        End If
    End Function

    ' ********************************************************************************
    '  Process selected components for CollectComponents()
    ' --------------------------------------------------------------------------------
    Private Sub SelectComponents_ProcessSelectedComponents(ByVal list As NamedItemList, ByVal mandatoryComponents As NamedItemList, ByVal level As Definitions.ChildScope, ByVal options As Definitions.ArrangeFlags, ByVal selected As NamedItemList)
        ' Walks each top-level component in list, keeps those that pass the filters below, and
        ' appends each kept item to selected before arranging its children.
        Dim siblings As NamedItemList
        Dim startIndex As Integer
        Dim item As ControlWrapper
        If Not list Is Nothing Then
            For Each item In list
                ' The root is excluded here because the root source handles it separately.
                If item.IsDesignerRoot Then Continue For
                ' Web and report controls and workflow activities are skipped, so only Windows
                ' Forms-style components are collected in this pass.
                If item.IsWebOrReportControl Then Continue For
                If item.IsWorkflowActivity Then Continue For
                ' Components hidden at design time are also excluded from the result.
                If Not ToolboxHelper.IsDesignTimeVisibleItem(item) Then Continue For
                selected.Add(item)

                ' The item was just appended, so arranging starts after it at index 1. This
                ' mirrors the root case in CollectComponents.
                startIndex = 1
                siblings = SelectComponents_GetSiblings(item, level, selected)

                ' The selection pass never sorts. SortMode.None is passed whatever sortMode the
                ' caller gave to CollectComponents.
                item.ArrangeChildren(list, mandatoryComponents, level, options, Definitions.SortMode.None, Definitions.RecurseMode.All, "", startIndex, siblings)
            Next
        End If
    End Sub

    ' ********************************************************************************
    '  Returns siblings for CollectComponents()
    ' --------------------------------------------------------------------------------
    Private Function SelectComponents_GetSiblings(ByVal currentComponent As ControlWrapper, ByVal level As Definitions.ChildScope, ByVal selected As NamedItemList) As NamedItemList
        ' Selected makes children join the shared result list, while Children puts them in the
        ' component's own Children list. Any other scope value leaves the result Nothing.
        Select Case level
            Case Definitions.ChildScope.Selected
                SelectComponents_GetSiblings = selected
            Case Definitions.ChildScope.Children
                SelectComponents_GetSiblings = currentComponent.Children
        End Select
    End Function

    ' ********************************************************************************
    '  Return the components that can be processed, with their nested components
    ' --------------------------------------------------------------------------------
    Friend Function ExpandNested(ByVal allComponents As NamedItemList) As NamedItemList
        ' Filters the top-level list by designer kind and then, for Windows Forms only, appends
        ' components held in each item's nested container.
        Dim nestedComponents As NamedItemList
        Dim result As New NamedItemList()
        Dim index As Integer
        Dim component As ControlWrapper
        Dim candidate As ControlWrapper
        Dim nested As ControlWrapper
        Dim container As Global.System.ComponentModel.INestedContainer
        Dim site As Global.System.ComponentModel.ISite
        If Not allComponents Is Nothing Then
            For Each component In allComponents
                ' For Windows Forms and Workflow, only wrappers backed by an IComponent are kept.
                ' Web Forms and report items are kept unconditionally. Kind None keeps nothing.
                Select Case m_DesignerKind
                    Case Definitions.DesignerKind.WindowsForms, Definitions.DesignerKind.Workflow
                        If component.AsComponent IsNot Nothing Then
                            result.Add(component)
                        End If
                    Case Definitions.DesignerKind.WebForms, Definitions.DesignerKind.Reports
                        result.Add(component)
                End Select
            Next
        End If
        ' Add internal components (e.g.: in context menu strip is the menu item)
        Dim scanLength As Integer
        ' The Workflow case is empty on purpose, so workflow designers get no nested expansion.
        ' The same holds for the other kinds not listed here.
        Select Case m_DesignerKind
            Case Definitions.DesignerKind.Workflow
            Case Definitions.DesignerKind.WindowsForms
                ' The bound is fixed before the loop, so only the original items are scanned, and
                ' nested items appended during the loop are not scanned for further nesting. With
                ' 5 base items, indices 0 to 4 are scanned even if the list grows to 8.
                scanLength = result.Count - 1
                For index = 0 To scanLength
                    candidate = result.ItemAt(index)
                    site = candidate.Site
                    If Not site Is Nothing Then
                        ' A sited component exposes its nested children through an
                        ' INestedContainer service on its site. When the service is absent the
                        ' cast yields Nothing and the item is skipped.
                        container = DirectCast(site.GetService(GetType(Global.System.ComponentModel.INestedContainer)), Global.System.ComponentModel.INestedContainer)
                        If Not container Is Nothing Then
                            nestedComponents = ToolboxHelper.BuildItemList(m_Addin, container.Components, Me)
                            If Not nestedComponents Is Nothing Then
                                For Each nested In nestedComponents
                                    ' Add only if they haven't been added before to avoid duplication
                                    If Not result.ContainsItem(nested) Then
                                        result.Add(nested)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
        End Select
        Return result
    End Function

    ' ********************************************************************************
    '  Return the designer for a component
    ' --------------------------------------------------------------------------------
    Friend Function GetDesigner(ByVal aComponent As Object) As Global.System.ComponentModel.Design.IDesigner
        ' Returns Nothing for non-IComponent input, for a missing host, or on a non-fatal host
        ' error.
        If Not m_Host Is Nothing Then
            Try
                If TypeOf aComponent Is System.ComponentModel.IComponent Then
                    GetDesigner = m_Host.GetDesigner(DirectCast(aComponent, Global.System.ComponentModel.IComponent))
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
    End Function

    ' ********************************************************************************
    '  Returns a component in a list (or nested in it) with a given name
    ' --------------------------------------------------------------------------------
    Private Function GetComponentWithName(ByVal list As NamedItemList, ByVal name As String) As ControlWrapper
        ' A depth-first search: each item is compared by exact name, and on a mismatch its nested
        ' container is searched recursively. An empty name or a missing list returns Nothing at
        ' once.
        If name <> "" AndAlso Not list Is Nothing Then
            Dim item As ControlWrapper
            For Each item In list
                If item.Name = name Then
                    GetComponentWithName = item
                Else
                    ' Search in nested components
                    Dim site As Global.System.ComponentModel.ISite
                    Dim container As Global.System.ComponentModel.INestedContainer
                    site = item.Site
                    If Not site Is Nothing Then
                        container = DirectCast(site.GetService(GetType(Global.System.ComponentModel.INestedContainer)), Global.System.ComponentModel.INestedContainer)
                        If Not container Is Nothing Then
                            Dim nestedComponents As NamedItemList
                            nestedComponents = ToolboxHelper.BuildItemList(m_Addin, container.Components, Me)
                            ' The recursion goes as deep as nested containers go. Its result
                            ' overwrites the function value, which the check below then tests.
                            GetComponentWithName = GetComponentWithName(nestedComponents, name)
                        End If
                    End If
                End If
                ' A direct or nested match ends the search. A miss inside a nested container
                ' leaves the result Nothing and the loop continues.
                If Not GetComponentWithName Is Nothing Then
                    Exit Function
                End If
            Next
        End If
    End Function

    ' ********************************************************************************
    '  Return a component by name
    ' --------------------------------------------------------------------------------
    Friend Function FindComponent(ByVal Name As String) As ControlWrapper
        ' Searches the top-level components and their nested containers. An empty name skips the
        ' host query entirely and returns Nothing.
        Dim components As NamedItemList
        If Name <> "" Then
            components = GetComponents
            If Not components Is Nothing Then
                FindComponent = GetComponentWithName(components, Name)
            End If
        End If
    End Function

    ' ********************************************************************************
    '  If a transaction is in progress
    ' --------------------------------------------------------------------------------
    Friend ReadOnly Property InTransaction() As Boolean
        Get
            ' False is the fallback when there is no host or the host throws a non-fatal error,
            ' which is also shown to the user.
            InTransaction = False
            If Not m_Host Is Nothing Then
                Try
                    InTransaction = m_Host.InTransaction
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                    m_Addin.ShowException(ex, "")
                End Try
            End If
        End Get
    End Property

    ' ********************************************************************************
    '  Return the component in the designer (form, UserControl, Control...) 
    ' --------------------------------------------------------------------------------
    Friend ReadOnly Property RootComponent() As ControlWrapper
        Get
            ' If the root component for this designer is not set yet, get it
            If m_RootComponent Is Nothing Then
                ' Only a non-Nothing root is cached. While the host reports no root, every read
                ' calls GetRootComponent and queries the host again.
                m_RootComponent = GetRootComponent()
            End If
            RootComponent = m_RootComponent
        End Get
    End Property

    ' ********************************************************************************
    '  Get the root component
    ' --------------------------------------------------------------------------------
    Private Function GetRootComponent() As ControlWrapper
        ' Wraps the host's root object in a new ControlWrapper tied to this context. RootComponent
        ' caches the result, so normally only one wrapper is made.
        Dim root As Object
        Try
            ' A failure reading the host's root is logged and treated as no root.
            If m_Host IsNot Nothing Then root = m_Host.RootComponent
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            m_Addin.ShowException(ex, "")
        End Try
        ' root stays Nothing when there is no host or the read failed. The caller then sees no
        ' root rather than an exception.
        If root Is Nothing Then
            Return Nothing
        Else
            Return New ControlWrapper(m_Addin, root, Me)
        End If
    End Function

    ' ********************************************************************************
    '  Return the selection service
    ' --------------------------------------------------------------------------------
    Private Function Services() As Global.System.ComponentModel.Design.ISelectionService
        ' Called once from the constructor. Its result is stored in m_SelectionService and never
        ' refreshed.
        If Not m_Host Is Nothing Then
            ' IDesignerHost derives from IServiceProvider, so this cast succeeds whenever m_Host
            ' is set. The result is Nothing when the host does not offer the service.
            Try
                Services = DirectCast(DirectCast(m_Host, Global.System.IServiceProvider).GetService(GetType(Global.System.ComponentModel.Design.ISelectionService)), Global.System.ComponentModel.Design.ISelectionService)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
    End Function

    ' ********************************************************************************
    '  Get the designer property for an event
    ' --------------------------------------------------------------------------------
    Friend Function GetEventProperty(ByVal anEvent As Global.System.ComponentModel.EventDescriptor) As Global.System.ComponentModel.PropertyDescriptor
        ' Asks the host's event binding service for the property that stores the event's handler
        ' name. Returns Nothing when the service is unavailable.
        Dim bindingService As Global.System.ComponentModel.Design.IEventBindingService
        bindingService = GetEventBindingService()
        If Not bindingService Is Nothing Then
            Return bindingService.GetEventProperty(anEvent)
        End If
    End Function

    ' ********************************************************************************
    '  Go to the code
    ' --------------------------------------------------------------------------------
    Friend Sub ShowEventCode()
        Dim bindingService As Global.System.ComponentModel.Design.IEventBindingService
        bindingService = GetEventBindingService()
        If Not bindingService Is Nothing Then
            ' Opens the code view through the event binding service. When the host offers no such
            ' service, nothing happens.
            bindingService.ShowCode()
        End If
    End Sub

    ' ********************************************************************************
    '  Get the event binding service
    ' --------------------------------------------------------------------------------
    Private Function GetEventBindingService() As Global.System.ComponentModel.Design.IEventBindingService
        ' The service is requested again on every call rather than cached, unlike the selection
        ' service. Non-fatal errors yield Nothing.
        If Not m_Host Is Nothing Then
            Try
                GetEventBindingService = DirectCast(DirectCast(m_Host, Global.System.IServiceProvider).GetService(GetType(Global.System.ComponentModel.Design.IEventBindingService)), Global.System.ComponentModel.Design.IEventBindingService)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End If
    End Function

End Class
