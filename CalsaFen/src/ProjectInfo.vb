' Wraps one Visual Studio automation project and answers questions about it: what kind of project
' it is, which language and framework it targets, its properties, paths, imports, references,
' parents and the source items it contains. The kind is worked out once per instance: the
' project's Kind GUID is tried first, then the web site automation object, then the extender
' names, which may lead on to XNA define constants or Office interop references. Calls into the
' automation model are mostly wrapped so that non-fatal exceptions become Nothing, an empty string
' or Unknown, so callers must check for those values. Item collection first applies the language
' filter through IsEnabledFor, then classifies each item as folder-like, file or excluded, and
' walks the tree depth-first with folders ahead of files.
Imports System.Text.RegularExpressions
Imports Microsoft.VisualStudio.Shell.Interop

Friend Class ProjectInfo

#Region "Fields"
    ''' <summary>
    ''' Extender names as reported by the project's ExtenderNames; GetProjectKindFromExtenders
    ''' matches each one whole with Select Case, so the text must equal the reported name.
    ''' </summary>
    Private Const ProjectKindWebApplication As String = "WebApplication"
    Private Const ProjectKindSmartDevice As String = "SDEProjectExtender"
    Private Const ProjectKindDeploymentVst As String = "VST"
    Private Const ProjectKindSilverlight As String = "SilverlightProject"
    Private Const ProjectKindXnaParent As String = "Microsoft.Xna.GameStudio.CodeProject.ParentProjectExtender"
    Private Const ProjectKindXnaProjectProperties As String = "Microsoft.Xna.GameStudio.CodeProject.XnaProjectPropertiesExtender"

    ''' <summary>
    ''' The wrapped automation project. Nearly every member reads through it; some test it for
    ''' Nothing first, while others rely on their Try block to absorb the failure.
    ''' </summary>
    Private m_project As EnvDTE.Project
    Private m_childProjects As List(Of ProjectInfo)
    ''' <summary>
    ''' Created lazily by ChildItems and overwritten by CountItems with its filtered list, which may
    ''' be Nothing; the next ChildItems call then supplies a fresh empty list.
    ''' </summary>
    Private m_childItems As List(Of ProjectItemWrapper)
    Private m_host As AddInHost
    Private m_language As ExecutionFlags = ExecutionFlags.None
    ''' <summary>
    ''' The containing ProjectInfo given at construction, Nothing for a wrapper built by
    ''' FromSelectedItem; GetParentItem hands it on to the item wrapper it creates.
    ''' </summary>
    Private m_parent As ProjectInfo
#End Region

