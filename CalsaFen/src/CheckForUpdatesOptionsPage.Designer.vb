Imports Microsoft.VisualBasic.CompilerServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckForUpdatesOptionsPage
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer = Nothing

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonCheckForUpdatesNow = New System.Windows.Forms.Button()
        Me.GroupBoxProxyConfiguration = New System.Windows.Forms.GroupBox()
        Me.TextBoxProxyPassword = New System.Windows.Forms.TextBox()
        Me.LabelProxyPassword = New System.Windows.Forms.Label()
        Me.TextBoxProxyUser = New System.Windows.Forms.TextBox()
        Me.LabelProxyUser = New System.Windows.Forms.Label()
        Me.TextBoxProxyPort = New System.Windows.Forms.TextBox()
        Me.LabelProxyPort = New System.Windows.Forms.Label()
        Me.TextBoxProxyServer = New System.Windows.Forms.TextBox()
        Me.RadioButtonCustomProxy = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAutomaticProxy = New System.Windows.Forms.RadioButton()
        Me.CheckBoxProxyAuthentication = New System.Windows.Forms.CheckBox()
        Me.LabelProxyServer = New System.Windows.Forms.Label()
        Me.GroupBoxCheckForUpdates = New System.Windows.Forms.GroupBox()
        Me.LinkLabelRSSFeed = New System.Windows.Forms.LinkLabel()
        Me.PictureBoxRSSFeed = New System.Windows.Forms.PictureBox()
        Me.RadioButtonCheckManually = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCheckAutomatically = New System.Windows.Forms.RadioButton()
        Me.GroupBoxProxyConfiguration.SuspendLayout()
        Me.GroupBoxCheckForUpdates.SuspendLayout()
        CType(Me.PictureBoxRSSFeed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonCheckForUpdatesNow
        '
        Me.ButtonCheckForUpdatesNow.Location = New System.Drawing.Point(258, 44)
        Me.ButtonCheckForUpdatesNow.Name = "ButtonCheckForUpdatesNow"
        Me.ButtonCheckForUpdatesNow.Size = New System.Drawing.Size(208, 23)
        Me.ButtonCheckForUpdatesNow.TabIndex = 2
        '
        'GroupBoxProxyConfiguration
        '
        Me.GroupBoxProxyConfiguration.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.TextBoxProxyPassword)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.LabelProxyPassword)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.TextBoxProxyUser)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.LabelProxyUser)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.TextBoxProxyPort)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.LabelProxyPort)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.TextBoxProxyServer)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.RadioButtonCustomProxy)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.RadioButtonAutomaticProxy)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.CheckBoxProxyAuthentication)
        Me.GroupBoxProxyConfiguration.Controls.Add(Me.LabelProxyServer)
        Me.GroupBoxProxyConfiguration.Location = New System.Drawing.Point(0, 96)
        Me.GroupBoxProxyConfiguration.Name = "GroupBoxProxyConfiguration"
        Me.GroupBoxProxyConfiguration.Size = New System.Drawing.Size(494, 200)
        Me.GroupBoxProxyConfiguration.TabIndex = 1
        Me.GroupBoxProxyConfiguration.TabStop = False
        '
        'TextBoxProxyPassword
        '
        Me.TextBoxProxyPassword.Location = New System.Drawing.Point(128, 169)
        Me.TextBoxProxyPassword.Name = "TextBoxProxyPassword"
        Me.TextBoxProxyPassword.PasswordChar = "*"c
        Me.TextBoxProxyPassword.Size = New System.Drawing.Size(264, 20)
        Me.TextBoxProxyPassword.TabIndex = 10
        '
        'LabelProxyPassword
        '
        Me.LabelProxyPassword.Location = New System.Drawing.Point(48, 173)
        Me.LabelProxyPassword.Name = "LabelProxyPassword"
        Me.LabelProxyPassword.Size = New System.Drawing.Size(100, 23)
        Me.LabelProxyPassword.TabIndex = 9
        '
        'TextBoxProxyUser
        '
        Me.TextBoxProxyUser.Location = New System.Drawing.Point(128, 145)
        Me.TextBoxProxyUser.Name = "TextBoxProxyUser"
        Me.TextBoxProxyUser.Size = New System.Drawing.Size(264, 20)
        Me.TextBoxProxyUser.TabIndex = 8
        '
        'LabelProxyUser
        '
        Me.LabelProxyUser.Location = New System.Drawing.Point(48, 149)
        Me.LabelProxyUser.Name = "LabelProxyUser"
        Me.LabelProxyUser.Size = New System.Drawing.Size(100, 23)
        Me.LabelProxyUser.TabIndex = 7
        '
        'TextBoxProxyPort
        '
        Me.TextBoxProxyPort.Location = New System.Drawing.Point(128, 90)
        Me.TextBoxProxyPort.Name = "TextBoxProxyPort"
        Me.TextBoxProxyPort.Size = New System.Drawing.Size(80, 20)
        Me.TextBoxProxyPort.TabIndex = 5
        '
        'LabelProxyPort
        '
        Me.LabelProxyPort.Location = New System.Drawing.Point(48, 91)
        Me.LabelProxyPort.Name = "LabelProxyPort"
        Me.LabelProxyPort.Size = New System.Drawing.Size(72, 23)
        Me.LabelProxyPort.TabIndex = 4
        '
        'TextBoxProxyServer
        '
        Me.TextBoxProxyServer.Location = New System.Drawing.Point(128, 66)
        Me.TextBoxProxyServer.Name = "TextBoxProxyServer"
        Me.TextBoxProxyServer.Size = New System.Drawing.Size(264, 20)
        Me.TextBoxProxyServer.TabIndex = 3
        '
        'RadioButtonCustomProxy
        '
        Me.RadioButtonCustomProxy.Location = New System.Drawing.Point(16, 42)
        Me.RadioButtonCustomProxy.Name = "RadioButtonCustomProxy"
        Me.RadioButtonCustomProxy.Size = New System.Drawing.Size(232, 24)
        Me.RadioButtonCustomProxy.TabIndex = 1
        '
        'RadioButtonAutomaticProxy
        '
        Me.RadioButtonAutomaticProxy.Location = New System.Drawing.Point(16, 18)
        Me.RadioButtonAutomaticProxy.Name = "RadioButtonAutomaticProxy"
        Me.RadioButtonAutomaticProxy.Size = New System.Drawing.Size(264, 24)
        Me.RadioButtonAutomaticProxy.TabIndex = 0
        '
        'CheckBoxProxyAuthentication
        '
        Me.CheckBoxProxyAuthentication.Location = New System.Drawing.Point(32, 114)
        Me.CheckBoxProxyAuthentication.Name = "CheckBoxProxyAuthentication"
        Me.CheckBoxProxyAuthentication.Size = New System.Drawing.Size(304, 24)
        Me.CheckBoxProxyAuthentication.TabIndex = 6
        '
        'LabelProxyServer
        '
        Me.LabelProxyServer.Location = New System.Drawing.Point(48, 67)
        Me.LabelProxyServer.Name = "LabelProxyServer"
        Me.LabelProxyServer.Size = New System.Drawing.Size(100, 23)
        Me.LabelProxyServer.TabIndex = 2
        '
        'GroupBoxCheckForUpdates
        '
        Me.GroupBoxCheckForUpdates.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxCheckForUpdates.Controls.Add(Me.LinkLabelRSSFeed)
        Me.GroupBoxCheckForUpdates.Controls.Add(Me.PictureBoxRSSFeed)
        Me.GroupBoxCheckForUpdates.Controls.Add(Me.RadioButtonCheckManually)
        Me.GroupBoxCheckForUpdates.Controls.Add(Me.RadioButtonCheckAutomatically)
        Me.GroupBoxCheckForUpdates.Controls.Add(Me.ButtonCheckForUpdatesNow)
        Me.GroupBoxCheckForUpdates.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxCheckForUpdates.Name = "GroupBoxCheckForUpdates"
        Me.GroupBoxCheckForUpdates.Size = New System.Drawing.Size(494, 92)
        Me.GroupBoxCheckForUpdates.TabIndex = 0
        Me.GroupBoxCheckForUpdates.TabStop = False
        '
        'LinkLabelRSSFeed
        '
        Me.LinkLabelRSSFeed.Location = New System.Drawing.Point(58, 66)
        Me.LinkLabelRSSFeed.Name = "LinkLabelRSSFeed"
        Me.LinkLabelRSSFeed.Size = New System.Drawing.Size(168, 23)
        Me.LinkLabelRSSFeed.TabIndex = 4
        '
        'PictureBoxRSSFeed
        '
        Me.PictureBoxRSSFeed.Location = New System.Drawing.Point(34, 66)
        Me.PictureBoxRSSFeed.Name = "PictureBoxRSSFeed"
        Me.PictureBoxRSSFeed.Size = New System.Drawing.Size(16, 16)
        Me.PictureBoxRSSFeed.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBoxRSSFeed.TabIndex = 3
        Me.PictureBoxRSSFeed.TabStop = False
        '
        'RadioButtonCheckManually
        '
        Me.RadioButtonCheckManually.Location = New System.Drawing.Point(16, 42)
        Me.RadioButtonCheckManually.Name = "RadioButtonCheckManually"
        Me.RadioButtonCheckManually.Size = New System.Drawing.Size(104, 24)
        Me.RadioButtonCheckManually.TabIndex = 1
        '
        'RadioButtonCheckAutomatically
        '
        Me.RadioButtonCheckAutomatically.Checked = True
        Me.RadioButtonCheckAutomatically.Location = New System.Drawing.Point(16, 18)
        Me.RadioButtonCheckAutomatically.Name = "RadioButtonCheckAutomatically"
        Me.RadioButtonCheckAutomatically.Size = New System.Drawing.Size(104, 24)
        Me.RadioButtonCheckAutomatically.TabIndex = 0
        Me.RadioButtonCheckAutomatically.TabStop = True
        '
        'CheckForUpdatesOptionsPage
        '
        Me.Controls.Add(Me.GroupBoxCheckForUpdates)
        Me.Controls.Add(Me.GroupBoxProxyConfiguration)
        Me.Name = "CheckForUpdatesAdminOptionsPropertyPage"
        Me.Size = New System.Drawing.Size(496, 300)
        Me.GroupBoxProxyConfiguration.ResumeLayout(False)
        Me.GroupBoxProxyConfiguration.PerformLayout()
        Me.GroupBoxCheckForUpdates.ResumeLayout(False)
        Me.GroupBoxCheckForUpdates.PerformLayout()
        CType(Me.PictureBoxRSSFeed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ButtonCheckForUpdatesNow As System.Windows.Forms.Button
    Friend WithEvents GroupBoxProxyConfiguration As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonCustomProxy As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAutomaticProxy As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxProxyPassword As System.Windows.Forms.TextBox
    Friend WithEvents LabelProxyPassword As System.Windows.Forms.Label
    Friend WithEvents TextBoxProxyServer As System.Windows.Forms.TextBox
    Friend WithEvents LabelProxyServer As System.Windows.Forms.Label
    Friend WithEvents CheckBoxProxyAuthentication As System.Windows.Forms.CheckBox
    Friend WithEvents LabelProxyUser As System.Windows.Forms.Label
    Friend WithEvents TextBoxProxyUser As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents LabelProxyPort As System.Windows.Forms.Label
    Friend WithEvents GroupBoxCheckForUpdates As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonCheckManually As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCheckAutomatically As System.Windows.Forms.RadioButton
    Friend WithEvents PictureBoxRSSFeed As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabelRSSFeed As System.Windows.Forms.LinkLabel
End Class
