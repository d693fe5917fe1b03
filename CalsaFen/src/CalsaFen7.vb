' Acts as the Visual Studio add-in entry point, implementing IDTExtensibility2 and
' IDTCommandTarget and handing the real work to an AddInHost. OnConnection wraps the DTE object
' and stores the add-in instance. StartUp creates and connects the host, either at once when the
' add-in is loaded after the IDE is up or later from OnStartupComplete. Exec and QueryStatus reach
' the host only once it exists, and host flags are turned into vsCommandStatus bits. Shutdown
' disconnects the host and drops the stored references, and every entry point sends caught
' exceptions to Feedback, which builds a diagnostic report and shows it in a form.
Option Strict On
Option Explicit On 
Option Infer Off

Imports EnvDTE
Imports EnvDTE80
Imports Extensibility
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports CalsaFen.AddInSupport

''' <summary>
''' Main class
''' </summary>
<ComVisible(True), ProgId("TalsaLin"), Guid("DBC80F22-BABD-48B1-BACE-47EDD8437E45")> _
Public NotInheritable Class CalsaFen7 : Implements Extensibility.IDTExtensibility2, EnvDTE.IDTCommandTarget, IDisposable

    '
    ' Fields
    '
    'private variables
    Private addInInstance As AddIn   'reference to the addin instance
    ''' <summary>
    ''' Set in Connect and cleared in ShutDown; Feedback receives it and may therefore get Nothing,
    ''' in which case the IDE section of the report is skipped.
    ''' </summary>
    Private vsEnvironment As VisualStudioEnvironment     'reference to VS DTE object
    Private disposed As Boolean
    ''' <summary>
    ''' Created only in StartUp, so it is Nothing before startup finishes and again after ShutDown;
    ''' QueryStatus and Exec both check for this.
    ''' </summary>
    Private host As AddInHost
    ''' <summary>
    ''' Kept from Connect because the host is connected later, in StartUp, and needs the original
    ''' connect mode.
    ''' </summary>
    Private startupMode As ConnectMode
    ''' <summary>
    ''' Holds the result of host.Connect; Exec runs commands only while this is True.
    ''' </summary>
    Private isConnected As Boolean

    '
    ' Constructors
    '
    Sub New()
        MyBase.New()
        disposed = False
        isConnected = False
    End Sub

    '
    ' Methods
    '

    'recieves events when the command is invoked.
    Private Sub Exec(ByVal sCmdName As String, ByVal eExecuteOption As EnvDTE.vsCommandExecOption, _
                    ByRef r_objVariantIn As Object, ByRef r_objVariantOut As Object, ByRef r_bHandled As Boolean) Implements IDTCommandTarget.Exec
        Try
            ' Cleared first so that a missing host, an unconnected add-in or a thrown exception
            ' all leave the command reported as not handled.
            r_bHandled = False
            ' Only the default execute option is forwarded; any other exec option falls through as
            ' unhandled.
            If isConnected AndAlso eExecuteOption = EnvDTE.vsCommandExecOption.vsCommandExecOptionDoDefault AndAlso host IsNot Nothing Then
                host.ExecuteCommand(sCmdName)
                r_bHandled = True
            End If
        Catch ex As Exception
            Feedback(Nothing, vsEnvironment, ex, "")
        End Try
    End Sub

    'receives events when the UI needs to update state information (such as "enabled" and "checked")
    Private Sub QueryStatus(ByVal sCmdName As String, ByVal eNeededText As EnvDTE.vsCommandStatusTextWanted, _
                           ByRef r_eStatusOption As EnvDTE.vsCommandStatus, ByRef r_objCommandText As Object) Implements IDTCommandTarget.QueryStatus
        Try
            'Is user requesting status?
            'If most general case: see what state it's in and let it know.
            r_eStatusOption = CType(0, vsCommandStatus)
            ' Only plain status requests are answered; requests for name or status text keep the
            ' zero status, and r_objCommandText is never set.
            If eNeededText = EnvDTE.vsCommandStatusTextWanted.vsCommandStatusTextWantedNone AndAlso host IsNot Nothing Then
                Dim state As CommandStatusFlags = host.GetCommandStatus(sCmdName)
                r_eStatusOption = Me.ToCommandStatus(state)
            End If

        Catch ex As Exception
            Feedback(Nothing, vsEnvironment, ex, "")
        End Try
    End Sub

    'shuts down and unloads the addin from devenv
    Private Sub OnDisconnection(ByVal eRemoveMode As ext_DisconnectMode, ByRef r_objCustom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        ' Only a user close or host shutdown tears the add-in down; other disconnect modes leave
        ' the host in place.
        Select Case eRemoveMode
            Case ext_DisconnectMode.ext_dm_UserClosed, ext_DisconnectMode.ext_dm_HostShutdown
                ' Goes through OnBeginShutdown so both paths share ShutDown; a second call is
                ' harmless because ShutDown sets host to Nothing after disconnecting it.
                Me.OnBeginShutdown(Nothing)
        End Select
    End Sub

    'called when the host application begins shutting down
    Private Sub OnBeginShutdown(ByRef p_objCustom As System.Array) Implements IDTExtensibility2.OnBeginShutdown
        Me.ShutDown()
    End Sub

    'called when the host application has completed the loading of the addin
    Private Sub OnStartupComplete(ByRef r_objCustom As System.Array) Implements IDTExtensibility2.OnStartupComplete
        ' For an add-in loaded with the IDE, host creation waits until here, when the IDE has
        ' finished loading.
        Me.StartUp()
    End Sub

    'called when the addin is loaded or the command line / addins dia is asked to load the addin
    Private Sub OnConnection(ByVal objApplication As Object, ByVal eConnectMode As ext_ConnectMode, ByVal objAddInInst As Object, ByRef r_objCustom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Try
            Dim installMode As ConnectMode
            ' Maps the IDE's connect mode onto the add-in's own ConnectMode; any mode other than
            ' the two startup cases becomes Other, which is recorded but never starts the host.
            Select Case eConnectMode
                Case ext_ConnectMode.ext_cm_Startup
                    installMode = ConnectMode.Startup
                Case ext_ConnectMode.ext_cm_AfterStartup
                    installMode = ConnectMode.AfterStartup
                Case Else
                    installMode = ConnectMode.Other
            End Select
            ' CType throws if objAddInInst is not an AddIn; the Catch below reports it.
            Me.Connect(objApplication, installMode, CType(objAddInInst, AddIn))
        Catch ex As Exception
            Feedback(Nothing, vsEnvironment, ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Left empty, so changes in the add-in manager have no effect here.
    ''' </summary>
    Private Sub OnAddInsUpdate(ByRef r_objCustom As System.Array) Implements IDTExtensibility2.OnAddInsUpdate
    End Sub

    Private Sub Connect(ByVal application As Object, ByVal mode As ConnectMode, ByVal instance As AddIn)
        ' A failure here is reported but does not stop the Select below; StartUp then returns
        ' early because vsEnvironment or addInInstance is still Nothing.
        Try
            addInInstance = instance
            startupMode = mode
            vsEnvironment = New VisualStudioEnvironment(CType(application, DTE))
        Catch ex As Exception
            Feedback(Nothing, vsEnvironment, ex, "")
        End Try

        ' Startup defers to OnStartupComplete, AfterStartup starts at once because the IDE is
        ' already running, and Other does neither.
        Select Case mode
            Case ConnectMode.Startup
            Case ConnectMode.AfterStartup
                Me.StartUp()
        End Select
    End Sub

    Private Sub StartUp()
        ' Both must have been set by a successful Connect; otherwise there is nothing to start the
        ' host with.
        If vsEnvironment Is Nothing OrElse addInInstance Is Nothing Then
            Return
        End If

        Dim l_mainWindow As Object = Nothing

        Try
            ' A failure reading the main window is reported only when FilterHelper treats it as
            ' fatal; in every failing case l_mainWindow stays Nothing and StartUp stops.
            Try
                l_mainWindow = vsEnvironment.MainWindow
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Feedback(Nothing, vsEnvironment, ex, "")
                End If
            End Try
            ' Without a main window no host is created, so commands stay unsupported and
            ' unhandled.
            If l_mainWindow Is Nothing Then
                Return
            End If

            ' Assigned before Connect, so if Connect returns False or throws, host is still set:
            ' QueryStatus will query it, but Exec will not run commands.
            host = New AddInHost()
            ' The Finally restores the default cursor on every path, including a throw from
            ' host.Connect.
            Cursor.Current = Cursors.WaitCursor

            isConnected = host.Connect(vsEnvironment, addInInstance, startupMode)

        Catch ex As Exception
            Feedback(Nothing, vsEnvironment, ex, "")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub ShutDown()
        Try
            ' Disconnect runs before the reference is dropped; if it throws, host keeps its value
            ' and the error is reported.
            If host IsNot Nothing Then
                host.Disconnect()
                host = Nothing
            End If
        Catch ex As Exception
            Feedback(Nothing, vsEnvironment, ex, "")
        End Try

        ' Placed after the Try so both references are dropped even when Disconnect fails.
        addInInstance = Nothing
        vsEnvironment = Nothing
    End Sub

    Private Function ToCommandStatus(ByVal flags As CommandStatusFlags) As vsCommandStatus
        ' Starts with no flags and ORs in one IDE bit per matching host bit, so Supported plus
        ' Enabled gives vsCommandStatusSupported Or vsCommandStatusEnabled; any other bits in
        ' flags are ignored.
        Dim l_result As vsCommandStatus = CType(0, vsCommandStatus)

        If (flags And CommandStatusFlags.Supported) <> 0 Then
            l_result = l_result Or vsCommandStatus.vsCommandStatusSupported
        End If
        If (flags And CommandStatusFlags.Enabled) <> 0 Then
            l_result = l_result Or vsCommandStatus.vsCommandStatusEnabled
        End If
        If (flags And CommandStatusFlags.Latched) <> 0 Then
            l_result = l_result Or vsCommandStatus.vsCommandStatusLatched
        End If
        If (flags And CommandStatusFlags.Ninched) <> 0 Then
            l_result = l_result Or vsCommandStatus.vsCommandStatusNinched
        End If

        Return l_result
    End Function

    'disposable pattern implementation
    Private Sub Dispose(ByVal disposing As Boolean)
        ' The host's resources are released only on the first call, and only when disposing is
        ' True.
        If Not Me.disposed Then
            If disposing AndAlso Me.host IsNot Nothing Then
                Me.host.ReleaseResources()
            End If
        End If

        ' Set on every path so that later calls do nothing.
        Me.disposed = True
    End Sub

    Friend Sub Dispose()
        Me.Dispose(True)
        ' Tells the runtime that no finalizer needs to run, because cleanup has already happened.
        System.GC.SuppressFinalize(Me)
    End Sub

    Private Sub IDisposable_Dispose() Implements System.IDisposable.Dispose
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Shared so it can report errors before or after the instance fields are set; owner and ide
    ''' may both be Nothing.
    ''' </summary>
    Friend Shared Sub Feedback(ByVal owner As IWin32Window, ByVal ide As VisualStudioEnvironment, ByVal ex As Exception, Optional ByVal additionalInfo As String = "")
        Try
            If ex IsNot Nothing Then
                ' Out-of-memory and COM errors get only a short message, and the full report is
                ' not built for them.
                If FilterHelper.IsOutOfMemoryOrComError(ex) Then
                    KeyRouter.ShowMessage(IntPtr.Zero, "Out of memory.", "CalsaFen 7.0")
                Else
                    ' The summary line names the innermost exception, while the full chain is
                    ' added later through ex.ToString.
                    Dim l_exInfo As Exception = FilterHelper.GetInnermostException(ex)

                    Dim l_message As String = "An error has ocurred in CalsaFen that should be reported." & vbCrLf
                    ' 2000 is only the starting capacity; the builder grows if the report is
                    ' longer.
                    Dim l_sb As New System.Text.StringBuilder(2000)
                    l_sb.Append("Product: CalsaFen 7.0" & vbCrLf)
                    l_sb.AppendLine()
                    l_sb.Append(l_exInfo.GetType.ToString & ": " & l_exInfo.Message & vbCrLf)
                    ' The default empty string leaves out this line, and every caller in this file
                    ' passes an empty string.
                    If additionalInfo <> "" Then
                        l_sb.Append("Additional Info: " & additionalInfo & vbCrLf & vbCrLf)
                    End If
                    l_sb.AppendLine()

                    ' IDE details appear only while the environment wrapper exists, not before
                    ' Connect succeeds or after ShutDown.
                    If ide IsNot Nothing Then
                        l_sb.Append("IDE Full Name: " & ide.FullName & vbCrLf)

                        l_sb.Append("IDE Version: " & ide.DteVersion & vbCrLf)

                        l_sb.Append("IDE Edition: " & ide.Edition & vbCrLf)

                        l_sb.Append("IDE Registry Root: " & ide.RegistryRoot & vbCrLf)

                        l_sb.Append("IDE Locale ID: " & ide.LocaleId.ToString() & vbCrLf)

                        l_sb.Append("IDE Command Line Arguments: " & ide.CommandLineArguments.ToString & vbCrLf)
                    End If

                    l_sb.Append(".NET Framework Version: " & System.Environment.Version.ToString() & vbCrLf)

                    Dim l_asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
                    If l_asm IsNot Nothing Then
                        l_sb.Append("Assembly File Version: " & FileHelper.GetFileVersion(l_asm) & vbCrLf)
                        l_sb.Append("Assembly Location: " & l_asm.Location & vbCrLf)
                    End If

                    ' Uses the outer exception, so every inner exception and stack trace appears
                    ' in the report.
                    l_sb.Append("Exception.ToString:" & vbCrLf & vbCrLf & ex.ToString() & vbCrLf & vbCrLf)

                    If ide IsNot Nothing Then
                        Dim l_enabledAddins As String = ide.ConnectedAddInsList
                        l_sb.Append("Loaded add-ins:" & vbCrLf & vbCrLf & l_enabledAddins & vbCrLf)

                        Dim l_installedProducts As String = ide.InstalledProductsList
                        l_sb.Append("Installed products:" & vbCrLf & vbCrLf & l_installedProducts)
                    End If

                    ' The Using block disposes the form after ShowReport returns.
                    Dim lView As New BugReportForm()
                    Using lView
                        lView.ShowReport(owner, l_message, ex.Message, l_sb.ToString)
                    End Using
                End If
            End If

        Catch exc As Exception
            ' Try doing the simple stuff.

            MessageBox.Show(exc.ToString(), "CalsaFen 7.0", MessageBoxButtons.OK, MessageBoxIcon.[Error])
        End Try
    End Sub

End Class
