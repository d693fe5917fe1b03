Imports System.IO

''' <summary>
''' File system helpers of the add-in: tests, dialogs, writers and starting programs, with the
''' failures reported to the user when the caller asks for it.
''' </summary>
Friend NotInheritable Class FileHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Owner window for the common dialogs, from a native handle.
    ''' </summary>
    Private Class DialogOwner
        Implements IWin32Window

        Private _handle As IntPtr

        Friend Sub New(ByVal handle As IntPtr)
            _handle = handle
        End Sub

        Friend ReadOnly Property Handle() As IntPtr Implements IWin32Window.Handle
            Get
                Return _handle
            End Get
        End Property
    End Class

    Friend Shared Function FileExists(ByVal host As AddInHost, ByVal path As String, ByVal options As Definitions.FileOptions) As Boolean
        Dim result As Boolean = path <> "" AndAlso File.Exists(path)
        If Not result AndAlso options = Definitions.FileOptions.ShowMessage Then
            host.ShowMessage(host.GetString("MsgFileOfItemNotFound", path), MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End If
        Return result
    End Function

    Friend Shared Function FolderExists(ByVal host As AddInHost, ByVal path As String, ByVal options As Definitions.FileOptions) As Boolean
        Dim result As Boolean = path <> "" AndAlso Directory.Exists(path)
        If Not result AndAlso options = Definitions.FileOptions.ShowMessage Then
            host.ShowMessage(host.GetString("MsgFolderNotFound", path), MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Deletes the file; a missing or locked file is left as it is.
    ''' </summary>
    Friend Shared Sub DeleteFile(ByVal path As String)
        Try
            If File.Exists(path) Then
                File.SetAttributes(path, FileAttributes.Normal)
                File.Delete(path)
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
    End Sub

    Friend Shared Function GetFolder(ByVal path As String) As String
        Dim result As String = ""
        If path <> "" Then
            result = System.IO.Path.GetDirectoryName(path)
        End If
        If result Is Nothing Then result = ""
        Return result
    End Function

    Friend Shared Function AddDirectorySeparator(ByVal path As String) As String
        If path Is Nothing Then path = ""
        If path <> "" AndAlso Not path.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
            path &= System.IO.Path.DirectorySeparatorChar
        End If
        Return path
    End Function

    ''' <summary>
    ''' True when the file is on disk and read-only, so that editing it needs a check-out from
    ''' source control first.
    ''' </summary>
    Friend Shared Function IsReadOnlyFile(ByVal host As AddInHost, ByVal path As String, ByVal options As Definitions.FileOptions, ByVal lookup As Definitions.LookupOption) As Boolean
        Dim result As Boolean = False
        Try
            If path <> "" AndAlso File.Exists(path) Then
                result = (File.GetAttributes(path) And FileAttributes.ReadOnly) <> 0
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' True when the file can be created or overwritten; tried by opening it for writing.
    ''' </summary>
    Friend Shared Function CanWriteFile(ByVal host As AddInHost, ByVal path As String, ByVal policy As Definitions.ErrorPolicy) As Boolean
        Dim result As Boolean = False
        Dim existed As Boolean = File.Exists(path)
        Try
            Using stream As New FileStream(path, FileMode.OpenOrCreate, FileAccess.Write)
            End Using
            result = True
            If Not existed Then File.Delete(path)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            If policy = Definitions.ErrorPolicy.ShowMessage Then
                host.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' An indented XML writer on a new file, Nothing when the file cannot be created.
    ''' </summary>
    Friend Shared Function CreateXmlWriter(ByVal host As AddInHost, ByVal path As String, ByVal encoding As System.Text.Encoding, ByVal policy As Definitions.ErrorPolicy) As System.Xml.XmlTextWriter
        Dim result As System.Xml.XmlTextWriter = Nothing
        Try
            result = New System.Xml.XmlTextWriter(path, encoding)
            result.Formatting = System.Xml.Formatting.Indented
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            If policy = Definitions.ErrorPolicy.ShowMessage Then
                host.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If
        End Try
        Return result
    End Function

    Friend Shared Function WriteLine(ByVal host As AddInHost, ByVal writer As TextWriter, ByVal line As String, ByVal showError As Boolean) As Boolean
        Dim result As Boolean = False
        Try
            writer.WriteLine(line)
            result = True
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            If showError Then
                host.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Asks for a file to save to; "" when the user cancels.
    ''' </summary>
    Friend Shared Function AskSaveFileName(ByVal host As AddInHost, ByVal ownerHandle As IntPtr, ByVal title As String, ByVal initialFolder As String, ByVal filter As String, ByVal suggestedName As String) As String
        Dim result As String = ""
        Using dialog As New SaveFileDialog()
            If title <> "" Then dialog.Title = title
            If filter <> "" Then dialog.Filter = filter
            dialog.InitialDirectory = initialFolder
            dialog.FileName = suggestedName
            dialog.OverwritePrompt = True
            If dialog.ShowDialog(New DialogOwner(ownerHandle)) = DialogResult.OK Then
                result = dialog.FileName
            End If
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Asks for an existing file, starting at the current one; "" when the user cancels.
    ''' </summary>
    Friend Shared Function SelectFile(ByVal host As AddInHost, ByVal ownerHandle As IntPtr, ByVal title As String, ByVal initialFolder As String, ByVal filter As String, ByVal currentFile As String) As String
        Dim result As String = ""
        Using dialog As New OpenFileDialog()
            dialog.Title = title
            If filter <> "" Then dialog.Filter = filter
            dialog.CheckFileExists = True
            If currentFile <> "" Then
                dialog.FileName = System.IO.Path.GetFileName(currentFile)
                dialog.InitialDirectory = GetFolder(currentFile)
            Else
                dialog.InitialDirectory = initialFolder
            End If
            If dialog.ShowDialog(New DialogOwner(ownerHandle)) = DialogResult.OK Then
                result = dialog.FileName
            End If
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Starts a program, or opens a document with the verb of its file type. Normal waits
    ''' until the program is ready for input, NoWait returns at once.
    ''' </summary>
    Friend Shared Function StartProcess(ByVal host As AddInHost, ByVal fileName As String, ByVal verb As String, ByVal arguments As String, ByVal windowStyle As ProcessWindowStyle, ByVal options As Definitions.OpenOptions, ByVal policy As Definitions.ErrorPolicy) As Boolean
        Dim result As Boolean = False
        Try
            Dim info As New ProcessStartInfo(fileName, arguments)
            info.Verb = verb
            info.WindowStyle = windowStyle
            info.UseShellExecute = True
            Dim started As Process = Process.Start(info)
            If started IsNot Nothing AndAlso options = Definitions.OpenOptions.Normal Then
                Try
                    started.WaitForInputIdle()
                Catch ex As InvalidOperationException
                End Try
            End If
            result = True
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            If policy = Definitions.ErrorPolicy.ShowMessage Then
                host.ShowMessage(ex.Message & vbCrLf & fileName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Opens a file in the editor its type is registered with, or a folder in the file browser.
    ''' </summary>
    Friend Shared Sub OpenDefaultEditor(ByVal host As AddInHost, ByVal path As String, ByVal target As AddInSupport.LinkTarget)
        If target = AddInSupport.LinkTarget.File Then
            StartProcess(host, path, "open", "", ProcessWindowStyle.Normal, Definitions.OpenOptions.NoWait, Definitions.ErrorPolicy.ShowMessage)
        Else
            StartProcess(host, GetFolder(path), "open", "", ProcessWindowStyle.Normal, Definitions.OpenOptions.NoWait, Definitions.ErrorPolicy.ShowMessage)
        End If
    End Sub

End Class
