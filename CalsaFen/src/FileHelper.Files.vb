Imports System.IO
Imports System.Reflection
Imports System.Xml

Partial Friend NotInheritable Class FileHelper

    ''' <summary>
    ''' The size in bytes; 0 for a missing file.
    ''' </summary>
    Friend Shared Function GetFileSize(ByVal host As AddInHost, ByVal path As String) As Long
        If path = "" OrElse Not File.Exists(path) Then Return 0
        Return New FileInfo(path).Length
    End Function

    ''' <summary>
    ''' The file version the assembly carries, or its version when it carries none.
    ''' </summary>
    Friend Shared Function GetFileVersion(ByVal assembly As Assembly) As String
        Dim attributes As Object() = assembly.GetCustomAttributes(GetType(AssemblyFileVersionAttribute), False)
        If attributes.Length > 0 Then
            Return DirectCast(attributes(0), AssemblyFileVersionAttribute).Version
        End If
        Return assembly.GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' Deletes the folder with all it holds; a missing folder is left alone, a failure reported.
    ''' </summary>
    Friend Shared Sub DeleteFolder(ByVal host As AddInHost, ByVal path As String)
        Try
            If path <> "" AndAlso Directory.Exists(path) Then
                Directory.Delete(path, True)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            host.ShowException(ex, path)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the file manager on path: on the folder itself (OpenFolder), or on the folder that
    ''' holds it with it selected (File, SelectFile, Folder). A path that does not exist gives the
    ''' folder-not-found message and False.
    ''' </summary>
    Friend Shared Function OpenInExplorer(ByVal host As AddInHost, ByVal path As String, ByVal target As AddInSupport.LinkTarget) As Boolean
        Dim arguments As String
        Select Case target
            Case AddInSupport.LinkTarget.File, AddInSupport.LinkTarget.SelectFile, AddInSupport.LinkTarget.Folder
                If Not File.Exists(path) AndAlso Not Directory.Exists(path) Then
                    host.ShowMessage(host.GetString("MsgFolderNotFound", path), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    Return False
                End If
                arguments = "/select,""" & path & """"
            Case Else
                If Not Directory.Exists(path) Then
                    host.ShowMessage(host.GetString("MsgFolderNotFound", path), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    Return False
                End If
                arguments = """" & path & """"
        End Select
        Return StartProcess(host, "explorer.exe", "", arguments, ProcessWindowStyle.Normal, Definitions.OpenOptions.NoWait, Definitions.ErrorPolicy.ShowMessage)
    End Function

    ''' <summary>
    ''' Creates (or empties) a UTF-8 text file; Nothing when it cannot be created, which is
    ''' reported.
    ''' </summary>
    Friend Shared Function CreateTextFile(ByVal host As AddInHost, ByVal fileName As String, ByVal mode As Definitions.ErrorPolicy) As StreamWriter
        Try
            Return New StreamWriter(fileName, False, System.Text.Encoding.UTF8)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            host.ShowException(ex, fileName)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' True when path is an existing XML file with a root element. The format tells how numbers
    ''' in it are written and does not change whether the file can be read.
    ''' </summary>
    Friend Shared Function IsValidOptionsFile(ByVal host As AddInHost, ByVal path As String, ByVal format As Definitions.FileOptions) As Boolean
        If path = "" OrElse Not File.Exists(path) Then Return False
        Try
            Dim document As New XmlDocument()
            document.XmlResolver = Nothing
            document.Load(path)
            Return document.DocumentElement IsNot Nothing
        Catch ex As XmlException
            Return False
        End Try
    End Function

End Class