#Region "Nested types"

    Friend Class ProjectNameComparer
        Implements IComparer(Of ProjectInfo)

        ''' <summary>
        ''' Private, so it is reachable only through the IComparer interface, for example by passing
        ''' a ProjectNameComparer to List.Sort. Example: Lib, Solution Items and App sort as
        ''' Solution Items, App, Lib.
        ''' </summary>
        Private Function Compare(ByVal x As ProjectInfo, ByVal y As ProjectInfo) As Integer _
            Implements IComparer(Of ProjectInfo).Compare
            Dim isSpecialX As Boolean
            Dim isSpecialY As Boolean
            Dim result As Integer = 0

            isSpecialX = x.IsSolutionItemsOrMiscFiles
            isSpecialY = y.IsSolutionItemsOrMiscFiles

            ' Projects for which IsSolutionItemsOrMiscFiles is True sort ahead of all others. Within
            ' each group, projects are ordered by String.Compare on ProjectName, which is
            ' culture-sensitive and case-sensitive.
            If isSpecialX And Not isSpecialY Then
                result = -1
            ElseIf Not isSpecialX And isSpecialY Then
                result = 1
            Else
                result = String.Compare(x.ProjectName, y.ProjectName)
            End If
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Outcome of ClassifyItem: Excluded items are dropped together with their whole subtree,
    ''' Primary items are folder-like and are walked ahead of files, Secondary items are files that
    ''' still face the scope checks in CollectItems.
    ''' </summary>
    Friend Enum ProjectClassification As Integer
        Excluded = 0
        Primary = 1
        Secondary = 2
    End Enum

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Hides the parameterless constructor so code outside the class must supply a host and a
    ''' project.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' parent is Nothing for a top-level project; FromSelectedItem always passes Nothing.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal dteProject As EnvDTE.Project, ByVal parent As ProjectInfo)
        m_host = host
        m_project = dteProject
        m_parent = parent
        ' The language is worked out once, from the code model, when the object is built.
        ' Language keeps that value for the life of the object.
        m_language = LanguageSyntax.GetLanguageFromGuid(Me.CodeLanguage)
    End Sub

#End Region

#Region "Project kind"

    ''' <summary>
    ''' Compares the project's Kind GUID in upper case, so GUIDs written in either case match. Only
    ''' when no listed GUID applies does it try the web site test and then the extender names, so a
    ''' GUID match always takes precedence over extenders.
    ''' </summary>
    Private Function GetProjectKindFromGuid() As Definitions.ProjectKind
        Dim result As Definitions.ProjectKind = Definitions.ProjectKind.Unknown
        ' GetKind yields an empty string on failure, which matches no case below and so goes to
        ' the fallback checks.
        Dim kind As String = Me.GetKind()

        Select Case kind.ToUpper()
            Case "{54435603-DBB4-11D2-8724-00A0C9A8B90C}".ToUpper()
                result = Definitions.ProjectKind.SetupProject
            Case EnvDTE.Constants.vsProjectKindSolutionItems.ToUpper()
                result = Definitions.ProjectKind.SolutionItems
            Case EnvDTE.Constants.vsProjectKindMisc.ToUpper()
                result = Definitions.ProjectKind.MiscellaneousFiles
            ' These literals are already upper case, so they can be compared against the
            ' upper-cased kind without a ToUpper call; any one of them classifies the project as
            ' Database.
            Case "{C252FEB5-A946-4202-B1D4-9916A0590387}", _
                "{A9ACE9BB-CECE-4E62-9AA4-C7E7C5BD2124}", _
                "{C8D11400-126E-41CD-887F-60BD40844F9E}", _
                "{8A4FE668-32D2-4C16-8BFB-B348E3D49E09}", _
                "{218574D1-FF94-4B95-8577-A6D58C11C315}", _
                "{4F174C21-8C12-11D0-8340-0000F80270F8}"
                result = Definitions.ProjectKind.Database
            Case Else
                If Me.IsWebSite() Then
                    result = Definitions.ProjectKind.WebSite
                Else
                    result = Me.GetProjectKindFromExtenders()
                End If
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Reads DefineConstants from the active configuration and looks for platform symbols. The
    ''' order matters: WINDOWS is a substring of WINDOWS_PHONE, so the phone test must come first;
    ''' for defines 'WINDOWS_PHONE;TRACE' the result is XnaWindowsPhone, not XnaWindows. Returns
    ''' Unknown when no configuration, property or symbol is found.
    ''' </summary>
    Private Function GetXnaProjectKind() As Definitions.ProjectKind
        Dim result As Definitions.ProjectKind = Definitions.ProjectKind.Unknown
        Dim activeConfiguration As EnvDTE.Configuration = Me.Configuration
        Dim prop As EnvDTE.Property = Nothing

        If activeConfiguration IsNot Nothing Then
            Dim defines As String
            ' Item throws for a property the configuration does not define; the empty Catch leaves
            ' prop as Nothing so the method falls through to Unknown.
            Try
                prop = activeConfiguration.Properties.Item("DefineConstants")
            Catch ex As Exception
            End Try
            If prop IsNot Nothing AndAlso prop.Value IsNot Nothing Then
                defines = prop.Value.ToString()
                ' IndexOf with a string argument is a case-sensitive search, so a lower-case
                ' 'xbox' is not recognised.
                If defines.IndexOf("XBOX") <> -1 Then
                    result = Definitions.ProjectKind.XnaXbox
                ElseIf defines.IndexOf("ZUNE") <> -1 Then
                    result = Definitions.ProjectKind.XnaZune
                ElseIf defines.IndexOf("WINDOWS_PHONE") <> -1 Then
                    result = Definitions.ProjectKind.XnaWindowsPhone
                ElseIf defines.IndexOf("WINDOWS") <> -1 Then
                    result = Definitions.ProjectKind.XnaWindows
                End If
            End If
        End If

        Return result
    End Function

    Private Function FindReference(ByVal references As List(Of ReferenceInfo), ByVal referenceName As String, ByVal version As String) As ReferenceInfo
        Dim result As ReferenceInfo = Nothing

        If references IsNot Nothing Then
            For Each reference As ReferenceInfo In references
                If String.Compare(reference.AssemblyName, referenceName, True) = 0 AndAlso (version = "" OrElse reference.Version = version) Then
                    result = reference
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    Private Function GetOfficeProjectKind() As Definitions.ProjectKind
        Dim references As List(Of ReferenceInfo)
        Dim result As Definitions.ProjectKind = Definitions.ProjectKind.Unknown

        ' References builds a new list on every access, so it is read once here and reused for all
        ' the lookups below.
        references = Me.References

        If Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.EXCEL", "14.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2010Excel
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.EXCEL", "12.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2007Excel
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.TOOLS.EXCEL", "") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2003Excel

        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.WORD", "14.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2010Word
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.WORD", "12.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2007Word
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.TOOLS.WORD", "") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2003Word

        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.OUTLOOK", "14.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2010Outlook
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.OUTLOOK", "12.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2007Outlook
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.OUTLOOK", "11.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2003Outlook

        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.VISIO", "14.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2010Visio
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.VISIO", "12.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2007Visio
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.VISIO", "11.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2003Visio

        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.MSPROJECT", "14.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2010Project
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.MSPROJECT", "12.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2007Project
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.MSPROJECT", "11.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2003Project

        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.POWERPOINT", "14.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2010PowerPoint
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.POWERPOINT", "12.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2007PowerPoint
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.POWERPOINT", "11.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2003PowerPoint

        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.INFOPATH", "14.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2010InfoPath
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INTEROP.INFOPATH", "12.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2007InfoPath

        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INFOPATH", "14.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2010InfoPathForm
        ElseIf Me.FindReference(references, "MICROSOFT.OFFICE.INFOPATH", "12.0.0.0") IsNot Nothing Then
            result = Definitions.ProjectKind.Office2007InfoPathForm
        End If

        Return result
    End Function

    ''' <summary>
    ''' Walks the extender names in the order the project reports them and stops at the first that
    ''' yields a kind other than Unknown. The XNA and VST branches defer to GetXnaProjectKind and
    ''' GetOfficeProjectKind; when those return Unknown the loop carries on with later extenders. A
    ''' non-fatal failure, including ExtenderNames not being an Object array, returns Unknown.
    ''' </summary>
    Private Function GetProjectKindFromExtenders() As Definitions.ProjectKind
        Dim extenders() As Object
        Dim result As Definitions.ProjectKind = Definitions.ProjectKind.Unknown

        If m_project IsNot Nothing Then
            Try
                extenders = CType(m_project.ExtenderNames, Object())
                If extenders.Length > 0 Then
                    For Each extender As Object In extenders
                        Dim extenderName As String = extender.ToString()
                        Select Case extenderName
                            Case ProjectKindSmartDevice
                                result = Definitions.ProjectKind.SmartDevice
                            Case ProjectKindSilverlight
                                result = Definitions.ProjectKind.Silverlight
                            Case ProjectKindWebApplication
                                result = Definitions.ProjectKind.WebApplication
                            Case ProjectKindXnaParent, ProjectKindXnaProjectProperties
                                result = Me.GetXnaProjectKind()
                            Case ProjectKindDeploymentVst
                                result = Me.GetOfficeProjectKind()
                        End Select
                        If result <> Definitions.ProjectKind.Unknown Then Exit For
                    Next
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        Return result
    End Function

    ''' <summary>
    ''' Static locals in an instance member are kept per instance, so the kind is computed on first
    ''' access and reused for the life of this object; later changes to the project are not seen.
    ''' IsSolutionItemsOrMiscFiles, IsEnabledFor, GetPath, GetTargetCode and GetFrameworkCode all
    ''' read this cached value.
    ''' </summary>
    Friend ReadOnly Property ProjectKind() As Definitions.ProjectKind
        Get
            Static initialized As Boolean = False
            Static kind As Definitions.ProjectKind = Definitions.ProjectKind.Unknown

            If Not initialized Then
                kind = Me.GetProjectKindFromGuid()
                initialized = True
            End If
            Return kind
        End Get
    End Property

    ''' <summary>
    ''' True when the automation object is a VSWebSite; GetProjectKindFromGuid calls it only after
    ''' none of the listed GUIDs matched.
    ''' </summary>
    Private Function IsWebSite() As Boolean
        Dim result As Boolean = False
        Dim automationObject As Object = GetAutomationObject()
        If automationObject IsNot Nothing AndAlso TypeOf automationObject Is VsWebSite.VSWebSite Then
            result = True
        End If
        Return result
    End Function

    Friend ReadOnly Property IsSolutionItemsOrMiscFiles() As Boolean
        Get
            Dim result As Boolean
            ' True only for the SolutionItems and
            ' Miscellaneous kinds. The sort order, parent counting and target codes all depend
            ' on that exact set of kinds.
            Select Case Me.ProjectKind
                Case Definitions.ProjectKind.SolutionItems, Definitions.ProjectKind.MiscellaneousFiles
                    result = True
                Case Else
                    result = False
            End Select
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Reads Kind through the automation model, turning non-fatal failures, including a Nothing
    ''' project, into an empty string.
    ''' </summary>
    Private Function GetKind() As String
        Dim result As String = ""

        Try
            result = m_project.Kind
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        Return result
    End Function

#End Region

#Region "Configuration and properties"

    ''' <summary>
    ''' Same lookup as the Configuration property, but tests for a missing project up front instead
    ''' of relying on the exception handler; GetOutputDirectory uses this one.
    ''' </summary>
    Friend Function GetActiveConfiguration() As EnvDTE.Configuration
        Dim result As EnvDTE.Configuration = Nothing

        If m_project IsNot Nothing Then
            Try
                result = m_project.ConfigurationManager.ActiveConfiguration
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        Return result
    End Function

    Friend ReadOnly Property Configuration() As EnvDTE.Configuration
        Get
            Dim result As EnvDTE.Configuration = Nothing
            Try
                ' A Nothing ConfigurationManager simply returns Nothing without going through the
                ' Catch.
                Dim manager As EnvDTE.ConfigurationManager = m_project.ConfigurationManager
                If manager IsNot Nothing Then
                    result = manager.ActiveConfiguration
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            Return result
        End Get
    End Property

    Friend ReadOnly Property ProjectProperties() As EnvDTE.Properties
        Get
            Return ReflectionHelper.GetProjectProperties(m_project)
        End Get
    End Property

    ''' <summary>
    ''' Item throws for a property the project does not define; that non-fatal failure becomes
    ''' Nothing, which SetProjectProperty and GetProjectPropertyValue treat as no such property.
    ''' </summary>
    Private Function GetProjectProperty(ByVal propertyName As String) As EnvDTE.Property
        Dim result As EnvDTE.Property = Nothing

        If m_project IsNot Nothing Then
            Try
                result = m_project.Properties.Item(propertyName)
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        Return result
    End Function

    ''' <summary>
    ''' Does nothing when the property is missing or the assignment fails with a non-fatal
    ''' exception, so callers cannot tell whether the value was stored.
    ''' </summary>
    Friend Sub SetProjectProperty(ByVal propertyName As String, ByVal value As Object)
        If m_project IsNot Nothing Then
            Dim prop As EnvDTE.Property = Me.GetProjectProperty(propertyName)
            If prop IsNot Nothing Then
                Try
                    prop.Value = value
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then
                        Throw
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing here stands both for a missing property and for a property whose value is Nothing;
    ''' callers cannot tell the two apart.
    ''' </summary>
    Friend Function GetProjectPropertyValue(ByVal propertyName As String) As Object
        Dim result As Object = Nothing
        Dim prop As EnvDTE.Property = Me.GetProjectProperty(propertyName)
        If prop IsNot Nothing Then
            Try
                result = prop.Value
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gets an string property value from a Project object. The returned string value never fails and does not contain the enclosing double quotes
    ''' </summary>
    Private Function GetPropertyAsString(ByVal propertyName As String) As String
        Dim valueObject As Object
        Dim result As String = ""
        Try
            valueObject = Me.GetProjectPropertyValue(propertyName)
            result = StringHelpers.ToStringOrEmpty(valueObject)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' AssemblyVersion, AssemblyFileVersion and Product are read as project properties through
    ''' GetPropertyAsString, so each reports whatever the project system exposes under that name.
    ''' </summary>
    Friend Function GetAssemblyVersion() As String
        Dim result As String = ""
        result = Me.GetPropertyAsString("AssemblyVersion")
        Return result
    End Function

    Friend Function GetAssemblyFileVersion() As String
        Dim result As String = ""
        result = Me.GetPropertyAsString("AssemblyFileVersion")
        Return result
    End Function

    Friend Function GetProductName() As String
        Dim result As String = ""
        result = Me.GetPropertyAsString("Product")
        Return result
    End Function

    ''' <summary>
    ''' Unlike the getters above, every exception here is swallowed, fatal or not, and result starts
    ''' as Nothing, so a failure before the assignment returns Nothing rather than an empty string.
    ''' </summary>
    Friend Function GetAssemblyName() As String
        Dim result As String = Nothing
        Try
            result = StringHelpers.ToStringOrEmpty(Me.GetProjectPropertyValue("AssemblyName"))
        Catch ex As Exception
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Used by FindReferencingProjects and GetOutputFilePath; an empty or Nothing value turns off
    ''' the external-reference match in the former, since both compare equal to an empty string with
    ''' the VB operator.
    ''' </summary>
    Friend Function GetOutputFileName() As String
        Dim result As String = Nothing
        Try
            result = StringHelpers.ToStringOrEmpty(Me.GetProjectPropertyValue("OutputFileName"))
        Catch ex As Exception
        End Try
        Return result
    End Function

