' Wraps the IDE automation object and passes its windows, documents, commands, events, add-ins and
' undo context through as read-only properties. Construction also reads the version from the
' object's registry root, then the installed edition and service pack from the local machine
' registry, and keeps them in fields. Helper functions read further values (projects folder,
' product directory, installed products, connected add-ins) under the key that belongs to the
' detected version. An unrecognised registry root makes the constructor throw, so an instance only
' exists for the four versions it knows.
Partial Friend Class VisualStudioEnvironment

    ''' <summary>
    ''' Every pass-through property reads from this object, and GetVSInfo reads RegistryRoot through
    ''' it, so it must be set first in the constructor.
    ''' </summary>
    Private m_Dte As EnvDTE.DTE
    ''' <summary>
    ''' Stays Unknown when none of the six edition subkeys is found under Setup\VS.
    ''' </summary>
    Private m_EditionCode As Definitions.ProductEdition = Definitions.ProductEdition.Unknown
    Private m_ServicePack As Integer = 0
    Private m_Version As PageKindRequest
    Private m_VersionString As String

    Friend Sub New(ByVal Application As EnvDTE.DTE)
        m_Dte = Application
        ' GetVSInfo has to run before SetPatchLevel, because SetPatchLevel builds its registry
        ' paths from RegistryKeyPath and VersionString, and both depend on m_Version and
        ' m_VersionString being set.
        GetVSInfo()
        SetPatchLevel()
    End Sub

    Friend ReadOnly Property Dte() As EnvDTE.DTE
        Get
            Return m_Dte
        End Get
    End Property

    ''' <summary>
    ''' Upper-cases the registry root and compares prefixes only. For example,
    ''' "Software\Microsoft\VisualStudio\9.0" becomes "SOFTWARE\MICROSOFT\VISUALSTUDIO\9.0" and sets
    ''' Dte90 and "9.0". A root such as "...\9.0Exp" also matches the 9.0 branch, because anything
    ''' after the prefix is ignored.
    ''' </summary>
    Private Sub GetVSInfo()
        Dim root As String
        root = RegistryRoot.ToUpper()
        If root.StartsWith("SOFTWARE\MICROSOFT\VISUALSTUDIO\8.0") Then
            m_Version = PageKindRequest.Dte80
            m_VersionString = "8.0"
        ElseIf root.StartsWith("SOFTWARE\MICROSOFT\VISUALSTUDIO\9.0") Then
            m_Version = PageKindRequest.Dte90
            m_VersionString = "9.0"
        ElseIf root.StartsWith("SOFTWARE\MICROSOFT\VISUALSTUDIO\10.0") Then
            m_Version = PageKindRequest.Dte100
            m_VersionString = "10.0"
        ElseIf root.StartsWith("SOFTWARE\MICROSOFT\VISUALSTUDIO\11.0") Then
            m_Version = PageKindRequest.Dte110
            m_VersionString = "11.0"
        End If
        ' When no branch matched, m_VersionString is still Nothing, and VB compares Nothing as
        ' equal to "", so the exception is thrown.
        If m_VersionString = "" Then
            Throw New Global.System.ApplicationException("This version of CalsaFen is not intended for " & root)
        End If

    End Sub

    ''' <summary>
    ''' Reads from the current user's hive under the version key. An empty or missing first value
    ''' falls back to the second value name, and a result that is not empty has references such as
    ''' %USERPROFILE% expanded. Returns "" when neither value exists.
    ''' </summary>
    Friend Function GetProjectsLocation() As String
        Dim location As String
        location = RegistryHelper.ReadStringValue(Nothing, Global.Microsoft.Win32.RegistryHive.CurrentUser, RegistryKeyPath, "VisualStudioProjectsLocation", "")
        If location = "" Then
            location = RegistryHelper.ReadStringValue(Nothing, Global.Microsoft.Win32.RegistryHive.CurrentUser, RegistryKeyPath, "DefaultNewProjectLocation", "")
        End If
        If location <> "" Then
            location = Environment.ExpandEnvironmentVariables(location)
        End If
        GetProjectsLocation = location
    End Function

    ''' <summary>
    ''' Builds the path again from Version on each read rather than returning RegistryRoot. Any
    ''' version that is not listed gives "", which GetVSInfo already rules out by throwing.
    ''' </summary>
    Friend ReadOnly Property RegistryKeyPath() As String
        Get
            Select Case Version
                Case PageKindRequest.Dte80
                    RegistryKeyPath = "SOFTWARE\MICROSOFT\VISUALSTUDIO\8.0"
                Case PageKindRequest.Dte90
                    RegistryKeyPath = "SOFTWARE\MICROSOFT\VISUALSTUDIO\9.0"
                Case PageKindRequest.Dte100
                    RegistryKeyPath = "SOFTWARE\MICROSOFT\VISUALSTUDIO\10.0"
                Case PageKindRequest.Dte110
                    RegistryKeyPath = "SOFTWARE\MICROSOFT\VISUALSTUDIO\11.0"
                Case Else
                    RegistryKeyPath = ""
            End Select
        End Get
    End Property

    Friend ReadOnly Property CommandBars() As Microsoft.VisualStudio.CommandBars.CommandBars
        Get
            ' DTE.CommandBars is typed as Object, so it is cast to the CommandBars interface here.
            CommandBars = DirectCast(m_Dte.CommandBars, Microsoft.VisualStudio.CommandBars.CommandBars)
        End Get
    End Property

    Friend ReadOnly Property VersionString() As String
        Get
            VersionString = m_VersionString
        End Get
    End Property

    Friend ReadOnly Property Version() As PageKindRequest
        Get
            Version = m_Version
        End Get
    End Property

    Friend ReadOnly Property MainWindow() As EnvDTE.Window
        Get
            MainWindow = m_Dte.MainWindow
        End Get
    End Property

    Friend ReadOnly Property ActiveWindow() As EnvDTE.Window
        Get
            ActiveWindow = m_Dte.ActiveWindow
        End Get
    End Property

    Friend ReadOnly Property RegistryRoot() As String
        Get
            RegistryRoot = m_Dte.RegistryRoot
        End Get
    End Property

    Friend ReadOnly Property FullName() As String
        Get
            FullName = m_Dte.FullName
        End Get
    End Property

    Friend ReadOnly Property DteVersion() As String
        Get
            DteVersion = m_Dte.Version
        End Get
    End Property

    Friend ReadOnly Property Edition() As String
        Get
            Edition = m_Dte.Edition
        End Get
    End Property

    Friend ReadOnly Property Windows() As EnvDTE.Windows
        Get
            Windows = m_Dte.Windows
        End Get
    End Property

    Friend ReadOnly Property Events() As EnvDTE.Events
        Get
            Events = m_Dte.Events
        End Get
    End Property

    Friend ReadOnly Property AddIns() As EnvDTE.AddIns
        Get
            AddIns = m_Dte.AddIns
        End Get
    End Property

    ''' <summary>
    ''' Returns one "- name" line for each connected add-in, or "" when none is connected. If
    ''' enumerating the add-ins throws, the exception is swallowed and the function returns Nothing.
    ''' </summary>
    Friend Function ConnectedAddInsList() As String
        Dim builder As System.Text.StringBuilder
        Dim addIn As EnvDTE.AddIn
        Try
            builder = New System.Text.StringBuilder(2000)
            For Each addIn In AddIns
                If addIn.Connected Then
                    builder.AppendLine("- " & addIn.Name)
                End If
            Next
            ConnectedAddInsList = builder.ToString()
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Lists the subkey names under RegistryRoot\InstalledProducts in the local machine hive, one
    ''' "- name" line each. Any exception leaves the result as Nothing, and the Finally block closes
    ''' the key whenever it was opened.
    ''' </summary>
    Friend Function InstalledProductsList() As String
        Dim builder As System.Text.StringBuilder
        Dim key As Microsoft.Win32.RegistryKey
        Dim names As String()
        Dim productName As String

        Try
            builder = New System.Text.StringBuilder(2000)
            key = Global.Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegistryRoot & "\InstalledProducts", False)
            names = key.GetSubKeyNames()
            If Not names Is Nothing Then
                For Each productName In names
                    builder.AppendLine("- " & productName)
                Next
            End If
            InstalledProductsList = builder.ToString()
        Catch ex As System.Exception
        Finally
            If Not key Is Nothing Then
                key.Close()
            End If
        End Try
    End Function

    Friend ReadOnly Property Commands() As EnvDTE.Commands
        Get
            Return m_Dte.Commands
        End Get
    End Property

    Friend ReadOnly Property Documents() As EnvDTE.Documents
        Get
            Documents = m_Dte.Documents
        End Get
    End Property

    Friend ReadOnly Property ServicePack() As Integer
        Get
            Return m_ServicePack
        End Get
    End Property

    ''' <summary>
    ''' Probes LocalMachine for RegistryKeyPath\Setup\VS\&lt;edition&gt; and stops at the first key
    ''' that exists. That key decides m_EditionCode, and enumerating the dictionary's keys sets the
    ''' order in which editions are tried.
    ''' </summary>
    Private Sub SetPatchLevel()
        Dim editions As Dictionary(Of String, Definitions.ProductEdition)
        Dim editionKey As String
        Dim registryPath As String = RegistryKeyPath
        Dim localeText, keyPath As String
        Dim locale As Integer = LocaleId
        localeText = locale.ToString()
        ' Set the products (VSTS, VSTD, VSTT, VSTA, Pro and Std editions)
        editions = New Dictionary(Of String, Definitions.ProductEdition)
        editions.Add("VSTS", Definitions.ProductEdition.VSTS)
        editions.Add("VSTD", Definitions.ProductEdition.VSTD)
        editions.Add("VSTT", Definitions.ProductEdition.VSTT)
        editions.Add("VSTA", Definitions.ProductEdition.VSTA)
        editions.Add("Pro", Definitions.ProductEdition.Pro)
        editions.Add("Std", Definitions.ProductEdition.Std)
        For Each editionKey In editions.Keys
            keyPath = registryPath & "\Setup\VS\" & editionKey
            If RegistryHelper.SubKeyExists(Global.Microsoft.Win32.RegistryHive.LocalMachine, keyPath) Then
                m_EditionCode = editions(editionKey)
                keyPath = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\" & VersionString & "\" & editionKey & "\" & localeText
                Exit For
            End If
        Next
        ' The service pack comes from the "SP" value of the servicing key for the whole version,
        ' not for the edition found above, and defaults to 0 when that value is missing.
        m_ServicePack = RegistryHelper.ReadIntegerValue(Nothing, Global.Microsoft.Win32.RegistryHive.LocalMachine, "SOFTWARE\Microsoft\DevDiv\VS\Servicing\" & VersionString, "SP", 0)
    End Sub

    Friend ReadOnly Property EditionCode() As Definitions.ProductEdition
        Get
            Return m_EditionCode
        End Get
    End Property

    ''' <summary>
    ''' Reads ProductDir from RegistryKeyPath\Setup\VS in the local machine hive and expands
    ''' environment variables. It stays "" when the value is missing.
    ''' </summary>
    Friend Function ProductDirectory() As String
        ProductDirectory = RegistryHelper.ReadStringValue(Nothing, Global.Microsoft.Win32.RegistryHive.LocalMachine, RegistryKeyPath & "\Setup\VS", "ProductDir", "")
        If ProductDirectory <> "" Then
            ProductDirectory = Environment.ExpandEnvironmentVariables(ProductDirectory)
        End If
    End Function

    Friend ReadOnly Property UndoContext() As EnvDTE.UndoContext
        Get
            UndoContext = m_Dte.UndoContext
        End Get
    End Property

    Friend ReadOnly Property ActiveDocument() As EnvDTE.Document
        Get
            ActiveDocument = m_Dte.ActiveDocument
        End Get
    End Property

    Friend ReadOnly Property StatusBar() As EnvDTE.StatusBar
        Get
            StatusBar = m_Dte.StatusBar
        End Get
    End Property

    Friend ReadOnly Property SelectedItems() As EnvDTE.SelectedItems
        Get
            SelectedItems = m_Dte.SelectedItems
        End Get
    End Property

    Friend ReadOnly Property CommandLineArguments() As String
        Get
            CommandLineArguments = m_Dte.CommandLineArguments
        End Get
    End Property

    ''' <summary>
    ''' Used by SetPatchLevel as the locale number for the servicing path.
    ''' </summary>
    Friend ReadOnly Property LocaleId() As Integer
        Get
            LocaleId = m_Dte.LocaleID
        End Get
    End Property

End Class
