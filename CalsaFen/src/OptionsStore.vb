Imports System.IO
Imports System.Xml

''' <summary>
''' Holds the settings pages and reads and writes the XML options file that keeps their values.
''' The file is read again when it changed on disk since it was last read or written.
''' </summary>
Friend Class OptionsStore

    Private _host As AddInHost
    Private _filePath As String
    Private _pages As New List(Of OptionsPageBase)
    Private _document As XmlDocument
    Private _fileStamp As Date
    Private _version As Integer
    ''' <summary>
    ''' True while the file is written; the file is not read again meanwhile.
    ''' </summary>
    Private _saving As Boolean

    Friend Sub New(ByVal host As AddInHost, ByVal filePath As String)
        _host = host
        _filePath = filePath
        Dim provider As Definitions.ResourceProvider = Definitions.ResourceProvider.Default
        ' The pages that belong to no command; the commands and reviews register their own.
        Register(New PersonalGeneralOptions(host, provider))
        Register(New CheckForUpdatesOptions(host, provider))
        Register(New ToolbarsAndMenusOptions(host, provider))
        Register(New NewControlPromptOptions(host, provider))
        Register(New AutoSaveOptions(host, provider))
        Register(New CloseSolutionPromptOptions(host, provider))
        Register(New CloseWindowsOptions(host, provider))
        Register(New FavoriteItemsSettings(host, provider))
        Register(New SelectionService(host, provider))
        Register(New SearchMode(host, provider))
        Register(New CorporateGeneralOptions(host, provider))
        Register(New ExpandMode(host, provider))
        Register(New TypeTagsEditor(host, provider))
        Register(New ComponentTagsEditor(host, provider))
        Register(New FormDefaultPropertiesOptions(host, provider))
        Register(New ComponentDefaultPropertiesOptions(host, provider))
        Register(New LayoutMetrics(host, provider))
        Register(New NewMethodAssistantPage(host, provider))
        Register(New CodeTemplatesOptions(host, provider))
        Register(New ConfigReader(host, provider))
        Register(New ExceptionHandlersOptions(host, provider))
        Register(New SortCodeElementsAdminOptionsPage(host, provider))
        Register(New FavoriteCodeElementsOptions(host, provider))
        Register(New FavoriteSolutionsAdminOptions(host, provider))
        Register(New DoNothingSolutionsOptions(host, provider))
    End Sub

    Friend ReadOnly Property FilePath() As String
        Get
            Return _filePath
        End Get
    End Property

    ''' <summary>
    ''' Counts the reads of the file; a page loaded at an older version loads again.
    ''' </summary>
    Friend ReadOnly Property Version() As Integer
        Get
            Return _version
        End Get
    End Property

    ''' <summary>
    ''' The root element of the file as last read, or Nothing when the file does not exist. It is
    ''' not read again here; Refresh does that.
    ''' </summary>
    Friend ReadOnly Property RootNode() As XmlNode
        Get
            If _document Is Nothing Then
                ReadFile()
            End If
            Return _document.DocumentElement
        End Get
    End Property

    ''' <summary>
    ''' The top-level pages, in the order of registration.
    ''' </summary>
    Friend ReadOnly Property Pages() As List(Of OptionsPageBase)
        Get
            Return _pages
        End Get
    End Property

    ''' <summary>
    ''' True when the options file exists and is marked read-only; setting it changes the file's
    ''' attribute.
    ''' </summary>
    Friend Property IsReadOnly() As Boolean
        Get
            Return File.Exists(_filePath) AndAlso (File.GetAttributes(_filePath) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            If File.Exists(_filePath) Then
                Dim attributes As FileAttributes = File.GetAttributes(_filePath)
                If value Then
                    attributes = attributes Or FileAttributes.ReadOnly
                Else
                    attributes = attributes And Not FileAttributes.ReadOnly
                End If
                File.SetAttributes(_filePath, attributes)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Adds a top-level page; a page whose key is already registered replaces the older one.
    ''' </summary>
    Friend Sub Register(ByVal page As OptionsPageBase)
        For i As Integer = 0 To _pages.Count - 1
            If _pages(i).XmlKey = page.XmlKey Then
                _pages(i) = page
                page.OnRegistered(Me)
                Return
            End If
        Next
        _pages.Add(page)
        page.OnRegistered(Me)
    End Sub

    ''' <summary>
    ''' The registered page of type T, searched among the child pages too; Nothing if none.
    ''' </summary>
    Friend Function GetPage(Of T As OptionsPageBase)() As T
        Return DirectCast(FindPage(_pages, GetType(T)), T)
    End Function

    Friend Function FindPage(ByVal settingsType As Type) As OptionsPageBase
        Return FindPage(_pages, settingsType)
    End Function

    Private Shared Function FindPage(ByVal pages As List(Of OptionsPageBase), ByVal settingsType As Type) As OptionsPageBase
        For Each page As OptionsPageBase In pages
            If settingsType.IsInstanceOfType(page) Then
                Return page
            End If
            Dim child As OptionsPageBase = FindPage(page.ChildPages, settingsType)
            If child IsNot Nothing Then
                Return child
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the file again if it was never read or changed on disk since.
    ''' </summary>
    Friend Sub Refresh()
        If _saving Then
            Return
        End If
        If _document Is Nothing Then
            ReadFile()
        ElseIf File.Exists(_filePath) AndAlso File.GetLastWriteTimeUtc(_filePath) <> _fileStamp Then
            ReadFile()
        End If
    End Sub

    Private Sub ReadFile()
        _document = New XmlDocument()
        _fileStamp = Date.MinValue
        If File.Exists(_filePath) Then
            Try
                _document.Load(_filePath)
            Catch ex As XmlException
                ' A damaged file is logged and treated as empty, so every page takes its defaults.
                _host.ShowException(ex, _filePath)
                _document = New XmlDocument()
            End Try
            _fileStamp = File.GetLastWriteTimeUtc(_filePath)
        End If
        _version += 1
    End Sub

    ''' <summary>
    ''' Writes every page into the options file. Elements of pages not registered now are kept.
    ''' Returns False when the file could not be written.
    ''' </summary>
    Friend Function Save() As Boolean
        Try
            Refresh()
            For Each page As OptionsPageBase In _pages
                page.PrepareSave(Me)
            Next
            Dim previousRoot As XmlNode = _document.DocumentElement
            Directory.CreateDirectory(Path.GetDirectoryName(_filePath))
            ' Written to a temporary file first, so a failure leaves the options file as it was.
            Dim tempPath As String = _filePath & ".tmp"
            _saving = True
            Using writer As New XmlTextWriter(tempPath, New Text.UTF8Encoding(False))
                writer.Formatting = Formatting.Indented
                writer.WriteStartDocument()
                writer.WriteStartElement(AppConstants.PersonalOptionsKey)
                For Each page As OptionsPageBase In _pages
                    WritePage(writer, page, previousRoot)
                Next
                If previousRoot IsNot Nothing Then
                    For Each node As XmlNode In previousRoot.ChildNodes
                        If TypeOf node Is XmlElement AndAlso Not IsRegistered(node.Name) Then
                            node.WriteTo(writer)
                        End If
                    Next
                End If
                writer.WriteEndElement()
                writer.WriteEndDocument()
            End Using
            File.WriteAllBytes(_filePath, File.ReadAllBytes(tempPath))
            File.Delete(tempPath)
            _saving = False
            ReadFile()
            For Each page As OptionsPageBase In _pages
                page.MarkLoaded(_version)
            Next
            Return True
        Catch ex As Exception
            _saving = False
            _host.ShowException(ex, _filePath)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one page. A page that fails to write is reported and keeps the element it had in
    ''' the file, so the other pages are still saved.
    ''' </summary>
    Private Sub WritePage(ByVal writer As XmlTextWriter, ByVal page As OptionsPageBase, ByVal previousRoot As XmlNode)
        Dim buffer As New StringWriter()
        Try
            Using pageWriter As New XmlTextWriter(buffer)
                pageWriter.Formatting = Formatting.Indented
                page.WritePage(pageWriter)
            End Using
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            _host.ShowException(ex, page.XmlKey)
            If previousRoot IsNot Nothing AndAlso previousRoot.SelectSingleNode(page.XmlKey) IsNot Nothing Then
                previousRoot.SelectSingleNode(page.XmlKey).WriteTo(writer)
            End If
            Return
        End Try
        writer.WriteRaw(buffer.ToString())
    End Sub

    Private Function IsRegistered(ByVal xmlKey As String) As Boolean
        For Each page As OptionsPageBase In _pages
            If page.XmlKey = xmlKey Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