#End Region

#Region "Identity"

    Friend ReadOnly Property Project() As EnvDTE.Project
        Get
            Return m_project
        End Get
    End Property

    ''' <summary>
    ''' Gets project language using its CodeModel object.
    ''' </summary>
    ''' <value>A String containing the project language, or an empty string if it cannot be determined</value>
    Friend ReadOnly Property CodeLanguage() As String
        Get
            Dim codeModel As EnvDTE.CodeModel
            Dim result As String = ""
            Try
                ' NotImplementedException from CodeModel is caught first and ignored without the
                ' fatal check; every other exception still goes through FilterHelper.
                codeModel = m_project.CodeModel
                If codeModel IsNot Nothing Then
                    result = codeModel.Language
                End If
            Catch ex As NotImplementedException
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            Return result
        End Get
    End Property

    Friend ReadOnly Property Language() As ExecutionFlags
        Get
            Return m_language
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the name cannot be read; IsEnabledFor treats that like an empty name, and
    ''' String.Compare in ProjectNameComparer sorts Nothing ahead of any string.
    ''' </summary>
    Friend ReadOnly Property ProjectName() As String
        Get
            Dim result As String = Nothing
            Try
                result = m_project.Name
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The key is 'Project_' followed by the full path, or by ProjectName when the path is empty; a
    ''' project named App with no path gives 'Project_App'. If ProjectName is Nothing too, the
    ''' concatenation gives just 'Project_'.
    ''' </summary>
    Friend ReadOnly Property ProjectKeyName() As String
        Get
            Dim name As String
            Dim fullPath As String = Me.GetPath(Definitions.NameKind.FullPath)
            If fullPath <> "" Then
                name = fullPath
            Else
                name = Me.ProjectName
            End If
            Return "Project_" & name
        End Get
    End Property

    ''' <summary>
    ''' Starts from FullName. A name beginning with 'http' is replaced by the FullPath property with
    ''' a trailing backslash, so a web project reports its folder. A SetupProject gets '.vdproj'
    ''' appended when its path lacks that extension in any case, so 'Setup1' becomes
    ''' 'Setup1.vdproj'. FileName kind then strips the directory; for the folder form ending in a
    ''' backslash that leaves an empty string.
    ''' </summary>
    Friend ReadOnly Property GetPath(ByVal nameKind As Definitions.NameKind) As String
        Get
            Dim currentKind As Definitions.ProjectKind
            Dim value As Object
            Dim result As String = ""

            currentKind = Me.ProjectKind
            Try
                result = m_project.FullName
                If result.StartsWith("http") Then
                    value = Me.GetProjectPropertyValue("FullPath")
                    If value IsNot Nothing Then
                        result = value.ToString()
                        If Not result.EndsWith("\") Then
                            result &= "\"
                        End If
                    End If
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            If result <> "" Then
                If currentKind = Definitions.ProjectKind.SetupProject AndAlso Not result.ToUpper().EndsWith(".vdproj".ToUpper()) Then
                    result &= ".vdproj"
                End If
                If nameKind = Definitions.NameKind.FileName Then
                    result = System.IO.Path.GetFileName(result)
                End If
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The key is the name, an underscore, then the full path, so sorting by it orders items by
    ''' name first. Two wrappers with the same name and path produce the same key, and CollectItems
    ''' keeps only the first of them. A Nothing item gives an empty key.
    ''' </summary>
    Private Function GetItemSortKey(ByVal item As ProjectItemWrapper) As String
        Dim result As String = ""
        If item IsNot Nothing Then
            result = item.Name & "_" & item.GetPath(Definitions.NameKind.FullPath)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Shared so callers can compare raw automation projects without wrapping them. A Nothing
    ''' project, a non-fatal failure or a Nothing UniqueName all give an empty string rather than
    ''' Nothing.
    ''' </summary>
    Friend Shared Function GetUniqueName(ByVal dteProject As EnvDTE.Project) As String
        Dim result As String = Nothing

        If dteProject IsNot Nothing Then
            Try
                result = dteProject.UniqueName
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        If result Is Nothing Then
            result = ""
        End If

        Return result
    End Function

    ''' <summary>
    ''' This is the identity FindReferencingProjects and FindMatchingProject compare, so two
    ''' separate wrappers of one project match through it.
    ''' </summary>
    Friend ReadOnly Property UniqueName() As String
        Get
            Dim result As String = GetUniqueName(m_project)
            Return result
        End Get
    End Property

    Friend ReadOnly Property ProjectIdentifier() As String
        Get
            Dim result As String = ""
            result = LanguageSyntax.GetRootNamespace(Me)
            Return result
        End Get
    End Property

#End Region

#Region "Parent and children"

    ''' <summary>
    ''' Created on first access and filled nowhere in this class; the stored list itself is
    ''' returned, so additions made through it persist on this object.
    ''' </summary>
    Friend ReadOnly Property ChildProjects() As List(Of ProjectInfo)
        Get
            If m_childProjects Is Nothing Then
                m_childProjects = New List(Of ProjectInfo)
            End If
            Return m_childProjects
        End Get
    End Property

    ''' <summary>
    ''' CountItems replaces the backing list, so after a count this returns the counted items; if
    ''' that count produced Nothing, a new empty list is created here.
    ''' </summary>
    Friend ReadOnly Property ChildItems() As List(Of ProjectItemWrapper)
        Get
            If m_childItems Is Nothing Then
                m_childItems = New List(Of ProjectItemWrapper)
            End If
            Return m_childItems
        End Get
    End Property

    Friend ReadOnly Property ParentProject() As ProjectInfo
        Get
            Return m_parent
        End Get
    End Property

    ''' <summary>
    ''' Gets the project item that contains this project
    ''' </summary>
    Private Function GetParentItem() As ProjectItemWrapper
        Dim parentProjectItem As EnvDTE.ProjectItem = Nothing
        Dim result As ProjectItemWrapper = Nothing

        Try
            ' For a project with no containing project item this stays Nothing and the method
            ' returns Nothing.
            parentProjectItem = m_project.ParentProjectItem
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        If parentProjectItem IsNot Nothing Then
            ' The wrapper is given m_parent as its owning ProjectInfo; GetParentProject then reads
            ' the containing project back through the wrapper's Project.
            result = New ProjectItemWrapper(m_host, parentProjectItem, m_parent, Nothing, Nothing)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Get the parent project
    ''' </summary>
    Friend Function GetParentProject() As ProjectInfo
        Dim result As ProjectInfo = Nothing
        Dim parentItem As ProjectItemWrapper = Me.GetParentItem()
        If parentItem IsNot Nothing Then
            result = parentItem.Project
        End If
        Return result
    End Function

    ''' <summary>
    ''' The count walks up the chain of containing projects through parent project items.
    ''' Parents for which IsSolutionItemsOrMiscFiles is True are counted only in IncludeAll mode, but
    ''' the walk continues past them either way. A project with no parent returns 0.
    ''' </summary>
    Friend Function CountParents(ByVal mode As Definitions.CountMode) As Integer
        ' count starts at 0, so a special parent in any mode other than IncludeAll adds nothing
        ' while the recursion still climbs past it. Example: ordinary parent P whose own parent S
        ' is of kind SolutionItems and has no parent: IncludeAll gives 1 + 1 = 2, any other mode
        ' gives 1 + 0 = 1.
        Dim count As Integer
        Dim result As Integer
        Dim parentInfo As ProjectInfo = Me.GetParentProject()
        If parentInfo IsNot Nothing Then
            If Not parentInfo.IsSolutionItemsOrMiscFiles Then
                count = 1
            ElseIf mode = Definitions.CountMode.IncludeAll Then
                count = 1
            End If
            result = count + parentInfo.CountParents(mode)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Scans each project that SolutionManager returns for the given languages and keeps those that
    ''' reference this one. An external reference matches when its file name equals this project's
    ''' output file name ignoring case; a project reference matches when the referenced project's
    ''' UniqueName equals this one's. Exit For adds each candidate at most once. A non-fatal failure
    ''' ends the scan and returns what was found so far.
    ''' </summary>
    Friend Function FindReferencingProjects(ByVal languages As ExecutionFlags) As List(Of ProjectInfo)
        Dim found As Boolean
        Dim projects As List(Of ProjectInfo)
        Dim references As List(Of ReferenceInfo)
        Dim result As New List(Of ProjectInfo)

        Try
            Dim candidate As ProjectInfo
            Dim referencedProject As ProjectInfo
            Dim reference As ReferenceInfo
            ' Read once outside the loop; when it is empty or Nothing, external references never
            ' match and only project references count.
            Dim outputFileName As String = Me.GetOutputFileName()
            projects = m_host.SolutionManager.GetProjects(languages)
            If projects IsNot Nothing Then
                For Each candidate In projects
                    references = candidate.References
                    If references IsNot Nothing Then
                        found = False
                        For Each reference In references
                            If reference.IsExternal Then
                                If outputFileName <> "" Then
                                    If String.Compare(reference.GetPath(Definitions.NameKind.FileName), outputFileName, True) = 0 Then
                                        found = True
                                        Exit For
                                    End If
                                End If
                            Else
                                referencedProject = reference.Project
                                If referencedProject IsNot Nothing AndAlso referencedProject.UniqueName = Me.UniqueName Then
                                    found = True
                                    Exit For
                                End If
                            End If
                        Next
                        If found Then
                            result.Add(candidate)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns the first project in the list whose UniqueName equals the target's, or Nothing when
    ''' target is Nothing or none matches; this lets a wrapper from one list be found in another
    ''' list built separately.
    ''' </summary>
    Friend Shared Function FindMatchingProject(ByVal projects As List(Of ProjectInfo), ByVal target As ProjectInfo) As ProjectInfo
        Dim result As ProjectInfo = Nothing

        If target IsNot Nothing Then
            Dim candidate As ProjectInfo
            Dim targetName As String = target.UniqueName
            For Each candidate In projects
                If candidate.UniqueName = targetName Then
                    result = candidate
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds a top-level wrapper, with no parent, for the project that owns the selected item;
    ''' returns Nothing when no item is given or the item has no project.
    ''' </summary>
    Friend Shared Function FromSelectedItem(ByVal host As AddInHost, ByVal selectedItem As EnvDTE.SelectedItem) As ProjectInfo
        Dim dteProject As EnvDTE.Project = Nothing
        Dim result As ProjectInfo = Nothing

        If selectedItem IsNot Nothing Then
            Try
                dteProject = selectedItem.Project
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
            If dteProject IsNot Nothing Then
                result = New ProjectInfo(host, dteProject, Nothing)
            End If
        End If

        Return result
    End Function

#End Region

#Region "Language"

    ''' <summary>
    ''' Returns a value indicating if a project supports the specified language filter
    ''' </summary>
    Friend Function IsEnabledFor(ByVal languages As ExecutionFlags) As Boolean
        Dim result As Boolean = False
        Dim kind As Definitions.ProjectKind
        Dim language As ExecutionFlags
        Dim name As String = Me.ProjectName

        ' A project whose name cannot be read is never enabled. Otherwise SolutionItems is enabled
        ' for any filter, Database when the filter is exactly Option1 or includes the Option128
        ' bit, MiscellaneousFiles only for exactly Option1, and every other kind by its language,
        ' with a project of no language enabled only when it is a WebSite.
        If name <> "" Then
            kind = Me.ProjectKind
            Select Case kind
                Case Definitions.ProjectKind.SolutionItems
                    result = True
                Case Definitions.ProjectKind.Database
                    If languages = ExecutionFlags.Option1 Then
                        result = True
                    ElseIf (languages And ExecutionFlags.Option128) <> 0 Then
                        result = True
                    End If
                Case Definitions.ProjectKind.MiscellaneousFiles
                    If languages = ExecutionFlags.Option1 Then
                        result = True
                    End If
                Case Else
                    language = Me.Language
                    If language = ExecutionFlags.None Then
                        Select Case kind
                            Case Definitions.ProjectKind.WebSite
                                result = True
                        End Select
                    Else
                        ' The project name and the Silent policy are passed along; for projects
                        ' with a language the decision rests entirely with
                        ' EditHelper.IsLanguageAllowed.
                        result = EditHelper.IsLanguageAllowed(m_host, language, languages, name, Definitions.ErrorPolicy.Silent)
                    End If
            End Select
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns a code only for SolutionItems and MiscellaneousFiles; every other kind, and any
    ''' target other than Standard or Alternate, gives 0. The outer IsSolutionItemsOrMiscFiles test
    ''' limits the inner Select to those two kinds.
    ''' </summary>
    Friend Function GetTargetCode(ByVal target As Definitions.TargetCodeKind) As Integer
        Dim result As Integer = 0

        If Me.IsSolutionItemsOrMiscFiles Then
            Select Case Me.ProjectKind
                Case Definitions.ProjectKind.SolutionItems
                    Select Case target
                        Case Definitions.TargetCodeKind.Standard
                            result = 114
                        Case Definitions.TargetCodeKind.Alternate
                            result = 116
                    End Select
                Case Definitions.ProjectKind.MiscellaneousFiles
                    Select Case target
                        Case Definitions.TargetCodeKind.Standard
                            result = 117
                        Case Definitions.TargetCodeKind.Alternate
                            result = 118
                    End Select
            End Select
        End If

        Return result
    End Function

    ''' <summary>
    ''' Picks a code from the cached kind and language. In the Office families the 2007 and 2010
    ''' kinds share codes while 2003 has its own, and most branches also depend on the language, so
    ''' a language outside the listed flags gives 0. Example: Office2010Excel with Option4 gives 92,
    ''' the same as Office2007Excel.
    ''' </summary>
    Friend Function GetFrameworkCode() As Integer
        Dim language As ExecutionFlags
        Dim kind As Definitions.ProjectKind
        Dim result As Integer = 0

        language = Me.Language
        kind = Me.ProjectKind
        Select Case kind
            ' The empty Other case is what makes Other return 0; without it Other would fall into
            ' Case Else and get a language-based code.
            Case Definitions.ProjectKind.Other
            Case Definitions.ProjectKind.WebSite
                result = 76
            Case Definitions.ProjectKind.Silverlight
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 77
                    Case ExecutionFlags.Option4
                        result = 78
                End Select
            Case Definitions.ProjectKind.XnaWindows
                result = 79
            Case Definitions.ProjectKind.XnaWindowsPhone
                result = 80
            Case Definitions.ProjectKind.XnaXbox
                result = 81
            Case Definitions.ProjectKind.XnaZune
                result = 82
            Case Definitions.ProjectKind.Office2003Word
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 85
                    Case ExecutionFlags.Option4
                        result = 86
                End Select
            Case Definitions.ProjectKind.Office2007Word, Definitions.ProjectKind.Office2010Word
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 87
                    Case ExecutionFlags.Option4
                        result = 88
                End Select
            Case Definitions.ProjectKind.Office2003Excel
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 89
                    Case ExecutionFlags.Option4
                        result = 90
                End Select
            Case Definitions.ProjectKind.Office2007Excel, Definitions.ProjectKind.Office2010Excel
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 91
                    Case ExecutionFlags.Option4
                        result = 92
                End Select
            Case Definitions.ProjectKind.Office2003Outlook
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 93
                    Case ExecutionFlags.Option4
                        result = 94
                End Select
            Case Definitions.ProjectKind.Office2007Outlook, Definitions.ProjectKind.Office2010Outlook
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 95
                    Case ExecutionFlags.Option4
                        result = 96
                End Select
            Case Definitions.ProjectKind.Office2003Visio
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 97
                    Case ExecutionFlags.Option4
                        result = 98
                End Select
            Case Definitions.ProjectKind.Office2007Visio, Definitions.ProjectKind.Office2010Visio
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 99
                    Case ExecutionFlags.Option4
                        result = 100
                End Select
            Case Definitions.ProjectKind.Office2003Project
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 101
                    Case ExecutionFlags.Option4
                        result = 102
                End Select
            Case Definitions.ProjectKind.Office2007Project, Definitions.ProjectKind.Office2010Project
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 103
                    Case ExecutionFlags.Option4
                        result = 104
                End Select
            Case Definitions.ProjectKind.Office2003PowerPoint
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 105
                    Case ExecutionFlags.Option4
                        result = 106
                End Select
            Case Definitions.ProjectKind.Office2007PowerPoint, Definitions.ProjectKind.Office2010PowerPoint
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 107
                    Case ExecutionFlags.Option4
                        result = 108
                End Select
            Case Definitions.ProjectKind.Office2007InfoPath, Definitions.ProjectKind.Office2010InfoPath
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 109
                    Case ExecutionFlags.Option4
                        result = 110
                End Select
            Case Definitions.ProjectKind.Office2007InfoPathForm, Definitions.ProjectKind.Office2010InfoPathForm
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 111
                    Case ExecutionFlags.Option4
                        result = 112
                End Select
            Case Definitions.ProjectKind.Database
                result = 113
            Case Definitions.ProjectKind.SmartDevice
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 74
                    Case ExecutionFlags.Option4
                        result = 75
                End Select
            Case Definitions.ProjectKind.WebApplication
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 71
                    Case ExecutionFlags.Option4
                        result = 72
                    Case ExecutionFlags.Option8
                        result = 73
                End Select
            ' Reached by every kind not listed above, including Unknown, SetupProject,
            ' SolutionItems and MiscellaneousFiles, so those get language-based codes; Option32
            ' and Option16 share 70.
            Case Else
                Select Case language
                    Case ExecutionFlags.Option2
                        result = 67
                    Case ExecutionFlags.Option4
                        result = 68
                    Case ExecutionFlags.Option8
                        result = 69
                    Case ExecutionFlags.Option32, ExecutionFlags.Option16
                        result = 70
                End Select
        End Select

        Return result
    End Function

#End Region

#Region "Imports"

    ''' <summary>
    ''' Compares each import with importName, ignoring case unless the project's language is
    ''' C-style: in a non C-style project 'system.linq' finds 'System.Linq', in a C-style one it
    ''' does not. False when the project exposes no imports list.
    ''' </summary>
    Friend Function HasImport(ByVal importName As String) As Boolean
        Dim ignoreCase As Boolean
        Dim found As Boolean = False
        Dim projectImports As List(Of String)

        found = False
        ignoreCase = Not LanguageSyntax.IsCStyleLanguage(Me.Language)
        projectImports = Me.[Imports]
        If projectImports IsNot Nothing Then
            For Each item As String In projectImports
                If String.Compare(item, importName, ignoreCase) = 0 Then
                    found = True
                    Exit For
                End If
            Next
        End If

        Return found
    End Function

    ''' <summary>
    ''' Gets the list of imports of the project.
    ''' </summary>
    ''' <returns>A List of String containing the namespaces that have been imported explicitly</returns>
    Friend ReadOnly Property [Imports]() As List(Of String)
        Get
            Dim result As List(Of String) = Nothing

            Try
                Dim projectImports As VSLangProj.Imports
                Dim nodes As System.Xml.XmlNodeList
                Dim langProject As VSLangProj.VSProject = Me.VsProject
                Dim site As VsWebSite.VSWebSite
                Dim webConfig As System.Xml.XmlDocument
                Dim node As System.Xml.XmlNode
                Dim name As String

                'Try to load imports for normal projects
                If langProject IsNot Nothing Then
                    projectImports = langProject.Imports
                    If projectImports IsNot Nothing AndAlso projectImports.Count > 0 Then
                        result = New List(Of String)
                        For Each item As String In projectImports
                            result.Add(item)
                        Next
                    End If
                    ' Returns here even when there are no imports, so a VSProject never falls
                    ' through to the web.config path; no imports gives Nothing, not an empty list.
                    Return result
                End If

                'Try to load imports for website projects
                site = Me.WebSite
                If site IsNot Nothing Then
                    webConfig = New System.Xml.XmlDocument()
                    ' With no resolver, loading does not fetch external entities or DTDs that
                    ' web.config may refer to.
                    webConfig.XmlResolver = Nothing
                    Dim folder As String = FileHelper.AddDirectorySeparator(Me.GetPath(Definitions.NameKind.FullPath))
                    Try
                        webConfig.Load(folder & "web.config")
                        ' Only namespaces declared under configuration/system.web/pages/namespaces
                        ' are read; each add element's namespace attribute becomes one entry, in
                        ' document order. An add without that attribute throws inside this Try,
                        ' which ends the loop and keeps the entries read so far.
                        Dim nodePath As String = "/configuration/system.web/pages/namespaces/add"
                        nodes = webConfig.SelectNodes(nodePath)
                        If nodes IsNot Nothing AndAlso nodes.Count > 0 Then
                            result = New List(Of String)
                            For Each node In nodes
                                name = node.Attributes.GetNamedItem("namespace").InnerText
                                result.Add(name)
                            Next
                        End If
                    Catch ex As Exception
                        ' web.config not found
                    End Try
                End If

            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Finds the assemblyinfo item, walks its code elements and, for each InternalsVisibleTo
    ''' attribute, takes every argument's text. Enclosing double quotes are trimmed and everything
    ''' from the first comma on is dropped, so the argument '"Tests, PublicKey=..."' yields 'Tests'.
    ''' Empty arguments are skipped, and a failing attribute is skipped without affecting the
    ''' others. Returns an empty list, not Nothing, when no item or attribute is found.
    ''' </summary>
    Friend Function GetInternalsVisibleToNames() As List(Of String)
        Dim elements As List(Of CodeModelItem)
        Dim result As New List(Of String)
        Dim attribute As EnvDTE80.CodeAttribute2
        Dim element As CodeModelItem
        Dim assemblyInfo As ProjectItemWrapper = Me.GetAssemblyInfoItem()
        Dim value As String

        If assemblyInfo IsNot Nothing Then
            elements = assemblyInfo.CodeElements
            If elements IsNot Nothing Then
                For Each element In elements
                    If element.Name(AddInSupport.AttributeNameKind.ShortName) = "InternalsVisibleTo" Then
                        Try
                            attribute = CType(element.UnderlyingElement, EnvDTE80.CodeAttribute2)
                            For Each argument As EnvDTE80.CodeAttributeArgument In attribute.Arguments
                                value = argument.Value
                                If value <> "" Then
                                    ' A value that only starts or only ends with a quote is left
                                    ' untrimmed.
                                    If value.StartsWith("""") And value.EndsWith("""") Then
                                        value = StringHelpers.TrimEnclosing(value, """"c, """"c)
                                    End If
                                    value = StringHelpers.TextBeforeFirst(value, ",", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
                                    result.Add(value)
                                End If
                            Next
                        Catch ex As Exception
                            If FilterHelper.IsFatalException(ex) Then
                                Throw
                            End If
                        End Try
                    End If
                Next
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds 'assemblyinfo' plus the language's file extension and searches all project items by
    ''' name ignoring case, so if GetFileExtension returns '.vb' the item 'AssemblyInfo.vb' matches.
    ''' The search is depth-first, so the first match anywhere, including inside folders, is
    ''' returned.
    ''' </summary>
    Private Function GetAssemblyInfoItem() As ProjectItemWrapper
        Dim result As ProjectItemWrapper
        Dim moduleName As String = "assemblyinfo" & LanguageSyntax.GetFileExtension(Me.Language)
        result = Me.FindProjectItem(moduleName, Definitions.ItemOptions.ByName, Definitions.FileOptions.None)
        Return result
    End Function

#End Region

#Region "References"

    ''' <summary>
    ''' Returns the first reference whose AssemblyName equals name under the = operator, unlike
    ''' FindReference, which ignores case explicitly and can also filter by version.
    ''' </summary>
    Friend Function FindReferenceByName(ByVal name As String) As ReferenceInfo
        Dim result As ReferenceInfo = Nothing
        Dim references As List(Of ReferenceInfo) = Me.References

        If references IsNot Nothing Then
            For Each reference As ReferenceInfo In references
                If reference.AssemblyName = name Then
                    result = reference
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gets the list of references of the project.
    ''' </summary>
    Friend ReadOnly Property References() As List(Of ReferenceInfo)
        Get
            ' A new list of ReferenceInfo wrappers is built on every access, from VSLangProj
            ' references for ordinary projects or from the site's assembly references for web
            ' sites. Returns Nothing, not an empty list, when there are no references or neither
            ' automation object applies.
            Dim result As List(Of ReferenceInfo) = Nothing

            Try
                Dim projectReferences As VSLangProj.References
                Dim webReferences As VsWebSite.AssemblyReferences
                Dim langProject As VSLangProj.VSProject = Me.VsProject

                'Try to load references for normal projects
                If langProject IsNot Nothing Then
                    projectReferences = langProject.References
                    If projectReferences IsNot Nothing AndAlso projectReferences.Count > 0 Then
                        result = New List(Of ReferenceInfo)
                        For Each item As VSLangProj.Reference In projectReferences
                            result.Add(New ReferenceInfo(m_host, item))
                        Next
                    End If
                    ' Returning here keeps a VSProject from also being probed as a web site.
                    Return result
                End If

                'Try to load references for website projects
                Dim site As VsWebSite.VSWebSite = Me.WebSite
                If site IsNot Nothing Then
                    webReferences = site.References
                    If webReferences IsNot Nothing AndAlso webReferences.Count > 0 Then
                        result = New List(Of ReferenceInfo)
                        For Each item As VsWebSite.AssemblyReference In webReferences
                            result.Add(New ReferenceInfo(m_host, item))
                        Next
                    End If
                End If

            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

#End Region

#Region "VsProject, VsWebSite, AutomationObject"

    'Gets a project's WebReferences folder
    Friend ReadOnly Property WebReferencesFolder() As ProjectItemWrapper
        Get
            ' Only a project whose automation object is a VSProject can yield a folder; otherwise
            ' this returns Nothing. The wrapper is owned by this ProjectInfo.
            Dim langProject As VSLangProj.VSProject = Me.VsProject
            Dim projectItem As EnvDTE.ProjectItem = Nothing
            Dim result As ProjectItemWrapper = Nothing

            If langProject IsNot Nothing Then
                Try
                    projectItem = langProject.WebReferencesFolder
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then
                        Throw
                    End If
                End Try
                If projectItem IsNot Nothing Then
                    result = New ProjectItemWrapper(m_host, projectItem, Me, Nothing, Nothing)
                End If
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Cast from m_project.Object; Nothing when that object is of another type, in which case
    ''' References and Imports go on to try WebSite.
    ''' </summary>
    Private ReadOnly Property VsProject() As VSLangProj.VSProject
        Get
            Dim automationObject As Object
            Dim result As VSLangProj.VSProject = Nothing

            Try
                automationObject = GetAutomationObject()
                If automationObject IsNot Nothing AndAlso TypeOf automationObject Is VSLangProj.VSProject Then
                    result = DirectCast(automationObject, VSLangProj.VSProject)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Private ReadOnly Property WebSite() As VsWebSite.VSWebSite
        Get
            Dim automationObject As Object
            Dim result As VsWebSite.VSWebSite = Nothing

            Try
                automationObject = GetAutomationObject()
                If automationObject IsNot Nothing AndAlso TypeOf automationObject Is VsWebSite.VSWebSite Then
                    result = DirectCast(automationObject, VsWebSite.VSWebSite)
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Asks the IVsSolution service for this project's hierarchy by unique name and, when it is an
    ''' IVsAggregatableProject, reads its semicolon-separated type GUID list. Both calls must return
    ''' 0 to go on. Each GUID is upper-cased, so '{abc};{DEF}' gives '{ABC}' and '{DEF}', and an
    ''' empty string gives one empty entry. Exceptions are shown to the user through ShowException
    ''' rather than filtered, and the list is returned as it stands.
    ''' </summary>
    Friend ReadOnly Property GetAggregateProjectTypeGuids() As List(Of String)
        Get
            Dim result As New List(Of String)
            Dim ret As Integer
            Dim aggregatableProject As IVsAggregatableProject
            Dim hierarchy As IVsHierarchy
            Dim solution As IVsSolution
            Dim service As Object
            Dim element As String
            Dim projectTypeGuids As String = ""
            hierarchy = Nothing

            Try
                service = m_host.GetService(m_host.Ide.DTE, GetType(IVsSolution))
                solution = CType(service, IVsSolution)
                ret = solution.GetProjectOfUniqueName(m_project.UniqueName, hierarchy)
                If ret = 0 AndAlso TypeOf hierarchy Is IVsAggregatableProject Then
                    aggregatableProject = CType(hierarchy, IVsAggregatableProject)
                    ret = aggregatableProject.GetAggregateProjectTypeGuids(projectTypeGuids)
                    If ret = 0 Then
                        If projectTypeGuids.IndexOf(";") = -1 Then
                            result.Add(projectTypeGuids.ToUpper())
                        Else
                            For Each element In projectTypeGuids.Split(";"c)
                                result.Add(element.ToUpper())
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception
                m_host.ShowException(ex, "")
            End Try

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Single access point to m_project.Object; VsProject, WebSite and IsWebSite all test its
    ''' runtime type.
    ''' </summary>
    Private Function GetAutomationObject() As Object
        Dim result As Object = Nothing

        Try
            If m_project IsNot Nothing Then
                result = m_project.Object
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        Return result
    End Function

#End Region

#Region "Source files"

    ''' <summary>
    ''' Wraps the project's direct items with this ProjectInfo and m_project as owners.
    ''' ExcludeSubProjects drops items that carry a nested project, as GetProjectItemsFiltered
    ''' requests; FindProjectItem uses All. Returns Nothing when there are no items, and a non-fatal
    ''' failure partway returns the items wrapped so far.
    ''' </summary>
    Private ReadOnly Property TopLevelItems(ByVal scope As Definitions.ItemScope) As List(Of ProjectItemWrapper)
        Get
            Dim accept As Boolean
            Dim items As EnvDTE.ProjectItems
            Dim result As List(Of ProjectItemWrapper) = Nothing
            Dim subProject As EnvDTE.Project
            Dim wrapper As ProjectItemWrapper

            Try
                items = m_project.ProjectItems
                If items IsNot Nothing AndAlso items.Count > 0 Then
                    result = New List(Of ProjectItemWrapper)
                    For Each item As EnvDTE.ProjectItem In items
                        accept = True
                        If scope = Definitions.ItemScope.ExcludeSubProjects Then
                            subProject = ProjectItemWrapper.GetSubProject(item)
                            If subProject IsNot Nothing Then
                                accept = False
                            End If
                        End If
                        If accept Then
                            wrapper = New ProjectItemWrapper(m_host, item, Me, m_project, Nothing)
                            result.Add(wrapper)
                        End If
                    Next
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Runs the same filtered walk as GetProjectItemsFiltered and stores the list in m_childItems,
    ''' so ChildItems afterwards returns exactly the counted items. A project not enabled for the
    ''' languages returns 0 and leaves m_childItems as it was.
    ''' </summary>
    Friend Function CountItems(ByVal languages As ExecutionFlags, ByVal scope As ScopeFlags, ByVal availability As Definitions.AvailabilityKind, ByVal pattern As String) As Integer
        Dim result As Integer = 0
        If IsEnabledFor(languages) Then
            m_childItems = Me.GetProjectItemsFiltered(languages, scope, availability, pattern, Definitions.FileOptions.None)
            If m_childItems IsNot Nothing Then
                result = m_childItems.Count
            End If
        End If
        Return result
    End Function

    Friend ReadOnly Property ProjectCodeElements() As List(Of CodeModelItem)
        Get
            Dim result As New List(Of CodeModelItem)
            Dim elements As List(Of CodeModelItem)
            Dim items As List(Of ProjectItemWrapper)

            Try
                ' Gathers code elements from every item returned by the Option1 and Scope4 filter
                ' with no pattern, flattened into one list in walk order; failures keep what was
                ' collected and the result is never Nothing.
                items = Me.GetProjectItemsFiltered(ExecutionFlags.Option1, ScopeFlags.Scope4, Definitions.AvailabilityKind.All, "", Definitions.FileOptions.None)
                If items IsNot Nothing Then
                    For Each item As ProjectItemWrapper In items
                        elements = item.CodeElements
                        If elements IsNot Nothing AndAlso elements.Count > 0 Then
                            For Each element As CodeModelItem In elements
                                result.Add(element)
                            Next
                        End If
                    Next
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Searches every top-level item, nested projects included, depth-first. When a full-path
    ''' search finds nothing, the file is opened in the IDE and its project item used, so this call
    ''' can open an editor window. The not-found message appears only with ShowMessage and names
    ''' just the file for a path search; for ByTitle the name passed is Nothing. An empty name
    ''' returns Nothing without searching.
    ''' </summary>
    Friend Function FindProjectItem(ByVal name As String, ByVal options As Definitions.ItemOptions, ByVal fileOptions As Definitions.FileOptions) As ProjectItemWrapper
        Dim items As List(Of ProjectItemWrapper)
        Dim result As ProjectItemWrapper = Nothing
        Dim displayName As String = Nothing

        If name <> "" Then
            items = Me.TopLevelItems(Definitions.ItemScope.All)
            If items IsNot Nothing Then
                result = Me.FindItemInList(items, name, options)
                If result Is Nothing AndAlso options = Definitions.ItemOptions.ByFullPath Then
                    result = OpenFileItem(name)
                End If
                If result Is Nothing AndAlso fileOptions = Definitions.FileOptions.ShowMessage Then
                    Select Case options
                        Case Definitions.ItemOptions.ByFullPath
                            displayName = System.IO.Path.GetFileName(name)
                        Case Definitions.ItemOptions.ByName
                            displayName = name
                    End Select
                    m_host.ShowMessage(m_host.GetString("MsgProjectItemNotFound", displayName), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' ByName and ByTitle both compare the item's Name; ByFullPath compares its full path. Every
    ''' comparison ignores case, so 'FORM1.VB' matches 'Form1.vb'. Any other option leaves value as
    ''' Nothing, which matches no non-empty name.
    ''' </summary>
    Private Function ItemMatches(ByVal item As ProjectItemWrapper, ByVal name As String, ByVal options As Definitions.ItemOptions) As Boolean
        Dim result As Boolean = False
        Dim value As String = Nothing

        If item IsNot Nothing Then
            Select Case options
                Case Definitions.ItemOptions.ByName
                    value = item.Name
                Case Definitions.ItemOptions.ByTitle
                    value = item.Name
                Case Definitions.ItemOptions.ByFullPath
                    value = item.GetPath(Definitions.NameKind.FullPath)
            End Select
            If String.Compare(value, name, True) = 0 Then
                result = True
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Pre-order depth-first search: each item is tested before its direct children, and the first
    ''' match in that order is returned, so a match deep in an earlier item's subtree wins over a
    ''' shallower match in a later item.
    ''' </summary>
    Private Function FindItemInList(ByVal items As List(Of ProjectItemWrapper), ByVal name As String, ByVal options As Definitions.ItemOptions) As ProjectItemWrapper
        Dim result As ProjectItemWrapper = Nothing

        If items IsNot Nothing Then
            For Each item As ProjectItemWrapper In items
                Dim children As List(Of ProjectItemWrapper)
                If Me.ItemMatches(item, name, options) Then
                    result = item
                Else
                    children = item.GetChildItems(Definitions.ChildRelation.Direct)
                    If children IsNot Nothing Then
                        result = Me.FindItemInList(children, name, options)
                    End If
                End If
                If result IsNot Nothing Then
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Opens the file through ItemOperations.OpenFile and wraps the window's project item with no
    ''' owning ProjectInfo or project; returns Nothing when no window or project item results.
    ''' </summary>
    Private Function OpenFileItem(ByVal fileName As String) As ProjectItemWrapper
        Dim projectItem As EnvDTE.ProjectItem
        Dim result As ProjectItemWrapper = Nothing

        Try
            Dim window As EnvDTE.Window = CType(m_host.Ide.DTE, EnvDTE._DTE).ItemOperations.OpenFile(fileName, "{00000000-0000-0000-0000-000000000000}")
            If window IsNot Nothing Then
                projectItem = window.ProjectItem
                If projectItem IsNot Nothing Then
                    result = New ProjectItemWrapper(m_host, projectItem, Nothing, Nothing, Nothing)
                End If
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Entry point for the filtered walk: checks the language filter, takes top-level items without
    ''' nested projects and lets CollectItems append matches in order. Returns Nothing when the
    ''' project is disabled or has no items; an enabled project whose items all fail the filters
    ''' gives an empty list.
    ''' </summary>
    Friend Function GetProjectItemsFiltered(ByVal languages As ExecutionFlags, ByVal scope As ScopeFlags, ByVal availability As Definitions.AvailabilityKind, ByVal pattern As String, ByVal fileOptions As Definitions.FileOptions) As List(Of ProjectItemWrapper)
        Dim items As List(Of ProjectItemWrapper)
        Dim result As List(Of ProjectItemWrapper) = Nothing

        If IsEnabledFor(languages) Then
            items = Me.TopLevelItems(Definitions.ItemScope.ExcludeSubProjects)
            If items IsNot Nothing AndAlso items.Count > 0 Then
                result = New List(Of ProjectItemWrapper)
                Me.CollectItems(items, scope, availability, pattern, fileOptions, result)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Subprojects and real folders are Primary; virtual folders are Excluded, which also drops
    ''' everything beneath them since CollectItems never visits their children. Other items are
    ''' Secondary. pattern is a regular expression searched anywhere in the full path, not a
    ''' wildcard: '\.vb$' keeps 'C:\a\Form1.vb' and excludes 'C:\a\Form1.resx'. Items with an empty
    ''' path are kept whatever the pattern, and folders are never tested against it.
    ''' </summary>
    Private Function ClassifyItem(ByVal item As ProjectItemWrapper, ByVal pattern As String) As ProjectClassification
        Dim result As ProjectClassification = ProjectClassification.Excluded

        If item IsNot Nothing Then
            If item.SubProject IsNot Nothing Then
                result = ProjectClassification.Primary
            ElseIf item.IsFolder Then
                If item.ItemKind <> Definitions.ItemKind.VirtualFolder Then
                    result = ProjectClassification.Primary
                End If
            Else
                result = ProjectClassification.Secondary
                If pattern <> "" Then
                    Dim itemPath As String = item.GetPath(Definitions.NameKind.FullPath)
                    ' Regex.IsMatch throws ArgumentException for an invalid pattern, and nothing
                    ' in this method catches it.
                    If itemPath <> "" AndAlso Not Regex.IsMatch(itemPath, pattern) Then
                        result = ProjectClassification.Excluded
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Splits items into folder-like and file groups, each a SortedList keyed by GetItemSortKey,
    ''' then appends to result: each folder-like item followed by its recursively collected
    ''' children, then each accepted file followed by its own children. Example: items b.vb, Lib (a
    ''' folder) and a.vb give Lib and its subtree first, then a.vb, then b.vb. result is shared
    ''' across all recursion levels, so the order of appends is the final order.
    ''' </summary>
    Private Sub CollectItems(ByVal items As List(Of ProjectItemWrapper), ByVal scope As ScopeFlags, ByVal availability As Definitions.AvailabilityKind, ByVal pattern As String, ByVal fileOptions As Definitions.FileOptions, ByVal result As List(Of ProjectItemWrapper))
        Dim folders As SortedList(Of String, ProjectItemWrapper)
        Dim files As SortedList(Of String, ProjectItemWrapper)
        Dim classification As ProjectClassification
        Dim item As ProjectItemWrapper
        Dim key As String

        If items IsNot Nothing AndAlso items.Count > 0 Then
            folders = New SortedList(Of String, ProjectItemWrapper)
            files = New SortedList(Of String, ProjectItemWrapper)

            For Each item In items
                classification = Me.ClassifyItem(item, pattern)
                Select Case classification
                    Case ProjectClassification.Excluded
                    Case ProjectClassification.Primary
                        key = Me.GetItemSortKey(item)
                        If Not folders.ContainsKey(key) Then
                            folders.Add(key, item)
                        End If
                    Case ProjectClassification.Secondary
                        key = Me.GetItemSortKey(item)
                        If Not files.ContainsKey(key) Then
                            files.Add(key, item)
                        End If
                End Select
            Next

            For Each item In folders.Values
                ' A folder-like item is added only when Scope16 is set and IsFolder is true, so a
                ' subproject itself is never added; its children are walked either way.
                If (scope And ScopeFlags.Scope16) <> 0 AndAlso item.IsFolder Then
                    result.Add(item)
                End If
                Me.CollectItems(item.GetChildItems(Definitions.ChildRelation.Direct), scope, availability, pattern, fileOptions, result)
            Next

            For Each item In files.Values
                ' A file rejected by IsIncluded is skipped together with its children, while one
                ' that only fails MatchesScope still has its children walked, so child items can
                ' appear without their parent.
                If item.IsIncluded(fileOptions) Then
                    If item.MatchesScope(scope, availability, fileOptions) Then
                        result.Add(item)
                    End If
                    Me.CollectItems(item.GetChildItems(Definitions.ChildRelation.Direct), scope, availability, pattern, fileOptions, result)
                End If
            Next
        End If
    End Sub

#End Region

#Region "Output and framework"

    ''' <summary>
    ''' Combines the output directory with the output file name; Nothing when the directory cannot
    ''' be determined.
    ''' </summary>
    Friend Function GetOutputFilePath() As String
        Dim fileName As String = Me.GetOutputFileName()
        Dim directory As String = Me.GetOutputDirectory()
        Dim result As String = Nothing

        If directory <> "" Then
            result = System.IO.Path.Combine(directory, fileName)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads OutputPath from the active configuration and resolves it against the project's folder;
    ''' Nothing when there is no configuration or value. The bare Catch swallows every exception
    ''' from the lookup.
    ''' </summary>
    Friend Function GetOutputDirectory() As String
        Dim activeConfiguration As EnvDTE.Configuration = Me.GetActiveConfiguration()
        Dim value As Object = Nothing
        Dim result As String = Nothing

        If activeConfiguration IsNot Nothing Then
            Try
                value = activeConfiguration.Properties.Item("OutputPath").Value
            Catch
            End Try
            If value IsNot Nothing Then
                Dim outputPath As String = value.ToString()
                result = Me.GetAbsolutePath(outputPath)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' UNC paths (two leading separators) and drive paths (volume separator as the second
    ''' character) are returned unchanged. Anything else is taken as relative to the project file's
    ''' folder, each leading '..\' removing one level. Example: project file C:\src\App\App.vbproj
    ''' with '..\bin\' starts at C:\src\App, climbs to C:\src with 'bin\' left, giving C:\src\bin\;
    ''' 'bin\Debug\' gives C:\src\App\bin\Debug\.
    ''' </summary>
    Private Function GetAbsolutePath(ByVal outputPath As String) As String
        Dim result As String = outputPath

        If outputPath.StartsWith(System.IO.Path.DirectorySeparatorChar & System.IO.Path.DirectorySeparatorChar) Then
            result = outputPath
        ElseIf outputPath.Length >= 2 AndAlso outputPath(1) = System.IO.Path.VolumeSeparatorChar Then
            result = outputPath
        Else
            Dim folder As String
            ' Only leading '..\' segments are consumed; one appearing later in the path stays in
            ' the combined result as written.
            If outputPath.IndexOf("..\") <> -1 Then
                folder = System.IO.Path.GetDirectoryName(Me.GetPath(Definitions.NameKind.FullPath))
                While outputPath.StartsWith("..\")
                    outputPath = outputPath.Substring(3)
                    folder = System.IO.Path.GetDirectoryName(folder)
                End While
                result = System.IO.Path.Combine(folder, outputPath)
            Else
                folder = System.IO.Path.GetDirectoryName(Me.GetPath(Definitions.NameKind.FullPath))
                result = System.IO.Path.Combine(folder, outputPath)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Versions 2.0, 3.0 and 3.5 share Clr2, 4.0 maps to Clr4, 4.5 to Clr45, and anything else,
    ''' including Unknown, stays Unknown.
    ''' </summary>
    Friend Function GetSupportLevel() As Definitions.SupportLevel
        Dim result As Definitions.SupportLevel = Definitions.SupportLevel.Unknown

        Select Case Me.GetFrameworkVersion()
            Case Definitions.FrameworkVersion.V20, Definitions.FrameworkVersion.V30, Definitions.FrameworkVersion.V35
                result = Definitions.SupportLevel.Clr2
            Case Definitions.FrameworkVersion.V40
                result = Definitions.SupportLevel.Clr4
            Case Definitions.FrameworkVersion.V45
                result = Definitions.SupportLevel.Clr45
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Under the VS2005 IDE the version is taken as 2.0 without reading the project. Otherwise
    ''' TargetFramework is converted to Integer and written in hexadecimal, so 196613 (hex 30005)
    ''' maps to V35 and 262144 (hex 40000) to V40. Any other hex form stays Unknown; a missing
    ''' property converts to 0 and also stays Unknown, and every exception is swallowed with the
    ''' same result.
    ''' </summary>
    Friend Function GetFrameworkVersion() As Definitions.FrameworkVersion
        Dim result As Definitions.FrameworkVersion = Definitions.FrameworkVersion.Unknown
        Dim targetFramework As Integer
        Dim versionText As String

        Try
            Dim ideVersion As PageKindRequest = m_host.Ide.Version
            If ideVersion = PageKindRequest.VS2005 Then
                versionText = "20000"
            Else
                targetFramework = CInt(Me.GetProjectPropertyValue("TargetFramework"))
                versionText = targetFramework.ToString("X")
            End If
            Select Case versionText
                Case "20000"
                    result = Definitions.FrameworkVersion.V20
                Case "30000"
                    result = Definitions.FrameworkVersion.V30
                Case "30005"
                    result = Definitions.FrameworkVersion.V35
                Case "40000"
                    result = Definitions.FrameworkVersion.V40
                Case "40005"
                    result = Definitions.FrameworkVersion.V45
            End Select
        Catch ex As Exception
        End Try

        Return result
    End Function

#End Region

End Class
