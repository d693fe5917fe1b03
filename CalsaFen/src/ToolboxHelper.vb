''' <summary>
''' Reads design-time metadata for component types and instances: visibility, display names,
''' descriptions and toolbox bitmaps, through reflection or TypeDescriptor. Bitmap lookup falls back
''' in stages: a ToolboxBitmapAttribute on the component, then on its type, then an embedded ".bmp"
''' resource named after the type's full name, found in the type's assembly, in the same assembly
''' with a configured suffix, or in a suffixed satellite assembly. IsToolboxVisible combines three
''' checks in order: the ToolboxItem attribute, design-time visibility and whether a bitmap exists.
''' BuildItemList wraps a set of types into ControlWrapper entries. The nested DescriptorContext
''' supplies the smallest ITypeDescriptorContext needed to pass a component and one of its
''' properties to code that expects a context.
''' </summary>
Friend Class ToolboxHelper

    ''' <summary>
    ''' Carries only an instance and a property descriptor. It has no container and no services, and
    ''' it accepts every change notification without doing anything.
    ''' </summary>
    Friend Class DescriptorContext
        Implements System.ComponentModel.ITypeDescriptorContext

#Region "Fields"

        ' ---------------------------------------------------------------------
        '   Fields
        ' ---------------------------------------------------------------------

        Private mvarComponent As Object
        ''' <summary>
        ''' Both fields are set once by the constructor and are exposed only through the Instance
        ''' and PropertyDescriptor members.
        ''' </summary>
        Private mvarProperty As System.ComponentModel.PropertyDescriptor

#End Region

#Region "Constructors"

        ' ---------------------------------------------------------------------
        '   Constructors
        ' ---------------------------------------------------------------------

        Friend Sub New(ByVal pComponent As Object, ByVal pProperty As System.ComponentModel.PropertyDescriptor)
            mvarComponent = pComponent
            mvarProperty = pProperty
        End Sub

#End Region

#Region "System.ComponentModel.ITypeDescriptorContext interface"

        ' ---------------------------------------------------------------------
        '   System.ComponentModel.ITypeDescriptorContext interface
        ' ---------------------------------------------------------------------

        Private ReadOnly Property Container() As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
            Get
                ' There is no design container, so consumers that need one receive Nothing.
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property Instance() As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
            Get
                Return mvarComponent
            End Get
        End Property

        Private Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged
        End Sub

        ''' <summary>
        ''' Returning True lets a caller go ahead with a change without any veto.
        ''' </summary>
        Private Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging
            Return True
        End Function

        Private ReadOnly Property PropertyDescriptor() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
            Get
                Return mvarProperty
            End Get
        End Property

        ''' <summary>
        ''' Every service request returns Nothing.
        ''' </summary>
        Private Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            Return Nothing
        End Function

#End Region

    End Class

    ' -------------------------------------------------------------------------
    '   Find an attribute of a property by the name of its type
    ' -------------------------------------------------------------------------

    Friend Shared Function FindAttribute(ByVal pPropDesc As System.ComponentModel.PropertyDescriptor, ByVal pTypeName As String) As System.Attribute
        ' The match uses the attribute type's short name, without the namespace, so pTypeName must
        ' include the "Attribute" suffix. Similarly named attributes from other libraries also
        ' match. The first match is returned, and Nothing is returned when there is none.
        Dim lAttribute As System.Attribute

        Dim lAttributes As System.ComponentModel.AttributeCollection

        lAttributes = pPropDesc.Attributes

        For Each lAttribute In lAttributes
            If lAttribute.GetType.Name = pTypeName Then
                Return lAttribute
            End If
        Next

        Return Nothing
    End Function

#Region "ComInfo"

    ' -------------------------------------------------------------------------
    '   Determine if a ComInfo is visible at design time. Default is yes
    ' -------------------------------------------------------------------------

    Friend Shared Function IsDesignTimeVisibleItem(ByVal pComInfo As ControlWrapper) As Boolean
        ' Visibility defaults to True and is overridden only when a DesignTimeVisibleAttribute is
        ' found for the wrapped component.
        Dim lVisible As Boolean = True
        Dim lAttribute As System.ComponentModel.DesignTimeVisibleAttribute

        lAttribute = GetDesignTimeVisibleAttribute(pComInfo)

        If lAttribute Is Nothing = False Then
            lVisible = lAttribute.Visible
        End If

        Return lVisible
    End Function

    ' -------------------------------------------------------------------------
    '   Get the DesignTimeVisibleAttribute for a ComInfo
    ' -------------------------------------------------------------------------

    Friend Shared Function GetDesignTimeVisibleAttribute(ByVal pComInfo As ControlWrapper) As System.ComponentModel.DesignTimeVisibleAttribute

        Dim lObject As Object
        Dim lAttribute As System.Attribute

        If pComInfo Is Nothing = False Then
            lObject = pComInfo.Component()
            If lObject Is Nothing = False Then
                ' Reading through TypeDescriptor rather than plain reflection also covers
                ' attributes supplied by type description providers. The collection is indexed by
                ' attribute type.
                lAttribute = System.ComponentModel.TypeDescriptor.GetAttributes(lObject)(GetType(System.ComponentModel.DesignTimeVisibleAttribute))

                If lAttribute Is Nothing = False Then
                    ' The type test guards the cast, so any other object gives Nothing.
                    If TypeOf lAttribute Is System.ComponentModel.DesignTimeVisibleAttribute Then
                        Return DirectCast(lAttribute, System.ComponentModel.DesignTimeVisibleAttribute)
                    End If
                End If
            End If
        End If

        Return Nothing
    End Function

#End Region

#Region "Type"

    ' -------------------------------------------------------------------------
    '   Determine if a Type is visible at design time. Default is yes
    ' -------------------------------------------------------------------------

    Friend Shared Function IsDesignTimeVisibleType(ByVal pType As System.Type) As Boolean
        ' Same rule as IsDesignTimeVisibleItem, but the attribute is read from the type itself
        ' rather than from a component instance.
        Dim lVisible As Boolean = True
        Dim lAttribute As System.ComponentModel.DesignTimeVisibleAttribute

        lAttribute = GetTypeDesignTimeVisibleAttribute(pType)

        If lAttribute Is Nothing = False Then
            lVisible = lAttribute.Visible
        End If

        Return lVisible
    End Function

    ' -------------------------------------------------------------------------
    '   Get the DesignTimeVisibleAttribute for a Type
    ' -------------------------------------------------------------------------

    Friend Shared Function GetTypeDesignTimeVisibleAttribute(ByVal pType As System.Type) As System.ComponentModel.DesignTimeVisibleAttribute
        Dim lAttributes() As Object

        If pType Is Nothing = False Then
            ' Inherited attributes are included, so a base class marked DesignTimeVisible(False)
            ' hides its subclasses unless they override it. The first attribute found is used.
            lAttributes = pType.GetCustomAttributes(GetType(System.ComponentModel.DesignTimeVisibleAttribute), True)

            If lAttributes Is Nothing = False Then
                If lAttributes.Length > 0 Then
                    Return CType(lAttributes(0), System.ComponentModel.DesignTimeVisibleAttribute)
                End If
            End If
        End If

        Return Nothing
    End Function

#End Region

#Region "Toolbox"

    ' -------------------------------------------------------------------------
    '   Determine if a Type may be shown in the toolbox.
    '   It needs a toolbox item, design time visibility and a bitmap
    ' -------------------------------------------------------------------------

    Friend Shared Function IsToolboxVisible(ByVal pType As System.Type) As Boolean
        ' The checks run in a fixed order, and each later one runs only if the earlier ones pass.
        Dim lVisible As Boolean = True
        Dim lBmp As System.Drawing.Bitmap
        Dim lAttribute As System.ComponentModel.ToolboxItemAttribute

        lAttribute = GetToolboxItemAttribute(pType)

        ' An attribute whose ToolboxItemTypeName is empty, as ToolboxItem(False) produces, hides
        ' the type. A type with no ToolboxItemAttribute at all stays visible.
        If lAttribute Is Nothing = False AndAlso lAttribute.ToolboxItemTypeName = "" Then
            lVisible = False
        End If

        If lVisible Then
            lVisible = IsDesignTimeVisibleType(pType)
        End If

        If lVisible Then
            ' The bitmap is loaded only to test whether one exists, so it is disposed right away.
            lBmp = GetBitmap(pType)
            If lBmp Is Nothing Then
                lVisible = False
            Else
                lBmp.Dispose()
            End If
        End If

        Return lVisible
    End Function

    ' -------------------------------------------------------------------------
    '   Get the ToolboxItemAttribute for a Type
    ' -------------------------------------------------------------------------

    Friend Shared Function GetToolboxItemAttribute(ByVal pType As System.Type) As System.ComponentModel.ToolboxItemAttribute
        Dim lAttributes() As Object

        If pType Is Nothing = False Then
            ' Inherited attributes are included and the first one found is returned. Without an
            ' attribute, or with a Nothing type, the result is Nothing.
            lAttributes = pType.GetCustomAttributes(GetType(System.ComponentModel.ToolboxItemAttribute), True)

            If lAttributes Is Nothing = False Then
                If lAttributes.Length > 0 Then
                    Return CType(lAttributes(0), System.ComponentModel.ToolboxItemAttribute)
                End If
            End If
        End If

        Return Nothing
    End Function

#End Region

#Region "Display name"

    ' -------------------------------------------------------------------------
    '   Determine if an attribute is a DisplayNameAttribute
    ' -------------------------------------------------------------------------

    Friend Shared Function IsDisplayNameAttribute(ByVal pAttribute As System.Attribute) As Boolean
        ' Matching by short type name also accepts DisplayNameAttribute classes from other
        ' libraries, which GetDisplayName then reads by reflection.
        Dim lIsDisplayName As Boolean = False
        Dim lType As System.Type

        If pAttribute Is Nothing = False Then
            lType = pAttribute.GetType()
            If lType.Name = "DisplayNameAttribute" Then
                lIsDisplayName = True
            End If
        End If

        Return lIsDisplayName
    End Function

    ' -------------------------------------------------------------------------
    '   Get the display name held by a DisplayNameAttribute
    ' -------------------------------------------------------------------------

    Friend Shared Function GetDisplayName(ByVal pAttribute As System.Attribute) As String
        Dim lType As System.Type
        Dim lDisplayNameAttribute As System.ComponentModel.DisplayNameAttribute
        Dim lValue As Object
        Dim lDisplayName As String = ""

        If pAttribute Is Nothing = False Then

            ' The framework's DisplayNameAttribute is read directly. Any other attribute is read
            ' through its "DisplayName" property, falling back to "InvariantName" when that is
            ' empty.
            If TypeOf pAttribute Is System.ComponentModel.DisplayNameAttribute Then
                lDisplayNameAttribute = DirectCast(pAttribute, System.ComponentModel.DisplayNameAttribute)
                lDisplayName = lDisplayNameAttribute.DisplayName
            Else

                ' Read the properties of an attribute of an other library
                Try
                    lType = pAttribute.GetType()

                    ' If the property does not exist, GetProperty returns Nothing and the GetValue
                    ' call throws. The Catch below then ends the lookup with whatever was found so
                    ' far, which is usually "".
                    lValue = lType.GetProperty("DisplayName").GetValue(pAttribute, Nothing)
                    If lValue Is Nothing = False Then
                        lDisplayName = lValue.ToString
                    End If

                    If lDisplayName = "" Then
                        lValue = lType.GetProperty("InvariantName").GetValue(pAttribute, Nothing)
                        If lValue Is Nothing = False Then
                            lDisplayName = lValue.ToString
                        End If
                    End If
                Catch ex As System.Exception
                    ' Non-fatal reflection errors are swallowed so that a badly formed attribute
                    ' only costs the display name. Fatal exceptions, as judged by FilterHelper,
                    ' are rethrown.
                    If FilterHelper.IsFatalException(ex) Then
                        Throw
                    End If
                End Try
            End If
        End If

        Return lDisplayName
    End Function

    ' -------------------------------------------------------------------------
    '   Get the display name of a Type. Default is the name of the type
    ' -------------------------------------------------------------------------

    Friend Shared Function GetTypeDisplayName(ByVal pType As System.Type) As String
        ' The result defaults to the type's short Name. Only the first display-name attribute is
        ' considered, and an empty display name keeps the default. Reading the attributes is
        ' wrapped so that a failing attribute constructor falls back to the type name.
        Dim lAttributes() As Object
        Dim lAttribute As System.Attribute
        Dim lDisplayName As String
        Dim lName As String = ""

        If pType Is Nothing = False Then

            lName = pType.Name

            Try
                ' Inherited attributes are read as well, so a display name declared on a base
                ' class applies to derived types without one.
                lAttributes = pType.GetCustomAttributes(True)

                If lAttributes Is Nothing = False Then

                    For Each lAttribute In lAttributes

                        If IsDisplayNameAttribute(lAttribute) Then
                            lDisplayName = GetDisplayName(lAttribute)
                            ' Exit For stops the scan at the first display-name attribute even
                            ' when its value is empty, so any later attributes are never tried.
                            If lDisplayName = "" Then Exit For

                            If lDisplayName <> lName Then
                                lName = lDisplayName
                            End If
                            Exit For
                        End If

                    Next
                End If
            Catch ex As System.Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        Return lName
    End Function

    ' -------------------------------------------------------------------------
    '   Get the description of a component
    ' -------------------------------------------------------------------------

    Friend Shared Function GetComponentDescription(ByVal pComponent As System.ComponentModel.IComponent) As String
        ' Returns the text of the first DescriptionAttribute found through TypeDescriptor, or ""
        ' when there is none or the component is Nothing.
        Dim lAttributes As System.ComponentModel.AttributeCollection
        Dim lAttribute As System.Attribute
        Dim lDescriptionAttribute As System.ComponentModel.DescriptionAttribute
        Dim lDescription As String = ""

        If pComponent Is Nothing = False Then

            lAttributes = System.ComponentModel.TypeDescriptor.GetAttributes(pComponent)
            If lAttributes Is Nothing = False Then

                For Each lAttribute In lAttributes

                    If TypeOf lAttribute Is System.ComponentModel.DescriptionAttribute Then
                        lDescriptionAttribute = DirectCast(lAttribute, System.ComponentModel.DescriptionAttribute)
                        lDescription = lDescriptionAttribute.Description
                        Exit For
                    End If

                Next
            End If
        End If

        Return lDescription
    End Function

#End Region

#Region "IComInfoCollection"

    ' -------------------------------------------------------------------------
    '   Get a ComInfoCollection from types
    ' -------------------------------------------------------------------------

    Friend Shared Function BuildItemList(ByVal pHost As AddInHost, _
                                         ByVal pTypes As System.Collections.ICollection, _
                                         ByVal pDesigner As DesignerContext) As NamedItemList
        ' A Nothing pTypes gives an empty list rather than Nothing. Each element is wrapped in a
        ' ControlWrapper with the host and designer context.
        Dim lCollection As NamedItemList
        Dim lComInfo As ControlWrapper
        Dim lType As Object

        ' Create the collection
        lCollection = New NamedItemList()

        If pTypes Is Nothing = False Then

            ' Load the resources
            For Each lType In pTypes

                lComInfo = New ControlWrapper(pHost, lType, pDesigner)
                ' A wrapper whose Name comes back empty is left out of the list.
                If lComInfo.Name = "" Then Continue For
                lCollection.Add(lComInfo)
            Next
        End If

        Return lCollection
    End Function

#End Region

#Region "Bitmap"

    ' -------------------------------------------------------------------------
    '   Get the bitmap associated with a type
    ' -------------------------------------------------------------------------

    Friend Overloads Shared Function GetItemBitmap(ByVal pHost As AddInHost, ByVal pObject As Object) As System.Drawing.Bitmap
        ' pObject must not be Nothing, because GetType is called on it. Resources named after the
        ' object's type are tried first, and then the component and type attributes through
        ' GetToolBoxBimap.
        Dim lBmp As System.Drawing.Bitmap

        ' Try the type
        lBmp = GetResourceBitmap(pObject.GetType)

        ' Try the object
        If lBmp Is Nothing Then lBmp = GetToolBoxBimap(pObject)

        Return lBmp
    End Function

    ' -------------------------------------------------------------------------
    '   Get the bitmap associated with a component
    ' -------------------------------------------------------------------------

    Friend Overloads Shared Function GetComponentBitmap(ByVal pComponent As System.ComponentModel.IComponent) As System.Drawing.Bitmap
        Dim lBmp As System.Drawing.Bitmap
        Dim lAttributes As System.ComponentModel.AttributeCollection

        ' The first ToolboxBitmapAttribute seen by TypeDescriptor decides the result. If its image
        ' is Nothing the search stops with no bitmap, and later attributes are not tried.
        If pComponent Is Nothing = False Then

            ' Try the ToolBoxBitmapAttribute
            lAttributes = System.ComponentModel.TypeDescriptor.GetAttributes(pComponent)
            If lAttributes Is Nothing = False Then

                For Each lAttribute As System.Attribute In lAttributes

                    If TypeOf lAttribute Is System.Drawing.ToolboxBitmapAttribute Then
                        Dim lToolBoxBitmap As System.Drawing.ToolboxBitmapAttribute
                        Dim lImage As System.Drawing.Image
                        lToolBoxBitmap = DirectCast(lAttribute, System.Drawing.ToolboxBitmapAttribute)
                        lImage = lToolBoxBitmap.GetImage(pComponent)
                        If lImage Is Nothing Then Exit For
                        ' The image is copied into a new Bitmap so that the caller owns, and can
                        ' dispose, an object of the declared return type.
                        lBmp = New System.Drawing.Bitmap(lImage)
                        Exit For
                    End If

                Next lAttribute
            End If
        End If

        Return lBmp
    End Function

    ' -------------------------------------------------------------------------
    '   Get the bitmap associated with a type
    ' -------------------------------------------------------------------------

    Private Overloads Shared Function GetToolBoxBitmap(ByVal pType As System.Type) As System.Drawing.Bitmap
        ' Reads the first ToolboxBitmapAttribute on the type, including inherited ones, and copies
        ' its image into a new Bitmap. With no attribute or no image the result is Nothing.
        Dim lBmp As System.Drawing.Bitmap
        Dim lAttributes() As System.Object
        Dim lImage As System.Drawing.Image

        If pType Is Nothing = False Then
            ' Try the ToolBoxBitmapAttribute
            lAttributes = pType.GetCustomAttributes(GetType(System.Drawing.ToolboxBitmapAttribute), True)
            If lAttributes Is Nothing = False Then
                If lAttributes.Length > 0 Then
                    Dim lToolBoxBitmap As System.Drawing.ToolboxBitmapAttribute
                    lToolBoxBitmap = CType(lAttributes(0), System.Drawing.ToolboxBitmapAttribute)
                    lImage = lToolBoxBitmap.GetImage(pType)
                    If lImage Is Nothing = False Then
                        lBmp = New System.Drawing.Bitmap(lImage)
                    End If
                End If
            End If
        End If

        Return lBmp
    End Function

    ' -------------------------------------------------------------------------
    '   Return the bitmap associated to an object if any
    '   Check if the object is an IComponent or if may be converted to an
    '   IComponent
    ' -------------------------------------------------------------------------

    Private Overloads Shared Function GetToolBoxBimap(ByVal pObject As Object) As System.Drawing.Bitmap
        ' Only IComponent objects can yield a bitmap here. The instance's TypeDescriptor
        ' attributes come first, and then the attribute declared on its runtime type.
        Dim lBmp As System.Drawing.Bitmap
        Dim lComponent As System.ComponentModel.IComponent

        If pObject Is Nothing = False Then

            If TypeOf pObject Is System.ComponentModel.IComponent Then

                ' Get the bitmap of a component
                lComponent = DirectCast(pObject, System.ComponentModel.IComponent)
                lBmp = GetComponentBitmap(lComponent)

                If lBmp Is Nothing Then

                    ' Use the attribute of the type of the component
                    Dim lType As System.Type
                    lType = pObject.GetType()
                    lBmp = GetToolBoxBitmap(lType)
                End If
            End If
        End If

        Return lBmp
    End Function

    ' -------------------------------------------------------------------------
    '   Return the bitmap associated with a type
    ' -------------------------------------------------------------------------

    Private Overloads Shared Function GetBitmap(ByVal pType As System.Type) As System.Drawing.Bitmap
        ' The result is Nothing when neither the attribute nor a resource provides a bitmap.
        ' IsToolboxVisible uses that to hide the type.
        Dim lBmp As System.Drawing.Bitmap

        ' Strategy:
        ' First the attribute of the type, then the resources of its assembly

        lBmp = GetToolBoxBitmap(pType)
        If lBmp Is Nothing Then lBmp = GetResourceBitmap(pType)

        Return lBmp
    End Function

    ' -------------------------------------------------------------------------
    '   Get the bitmap suffix from the application config file
    '   Returns "" if there is an error
    ' -------------------------------------------------------------------------

    Private Shared Function GetBitmapSuffix() As String
        ' Reads the "bitmapSuffix" value of the "system.drawing" configuration section. Any
        ' failure, including a missing section (the cast yields Nothing and the next access
        ' throws), gives "", which callers treat as "no suffix configured".
        Dim lSection As System.Configuration.ConfigurationSection
        Dim lObject As Object
        Dim lSuffix As String = ""

        Try
            lObject = System.Configuration.ConfigurationManager.GetSection("system.drawing")
            lSection = DirectCast(lObject, System.Configuration.ConfigurationSection)
            lSuffix = lSection.ElementInformation.Properties("bitmapSuffix").Value.ToString
        Catch ex As System.Exception

            ' Error
        End Try
        Return lSuffix
    End Function

    ' -------------------------------------------------------------------------
    '   Get the satellite assembly containing the resources
    '   Satellite assembly  : Project name + suffix
    '   Same AssemblyVersion PublicKeyToken Key Culture 
    ' -------------------------------------------------------------------------

    Private Shared Function GetSatelliteAssembly(ByVal pAssembly As System.Reflection.Assembly, _
                                                 ByVal pSuffix As String) As System.Reflection.Assembly
        ' The satellite is looked up under the original assembly name with the suffix appended,
        ' keeping the version, culture and public key token of the original.
        Dim lName As System.Reflection.AssemblyName
        Dim lAssembly As System.Reflection.Assembly

        lName = pAssembly.GetName()
        lName.Name = lName.Name & pSuffix
        ' Clearing the processor architecture keeps it from constraining which assembly the loader
        ' accepts.
        lName.ProcessorArchitecture = System.Reflection.ProcessorArchitecture.None

        ' If the assembly cannot be loaded, lAssembly stays Nothing.
        Try
            lAssembly = System.Reflection.Assembly.Load(lName)
        Catch ex As System.Exception

            ' Assembly not found
        End Try

        Return lAssembly
    End Function

    ' -------------------------------------------------------------------------
    '   Get the bitmap from the resources of the assembly of a type
    ' -------------------------------------------------------------------------

    Private Shared Function GetResourceBitmap(ByVal pType As System.Type) As System.Drawing.Bitmap
        ' The resource name is always the type's full name plus ".bmp". The marker attributes on
        ' the type's assembly choose between a suffixed resource name in the same assembly and the
        ' plain name in a suffixed satellite assembly, and an empty suffix skips both.
        Dim lAssembly As System.Reflection.Assembly
        Dim lFullName As String
        Dim lSuffix As String
        Dim lBmp As System.Drawing.Bitmap
        Dim lSatelliteAssembly As System.Reflection.Assembly

        If pType Is Nothing = False Then

            ' Get the assembly associated with the type
            lAssembly = pType.Assembly
            lFullName = pType.FullName

            ' Look for a bitmap with the full name of the type

            If AssemblyScanner.HasCustomAttribute(lAssembly, "System.Drawing.BitmapSuffixInSameAssemblyAttribute") Then
                lSuffix = GetBitmapSuffix()
                If lSuffix <> "" Then
                    Dim lFileName As String
                    ' For example, the type "MyLib.Grid" with the suffix "Custom" looks for the
                    ' resource "MyLib.GridCustom.bmp" in the type's own assembly.
                    lFileName = lFullName & lSuffix
                    lBmp = GetBitmap(lAssembly, lFileName)
                End If
            ElseIf AssemblyScanner.HasCustomAttribute(lAssembly, "System.Drawing.BitmapSuffixInSatelliteAssemblyAttribute") Then
                lSuffix = GetBitmapSuffix()
                If lSuffix <> "" Then
                    ' In the satellite case only the assembly name gets the suffix; the resource
                    ' is still "MyLib.Grid.bmp".
                    lSatelliteAssembly = GetSatelliteAssembly(lAssembly, lSuffix)
                    If lSatelliteAssembly Is Nothing = False Then
                        lBmp = GetBitmap(lSatelliteAssembly, lFullName)
                    End If
                End If
            End If

            ' The plain "FullName.bmp" resource in the type's own assembly is the last fallback,
            ' tried whenever the suffix-based lookups produced nothing.
            If lBmp Is Nothing Then

                ' Look for FullName.bmp in the assembly of the type
                lBmp = GetBitmap(pType.Assembly, lFullName)
            End If
        End If

        Return lBmp
    End Function

    ' -------------------------------------------------------------------------
    '   Get the bitmap associated with a type
    '   pAssembly: Assembly containing the bitmap
    '   pName: Full name of the object associated with the bitmap
    ' -------------------------------------------------------------------------

    Private Overloads Shared Function GetBitmap(ByVal pAssembly As System.Reflection.Assembly, _
                                                ByVal pName As String) As System.Drawing.Bitmap
        ' ".bmp" is appended to pName, so callers pass the bare resource name. A missing resource
        ' returns Nothing without an error, and any failure while reading or decoding the stream
        ' is caught and also gives Nothing.
        Dim lBmp As System.Drawing.Bitmap
        Dim lStream As System.IO.Stream

        If pAssembly Is Nothing = False Then

            Try
                lStream = pAssembly.GetManifestResourceStream(pName & ".bmp")
                If lStream Is Nothing = False Then
                    lBmp = New System.Drawing.Bitmap(lStream)
                End If
            Catch ex As System.Exception
                ' Bitmap not found
            End Try

        End If

        Return lBmp
    End Function

#End Region


End Class
