' Wraps a design-time object (a Windows Forms control, a web control or any other component) so
' the add-in can read its type, geometry, name, text and tab index, and change its properties
' through the designer. Property work is layered: FindProperty resolves a PropertyDescriptor from
' TypeDescriptor, GetPropertyValue reads it, and SetPropertyValue brackets TrySetPropertyValue
' (with ConvertValue or CreateCompositeValue) between component change notifications.
' ArrangeChildren builds a flat or nested list of child wrappers from the control collection and
' designer-reported children, then filters, sorts and stamps Index, SortKey, Position and Note on
' each. Tab-index capability and Parent are computed on first use and cached in fields. Wrappers
' created from this one share its DesignerContext.
Imports System.CodeDom
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Stores information about a control or a component
''' </summary>
Friend Class ControlWrapper

#Region "Private Fields"
    ''' <summary>
    ''' Host used for messages, resource strings and building child item lists; it is handed on to
    ''' every wrapper this class creates.
    ''' </summary>
    Private _addInHost As AddInHost
    Private _designerContext As DesignerContext
    ''' <summary>
    ''' Tab-index path written by ArrangeChildren, such as "3,1" for a child with tab index 1 inside
    ''' a parent with tab index 3.
    ''' </summary>
    Private _note As String
    Private _component As Object
    ''' <summary>
    ''' Created empty on first read of Children; a parent's ArrangeChildren in nested scope fills it
    ''' with this item's accepted descendants.
    ''' </summary>
    Private _children As NamedItemList
    ''' <summary>
    ''' Nesting depth assigned by ArrangeChildren from its level argument; top-level items get the
    ''' level of the first call.
    ''' </summary>
    Private _index As Integer
    ''' <summary>
    ''' Both names are set once in the constructor and stay empty strings when the component is
    ''' Nothing or its type cannot be resolved.
    ''' </summary>
    Private _typeFullName As String
    Private _assemblyName As String
    ''' <summary>
    ''' Cached result of FindParent; a Nothing result is not cached, so a parentless wrapper
    ''' searches again on each Parent read.
    ''' </summary>
    Private _parent As ControlWrapper
    ''' <summary>
    ''' Nothing means the value has not been computed yet; after the first read of CanHaveTabIndex
    ''' or CanWriteTabIndex the result stays fixed for the life of this wrapper, since nothing here
    ''' resets it.
    ''' </summary>
    Private _canHaveTabIndex As Boolean?
    Private _canWriteTabIndex As Boolean?
    ''' <summary>
    ''' Zero-based order among accepted siblings; ArrangeChildren writes it only in ByTabOrder mode,
    ''' so in other modes it keeps any earlier value.
    ''' </summary>
    Private _sortKey As Integer
    ''' <summary>
    ''' Tab index recorded by ArrangeChildren; -1 when the component cannot have a tab index.
    ''' </summary>
    Private _position As Integer
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="host"></param>
    ''' <param name="component"></param>
    ''' <param name="context"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal host As AddInHost, ByVal component As Object, ByVal context As DesignerContext)
        _addInHost = host
        _component = component

        ' Empty strings rather than Nothing let IsDataGrid, IsSameType and the Select Case type
        ' matches compare without null checks.
        _typeFullName = ""
        _assemblyName = ""

        ' Get the component type and assembly name
        If Not _component Is Nothing Then
            ' The type comes from ReflectionHelper.GetObjectType, while ComponentType uses GetType
            ' directly; the names stored here are the ones used by type-name matches such as
            ' IsDataGrid and GetLayoutRootItems.
            Dim t As Type = ReflectionHelper.GetObjectType(_component)
            If Not t Is Nothing Then
                _typeFullName = t.FullName
                _assemblyName = t.Assembly.GetName.Name
            End If
        End If

        ' Get the designer context for this component
        If context Is Nothing Then
            ' A context passed in is reused, which is how child, sibling and parent wrappers share
            ' one; a derived context may still be Nothing for an unsited component, and members
            ' that need it then fall back to their default results.
            context = Me.CreateDesignerContext()
        End If
        _designerContext = context
    End Sub
#End Region

#Region "Public functions"
    Friend ReadOnly Property DesignerContext() As DesignerContext
        Get
            Return _designerContext
        End Get
    End Property

    ''' <summary>
    ''' Returns true if the Tag property contains the specified string
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function TagContains(ByVal key As String) As Boolean
        ' The check is a plain substring search on the tag's ToString, so key "ab" is found in tag
        ' "xaby"; an empty key matches any non-null tag because IndexOf returns 0.
        Dim bContains As Boolean = False
        If Not _component Is Nothing Then

            ' Read the tag
            Dim oTag As Object = Me.GetPropertyValueByName("Tag")

            If oTag IsNot Nothing Then
                ' Check if key is present in the tag
                Dim sTag As String = oTag.ToString
                If sTag.IndexOf(key) <> -1 Then
                    bContains = True
                End If
            End If
        End If
        Return bContains
    End Function

    ''' <summary>
    ''' Creates the designer context from the site of the component
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateDesignerContext() As DesignerContext
        ' For a component with no site, Site is Nothing and the GetService call throws; that
        ' exception is swallowed unless FilterHelper treats it as fatal, and the function returns
        ' Nothing.
        Dim oComponent As IComponent = AsComponent
        Dim designerHost As IDesignerHost
        Dim context As DesignerContext = Nothing
        If Not oComponent Is Nothing Then
            Try
                ' Get the designer host
                designerHost = _
                    CType(oComponent.Site.GetService( _
                    GetType(IDesignerHost)), IDesignerHost)
                ' If the site offers no IDesignerHost, the context is still built, with a Nothing
                ' host.
                context = New DesignerContext(_addInHost, designerHost, ExecutionFlags.None)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If
        Return context
    End Function

    ''' <summary>
    ''' Returns true if the control is a GroupBox
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsGroupBox() As Boolean
        ' TypeOf also matches subclasses, so a class derived from GroupBox counts; the same holds
        ' for every Is* check below that uses TypeOf.
        Dim bIsGroupBox As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is GroupBox Then
            bIsGroupBox = True
        End If
        Return bIsGroupBox
    End Function

    ''' <summary>
    ''' Bring the control in front of other controls
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub BringToFront()
        ' Non-control components are left untouched; the z-order change is made on the control
        ' itself.
        Dim ctrl As Control = AsControl
        If ctrl IsNot Nothing Then
            ctrl.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Send the control behind other controls
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SendToBack()
        Dim ctrl As Control = AsControl
        If Not ctrl Is Nothing Then
            ctrl.SendToBack()
        End If
    End Sub

    ''' <summary>
    ''' Returns true if this control is a Form
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsForm() As Boolean
        Dim bIsForm As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is Form Then
            bIsForm = True
        End If
        Return bIsForm
    End Function

    ''' <summary>
    ''' Returns the next control in tab order inside this control,
    ''' starting from the specified control
    ''' </summary>
    ''' <param name="ctrlWrapper"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetNextSibling(ByVal ctrlWrapper As ControlWrapper) As ControlWrapper
        ' Walks forward in tab order among this control's descendants, starting after the given
        ' control, and wraps the result with the shared context and host. Returns Nothing when
        ' this component or the start component is not a Control, or when Control.GetNextControl
        ' finds no further control.
        Dim nextControl As Control
        Dim ctrl As Control
        Dim startControl As Control
        Dim nextWrapper As ControlWrapper = Nothing
        If _component IsNot Nothing AndAlso TypeOf _component Is Control Then
            ctrl = Me.AsControl
            If Not ctrl Is Nothing Then
                ' ctrlWrapper is dereferenced without a check, so it must not be Nothing.
                startControl = ctrlWrapper.AsControl
                If Not startControl Is Nothing Then
                    nextControl = ctrl.GetNextControl(startControl, True)
                    If Not nextControl Is Nothing Then
                        nextWrapper = New ControlWrapper(_addInHost, nextControl, _designerContext)
                    End If
                End If
            End If
        End If
        Return nextWrapper
    End Function

    ''' <summary>
    ''' Returns true if the control is a button
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsButton() As Boolean
        Dim bIsButton As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is Button Then
            bIsButton = True
        End If
        Return bIsButton
    End Function

    ''' <summary>
    ''' Returns true if the control is a PictureBox
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsPictureBox() As Boolean
        Dim bIsPictureBox As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is PictureBox Then
            bIsPictureBox = True
        End If
        Return bIsPictureBox
    End Function

    ''' <summary>
    ''' Returns true if the control is a StatusBar
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsStatusBar() As Boolean
        Dim bIsStatusBar As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is StatusBar Then
            bIsStatusBar = True
        End If
        Return bIsStatusBar
    End Function

    ''' <summary>
    ''' Returns true if the control is a ToolBar
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsToolBar() As Boolean
        Dim bIsToolbar As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is ToolBar Then
            bIsToolbar = True
        End If
        Return bIsToolbar
    End Function

    ''' <summary>
    ''' Returns true if the control is a Panel
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsPanel() As Boolean
        Dim bIsPanel As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is Panel Then
            bIsPanel = True
        End If
        Return bIsPanel
    End Function

    ''' <summary>
    ''' Returns true if the control is a ListView
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsListView() As Boolean
        Dim bIsListview As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is ListView Then
            bIsListview = True
        End If
        Return bIsListview
    End Function

    ''' <summary>
    ''' Returns true if the control is a ListBox
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsListBox() As Boolean
        Dim bIsListbox As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is ListBox Then
            bIsListbox = True
        End If
        Return bIsListbox
    End Function

    ''' <summary>
    ''' Returns true if the control is a CheckedListBox
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsCheckedListBox() As Boolean
        Dim bIsCheckedListBox As Boolean = False
        If _component IsNot Nothing AndAlso TypeOf _component Is CheckedListBox Then
            bIsCheckedListBox = True
        End If
        Return bIsCheckedListBox
    End Function

    ''' <summary>
    ''' Returns true if the control is a datagrid
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsDataGrid() As Boolean
        Dim bIsDataGrid As Boolean = False
        If Not _component Is Nothing Then
            If TypeOf _component Is DataGrid Then
                bIsDataGrid = True
            ElseIf _typeFullName <> "" AndAlso _typeFullName.EndsWith("Grid") Then
                bIsDataGrid = True
            End If
        End If
        Return bIsDataGrid
    End Function

    ''' <summary>
    ''' Returns true if the control is a TabControl
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsTabControl() As Boolean
        Dim bIsTabControl As Boolean = False
        If Not _component Is Nothing AndAlso TypeOf _component Is TabControl Then
            bIsTabControl = True
        End If
        Return bIsTabControl
    End Function

    ''' <summary>
    ''' Returns true if the control is a Label
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsLabel() As Boolean
        Dim bIsLabel As Boolean = False
        If Not _component Is Nothing Then
            If TypeOf _component Is Label Then
                bIsLabel = True
            ElseIf TypeOf _component Is LinkLabel Then
                bIsLabel = True
            End If
        End If
        Return bIsLabel
    End Function

    ''' <summary>
    ''' Returns true if the control is a CheckBox
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsCheckBox() As Boolean
        Dim bIsCheckBox As Boolean = False
        If Not _component Is Nothing AndAlso TypeOf _component Is CheckBox Then
            bIsCheckBox = True
        End If
        Return bIsCheckBox
    End Function

    ''' <summary>
    ''' Returns true if the control is a RadioButton
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsRadioButton() As Boolean
        Dim bIsRadioButton As Boolean = False
        If Not _component Is Nothing AndAlso TypeOf _component Is RadioButton Then
            bIsRadioButton = True
        End If
        Return bIsRadioButton
    End Function

    ''' <summary>
    ''' Determine if two controls have the same type
    ''' </summary>
    ''' <param name="compare"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsSameType(ByVal compare As ControlWrapper) As Boolean
        Dim bIsSameType As Boolean = False
        ' Compares the full names taken in the constructor, so two wrappers whose type could not
        ' be resolved (both names empty) count as the same type.
        If Not compare Is Nothing AndAlso Me.TypeFullName = compare.TypeFullName Then
            bIsSameType = True
        End If
        Return bIsSameType
    End Function

    ''' <summary>
    ''' Gets the control size
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function VisualSize() As System.Drawing.Size
        Dim ctrl As Control = AsControl
        ' For a non-control the uninitialised Size structure is returned, which is 0 by 0.
        Dim oControlSize As System.Drawing.Size
        If Not ctrl Is Nothing Then
            oControlSize = ctrl.Size
        End If
        Return oControlSize
    End Function

    ''' <summary>
    ''' Gets the control client size
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ClientSize() As System.Drawing.Size
        Dim ctrl As Control
        Dim oControlSize As New System.Drawing.Size(0, 0)
        ctrl = AsControl
        If Not ctrl Is Nothing Then
            oControlSize = ctrl.ClientSize
        End If
        Return oControlSize
    End Function

    Friend Property Anchor() As AnchorStyles
        Get
            Dim ctrl As Control
            Dim eAnchor As AnchorStyles = AnchorStyles.None
            ctrl = Me.AsControl
            If Not ctrl Is Nothing Then
                eAnchor = ctrl.Anchor
            End If
            Return eAnchor
        End Get

        Set(ByVal value As AnchorStyles)
            Dim ctrl As Control = Me.AsControl
            If Not ctrl Is Nothing Then
                ctrl.Anchor = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the preferred size for this control. The DefaultSize property is
    ''' read through reflection because it is not public.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetPreferredSize() As System.Drawing.Size
        ' Controls with AutoSize on report PreferredSize; everything else falls back to the
        ' DefaultSize property, which is protected on Control, so NonPublic is included in the
        ' binding flags.
        Dim sizeFound As Boolean = False
        Dim oControl As Control
        Dim oDefaultSize As System.Drawing.Size = New System.Drawing.Size(0, 0)
        If Not _component Is Nothing Then

            oControl = Me.AsControl
            If Not oControl Is Nothing AndAlso oControl.AutoSize Then
                oDefaultSize = oControl.PreferredSize
                sizeFound = True
            End If

            If Not sizeFound Then
                ' Other components don't necessarily have this property
                Try
                    ' When the type has no DefaultSize, GetProperty returns Nothing and the
                    ' GetValue call throws; the empty Catch then leaves the 0 by 0 result.
                    Dim oSizeProperty As PropertyInfo = _component.GetType.GetProperty("DefaultSize", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    oDefaultSize = CType(oSizeProperty.GetValue(_component, Nothing), System.Drawing.Size)
                Catch ex As Exception
                End Try
            End If
        End If
        Return oDefaultSize
    End Function

    ''' <summary>
    ''' Gets the control left
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property Left() As Integer
        Get
            Dim oControl As Control
            ' Non-control components read as 0 in Left, Top, Right, Bottom, Width and Height, and
            ' the setters silently do nothing for them.
            Dim nLeft As Integer = 0
            oControl = AsControl
            If Not oControl Is Nothing Then
                nLeft = oControl.Left
            End If
            Return nLeft
        End Get

        Set(ByVal value As Integer)
            Dim oControl As Control = AsControl
            If Not oControl Is Nothing Then
                oControl.Left = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the control top
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property Top() As Integer
        Get
            Dim oControl As Control
            Dim nTop As Integer = 0
            oControl = AsControl
            If Not oControl Is Nothing Then
                nTop = oControl.Top
            End If
            Return nTop
        End Get

        Set(ByVal value As Integer)
            Dim oControl As Control = AsControl
            If Not oControl Is Nothing Then
                oControl.Top = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the control right
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Right() As Integer
        Get
            Dim oControl As Control
            Dim nRight As Integer = 0
            oControl = AsControl
            If Not oControl Is Nothing Then
                ' Control.Right is Left plus Width, so a control at Left 10 with Width 75 reports
                ' 85.
                nRight = oControl.Right
            End If
            Return nRight
        End Get
    End Property

    ''' <summary>
    ''' Gets the control bottom
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Bottom() As Integer
        Get
            Dim oControl As Control
            Dim nBottom As Integer = 0
            oControl = AsControl
            If Not oControl Is Nothing Then
                nBottom = oControl.Bottom
            End If
            Return nBottom
        End Get
    End Property

    ''' <summary>
    ''' Gets the control width
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property Width() As Integer
        Get
            Dim oControl As Control
            Dim nWidth As Integer = 0
            oControl = AsControl
            If Not oControl Is Nothing Then
                nWidth = oControl.Width
            End If
            Return nWidth
        End Get

        Set(ByVal value As Integer)
            Dim oControl As Control = AsControl
            If Not oControl Is Nothing Then
                oControl.Width = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the control height
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property Height() As Integer
        Get
            Dim oControl As Control
            Dim nHeight As Integer = 0
            oControl = AsControl
            If Not oControl Is Nothing Then
                nHeight = oControl.Height
            End If
            Return nHeight
        End Get

        Set(ByVal value As Integer)
            Dim oControl As Control = AsControl
            If Not oControl Is Nothing Then
                oControl.Height = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns true if the other wrapper holds the same component
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsSameComponent(ByVal other As ControlWrapper) As Boolean
        Dim bIsSame As Boolean = False
        If Not _component Is Nothing AndAlso Not other Is Nothing Then
            Dim oOther As Object = other.Component
            ' Uses reference identity, so two distinct wrappers built around the same control,
            ' such as one from GetNextSibling, compare as the same component.
            If Not oOther Is Nothing AndAlso oOther Is _component Then
                bIsSame = True
            End If
        End If
        Return bIsSame
    End Function

    ''' <summary>
    ''' Gets a reference to the ISite object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Site() As ISite
        Get
            Dim oComponent As IComponent
            Dim oSite As ISite = Nothing
            oComponent = AsComponent
            If Not oComponent Is Nothing Then
                ' Nothing both for components that are not IComponent and for unsited ones.
                oSite = oComponent.Site
            End If
            Return oSite
        End Get
    End Property

    ''' <summary>
    ''' Returns the mnemonic of the control text
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Mnemonic() As String
        Get
            Dim sText As String
            Dim sMnemonic As String = ""
            ' Goes through GetTextValue, so a component whose text property is not browsable and
            ' writable always has an empty mnemonic.
            sText = GetTextValue()
            sMnemonic = ExtractMnemonic(sText)
            Return sMnemonic
        End Get
    End Property

    Private Function ExtractMnemonic(ByVal sCaption As String) As String
        Dim nMnemonicPos As Integer
        Dim sMnemonic As String = ""
        If sCaption <> "" Then
            ' Only the first ampersand counts and the next character is returned as is: "&File"
            ' gives "F", "A && B" gives "&", and "Save &" gives "" because the ampersand is the
            ' last character.
            nMnemonicPos = sCaption.IndexOf("&")
            If nMnemonicPos >= 0 AndAlso nMnemonicPos < sCaption.Length - 1 Then
                sMnemonic = sCaption.Substring(nMnemonicPos + 1, 1)
            End If
        End If
        Return sMnemonic
    End Function

    Friend Function IsWorkflowActivity() As Boolean
        Dim bIsActivity As Boolean = False

        If Not _component Is Nothing Then
            Dim t As Type = _component.GetType
            ' Checked by type name through ReflectionHelper.DerivesFromTypeName rather than with
            ' TypeOf.
            bIsActivity = ReflectionHelper.DerivesFromTypeName(t, "System.Workflow.ComponentModel.Activity")
        End If

        Return bIsActivity
    End Function

    ''' <summary>
    ''' Returns true if this control is an ASP.NET control or a report control
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsWebOrReportControl() As Boolean
        Dim bIsWebOrReport As Boolean = False

        If Not _component Is Nothing Then

            ' True for any web control; otherwise the designer decides. A designer that is a
            ' System.Windows.Forms.Design.ControlDesigner, or one whose type derives by name from
            ' the report ControlDesigner type, also yields True.
            If TypeOf _component Is System.Web.UI.Control Then
                bIsWebOrReport = True
            ElseIf Not _designerContext Is Nothing Then
                Dim oDesigner As Object = _designerContext.GetDesigner(_component)
                If Not oDesigner Is Nothing Then
                    If TypeOf oDesigner Is System.Windows.Forms.Design.ControlDesigner Then
                        bIsWebOrReport = True
                    Else
                        ' Check the report designer
                        Dim oType As Type = oDesigner.GetType
                        If ReflectionHelper.DerivesFromTypeName(oType, "Microsoft.ReportDesigner.Design.ControlDesigner") Then
                            bIsWebOrReport = True
                        End If
                    End If
                End If
            End If
        End If
        Return bIsWebOrReport
    End Function

    ''' <summary>
    ''' Returns true if this control is the root component
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsDesignerRoot() As Boolean
        Dim bIsRootComponent As Boolean = False
        If Not _designerContext Is Nothing Then
            Dim root As ControlWrapper = _designerContext.RootComponent
            ' Identity comparison against the component held by the context's root wrapper;
            ' without a context the result is always False.
            If Not root Is Nothing AndAlso Not _component Is Nothing AndAlso _component Is root.Component Then
                bIsRootComponent = True
            End If
        End If
        Return bIsRootComponent
    End Function

    ''' <summary>
    ''' Get a property value
    ''' </summary>
    ''' <param name="pd"></param>
    ''' <param name="objComponent"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetPropertyValue(ByVal pd As PropertyDescriptor, ByVal objComponent As Object) As Object
        ' Returns Nothing both when the value is Nothing and when the getter threw a non-fatal
        ' exception, so callers cannot tell these cases apart.
        Dim value As Object = Nothing
        If Not objComponent Is Nothing AndAlso Not pd Is Nothing Then
            Try
                value = pd.GetValue(objComponent)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If
        Return value
    End Function

    Private Shared Sub ShowAssignmentError(ByVal host As AddInHost, ByVal controlName As String, _
            ByVal propertyName As String, ByVal value As Object, ByVal errorDetail As String)
        Dim sMessage As String
        Dim sValue As String
        If value Is Nothing Then
            sValue = ""
        Else
            sValue = value.ToString
        End If
        ' The resource string receives the value text, the property name and the control name as
        ' its format arguments; a Nothing value is shown as an empty string.
        sMessage = host.GetString("MsgPropertyValueAssignationFailed", sValue, propertyName, controlName)
        If errorDetail <> "" Then
            ' Detail, when given, is appended after a blank line.
            sMessage = sMessage & vbCrLf & vbCrLf & errorDetail
        End If

        ' Display the error message
        host.ShowMessage(sMessage, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Returns true if the component is valid and its properties can be changed
    ''' </summary>
    ''' <param name="component"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function IsValidComponent(ByVal component As Object) As Boolean
        Dim bIsValid As Boolean = False
        ' An IComponent must be sited to count as valid, while any other non-null object is
        ' accepted; SetPropertyValue relies on this to read the site without a null check.
        If Not component Is Nothing Then
            ' Component must be sited
            If TypeOf component Is IComponent Then
                Dim componentSite As ISite = DirectCast(component, IComponent).Site
                If componentSite Is Nothing Then
                    Return bIsValid
                End If
                bIsValid = True
            Else
                bIsValid = True
            End If
        End If
        Return bIsValid
    End Function

    Private Shared Function TrySetPropertyValue(ByVal pd As PropertyDescriptor, _
        ByVal component As Object, ByVal value As Object) As Boolean

        ' Sets the value and reads it back to decide success. Arrays always succeed; an equal
        ' read-back succeeds; a differing but non-null reference-type read-back also succeeds, as
        ' when the setter stores a copy. A differing value-type read-back or a Nothing read-back
        ' fails, so setting an Integer to 5 and reading 3 returns False.
        Dim bResult As Boolean = False

        If Not pd Is Nothing Then

            ' Make sure the property can be changed
            If pd.IsReadOnly Then
                ' A read-only property returns False without calling SetValue; exceptions thrown
                ' by SetValue are not caught here and reach SetPropertyValue.
                Return bResult
            End If

            Dim oModifiedValue As Object

            ' Get the current value
            Dim oOriginalValue As Object = GetPropertyValue(pd, component)

            ' Convert the value to the property type and assign it
            Dim oNewValue As Object = ConvertValue(pd, value, oOriginalValue)
            ' The current value is fetched first because ConvertValue may update an array property
            ' in place using it.
            pd.SetValue(component, oNewValue)

            ' Get the new value
            oModifiedValue = GetPropertyValue(pd, component)

            If pd.PropertyType.IsArray Then
                bResult = True
            ElseIf Object.Equals(oNewValue, oModifiedValue) Then
                bResult = True
            ElseIf Not oModifiedValue Is Nothing Then
                If oModifiedValue.GetType.IsValueType = False Then
                    bResult = True
                End If
            ElseIf Not oNewValue Is Nothing AndAlso oNewValue.GetType.IsValueType = False Then
                bResult = False
            End If
        End If

        Return bResult
    End Function

    Private Shared Function IsPropertyReadOnly(ByVal pd As PropertyDescriptor) As Boolean
        Dim bIsPropertyReadOnly As Boolean = False
        ' pd is dereferenced directly, so callers must pass a non-null descriptor.
        If pd.IsReadOnly Then
            bIsPropertyReadOnly = True
        End If
        Return bIsPropertyReadOnly
    End Function

#End Region

#Region "Private sub"

    ''' <summary>
    ''' Get the children of the component that the designer knows
    ''' </summary>
    ''' <param name="items"></param>
    ''' <param name="replaceChildren"></param>
    ''' <remarks></remarks>
    Private Sub CollectChildren(ByRef items As NamedItemList, ByRef replaceChildren As Boolean)
        ' Gathers children reported by the designer rather than by the control collection.
        ' replaceChildren is set to True only by the layout helpers, telling ArrangeChildren to
        ' discard the control-collection children in favour of these.
        Dim oChildDesigners As ICollection = Nothing
        Dim oItems As ICollection = Nothing

        ' For a Form, oItems stays Nothing, so no tables, columns or designer children are added
        ' here and its Controls collection, gathered by ArrangeChildren, is what counts.
        If TypeOf _component Is Form Then
            ' Only accept direct children
        ElseIf TypeOf _component Is DataSet Then
            ' DataSets and DataTables have no designer tree for their contents, so their Tables
            ' and Columns collections are used directly.
            oItems = DirectCast(_component, DataSet).Tables
        ElseIf TypeOf _component Is DataTable Then
            ' Only insert columns, but not rows
            oItems = DirectCast(_component, DataTable).Columns
        ElseIf _designerContext IsNot Nothing Then
            Dim componentList As List(Of IComponent)
            Dim treeDesigner As ITreeDesigner = TryCast(_designerContext.GetDesigner(_component), ITreeDesigner)
            If treeDesigner IsNot Nothing Then

                ' Get the tree designer children
                If TypeOf treeDesigner Is System.Windows.Forms.Design.ParentControlDesigner Then
                    GetLayoutRootItems(oItems, replaceChildren)
                Else
                    componentList = New List(Of IComponent)
                    ' Errors from the designer's Children getter are ignored, leaving an empty
                    ' list.
                    Try
                        oChildDesigners = treeDesigner.Children
                    Catch ex As Exception
                    End Try
                    If Not oChildDesigners Is Nothing Then
                        For Each oChildDesigner As IDesigner In oChildDesigners
                            componentList.Add(oChildDesigner.Component)
                        Next
                    End If
                    oItems = componentList

                    ' When the tree designer reports no children, the layout group and item types
                    ' get their children from their own properties instead.
                    If oItems.Count = 0 Then
                        GetLayoutGroupItems(oItems, replaceChildren)
                    End If
                End If
            End If
        End If

        ' The raw collection, possibly Nothing, is turned into wrappers that share this host and
        ' context.
        items = ToolboxHelper.BuildItemList(_addInHost, oItems, _designerContext)
    End Sub

    Private Sub GetLayoutRootItems(ByRef items As ICollection, ByRef replaceChildren As Boolean)
        ' Get the Root property of the layout control
        Dim oItemList As List(Of Object)
        Dim oRoot As Object
        ' Only the single full type name in the Case is handled; its Root property becomes the
        ' only child. A missing property makes GetProperty return Nothing, and the exception is
        ' not caught here.
        Select Case _typeFullName
            Case "DevExpress.XtraLayout.LayoutControl"
                oItemList = New List(Of Object)
                oRoot = _component.GetType.GetProperty("Root").GetValue(_component, Nothing)
                oItemList.Add(oRoot)
                items = oItemList
                replaceChildren = True
        End Select
    End Sub

    Private Sub GetActivityItems(ByRef items As ICollection, ByRef replaceChildren As Boolean)
        If Not _component Is Nothing Then
            Dim oActivities As Object
            Dim oComponentType As Type = _component.GetType
            ' For a type deriving by name from CompositeActivity, the Activities collection
            ' replaces the other children.
            If ReflectionHelper.DerivesFromTypeName(oComponentType, "System.Workflow.ComponentModel.CompositeActivity") Then
                oActivities = oComponentType.GetProperty("Activities").GetValue(_component, Nothing)
                items = DirectCast(oActivities, ICollection)
                replaceChildren = True
            End If
        End If
    End Sub

    Private Sub GetLayoutGroupItems(ByRef items As ICollection, ByRef replaceChildren As Boolean)
        Dim oItemList As List(Of Object)
        Dim oValue As Object
        ' A group exposes its Items collection, which is cast straight to ICollection; an item's
        ' child is the single value of its Control property, placed in a one-element list even
        ' when that value is Nothing.
        Select Case _typeFullName
            Case "DevExpress.XtraLayout.LayoutControlGroup"
                ' Get the items of the control group
                oValue = _component.GetType.GetProperty("Items").GetValue(_component, Nothing)
                items = DirectCast(oValue, ICollection)
                replaceChildren = True

            Case "DevExpress.XtraLayout.LayoutControlItem"
                ' Get the control of the layout item
                oItemList = New List(Of Object)
                oValue = _component.GetType.GetProperty("Control").GetValue(_component, Nothing)
                oItemList.Add(oValue)
                items = oItemList
                replaceChildren = True
        End Select
    End Sub

    ''' <summary>
    ''' Collects the children of the control, sorts them and numbers them
    ''' </summary>
    ''' <param name="components">Components of the designer</param>
    ''' <param name="allowedItems">Items that can be added</param>
    ''' <param name="scope"></param>
    ''' <param name="flags"></param>
    ''' <param name="sortMode"></param>
    ''' <param name="recurse"></param>
    ''' <param name="notePrefix"></param>
    ''' <param name="level"></param>
    ''' <param name="result"></param>
    ''' <remarks></remarks>
    Friend Sub ArrangeChildren(ByVal components As NamedItemList, ByVal allowedItems As NamedItemList, ByVal scope As Definitions.ChildScope, _
        ByVal flags As Definitions.ArrangeFlags, ByVal sortMode As Definitions.SortMode, ByVal recurse As Definitions.RecurseMode, _
        ByVal notePrefix As String, ByVal level As Integer, ByVal result As NamedItemList)

        ' Builds the ordered child list for this item and, when recursing, for every descendant.
        ' Candidates come from the control collection and the designer, are merged without
        ' duplicates, limited to allowedItems, sorted, then each accepted item is numbered and
        ' added to the target list.
        Dim bAccept As Boolean
        Dim bReplaceChildren As Boolean
        Dim controlItems As NamedItemList = Nothing
        Dim designerItems As NamedItemList = Nothing
        Dim items As NamedItemList
        Dim target As NamedItemList = Nothing
        Dim webControl As System.Web.UI.Control
        Dim ctrl As Control
        ' Captured before the designer check below can reset sortMode, so recursive calls still
        ' use the mode the caller asked for.
        Dim childSortMode As Definitions.SortMode = sortMode

        ' Only the top-level call normally passes Nothing here; recursive calls pass both lists
        ' down so they are computed once per arrangement.
        If components Is Nothing AndAlso _designerContext IsNot Nothing Then
            components = _designerContext.GetComponents
        End If
        If allowedItems Is Nothing AndAlso _designerContext IsNot Nothing Then
            allowedItems = _designerContext.ExpandNested(components)
        End If

        ' Windows Forms controls take precedence; the web control collection is used only when the
        ' component is not a Control.
        webControl = AsWebControl
        ctrl = AsControl
        If ctrl IsNot Nothing Then
            controlItems = ToolboxHelper.BuildItemList(_addInHost, ctrl.Controls, _designerContext)
        ElseIf webControl IsNot Nothing Then
            controlItems = ToolboxHelper.BuildItemList(_addInHost, webControl.Controls, _designerContext)
        End If

        ' Unless SkipDesignerChildren is set, designer children are collected. A replacing layout
        ' helper clears the control children, and any non-empty designer list forces SortMode.None
        ' at this level so the designer's order is kept.
        If (flags And Definitions.ArrangeFlags.SkipDesignerChildren) = 0 Then
            bReplaceChildren = False
            CollectChildren(designerItems, bReplaceChildren)
            If designerItems IsNot Nothing Then
                If bReplaceChildren AndAlso controlItems IsNot Nothing Then
                    controlItems.Clear()
                End If
                If designerItems.Count > 0 Then
                    sortMode = Definitions.SortMode.None
                End If
            End If
        End If

        ' Right-to-left applies only when the control itself is set to Yes; Inherit and
        ' non-controls are treated as left-to-right in the tab-order comparer.
        Dim eRightToLeft As RightToLeft
        If ctrl Is Nothing Then
            eRightToLeft = RightToLeft.No
        ElseIf ctrl.RightToLeft = RightToLeft.Yes Then
            eRightToLeft = RightToLeft.Yes
        Else
            eRightToLeft = RightToLeft.No
        End If

        ' Control children are added first, then designer children; an item present in both
        ' appears once, at its control-collection position, and only items found in allowedItems
        ' are kept.
        items = New NamedItemList
        AddMissingItems(controlItems, items, allowedItems)
        AddMissingItems(designerItems, items, allowedItems)

        Dim nTabIndex As Integer
        Dim nChildLevel As Integer
        Dim nSortKey As Integer
        Dim sNote As String = Nothing
        Dim sName As String
        Dim sChildPrefix As String

        If items.Count > 0 Then
            Select Case sortMode
                Case Definitions.SortMode.None
                Case Definitions.SortMode.BySortKey
                    items.Sort(New SortKeyComparer)
                Case Definitions.SortMode.ByTabOrder
                    items.Sort(New TabOrderComparer(eRightToLeft))
            End Select

            ' nSortKey counts accepted items only, so skipped siblings use up no numbers: of four
            ' items with the second rejected, the others get keys 0, 1 and 2.
            nSortKey = 0
            For Each item As ControlWrapper In items
                sName = item.Name
                ' Unnamed items are never accepted, and TabStopsOnly also rejects items for which
                ' CanHaveTabIndex is False.
                If sName = "" Then
                    bAccept = False
                Else
                    bAccept = True
                    If (flags And Definitions.ArrangeFlags.TabStopsOnly) = Definitions.ArrangeFlags.TabStopsOnly AndAlso Not item.CanHaveTabIndex Then
                        bAccept = False
                    End If
                    If bAccept Then
                        item.Index = level
                        If sortMode = Definitions.SortMode.ByTabOrder Then
                            item.SortKey = nSortKey
                        End If
                        nTabIndex = item.GetTabIndex()
                        item.Position = nTabIndex
                        ' The note extends the parent's path with this tab index: a top item with
                        ' tab index 3 gets "3", its child with index 1 gets "3,1", a grandchild
                        ' with index 0 gets "3,1,0"; items that cannot have a tab index contribute
                        ' "-1".
                        sNote = nTabIndex.ToString
                        If notePrefix <> "" Then
                            sNote = "," & sNote
                        End If
                        sNote = notePrefix & sNote
                        item.Note = sNote
                        result.Add(item)
                        nSortKey = nSortKey + 1
                    End If
                End If

                ' Rejected items are still descended into, but act as transparent: their children
                ' go to the same target at the same level with the same prefix. In flat scope
                ' every accepted descendant goes into result; in nested scope accepted children go
                ' into the item's own Children list.
                If recurse = Definitions.RecurseMode.Recursive Then
                    Select Case scope
                        Case Definitions.ChildScope.Flat
                            target = result
                        Case Definitions.ChildScope.Nested
                            If bAccept Then
                                target = item.Children
                            Else
                                target = result
                            End If
                    End Select
                    If bAccept Then
                        nChildLevel = level + 1
                        sChildPrefix = sNote
                    Else
                        nChildLevel = level
                        sChildPrefix = notePrefix
                    End If
                    ' The recursive call runs on the child wrapper, so it uses the child's own
                    ' control collection, designer children and right-to-left setting.
                    item.ArrangeChildren(components, allowedItems, scope, flags, childSortMode, Definitions.RecurseMode.Recursive, _
                        sChildPrefix, nChildLevel, target)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds the allowed items of the source list that are not yet in the target list
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="target"></param>
    ''' <param name="allowedItems"></param>
    ''' <remarks></remarks>
    Private Sub AddMissingItems(ByVal source As NamedItemList, ByVal target As NamedItemList, ByVal allowedItems As NamedItemList)
        ' allowedItems is dereferenced for every source item, so it must be non-null whenever
        ' source holds items.
        If source IsNot Nothing Then
            For Each item As ControlWrapper In source
                ' ContainsItem decides what counts as already added, which keeps an item from
                ' appearing twice when both the control collection and the designer report it.
                If target.ContainsItem(item) Then
                    ' Already added
                ElseIf allowedItems.ContainsItem(item) Then
                    target.Add(item)
                End If
            Next
        End If
    End Sub

#End Region

    Friend ReadOnly Property AssemblyName() As String
        Get
            Return _assemblyName
        End Get
    End Property

    Friend ReadOnly Property TypeFullName() As String
        Get
            Return _typeFullName
        End Get
    End Property

    ''' <summary>
    ''' Nesting level written by ArrangeChildren.
    ''' </summary>
    Friend Property Index() As Integer
        Get
            Return _index
        End Get
        Set(ByVal value As Integer)
            _index = value
        End Set
    End Property

    Friend ReadOnly Property Component() As Object
        Get
            Return _component
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the component is not an IComponent.
    ''' </summary>
    Friend ReadOnly Property AsComponent() As IComponent
        Get
            Dim oComponent As IComponent = Nothing
            If Not _component Is Nothing AndAlso TypeOf _component Is IComponent Then
                oComponent = DirectCast(_component, IComponent)
            End If
            Return oComponent
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the component is not a Windows Forms Control; most geometry members below rely
    ''' on this to fall back to defaults.
    ''' </summary>
    Friend ReadOnly Property AsControl() As Control
        Get
            Dim oControl As Control = Nothing
            If Not _component Is Nothing AndAlso TypeOf _component Is Control Then
                oControl = DirectCast(_component, Control)
            End If
            Return oControl
        End Get
    End Property

    Friend Function GetAccessModifier() As AddInSupport.AccessLevel
        Dim eAccess As AddInSupport.AccessLevel = AddInSupport.AccessLevel.NotSet
        Dim eModifiers As MemberAttributes
        ' Modifiers is a designer-supplied property holding MemberAttributes; NotSet is returned
        ' when it is absent or holds another type.
        Dim oModifiers As Object = GetPropertyValueByName("Modifiers")
        If TypeOf oModifiers Is MemberAttributes Then
            eModifiers = CType(oModifiers, MemberAttributes)
            eAccess = FilterHelper.ToAccessModifier(eModifiers)
        End If
        Return eAccess
    End Function

    Friend Function SetAccessModifier(ByVal access As AddInSupport.AccessLevel) As Boolean
        Dim bResult As Boolean
        ' NotSet is never written and returns False; any other level is converted and set with
        ' errors shown to the user.
        If access <> AddInSupport.AccessLevel.NotSet Then
            Dim eModifiers As MemberAttributes = FilterHelper.ToMemberAttributes(access)
            bResult = SetPropertyValue("Modifiers", eModifiers, Definitions.UpdateMode.ShowErrors)
        End If
        Return bResult
    End Function

    Private Function ComputeCanWriteTabIndex() As Boolean
        ' Only checks that a TabIndex property exists and is not read-only; browsability is not
        ' required here.
        Dim bResult As Boolean = IsPropertyWritable("TabIndex")
        Return bResult
    End Function

    ''' <summary>
    ''' An unnamed component never has a tab index. Otherwise a browsable TabIndex property is
    ''' enough; failing that, a non-root component whose designer is a ParentControlDesigner
    ''' qualifies, unless its type name starts with "C1".
    ''' </summary>
    Private Function ComputeCanHaveTabIndex() As Boolean
        Dim bResult As Boolean = False
        If Not _component Is Nothing Then
            Dim oType As Type
            Dim oDesigner As IDesigner

            Dim sName As String = Name()
            If sName = "" Then
                Return bResult
            End If

            If IsPropertyBrowsable("TabIndex") Then
                bResult = True
            ElseIf Not IsDesignerRoot() AndAlso Not _designerContext Is Nothing Then
                ' Controls with a parent control designer
                oDesigner = _designerContext.GetDesigner(_component)
                If Not oDesigner Is Nothing AndAlso TypeOf oDesigner Is System.Windows.Forms.Design.ParentControlDesigner Then
                    ' Cannot be Nothing here because _component was checked above.
                    oType = ComponentType()
                    If oType.Name.StartsWith("C1") Then
                        Return bResult
                    End If
                    bResult = True
                End If
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Returns true if the name property of the control can be changed
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsNameWritable() As Boolean
        ' The property is "ID" for web controls and "Name" otherwise; an empty name, returned only
        ' when the component is Nothing, makes the result False.
        Dim bIsWritable As Boolean = False
        Dim sPropertyName As String = GetNameProperty()
        If sPropertyName <> "" Then
            bIsWritable = IsPropertyWritable(sPropertyName)
        End If
        Return bIsWritable
    End Function

    Friend Function GetTabIndex() As Integer
        Dim ctrl As Control

        ' Get the value
        Dim nTabIndex As Integer = -1
        ' The value is read only from Control.TabIndex, so a non-control component returns -1 even
        ' when CanHaveTabIndex is True for it.
        If Not _component Is Nothing AndAlso CanHaveTabIndex Then
            ctrl = AsControl
            If Not ctrl Is Nothing Then
                nTabIndex = ctrl.TabIndex
            End If
        End If
        Return nTabIndex
    End Function

    Friend Function SetTabIndex(ByVal tabIndex As Integer, ByVal updateMode As Definitions.UpdateMode) As Boolean
        Dim bResult As Boolean
        ' Writes only when a TabIndex property exists and is writable; otherwise returns False
        ' without showing an error.
        If Not _component Is Nothing AndAlso CanWriteTabIndex Then
            bResult = SetPropertyValue("TabIndex", tabIndex, updateMode)
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Sets a property, or one sub-property reached by a single dot, inside a change-service
    ''' bracket so the designer sees the edit. "Location.X" is split into "Location" and "X"; with
    ''' more dots, such as "A.B.C", the path "B.C" is looked up as one sub-property name.
    ''' </summary>
    Friend Function SetPropertyValue(ByVal propertyName As String, ByVal value As Object, ByVal updateMode As Definitions.UpdateMode) As Boolean
        Dim cc As IComponentChangeService = Nothing
        Dim valueBefore As Object = Nothing
        Dim errorDetail As String = Nothing
        Dim bResult As Boolean = False
        Dim bChanging As Boolean = False

        If IsValidComponent(_component) AndAlso propertyName <> "" Then
            Dim oSubComponent As Object
            Dim pd2 As PropertyDescriptor
            Dim oNewSubComponent As Object
            Dim oSite As ISite
            Dim valueAfter As Object
            Dim pd As PropertyDescriptor
            Dim propertyPath As String
            Dim sControlName As String

            Try
                Dim propertyName2 As String
                If Not propertyName.Contains(".") Then
                    propertyName2 = propertyName
                    propertyPath = ""
                Else
                    propertyName2 = StringHelpers.TextBeforeFirst(propertyName, ".", Definitions.NotFoundBehavior.Standard, StringComparison.InvariantCulture)
                    propertyPath = StringHelpers.TextAfterFirst(propertyName, ".", Definitions.NotFoundBehavior.Standard, StringComparison.InvariantCulture)
                End If

                ' A property the component does not have counts as success, and no change
                ' notification is raised.
                pd = FindProperty(propertyName2)
                If pd Is Nothing Then
                    ' The property doesn't exist: nothing to do
                    bResult = True
                    Exit Try
                End If

                If TypeOf _component Is IComponent Then
                    oSite = DirectCast(_component, IComponent).Site
                    ' IsValidComponent guaranteed that an IComponent is sited, so the site can be
                    ' used without a null check; a non-IComponent object gets no change
                    ' notifications.
                    cc = DirectCast(oSite.GetService(GetType(IComponentChangeService)), IComponentChangeService)
                End If

                ' Get the value before changing it
                If Not cc Is Nothing Then
                    ' OnComponentChanging must come before the write and OnComponentChanged after
                    ' it so the designer records the edit; the old value is captured for the
                    ' Changed call.
                    cc.OnComponentChanging(_component, pd)
                    bChanging = True
                    valueBefore = GetPropertyValue(pd, _component)
                End If

                ' A plain name is set directly. For a path on a read-only parent property, the
                ' sub-property is set on the object it returns. For a writable parent, a new value
                ' is built by CreateCompositeValue and assigned whole: setting "Location.X" to 10
                ' on a control at 5,7 assigns a new Point 10,7.
                If propertyPath = "" Then
                    bResult = TrySetPropertyValue(pd, _component, value)
                Else
                    oSubComponent = GetPropertyValue(pd, _component)
                    If IsPropertyReadOnly(pd) Then
                        pd2 = TypeDescriptor.GetProperties(oSubComponent)(propertyPath)
                        bResult = TrySetPropertyValue(pd2, oSubComponent, value)
                    Else
                        oNewSubComponent = CreateCompositeValue(pd, _component, oSubComponent, propertyPath, value)
                        bResult = TrySetPropertyValue(pd, _component, oNewSubComponent)
                    End If
                End If

                If Not cc Is Nothing Then
                    valueAfter = GetPropertyValue(pd, _component)
                    bChanging = False
                    cc.OnComponentChanged(_component, pd, valueBefore, valueAfter)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
                ' bChanging ensures that every OnComponentChanging is matched by exactly one
                ' OnComponentChanged, even when the setter throws after the Changing call.
                If bChanging Then
                    bChanging = False
                    cc.OnComponentChanged(_component, pd, valueBefore, GetPropertyValue(pd, _component))
                End If
                ' The innermost exception message becomes the detail line of the error box.
                errorDetail = ex.GetBaseException.Message
            End Try

            ' Display an error message if the property value cannot be updated
            If Not bResult AndAlso updateMode = Definitions.UpdateMode.ShowErrors Then
                sControlName = GetComponentName()
                ShowAssignmentError(_addInHost, sControlName, propertyName, value, errorDetail)
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Returns true if the property exists and can be changed
    ''' </summary>
    ''' <param name="propertyName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsPropertyWritable(ByVal propertyName As String) As Boolean
        Dim bIsWritable As Boolean = False
        Dim pd As PropertyDescriptor = FindProperty(propertyName)
        If Not pd Is Nothing Then
            ' Missing properties count as not writable.
            bIsWritable = Not pd.IsReadOnly
        End If
        Return bIsWritable
    End Function

    ''' <summary>
    ''' Returns true if a property exists and is browsable
    ''' </summary>
    ''' <param name="propertyName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsPropertyBrowsable(ByVal propertyName As String) As Boolean
        Dim bIsPropertyBrowsable As Boolean = False
        Dim pd As PropertyDescriptor = FindProperty(propertyName)
        If Not pd Is Nothing Then
            bIsPropertyBrowsable = pd.IsBrowsable
        End If

        Return bIsPropertyBrowsable
    End Function

    ''' <summary>
    ''' Get the value of the specified property
    ''' </summary>
    ''' <param name="propertyName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetPropertyValueByName(ByVal propertyName As String) As Object
        Dim pd As PropertyDescriptor = FindProperty(propertyName)
        Dim val As Object = Nothing
        If Not pd Is Nothing Then
            ' Nothing for a missing property, a Nothing value or a getter that failed.
            val = GetPropertyValue(pd, _component)
        End If
        Return val
    End Function

    Friend Function ComponentType() As Type
        Dim theType As Type = Nothing
        If Not _component Is Nothing Then
            ' Uses GetType directly, which can differ from the type names stored by the
            ' constructor through ReflectionHelper.
            theType = _component.GetType()
        End If
        Return theType
    End Function

    Friend Function GetTextValue() As String
        Dim val As Object
        Dim sText As String = ""
        Dim sPropertyName As String = GetTextPropertyName()

        ' The text is read only when its property is both browsable and writable, so a read-only
        ' Text property yields "".
        If IsPropertyEditable(sPropertyName) Then
            val = GetPropertyValueByName(sPropertyName)
            If Not val Is Nothing Then
                sText = val.ToString
            End If
        End If
        Return sText
    End Function

    Friend Function SetTextValue(ByVal text As String, ByVal updateMode As Definitions.UpdateMode) As Boolean
        Dim bResult As Boolean = False
        Dim sPropertyName As String = GetTextPropertyName()
        If IsPropertyEditable(sPropertyName) Then
            ' Goes through SetPropertyValue, so the change is notified to the designer and
            ' reported according to updateMode.
            bResult = SetPropertyValue(sPropertyName, text, updateMode)
        End If
        Return bResult
    End Function

    Private Function GetTextPropertyName() As String
        Dim sPropertyName As String
        ' DataGridViewColumn shows its caption through HeaderText; every other component uses
        ' Text.
        If TypeOf _component Is DataGridViewColumn Then
            sPropertyName = "HeaderText"
        Else
            sPropertyName = "Text"
        End If
        Return sPropertyName
    End Function

    Friend ReadOnly Property CanHaveTabIndex() As Boolean
        Get
            ' First read computes and caches the answer; later reads return the cached value even
            ' if the component has changed since.
            If Not _canHaveTabIndex.HasValue Then
                _canHaveTabIndex = ComputeCanHaveTabIndex()
            End If
            Dim bResult As Boolean = _canHaveTabIndex.Value
            Return bResult
        End Get
    End Property

    Friend ReadOnly Property CanWriteTabIndex() As Boolean
        Get
            If Not _canWriteTabIndex.HasValue Then
                _canWriteTabIndex = ComputeCanWriteTabIndex()
            End If
            Dim bResult As Boolean = _canWriteTabIndex.Value
            Return bResult
        End Get
    End Property

    ''' <summary>
    ''' Renames according to the designer kind and reports success only when the site's name ends up
    ''' equal to newName, or when there is no site to check. For an unknown designer kind nothing is
    ''' set, so a sited component succeeds only if it already had that name.
    ''' </summary>
    Private Function ApplyName(ByVal newName As String, ByVal updateMode As Definitions.UpdateMode) As Boolean
        Dim changeService As IComponentChangeService = Nothing
        Dim oSite As ISite = Nothing
        Dim oNameProperty As PropertyDescriptor = Nothing
        Dim bResult As Boolean = False
        Dim eDesignerKind As Definitions.DesignerKind = Definitions.DesignerKind.Unknown

        If Not _designerContext Is Nothing Then
            eDesignerKind = _designerContext.DesignerKind
        End If
        If Not _component Is Nothing Then
            Try

                ' Get the component site
                If TypeOf _component Is IComponent Then
                    oSite = DirectCast(_component, IComponent).Site
                End If

                ' Set the control name depending on the designer
                Select Case eDesignerKind
                    ' Web designers rename through the ID property and SetPropertyValue, which
                    ' shows its own errors whatever updateMode is.
                    Case Definitions.DesignerKind.WebForms, Definitions.DesignerKind.WebUserControl
                        SetPropertyValue("ID", newName, Definitions.UpdateMode.ShowErrors)

                    ' Workflow components get their Name descriptor set directly, without change
                    ' notifications.
                    Case Definitions.DesignerKind.Workflow
                        oNameProperty = FindProperty("Name")
                        If Not oNameProperty Is Nothing Then
                            oNameProperty.SetValue(_component, newName)
                        End If

                    ' Windows Forms renames through the site, bracketed by change notifications
                    ' that carry the old and new site names; the Finally block sends
                    ' OnComponentChanged even if setting the name throws.
                    Case Definitions.DesignerKind.WindowsForms
                        If Not oSite Is Nothing Then
                            Dim oldName As String = oSite.Name
                            If TypeOf _component Is IComponent Then
                                changeService = DirectCast(DirectCast(_component, IComponent).Site.GetService(GetType(IComponentChangeService)), IComponentChangeService)
                                oNameProperty = FindProperty("Name")
                            End If

                            If Not changeService Is Nothing Then
                                changeService.OnComponentChanging(_component, oNameProperty)
                            End If

                            Try
                                oSite.Name = newName
                            Finally
                                If Not changeService Is Nothing Then
                                    changeService.OnComponentChanged(_component, oNameProperty, oldName, oSite.Name)
                                End If
                            End Try
                        End If
                End Select

                If oSite Is Nothing Then
                    bResult = True
                ElseIf oSite.Name = newName Then
                    bResult = True
                End If

            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        ' Display an error message if the name cannot be updated
        If Not bResult AndAlso updateMode = Definitions.UpdateMode.ShowErrors Then
            ' Name() is called after the failed rename, so the message shows the component's
            ' current name.
            _addInHost.ShowMessage(_addInHost.GetString("MsgPropertyValueAssignationFailed", newName, "Name", Name()), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Validates before renaming: an empty name is rejected, and a name used by another component
    ''' shows a duplicate message (regardless of updateMode) and returns False. Reusing the
    ''' component's own name is allowed. Without a designer context or a component list, nothing
    ''' happens and False is returned.
    ''' </summary>
    Friend Function RenameControl(ByVal newName As String, ByVal updateMode As Definitions.UpdateMode) As Boolean
        Dim bResult As Boolean = False
        If Not _designerContext Is Nothing AndAlso Not _component Is Nothing Then
            Dim bValidated As Boolean
            Dim components As NamedItemList
            Dim existing As ControlWrapper
            Dim sControlName As String

            If newName = "" Then
                If updateMode = Definitions.UpdateMode.ShowErrors Then
                    sControlName = Name()
                    _addInHost.ShowMessage(_addInHost.GetString("MsgPropertyValueAssignationFailed", newName, "Name", sControlName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                ' Check if the name is already used
                components = _designerContext.GetComponents
                If Not components Is Nothing Then
                    bValidated = False
                    existing = components.FindByName(newName)
                    If existing Is Nothing Then
                        bValidated = True
                    ElseIf existing.IsSameComponent(Me) Then
                        bValidated = True
                    Else
                        ' Name already used
                        _addInHost.ShowMessage(_addInHost.GetString("MsgControlNameDuplicated", newName), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    If bValidated Then
                        bResult = ApplyName(newName, updateMode)
                    End If
                End If
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Renames the control replacing the type name in its name by the configured prefix
    ''' </summary>
    ''' <param name="context"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ApplyGeneratedName(ByVal context As ComponentTagsEditor) As Boolean
        ' Replaces the type-name part of the control's name with the configured prefix. In a
        ' C-style language the type name is lower-cased first, so "button1" yields the rest "1";
        ' "okButton" in a language that keeps "Button" yields "ok" through the suffix branch. The
        ' comparison is case-sensitive.
        Dim bUseSuffix As Boolean
        Dim bFound As Boolean
        Dim bResult As Boolean = False
        Dim eLanguage As ExecutionFlags = ExecutionFlags.None
        bFound = False
        Dim sRest As String = Nothing

        If Not _component Is Nothing Then
            Dim sPrefix As String
            Dim sTypeName As String
            Dim sNewName As String
            Dim sName As String = Name()
            If sName <> "" Then
                If Not _designerContext Is Nothing Then
                    eLanguage = _designerContext.Language
                End If
                sTypeName = GetTypeName(eLanguage, Definitions.AccessKind.Default)
                If sTypeName <> "" Then
                    If sName.StartsWith(sTypeName) Then
                        bFound = True
                        sRest = sName.Substring(sTypeName.Length)
                    ElseIf sName.EndsWith(sTypeName) Then
                        bFound = True
                        sRest = sName.Substring(0, sName.Length - sTypeName.Length)
                    End If
                    If bFound Then
                        bUseSuffix = context.PrefixAfterName
                        ' The configured tag for the full type name is preferred; without one the
                        ' type name itself is used, and FormLayout.PrefixIfNeeded combines it with
                        ' the rest before the name is checked and applied by RenameControl.
                        sPrefix = GetNameOrDefault(eLanguage, Definitions.AccessKind.Default, context)
                        sNewName = FormLayout.PrefixIfNeeded(sPrefix, sRest, bUseSuffix)
                        If RenameControl(sNewName, Definitions.UpdateMode.ShowErrors) Then
                            bResult = True
                        End If
                    End If
                End If
            End If
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Returns true if the selected toolbox item has the type of this control
    ''' and the control name ends with a digit
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsToolboxItemSelected() As Boolean
        Dim bResult As Boolean = False
        Dim lastChar As Char
        Dim oType As Type
        Dim oToolBox As EnvDTE.ToolBox
        Dim oSelectedItem As EnvDTE.ToolBoxItem
        Dim toolBoxWindow As WindowWrapper
        Dim sName As String
        Dim sTypeDisplayName As String
        Dim sSelectedItemName As String = Nothing

        ' Looks up the tool window by its fixed identifier and reads the selected item name only
        ' while the window is visible; any failure while reading the selection leaves the name
        ' Nothing.
        If Not _component Is Nothing Then
            toolBoxWindow = DocumentFactory.FindToolWindow(_addInHost, "{B1E99781-AB81-11D0-B683-00AA00A3EE26}")
            If Not toolBoxWindow Is Nothing AndAlso toolBoxWindow.Visible Then
                Try
                    oToolBox = CType(toolBoxWindow.WindowObject, EnvDTE.ToolBox)
                    oSelectedItem = oToolBox.ActiveTab.ToolBoxItems.SelectedItem
                    sSelectedItemName = oSelectedItem.Name
                Catch ex As Exception
                End Try
            End If
            ' In VB, Nothing compares equal to "", so a missing selection skips the check and
            ' returns False.
            If sSelectedItemName <> "" Then
                oType = ComponentType()
                sTypeDisplayName = ToolboxHelper.GetTypeDisplayName(oType)
                ' Matches when the display name of this component's type equals the selected item
                ' name and the control name ends with a digit: with "Button" selected, "button3"
                ' gives True and "buttonOk" gives False.
                If sTypeDisplayName = sSelectedItemName Then
                    sName = Name()
                    If sName <> "" Then
                        lastChar = sName.Chars(sName.Length - 1)
                        If Char.IsDigit(lastChar) Then
                            bResult = True
                        End If
                    End If
                End If
            End If
        End If
        Return bResult
    End Function

    Friend ReadOnly Property GetChildIndex() As Integer
        Get
            Dim parentControl As Control
            Dim ctrl As Control
            ' Returns 0 for non-controls, parentless controls and lookup errors, which looks the
            ' same as being the first child.
            Dim nIndex As Integer = 0
            ctrl = AsControl
            If Not ctrl Is Nothing Then
                Try
                    parentControl = ctrl.Parent
                    If Not parentControl Is Nothing Then
                        nIndex = parentControl.Controls.GetChildIndex(ctrl)
                    End If
                Catch ex As Exception
                End Try
            End If
            Return nIndex
        End Get
    End Property

    Friend Function Name() As String
        Dim sName As String = GetComponentName()
        Return sName
    End Function

    ''' <summary>
    ''' Returns the name of the site of the component
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSiteName() As String
        ' A site name that throws or is Nothing is normalised to "".
        Dim oSite As ISite
        Dim sSiteName As String = ""
        oSite = Site
        If Not oSite Is Nothing Then
            Try
                sSiteName = oSite.Name
            Catch ex As Exception
            End Try
            If sSiteName Is Nothing Then
                sSiteName = ""
            End If
        End If
        Return sSiteName
    End Function

    Private Function GetComponentName() As String
        Dim sComponentName As String
        Dim sName As String = ""
        sComponentName = ""

        If Not _component Is Nothing Then
            Try
                ' TypeDescriptor.GetComponentName can return Nothing for an unnamed component;
                ' VB's comparisons with "" treat that as empty, which callers such as
                ' ArrangeChildren rely on.
                sComponentName = TypeDescriptor.GetComponentName(_component)
                sName = sComponentName
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If
        Return sName
    End Function

    ''' <summary>
    ''' Finds a property first by Name and then by DisplayName; returns Nothing when the component
    ''' is Nothing, the property is absent or a non-fatal error occurs.
    ''' </summary>
    Private Function FindProperty(ByVal sPropertyName As String) As PropertyDescriptor
        Dim oPropertyDescriptor As PropertyDescriptor = Nothing
        If Not _component Is Nothing Then
            Try
                Dim bIsName As Boolean
                ' Don't pass a System.Type here
                Dim oProperties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(_component)
                If Not oProperties Is Nothing Then
                    Dim oCurrentProperty As PropertyDescriptor
                    For Each oCurrentProperty In oProperties
                        If oCurrentProperty.Name = sPropertyName Then
                            bIsName = False
                            ' For "Name", non-browsable matches are skipped so the browsable
                            ' descriptor is chosen; if there is none, the display-name search
                            ' below is tried instead.
                            If sPropertyName = "Name" Then
                                bIsName = True
                            End If
                            If bIsName And Not oCurrentProperty.IsBrowsable Then
                                Continue For
                            End If
                            oPropertyDescriptor = oCurrentProperty
                            Exit For
                        End If
                    Next

                    ' Search by display name
                    If oPropertyDescriptor Is Nothing Then
                        ' Only descriptors whose display name differs from their name are
                        ' considered, so a caller may use the caption shown in the property grid.
                        For Each oCurrentProperty In oProperties
                            If oCurrentProperty.DisplayName = sPropertyName _
                            And Not oCurrentProperty.Name = oCurrentProperty.DisplayName Then
                                oPropertyDescriptor = oCurrentProperty
                                Exit For
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        Return oPropertyDescriptor
    End Function

    ''' <summary>
    ''' Rebuilds an immutable composite value: every sub-property's current value is collected from
    ''' the sub-object, the one named by propertyPath is replaced, and the converter's
    ''' CreateInstance builds the new value. Setting "Size.Width" to "120" gives Width 120 with
    ''' Height kept. Returns Nothing when there is no converter or it lists no properties.
    ''' </summary>
    Private Shared Function CreateCompositeValue(ByVal pd As PropertyDescriptor, ByVal objComponent As Object, ByVal objSubComponent As Object, ByVal propertyPath As String, ByVal value As Object) As Object
        Dim propertyDescriptors As PropertyDescriptorCollection
        Dim parts As Dictionary(Of String, Object)
        Dim value2 As Object = Nothing
        parts = New Dictionary(Of String, Object)
        Dim oSubValue As Object
        Dim context As ITypeDescriptorContext
        Dim subDescriptor As PropertyDescriptor
        Dim converter As TypeConverter = pd.Converter

        If Not converter Is Nothing Then

            ' Get all the properties of the sub component
            propertyDescriptors = converter.GetProperties(Nothing, Nothing, Nothing)

            If Not propertyDescriptors Is Nothing Then
                For Each subDescriptor In propertyDescriptors

                    oSubValue = subDescriptor.GetValue(objSubComponent)

                    If subDescriptor.Name = propertyPath Then
                        If TypeOf value Is String Then
                            ' String input is converted to the type of the existing sub-value, so
                            ' "120" becomes an Integer when the current Width is one.
                            value = Convert.ChangeType(value, oSubValue.GetType)
                        End If
                        parts.Add(subDescriptor.Name, value)
                    Else
                        parts.Add(subDescriptor.Name, oSubValue)
                    End If
                Next

                ' The context tells the converter which component and property the new value
                ' belongs to.
                context = New ToolboxHelper.DescriptorContext(objComponent, pd)
                value2 = converter.CreateInstance(context, parts)
            End If
        End If

        Return value2
    End Function

    Private Shared Function ConvertValue(ByVal pd As PropertyDescriptor, ByVal value As Object, ByVal oOriginalValue As Object) As Object
        Dim bContinue As Boolean
        Dim nValue As Integer
        Dim value2 As Array
        Dim result As Object = Nothing

        ' By default the value passes through unchanged; a Nothing value is never converted.
        result = value
        If Not value Is Nothing Then

            bContinue = True
            Dim converter2 As TypeConverter

            ' Array: property name may have the following format: propertyname[nValue]
            If pd.PropertyType.IsArray Then
                ' When StringHelpers.TrimEnclosing of the property name yields an integer, that
                ' element of the existing array is replaced in place and the same array object is
                ' returned.
                Dim sValue As String = StringHelpers.TrimEnclosing(pd.Name, "["c, "]"c)
                If sValue <> "" AndAlso Integer.TryParse(sValue, nValue) Then
                    nValue = Integer.Parse(sValue)
                    value2 = DirectCast(oOriginalValue, System.Array)
                    value2.SetValue(value, nValue)
                    result = value2
                    bContinue = False
                End If
            End If

            If bContinue Then
                converter2 = pd.Converter
                ' The converter is used only when it accepts the value's type, such as a string
                ' for a Color property through its converter; otherwise the raw value is assigned.
                If Not converter2 Is Nothing AndAlso converter2.CanConvertFrom(value.GetType) Then
                    result = converter2.ConvertFrom(value)
                End If
            End If
        End If

        Return result
    End Function

    Friend Function GetTypeName(ByVal language As ExecutionFlags, ByVal access As Definitions.AccessKind) As String
        Dim oType As Type
        Dim sTypeName As String = ""
        oType = ComponentType()
        If Not oType Is Nothing Then
            sTypeName = ToolboxHelper.GetTypeDisplayName(oType)
            ' Outside Exact access, C-style languages get a lower-case first letter, so "Button"
            ' becomes "button".
            If access <> Definitions.AccessKind.Exact AndAlso sTypeName <> "" AndAlso LanguageSyntax.IsCStyleBlockLanguage(language) Then
                sTypeName = StringHelpers.ChangeFirstLetterCase(sTypeName, AddInSupport.CaseMode.Lower)
            End If
        End If
        Return sTypeName
    End Function

    Friend Function FindMappedValue(ByVal options As ComponentDefaultPropertiesOptions, ByVal itemName As String) As String
        Dim item As DefaultPropertyItem
        Dim sTypeName As String
        Dim sValue As String = ""
        If Not _component Is Nothing Then
            sTypeName = ReflectionHelper.GetObjectTypeName(_component)
            If sTypeName <> "" Then
                ' Returns "" when nothing matches; options is dereferenced directly, so it must be
                ' non-null.
                For Each item In options.PropertyList
                    ' The first entry whose type name and property name both match wins.
                    If item.ComponentType = sTypeName AndAlso item.ItemName = itemName Then
                        sValue = item.ItemValue
                        Exit For
                    End If
                Next
            End If
        End If
        Return sValue
    End Function

    Friend Function GetNameProperty() As String
        Dim sPropertyName As String = ""
        If Not _component Is Nothing Then
            ' Web controls are identified by ID; every other component by Name, matching how
            ' ApplyName renames them.
            If TypeOf _component Is System.Web.UI.Control Then
                sPropertyName = "ID"
            Else
                sPropertyName = "Name"
            End If
        End If
        Return sPropertyName
    End Function

    Friend Function GetNameOrDefault(ByVal language As ExecutionFlags, ByVal access As Definitions.AccessKind, ByVal context As ComponentTagsEditor) As String
        Dim sName As String = ""
        ' The tags editor is keyed by the full type name stored in the constructor.
        sName = context.GetTag(_typeFullName)
        If sName = "" Then
            sName = GetTypeName(language, access)
        End If
        Return sName
    End Function

    Friend ReadOnly Property AsWebControl() As System.Web.UI.Control
        Get
            Dim oControl As System.Web.UI.Control = Nothing
            If Not _component Is Nothing AndAlso TypeOf _component Is System.Web.UI.Control Then
                oControl = DirectCast(_component, System.Web.UI.Control)
            End If
            Return oControl
        End Get
    End Property

    Friend Function GetChildren() As NamedItemList
        Dim items As New NamedItemList
        If Not _component Is Nothing Then
            Try
                Dim webControl As System.Web.UI.Control
                Dim ctrl As Control = AsControl
                If Not ctrl Is Nothing Then
                    ' A Windows Forms control's collection wins and Exit Try skips the web branch;
                    ' components of neither kind give an empty list.
                    items = ToolboxHelper.BuildItemList(_addInHost, ctrl.Controls, _designerContext)
                    Exit Try
                End If
                webControl = AsWebControl
                If Not webControl Is Nothing Then
                    items = ToolboxHelper.BuildItemList(_addInHost, webControl.Controls, _designerContext)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If
        Return items
    End Function

    Friend Function GetContainer() As ControlWrapper
        Dim ctrl As Control
        Dim container As ControlWrapper = Nothing
        Dim oContainer As Object = Nothing
        If Not _component Is Nothing Then
            Try
                ctrl = AsControl
                If Not ctrl Is Nothing Then
                    ' The container reported by Control.GetContainerControl is wrapped with the
                    ' shared host and context; non-controls give Nothing.
                    oContainer = ctrl.GetContainerControl()
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            If Not oContainer Is Nothing Then
                container = New ControlWrapper(_addInHost, oContainer, _designerContext)
            End If
        End If
        Return container
    End Function

    Friend ReadOnly Property Parent() As ControlWrapper
        Get
            ' Only a found parent is cached, so a Nothing result is searched for again on each
            ' read.
            If _parent Is Nothing Then
                _parent = FindParent()
            End If
            Return _parent
        End Get
    End Property

    Private Function FindParent() As ControlWrapper
        Dim parentWrapper As ControlWrapper = Nothing
        Dim oParent As Object = Nothing
        If Not _component Is Nothing Then
            ' The designer root never gets a parent wrapper, even though its control may have a
            ' Parent.
            If Not IsDesignerRoot() Then
                Try
                    Dim webControl As System.Web.UI.Control
                    Dim ctrl As Control = AsControl
                    If Not ctrl Is Nothing Then
                        ' A Windows Forms parent wins, and Exit Try skips the web lookup.
                        oParent = ctrl.Parent
                        Exit Try
                    End If
                    webControl = AsWebControl
                    If Not webControl Is Nothing Then
                        oParent = webControl.Parent
                    End If
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then
                        Throw
                    End If
                End Try

                If Not oParent Is Nothing Then
                    parentWrapper = New ControlWrapper(_addInHost, oParent, _designerContext)
                    ' A parent component without a site name is dropped, so only named sited
                    ' parents are returned; parents that are not IComponent would be kept.
                    If Not parentWrapper.AsComponent Is Nothing AndAlso parentWrapper.GetSiteName() = "" Then
                        parentWrapper = Nothing
                    End If
                End If
            End If
        End If
        Return parentWrapper
    End Function

    ''' <summary>
    ''' Tab-order sequence number written by ArrangeChildren in ByTabOrder mode.
    ''' </summary>
    Friend Property SortKey() As Integer
        Get
            Return _sortKey
        End Get
        Set(ByVal value As Integer)
            _sortKey = value
        End Set
    End Property

    ''' <summary>
    ''' Tab index captured by ArrangeChildren, not a live value.
    ''' </summary>
    Friend Property Position() As Integer
        Get
            Return _position
        End Get
        Set(ByVal value As Integer)
            _position = value
        End Set
    End Property

    Friend Property Note() As String
        Get
            Return _note
        End Get
        Set(ByVal value As String)
            _note = value
        End Set
    End Property

    Friend ReadOnly Property Children() As NamedItemList
        Get
            ' Created on demand so nested ArrangeChildren always has a list to add to.
            If _children Is Nothing Then
                _children = New NamedItemList
            End If
            Return _children
        End Get
    End Property

    Friend Function IsTextEditable() As Boolean
        Dim bIsEditable As Boolean
        Dim sPropertyName As String = GetTextPropertyName()
        ' Uses the same text property choice as GetTextValue and SetTextValue.
        bIsEditable = IsPropertyEditable(sPropertyName)
        Return bIsEditable
    End Function

    ''' <summary>
    ''' Returns true if the property exists, is browsable and can be changed
    ''' </summary>
    ''' <param name="propertyName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsPropertyEditable(ByVal propertyName As String) As Boolean
        Dim bIsEditable As Boolean = False
        ' All three conditions must hold; a property that is browsable but read-only, or writable
        ' but hidden, is not editable.
        If Not _component Is Nothing AndAlso IsPropertyBrowsable(propertyName) AndAlso IsPropertyWritable(propertyName) Then
            bIsEditable = True
        End If
        Return bIsEditable
    End Function

    Friend Function GetEvent(ByVal eventName As String) As EventDescriptor
        Dim oEvent As EventDescriptor = Nothing
        If Not _component Is Nothing Then
            Try
                ' The collection indexer gives Nothing for an unknown event name; other non-fatal
                ' errors also give Nothing.
                oEvent = TypeDescriptor.GetEvents(_component)(eventName)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If
        Return oEvent
    End Function

End Class
