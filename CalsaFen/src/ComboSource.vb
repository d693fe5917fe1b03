' Wraps a reflected type, or a named primitive known only by a type code, as a combo box entry and
' answers questions about it: its kind, whether it is a creatable class, a designable component or
' a control, its enum members and its property list. GetProperties drives the main path. It
' gathers the TypeDescriptor properties into a name-sorted list and lets any designer attached to
' the type rewrite that list. It then filters each descriptor by browsability, editability, tab
' index and name rules, and can drop properties inherited from Control. Survivors pass through
' AddProperty, which can expand compound values such as Size into dotted sub-entries, and are
' stored by display name, where the first entry with a given name wins.
Imports System.ComponentModel
Imports System.Windows.Forms

Friend Class ComboSource

  ''' <summary>
  ''' Set only by the reflection constructor, so members that read _type need an instance built from
  ''' a Type.
  ''' </summary>
  Private _type As Type
  ''' <summary>
  ''' Passed on to every ComboSource and PropertyDescriptorItem created by this instance.
  ''' </summary>
  Private _context As AddInHost
  Private _assemblyName As String
  Private _fullName As String
  Private _name As String
  Private _kind As Definitions.NameSource
  ''' <summary>
  ''' Type.GetTypeCode gives Object for non-primitive classes and the underlying code for enums.
  ''' </summary>
  Private _typeCode As System.TypeCode

  Friend Sub New(ByVal context As AddInHost, ByVal sourceType As Type)
    _context = context
    _type = sourceType
    _assemblyName = sourceType.Assembly.FullName
    _fullName = sourceType.FullName
    _name = sourceType.Name
    _kind = ReflectionHelper.GetTypeKind(sourceType)
    _typeCode = Type.GetTypeCode(sourceType)
  End Sub

  ''' <summary>
  ''' Describes a value without a reflected type, such as the FontName entry made in AddProperty, by
  ''' a label and type code alone; Kind is always Primitive and AssemblyName is empty.
  ''' </summary>
  Friend Sub New(ByVal context As AddInHost, ByVal name As String, ByVal typeCode As System.TypeCode)
    _assemblyName = ""
    _name = name
    _fullName = name
    _kind = Definitions.NameSource.Primitive
    _typeCode = typeCode
  End Sub

  #Region " Public properties "

  Friend ReadOnly Property IsControl() As Boolean
    Get
      Dim result As Boolean = False
      ' True only for a class kind that passes the designable component test and whose inheritance
      ' chain includes Control by full type name, so a control hidden from the toolbox returns
      ' False.
      If Me.Kind = Definitions.NameSource.[Class] AndAlso IsComponent(Definitions.MemberFlag.MustBeDesignable) AndAlso ReflectionHelper.DerivesFromTypeName(_type, GetType(Control).FullName) Then
        result = True
      End If
      Return result
    End Get
  End Property

  ''' <summary>
  ''' Requires a non-abstract type implementing IComponent, found by interface name ignoring case;
  ''' with MustBeDesignable the type must also be visible in the toolbox.
  ''' </summary>
  Friend ReadOnly Property IsComponent(ByVal flag As Definitions.MemberFlag) As Boolean
    Get
      Dim result As Boolean = False
      Dim fullName As String = GetType(System.ComponentModel.IComponent).FullName
      If _type.GetInterface(fullName, True) IsNot Nothing Then
        If Not _type.IsAbstract Then
          ' The type is a Component
          result = True
          If flag = Definitions.MemberFlag.MustBeDesignable Then
            If Not ToolboxHelper.IsToolboxVisible(_type) Then
              result = False
            End If
          End If
          If result Then
            ' Exclude certain types from being Components
            Select Case _type.FullName
              Case GetType(System.Windows.Forms.Design.EventsTab).FullName
                result = False
              Case GetType(System.Windows.Forms.PropertyGridInternal.PropertiesTab).FullName
                result = False
              Case Else
                result = True
            End Select
          End If
        End If
      End If
      Return result
    End Get
  End Property

  Friend ReadOnly Property IsPublic() As Boolean
    Get
      Dim result As Boolean = False
      If _type.IsPublic Then result = True
      Return result
    End Get
  End Property

  ''' <summary>
  ''' A concrete class with a public constructor that takes no arguments.
  ''' </summary>
  Friend ReadOnly Property IsCreatable() As Boolean
    Get
      ' GetConstructor with EmptyTypes looks only for an instance constructor without parameters;
      ' interfaces fail IsClass, and abstract classes are rejected even when they declare one.
      Return _type.IsClass AndAlso Not _type.IsAbstract AndAlso _type.GetConstructor(Type.EmptyTypes) IsNot Nothing
    End Get
  End Property

  Friend ReadOnly Property BaseTypeFullName() As String
    Get
      ' Object and interfaces have no base type, so an empty string is returned instead of
      ' Nothing.
      If _type.BaseType Is Nothing Then Return ""
      Return _type.BaseType.FullName
    End Get
  End Property

  Friend ReadOnly Property AssemblyName() As String
    Get
      Return _assemblyName
    End Get
  End Property

  Friend ReadOnly Property FullName() As String
    Get
      ' The stored name stays raw and is normalized on each read; ToString reuses this property,
      ' so the combo box shows the same text.
      Return ReflectionHelper.NormalizeNestedTypeName(_fullName)
    End Get
  End Property

  Friend ReadOnly Property Name() As String
    Get
      Return _name
    End Get
  End Property

  Friend ReadOnly Property Kind() As Definitions.NameSource
    Get
      Return _kind
    End Get
  End Property

  Friend ReadOnly Property TypeCode() As System.TypeCode
    Get
      Return _typeCode
    End Get
  End Property

  Public Overrides Function ToString() As String
    Dim result As String = Me.FullName
    Return result
  End Function

  ''' <summary>
  ''' Pairs each enum name with its value converted to Integer, in the order Enum.GetValues returns;
  ''' CInt converts through the underlying type, so a value outside Integer range throws
  ''' OverflowException.
  ''' </summary>
  Friend Function GetEnumMembers() As List(Of NameValuePair)
    Dim result As New List(Of NameValuePair)
    For Each value As Object In [Enum].GetValues(_type)
      Dim name As String = [Enum].GetName(_type, value)
      Dim numericValue As Integer = CInt(value)
      Dim member As New NameValuePair(name, numericValue)
      result.Add(member)
    Next
    Return result
  End Function

  ''' <summary>
  ''' Returns the displayable properties keyed by display name. A descriptor passes when it is
  ''' browsable or one of the special writable names, and either the filter is All or it is
  ''' editable. Apart from Form itself, TabIndex also needs TabIndexMode.Include.
  ''' </summary>
  Friend Function GetProperties(ByVal scope As Definitions.PropertyScope, ByVal filter As Definitions.PropertyFilter, _
      ByVal namesMode As Definitions.NamesMode, ByVal tabIndexMode As Definitions.TabIndexMode, ByVal expansionMode As Definitions.ExpansionMode) As Dictionary(Of String, PropertyDescriptorItem)
    Dim result As New Dictionary(Of String, PropertyDescriptorItem)
    Dim filteredProperties As New SortedList(Of String, PropertyDescriptor)
    Dim descriptors As PropertyDescriptorCollection = TypeDescriptor.GetProperties(_type)
    If descriptors IsNot Nothing Then
      For Each descriptor As PropertyDescriptor In descriptors
        ' Keying by name lets the designers below replace or add entries by name, and makes the
        ' later loop visit descriptors alphabetically.
        filteredProperties.Add(descriptor.Name, descriptor)
      Next
      ' Designers run before filtering, so properties they add, hide or replace are judged by the
      ' same rules as the originals.
      ApplyDesigners(_type, filteredProperties)
      ' Find the properties of Control to exclude the inherited ones
      Dim controlProperties As Dictionary(Of String, PropertyDescriptorItem) = Nothing
      If scope = Definitions.PropertyScope.ExcludeInherited Then
        ' Control's own unexpanded list, built with the caller's filters, is the reference set;
        ' passing scope All keeps this nested call from recursing again.
        Dim controlType As New ComboSource(_context, GetType(Control))
        controlProperties = controlType.GetProperties(Definitions.PropertyScope.All, filter, namesMode, tabIndexMode, Definitions.ExpansionMode.None)
      End If
      For Each descriptor As PropertyDescriptor In filteredProperties.Values
        Dim includeProperty As Boolean = False
        If IsPropertyIncluded(descriptor, _type) Then
          If filter = Definitions.PropertyFilter.All OrElse _
              IsEditableProperty(descriptor) Then
            ' Form keeps TabIndex whatever tabIndexMode says.
            If _type Is GetType(Form) Then
              includeProperty = True
            Else
              Select Case descriptor.Name
                Case "TabIndex"
                  If tabIndexMode = Definitions.TabIndexMode.Include Then
                    includeProperty = True
                  End If
                Case Else
                  includeProperty = True
              End Select
            End If
          End If
        End If
        ' Add the name properties when requested
        Select Case descriptor.Name
          ' Runs after the browsable and editable checks, so NamesMode.Include adds Name or ID
          ' even when they were rejected; Exclude does not remove them when they passed.
          Case "Name", "ID"
            If namesMode = Definitions.NamesMode.Include Then
              includeProperty = True
            End If
        End Select
        ' Determine if inherited control properties are excluded
        If includeProperty AndAlso scope = Definitions.PropertyScope.ExcludeInherited Then
          ' Can only narrow the result, because it is reached only for properties already
          ' included.
          includeProperty = Not IsInheritedControlProperty(_type, descriptor, controlProperties)
        End If
        If includeProperty Then AddProperty(result, descriptor, expansionMode)
      Next
    End If
    Return result
  End Function


  ''' <summary>
  ''' A read-only descriptor still counts as editable when its type has a modal or drop-down editor,
  ''' or it is a listed EventLog or PerformanceCounter name. It also counts when it serializes its
  ''' content, is Language or Localizable, or is named Locked. The checks stop at the first match.
  ''' </summary>
  Private Function IsEditableProperty(ByVal descriptor As PropertyDescriptor) As Boolean
    Dim result As Boolean = False
    If Not descriptor.IsReadOnly Then
      result = True
    ElseIf IsModal(descriptor) Then
      result = True
    ElseIf IsSpecialReadOnlyProperty(descriptor) Then
      result = True
    ElseIf descriptor.SerializationVisibility = DesignerSerializationVisibility.Content Then
      result = True
    ElseIf IsLanguageProperty(descriptor) Then
      result = True
    ElseIf IsLockedProperty(descriptor) Then
      result = True
    End If
    Return result
  End Function


  ''' <summary>
  ''' Looks up the editor registered for the property's type through TypeDescriptor; Modal and
  ''' DropDown styles count, and None does not. An exception from the lookup or from GetEditStyle
  ''' leaves the result False.
  ''' </summary>
  Private Function IsModal(ByVal descriptor As PropertyDescriptor) As Boolean
    Dim result As Boolean = False
    Dim propertyType As Type = descriptor.PropertyType
    If propertyType IsNot Nothing Then
      Dim editorObject As Object = Nothing
      Try
        editorObject = TypeDescriptor.GetEditor(propertyType, GetType(System.Drawing.Design.UITypeEditor))
      Catch ex As Exception
        ' Ignore errors for weird editors
      End Try
      If editorObject IsNot Nothing AndAlso TypeOf (editorObject) Is System.Drawing.Design.UITypeEditor Then
        Dim editor As System.Drawing.Design.UITypeEditor = DirectCast((editorObject), System.Drawing.Design.UITypeEditor)
        Try
          Select Case editor.GetEditStyle()
            Case System.Drawing.Design.UITypeEditorEditStyle.Modal, System.Drawing.Design.UITypeEditorEditStyle.DropDown
              result = True
          End Select
        Catch ex As Exception
          ' Ignore exceptions for weird editors
        End Try
      End If
    End If
    Return result
  End Function


  ''' <summary>
  ''' Matches on the declaring component's full type name plus the property name; any other
  ''' component type returns False.
  ''' </summary>
  Private Function IsSpecialReadOnlyProperty(ByVal descriptor As PropertyDescriptor) As Boolean
    Dim result As Boolean = False
    Dim fullName As String = descriptor.ComponentType.FullName
    Dim name As String = descriptor.Name
    Select Case fullName
      Case "System.Diagnostics.PerformanceCounter"
        Select Case name
          Case "CategoryName", "CounterName", "InstanceName"
            result = True
        End Select
      Case "System.Diagnostics.EventLog"
        Select Case name
          Case "Log", "MachineName", "Source"
            result = True
        End Select
    End Select
    Return result
  End Function


  ''' <summary>
  ''' Lets these named properties through IsPropertyIncluded even when they are marked not
  ''' browsable.
  ''' </summary>
  Private Function IsSpecialWritableProperty(ByVal descriptor As PropertyDescriptor) As Boolean
    Dim result As Boolean = False
    Dim fullName As String = descriptor.ComponentType.FullName
    Dim name As String = descriptor.Name
    Select Case fullName
      Case "System.Diagnostics.PerformanceCounter"
        Select Case name
          Case "ReadOnly", "MachineName", "CounterHelp", "CounterType"
            result = True
        End Select
      Case "System.Diagnostics.EventLog"
        Select Case name
          Case "EnableRaisingEvents"
            result = True
        End Select
    End Select
    Return result
  End Function


  Private Function IsLockedProperty(ByVal descriptor As PropertyDescriptor) As Boolean
    Dim result As Boolean = False
    Dim name As String = descriptor.Name
    Select Case name
      Case "Locked"
        result = True
    End Select
    Return result
  End Function


  Private Function IsLanguageProperty(ByVal descriptor As PropertyDescriptor) As Boolean
    Dim result As Boolean = False
    Dim name As String = descriptor.Name
    Select Case name
      Case "Language", "Localizable"
        result = True
    End Select
    Return result
  End Function


  ''' <summary>
  ''' Browsable descriptors pass; otherwise only the names listed in IsSpecialWritableProperty do.
  ''' </summary>
  Private Function IsPropertyIncluded(ByVal descriptor As PropertyDescriptor, ByVal componentType As Type) As Boolean
    Dim result As Boolean = False
    If descriptor.IsBrowsable Then
      result = True
    ElseIf IsSpecialWritableProperty(descriptor) Then
      result = True
    End If
    Return result
  End Function


  ''' <summary>
  ''' Attributes are read with inherit True, so designers declared on base classes are returned too.
  ''' A non-fatal reflection error yields an empty list, and FilterHelper decides which exceptions
  ''' are rethrown.
  ''' </summary>
  Private Function GetDesignerAttributes(ByVal componentType As Type) As List(Of DesignerAttribute)
    Dim result As New List(Of DesignerAttribute)
    If componentType IsNot Nothing Then
      Dim attributes As Object() = Nothing
      Try
        attributes = componentType.GetCustomAttributes(GetType(System.ComponentModel.DesignerAttribute), True)
      Catch ex As Exception
        If FilterHelper.IsFatalException(ex) Then
          Throw
        End If
      End Try
      If attributes IsNot Nothing Then
        For Each attribute As DesignerAttribute In attributes
          result.Add(attribute)
        Next
      End If
    End If
    Return result
  End Function


  ''' <summary>
  ''' Each designer is applied in turn to the same list, so later designers see earlier changes. The
  ''' IComponent fallback is taken only when componentType is exactly Component, not a subclass.
  ''' </summary>
  Private Sub ApplyDesigners(ByVal componentType As Type, ByVal filteredProperties As SortedList(Of String, PropertyDescriptor))
    Dim designerList As List(Of DesignerAttribute) = GetDesignerAttributes(componentType)
    If designerList.Count = 0 Then
      If componentType Is GetType(System.ComponentModel.Component) Then
        ' Components that don't specify a designer use this one by default
        designerList = GetDesignerAttributes(GetType(System.ComponentModel.IComponent))
      End If
    End If
    If designerList.Count > 0 Then
      For Each designer As DesignerAttribute In designerList
        ApplyDesigner(designer, componentType, filteredProperties)
      Next
    End If
  End Sub


  ''' <summary>
  ''' Splits an assembly-qualified designer name at its first comma into a type name and an assembly
  ''' name. Nothing is returned when either part is empty or the assembly does not load, and
  ''' FindType is asked to return Nothing when the type is absent.
  ''' </summary>
  Private Function ResolveDesignerType(ByVal typeName As String) As Type
    Dim result As Type = Nothing
    If typeName <> "" Then
      Dim designerAssemblyName As String
      Dim designerTypeName As String = StringHelpers.TextBeforeFirst(typeName, ",", Definitions.NotFoundBehavior.Standard, StringComparison.InvariantCulture)
      designerAssemblyName = StringHelpers.TextAfterFirst(typeName, ",", Definitions.NotFoundBehavior.Standard, StringComparison.InvariantCulture)
      If designerAssemblyName <> "" And designerTypeName <> "" Then
        Dim assembly As System.Reflection.Assembly = AssemblyScanner.LoadAssemblyByName(designerAssemblyName)
        If assembly IsNot Nothing Then
          result = ReflectionHelper.FindType(_context, assembly, designerTypeName, Definitions.LookupMode2.ReturnNothing)
        End If
      End If
    End If
    Return result
  End Function


  ''' <summary>
  ''' Adds the design-time localization pair as browsable, writable Boolean and CultureInfo entries.
  ''' </summary>
  Private Sub AddLocalizationProperties(ByVal componentType As Type, ByVal filteredProperties As SortedList(Of String, PropertyDescriptor))
    ' Add the localization properties
    ' Indexer assignment replaces any existing entry instead of throwing on a duplicate key.
    filteredProperties("Localizable") = TypeDescriptor.CreateProperty(componentType, "Localizable", GetType(Boolean), BrowsableAttribute.Yes, ReadOnlyAttribute.No)
    filteredProperties("Language") = TypeDescriptor.CreateProperty(componentType, "Language", GetType(Globalization.CultureInfo), BrowsableAttribute.Yes, ReadOnlyAttribute.No)
  End Sub


  ''' <summary>
  ''' Creates the designer. For a ComponentDesigner it also creates a default component instance,
  ''' sites it and initializes the designer with it. An IDesignerFilter then rewrites the list
  ''' through PreFilterProperties and then PostFilterProperties. Forms skip initialization and
  ''' filtering and get ApplyFormDesignerProperties instead.
  ''' </summary>
  Private Sub ApplyDesigner(ByVal designer As DesignerAttribute, ByVal componentType As Type, ByVal filteredProperties As SortedList(Of String, PropertyDescriptor))
    Dim reflectedObject As Object = Nothing
    Dim designerType As Type = ResolveDesignerType(designer.DesignerTypeName)
    If designerType IsNot Nothing Then
      Dim designerObject As Object = ReflectionHelper.CreateDefaultInstance(designerType)
      If designerObject IsNot Nothing Then
        Try
          If TypeOf (designerObject) Is System.ComponentModel.Design.ComponentDesigner Then
            ' The designer is a ComponentDesigner
            Dim componentDesigner As System.ComponentModel.Design.ComponentDesigner = DirectCast((designerObject), System.ComponentModel.Design.ComponentDesigner)
            reflectedObject = ReflectionHelper.CreateDefaultInstance(componentType)
            If TypeOf (reflectedObject) Is Form Then
              ' Do nothing
            ElseIf TypeOf (reflectedObject) Is System.ComponentModel.IComponent Then
              ' The type is a Component that implements IComponent
              Dim component As System.ComponentModel.IComponent = DirectCast((reflectedObject), System.ComponentModel.IComponent)
              Try
                ' Initialize expects a sited component; the stub site reports DesignMode True and
                ' supplies no services or container.
                component.Site = New DesignTimeSite()
                componentDesigner.Initialize(component)
              Catch ex As Exception
                ' Ignore exceptions
              End Try
            End If
          End If
          If TypeOf (designerObject) Is System.ComponentModel.Design.IDesignerFilter Then
            ' The designer implements IDesignerFilter
            Dim designerFilter As System.ComponentModel.Design.IDesignerFilter = DirectCast((designerObject), System.ComponentModel.Design.IDesignerFilter)
            ' reflectedObject is set only in the ComponentDesigner branch, so a filter on any
            ' other designer takes the Else path.
            If TypeOf (reflectedObject) Is Form Then
              ApplyFormDesignerProperties(filteredProperties)
            Else
              Try
                designerFilter.PreFilterProperties(filteredProperties)
                designerFilter.PostFilterProperties(filteredProperties)
              Catch ex As Exception
                ' Ignore exceptions
              End Try
            End If
          End If
          ' Document designers add the localization pair even for forms, which skip the filter
          ' step.
          If TypeOf (designerObject) Is System.Windows.Forms.Design.DocumentDesigner Or TypeOf (designerObject) Is System.Windows.Forms.Design.ComponentDocumentDesigner Then
            AddLocalizationProperties(designerType, filteredProperties)
          End If
        Finally
          Try
            ' The component is disposed first, then the designer; disposal errors are swallowed so
            ' they cannot replace an exception thrown in the Try body.
            If TypeOf (reflectedObject) Is IDisposable Then DirectCast(reflectedObject, IDisposable).Dispose()
            If TypeOf (designerObject) Is IDisposable Then DirectCast(designerObject, IDisposable).Dispose()
          Catch ex As Exception
            ' Ignore plumbing exceptions
          End Try
        End Try
      End If
    End If
  End Sub


  ''' <summary>
  ''' Applies form design-time adjustments without calling the designer's filter. AutoScaleMode
  ''' becomes visible and serialized, while Anchor, Dock, TabIndex, TabStop and Visible are hidden
  ''' and not serialized. DoubleBuffered and Locked are added as browsable Booleans. The indexer
  ''' reads require each listed name to be present already.
  ''' </summary>
  Private Sub ApplyFormDesignerProperties(ByVal filteredProperties As SortedList(Of String, PropertyDescriptor))
    Dim descriptor As PropertyDescriptor = filteredProperties("AutoScaleMode")
    filteredProperties("AutoScaleMode") = TypeDescriptor.CreateProperty(GetType(System.Windows.Forms.Design.DocumentDesigner), descriptor, DesignerSerializationVisibilityAttribute.Visible, BrowsableAttribute.Yes)
    For Each propName As String In New String() {"Anchor", "Dock", "TabIndex", "TabStop", "Visible"}
      descriptor = filteredProperties(propName)
      filteredProperties(propName) = TypeDescriptor.CreateProperty(descriptor.ComponentType, descriptor, BrowsableAttribute.No, DesignerSerializationVisibilityAttribute.Hidden)
    Next
    ' Force DoubleBuffered and Locked at design time
    filteredProperties("DoubleBuffered") = TypeDescriptor.CreateProperty(GetType(Control), "DoubleBuffered", GetType(Boolean), BrowsableAttribute.Yes, DesignOnlyAttribute.No)
    filteredProperties("Locked") = TypeDescriptor.CreateProperty(GetType(Control), "Locked", GetType(Boolean), BrowsableAttribute.Yes)
  End Sub


  ''' <summary>
  ''' In Expanded mode the five listed compound types become dotted child entries and the parent is
  ''' not added. For example, a Size property shown as ClientSize yields ClientSize.Height and
  ''' ClientSize.Width. Any other type is kept only if PropertyValueEditor offers an editor for it.
  ''' Without expansion every descriptor is added.
  ''' </summary>
  Private Sub AddProperty(ByVal properties As Dictionary(Of String, PropertyDescriptorItem), ByVal descriptor As PropertyDescriptor, ByVal expansionMode As Definitions.ExpansionMode)
    ' Special handling for some property types
    Dim includeProperty As Boolean
    Dim propertyType As Type = descriptor.PropertyType
    includeProperty = True
    If expansionMode = Definitions.ExpansionMode.Expanded Then
      ' For compound properties, add the names of all properties
      ' of the compound object with their full name, for example
      ' Size.Width, Size.Height
      Dim itemType As ComboSource
      Select Case propertyType.FullName
        Case "System.Windows.Forms.Padding"
          ExpandObject(properties, descriptor, "Top", New ComboSource(_context, GetType(Integer)))
          ExpandObject(properties, descriptor, "Bottom", New ComboSource(_context, GetType(Integer)))
          ExpandObject(properties, descriptor, "Left", New ComboSource(_context, GetType(Integer)))
          ExpandObject(properties, descriptor, "Right", New ComboSource(_context, GetType(Integer)))
          includeProperty = False
        Case "System.Drawing.Font"
          ' The name-based constructor gives this entry the FontName label with a String type code
          ' rather than the reflected String type.
          ExpandObject(properties, descriptor, "Name", New ComboSource(_context, "FontName", System.TypeCode.String))
          ExpandObject(properties, descriptor, "Size", New ComboSource(_context, GetType(Single)))
          ExpandObject(properties, descriptor, "Bold", New ComboSource(_context, GetType(Boolean)))
          includeProperty = False
        Case "System.Drawing.Size"
          ExpandObject(properties, descriptor, "Height", New ComboSource(_context, GetType(Integer)))
          ExpandObject(properties, descriptor, "Width", New ComboSource(_context, GetType(Integer)))
          includeProperty = False
        Case "System.Drawing.Point"
          ExpandObject(properties, descriptor, "X", New ComboSource(_context, GetType(Integer)))
          ExpandObject(properties, descriptor, "Y", New ComboSource(_context, GetType(Integer)))
          includeProperty = False
        Case "System.Windows.Forms.FlatButtonAppearance"
          ExpandObject(properties, descriptor, "BorderSize", New ComboSource(_context, GetType(Integer)))
          includeProperty = False
        Case Else
          itemType = New ComboSource(_context, propertyType)
          If PropertyValueEditor.GetEditorKind(itemType) = PropertyValueEditor.EditorKind.None Then
            includeProperty = False
          End If
      End Select
    End If
    If includeProperty Then AddProperty(properties, New PropertyDescriptorItem(_context, descriptor))
  End Sub


  ''' <summary>
  ''' Only types assignable to Control, other than Control itself, can return True, and only for
  ''' names in Control's list. A name browsable on Control counts as inherited. A non-browsable one
  ''' counts as inherited unless the type declares a public instance property of that name itself.
  ''' GetProperties calls this only under ExcludeInherited, when controlProperties has been filled.
  ''' </summary>
  Private Function IsInheritedControlProperty(ByVal componentType As Type, ByVal descriptor As PropertyDescriptor, ByVal controlProperties As Dictionary(Of String, PropertyDescriptorItem)) As Boolean
    Dim result As Boolean = False
    If componentType.FullName <> "System.Windows.Forms.Control" Then
      Dim item As PropertyDescriptorItem
      Dim controlType As Type = GetType(Control)
      If controlType.IsAssignableFrom(componentType) AndAlso controlProperties.ContainsKey(descriptor.Name) Then
        item = controlProperties(descriptor.Name)
        If item.IsBrowsable Then
          result = True
        ElseIf componentType.GetProperty(descriptor.Name, System.Reflection.BindingFlags.DeclaredOnly Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.SetProperty) Is Nothing Then
          ' The property is not defined in this type, so
          ' it is defined in a base type
          result = True
        Else
          result = False
        End If
      End If
    End If
    Return result
  End Function


  ''' <summary>
  ''' Child keys use the parent's DisplayName, not its Name, joined to the child name by a dot.
  ''' </summary>
  Private Sub ExpandObject(ByVal properties As Dictionary(Of String, PropertyDescriptorItem), ByVal descriptor As PropertyDescriptor, ByVal name As String, ByVal nestedType As ComboSource)
    Dim newProp As New PropertyDescriptorItem(_context, descriptor.DisplayName & "." & name, nestedType)
    AddProperty(properties, newProp)
  End Sub


  ''' <summary>
  ''' The first entry for a display name wins; a later item with the same key is dropped without
  ''' error.
  ''' </summary>
  Private Sub AddProperty(ByVal properties As Dictionary(Of String, PropertyDescriptorItem), ByVal item As PropertyDescriptorItem)
    If Not properties.ContainsKey(item.DisplayName) Then
      properties.Add(item.DisplayName, item)
    End If
  End Sub

  #End Region

  ''' <summary>
  ''' Minimal site given to components before designer initialization. It has no component,
  ''' container or services, and an empty name that ignores assignment. It reports DesignMode True.
  ''' </summary>
  Private Class DesignTimeSite
    Implements ISite

    Private ReadOnly Property Component() As IComponent Implements ISite.Component
      Get
        Return Nothing
      End Get
    End Property

    Private ReadOnly Property Container() As IContainer Implements ISite.Container
      Get
        Return Nothing
      End Get
    End Property

    Private ReadOnly Property DesignMode() As Boolean Implements ISite.DesignMode
      Get
        Return True
      End Get
    End Property

    Private Property Name() As String Implements ISite.Name
      Get
        Return ""
      End Get
      Set(ByVal value As String)
      End Set
    End Property

    Private Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
      Dim result As Object = Nothing
      Return result
    End Function

  End Class

End Class
