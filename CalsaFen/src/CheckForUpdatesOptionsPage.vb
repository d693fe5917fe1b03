' Options page for the update check and its proxy settings. It is bound to a
' CheckForUpdatesOptions object: LoadOptions copies the stored values into the radio buttons and
' text boxes, and SaveOptions validates the controls and writes them back. The CheckedChanged
' handlers enable or disable the proxy and authentication controls and clear their text, which is
' why LoadOptions sets each check state before filling the matching text boxes. The "check now"
' button runs a manual update check with the proxy values currently entered, even if they are not
' saved.
#Region "Imports"

Imports EnvDTE
Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.Text
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Collections.Generic
Imports VB = Microsoft.VisualBasic
Imports stdole

#End Region

''' <summary>
''' Property page for the check for updates admin options
''' </summary>
''' <remarks></remarks>
Friend Class CheckForUpdatesOptionsPage
    Implements IOptionsPage

    ''' <summary>
    ''' Host taken from the options object in LoadOptions; members that use it, other than
    ''' SetReadOnly, expect LoadOptions to have run first.
    ''' </summary>
    Private _connect As AddInHost

    ' Constructor
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub IOptionsPage_DisposePage() Implements IOptionsPage.DisposePage
    End Sub

    Private ReadOnly Property IOptionsPage_HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Check_for_Updates_Options"
        End Get
    End Property

    Private ReadOnly Property IOptionsPage_Description() As String Implements IOptionsPage.Description
        Get
            Return _connect.GetString("TextCheckForUpdatesOptionsExplanation")
        End Get
    End Property

    ''' <summary>
    ''' The same value is returned whatever request is passed.
    ''' </summary>
    Private ReadOnly Property IOptionsPage_IconIndex(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.enumGeneral
        End Get
    End Property

    Private Sub IOptionsPage_LoadOptions(parent As OptionsPageBase) Implements IOptionsPage.LoadOptions
        Dim generalForm As CheckForUpdatesOptions = parent

        ' Must be set before SetCaptions and the enable calls below, since they all go through
        ' _connect.
        _connect = generalForm.Host

        Me.PictureBoxRSSFeed.Image = _connect.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList.Images(6)

        SetCaptions()

        ' A stored True selects automatic checking; anything else falls back to manual.
        If generalForm.CheckOnStartup() Then
            RadioButtonCheckAutomatically.Checked = True
        Else
            RadioButtonCheckManually.Checked = True
        End If

        ' An empty server string means the automatic proxy. Checking the custom radio button fires
        ' its handler, which clears the server and port boxes, so the boxes are filled only after
        ' the check.
        If generalForm.ProxyServer() = "" Then
            RadioButtonAutomaticProxy.Checked = True
        Else
            RadioButtonCustomProxy.Checked = True
            TextBoxProxyServer.Text = generalForm.ProxyServer()
            TextBoxProxyPort.Text = generalForm.ProxyPort().ToString()
        End If

        ' Starts with the user and password boxes disabled and empty. Checking the box below fires
        ' AuthenticationUserControlChanged(True), which clears the text again, so the stored user
        ' and password are written only after that.
        AuthenticationUserControlChanged(False)

        If generalForm.ProxyUser() <> "" Then
            CheckBoxProxyAuthentication.Checked = True
            TextBoxProxyUser.Text = generalForm.ProxyUser()
            TextBoxProxyPassword.Text = generalForm.ProxyPassword()
        End If
    End Sub

    Private Sub IOptionsPage_SetReadOnly(ByVal isReadOnly As Boolean) Implements IOptionsPage.SetReadOnly
        ' This may be called before IOptionsPage_LoadOptions has set _connect.
        If _connect IsNot Nothing Then
            _connect.ThemeManager.SetControlsEnabled(Controls, Not isReadOnly)
        End If
    End Sub

    ' Set the captions depending on the selected language
    Private Sub SetCaptions()

        GroupBoxCheckForUpdates.Text = _connect.GetString("TextCheckForUpdates")
        FormLayout.SetLocalizedCaption(_connect, RadioButtonCheckAutomatically, "TextCheckForUpdatesAutomatically")
        FormLayout.SetLocalizedCaption(_connect, RadioButtonCheckManually, "TextCheckForUpdatesManually")
        FormLayout.SetLocalizedCaption(_connect, ButtonCheckForUpdatesNow, "TextCheckForUpdatesNow")
        ' Placed after the captions are set, so the 10 pixel gap is measured from the manual radio
        ' button's right edge at that point.
        ButtonCheckForUpdatesNow.Left = RadioButtonCheckManually.Right + 10
        FormLayout.AlignVerticallyTo(ButtonCheckForUpdatesNow, RadioButtonCheckManually)
        FormLayout.SetLocalizedCaption(_connect, Me.LinkLabelRSSFeed, "TextSubscribeToRSSFeed")

        GroupBoxProxyConfiguration.Text = _connect.GetString("TextProxyConfiguration")
        FormLayout.SetLocalizedCaption(_connect, RadioButtonAutomaticProxy, "TextAutomaticProxy")
        FormLayout.SetLocalizedCaption(_connect, RadioButtonCustomProxy, "TextCustomProxy")
        FormLayout.SetLocalizedCaption(_connect, LabelProxyServer, "TextProxyServer")
        FormLayout.SetLocalizedCaption(_connect, LabelProxyPort, "TextProxyPort")
        FormLayout.SetLocalizedCaption(_connect, CheckBoxProxyAuthentication, "TextProxyRequiresAuthentication")
        FormLayout.SetLocalizedCaption(_connect, LabelProxyUser, "TextUser")
        FormLayout.SetLocalizedCaption(_connect, LabelProxyPassword, "TextPassword")
    End Sub

    Private Sub IOptionsPage_SetPageHosts(resources As Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts
    End Sub

    Private Sub IOptionsPage_Navigate(target As Object) Implements IOptionsPage.Navigate
    End Sub

    Private Sub IOptionsPage_SaveOptions(ByVal item As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions

        Dim options As CheckForUpdatesOptions = item

        If RadioButtonCheckAutomatically.Checked Then
            options.SetCheckOnStartup(True)
        Else
            options.SetCheckOnStartup(False)
        End If

        ' Credentials are cleared first, so they stay empty unless a custom proxy with
        ' authentication is saved.
        options.SetProxyUser("")
        options.SetProxyPassword("")

        If RadioButtonAutomaticProxy.Checked Then
            options.SetProxyServer("")
            ' A port of 0 goes with the empty server of the automatic proxy.
            options.SetProxyPort(0)
        Else
            If CheckBoxProxyAuthentication.Checked Then
                options.SetProxyUser(TextBoxProxyUser.Text)
                options.SetProxyPassword(TextBoxProxyPassword.Text)
            End If
            Dim port As Integer
            ' The server is checked before the port, so when both are wrong only the server error
            ' is reported. In either error case, cancel is set and the stored server and port are
            ' left as they were.
            If TextBoxProxyServer.Text = "" Then
                errorMessage = _connect.GetString("MsgMandatoryField", StringHelpers.RemoveAccelerators(LabelProxyServer.Text))
                cancel = True
            ElseIf TextBoxProxyPort.Text = "" OrElse Not Integer.TryParse(TextBoxProxyPort.Text, port) Then
                errorMessage = _connect.GetString("MsgMandatoryField", StringHelpers.RemoveAccelerators(LabelProxyPort.Text))
                cancel = True
            Else
                options.SetProxyServer(TextBoxProxyServer.Text)
                ' The port has already been parsed as an integer above.
                options.SetProxyPort(port)
            End If
        End If
    End Sub

    ' Check for updates now
    Private Sub ButtonCheckForUpdatesNow_Click(sender As Object, e As EventArgs) Handles ButtonCheckForUpdatesNow.Click
        Dim proxy As String
        Dim port As Integer
        Dim user As String
        Dim password As String

        Try
            ' The Finally block restores the cursor and re-enables the button on every path,
            ' including the Exit Sub after a bad port.
            Cursor.Current = Cursors.WaitCursor

            _connect.ThemeManager.SetControlEnabled(ButtonCheckForUpdatesNow, False)

            ' With the automatic proxy, proxy, user and password stay Nothing and port stays 0.
            ' With a custom proxy and an empty server, the port is not validated; a failed
            ' TryParse leaves port at 0.
            If RadioButtonCustomProxy.Checked Then
                proxy = TextBoxProxyServer.Text
                If proxy <> "" AndAlso Not Integer.TryParse(TextBoxProxyPort.Text, port) Then
                    MessageBox.Show(Me, _connect.GetString("MsgMandatoryField", StringHelpers.RemoveAccelerators(LabelProxyPort.Text)))
                    Exit Sub
                End If
                user = TextBoxProxyUser.Text
                password = TextBoxProxyPassword.Text
            End If

            ' The containing form is passed as the owner window for any dialogs shown during the
            ' check.
            _connect.SoftwareUpdater.CheckSoftwareUpdates(Definitions.VersionFeed.CalsaFenVersion, Me.FindForm(), AddInSupport.ReportMode.CheckedManually, proxy, port, user, password)
        Finally
            Cursor.Current = Cursors.Default
            _connect.ThemeManager.SetControlEnabled(ButtonCheckForUpdatesNow, True)
        End Try

    End Sub

    ' Enable custom proxy configuration
    Private Sub RadioButtonAutomaticProxy_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonAutomaticProxy.CheckedChanged
        ' Each radio button's handler acts only when its own button becomes checked. A switch
        ' therefore triggers one call, not one for the button that turns off as well.
        If RadioButtonAutomaticProxy.Checked Then
            CustomProxyRadioButtonChanged(False)
        End If
    End Sub

    Private Sub RadioButtonCustomProxy_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonCustomProxy.CheckedChanged
        If RadioButtonCustomProxy.Checked Then
            CustomProxyRadioButtonChanged(True)
        End If
    End Sub

    ''' <summary>
    ''' Every switch between automatic and custom proxy clears the server, port and authentication
    ''' state. Unchecking the authentication box then fires its handler, which also clears the user
    ''' and password.
    ''' </summary>
    Private Sub CustomProxyRadioButtonChanged(enabled As Boolean)
        _connect.ThemeManager.SetControlEnabled(LabelProxyServer, enabled)
        TextBoxProxyServer.Text = ""
        _connect.ThemeManager.SetControlEnabled(TextBoxProxyServer, enabled)
        _connect.ThemeManager.SetControlEnabled(LabelProxyPort, enabled)
        TextBoxProxyPort.Text = ""
        _connect.ThemeManager.SetControlEnabled(TextBoxProxyPort, enabled)
        CheckBoxProxyAuthentication.Checked = False
        _connect.ThemeManager.SetControlEnabled(CheckBoxProxyAuthentication, enabled)
    End Sub

    Private Sub CheckBoxProxyAuthentication_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxProxyAuthentication.CheckedChanged
        AuthenticationUserControlChanged(CheckBoxProxyAuthentication.Checked)
    End Sub

    ''' <summary>
    ''' Used both to toggle the credential controls and, through LoadOptions and the proxy switch,
    ''' to clear them. Any caller that wants to keep values must set the text afterwards.
    ''' </summary>
    Private Sub AuthenticationUserControlChanged(enabled As Boolean)
        _connect.ThemeManager.SetControlEnabled(LabelProxyUser, enabled)
        _connect.ThemeManager.SetControlEnabled(LabelProxyPassword, enabled)
        _connect.ThemeManager.SetControlEnabled(TextBoxProxyUser, enabled)
        _connect.ThemeManager.SetControlEnabled(TextBoxProxyPassword, enabled)
        TextBoxProxyUser.Text = ""
        TextBoxProxyPassword.Text = ""
    End Sub

    ' Open the version history URL
    Private Sub LinkLabelRSSFeed_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelRSSFeed.LinkClicked
        ' Opens the feed address through the host's FilterHelper, not directly through the shell.
        FilterHelper.OpenPath(_connect, "http://www.vendor.example/v7/version_history.xml")
    End Sub
End Class
