''' <summary>
''' Entry of a toolbar with its button and its menu items.
''' </summary>
Friend Class ToolbarEntry

    ''' <summary>
    ''' Receives this entry's name when the button is clicked.
    ''' </summary>
    Private _manager As ToolbarManager
    Private _name As String
    Private _title As String
    Private _imageIndex As Integer
    Private _category As Definitions.CommandGroup
    Private _checkMode As Definitions.CheckState3
    Private _caption As String
    Private _hint As String
    ''' <summary>
    ''' WithEvents lets _button_Click handle Click. The button may be Nothing, so every setter
    ''' checks it first.
    ''' </summary>
    Private WithEvents _button As ToolStripButton
    ''' <summary>
    ''' Both menus stay Nothing until PrimaryMenu or SecondaryMenu is assigned after construction.
    ''' </summary>
    Private _primaryMenu As ToolbarButton
    Private _secondaryMenu As ToolbarButton
    Private _command As Definitions.CommandFlags
    Private _enabled As Boolean
    Private _visible As Boolean
    Private _checked As Boolean

    ''' <summary>
    ''' Enabled, visible and unchecked are set only in the fields; nothing is pushed to the button
    ''' here. Caption and hint start as Nothing.
    ''' </summary>
    Friend Sub New(ByVal manager As ToolbarManager, ByVal name As String, ByVal title As String, ByVal imageIndex As Integer, ByVal category As Definitions.CommandGroup, ByVal checkMode As Definitions.CheckState3, ByVal button As ToolStripButton, ByVal command As Definitions.CommandFlags)
        _manager = manager
        _name = name
        _title = title
        _imageIndex = imageIndex
        _category = category
        _checkMode = checkMode
        _button = button
        _command = command
        _enabled = True
        _visible = True
        _checked = False
    End Sub

    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Friend ReadOnly Property Title() As String
        Get
            Return _title
        End Get
    End Property

    Friend ReadOnly Property ImageIndex() As Integer
        Get
            Return _imageIndex
        End Get
    End Property

    Friend ReadOnly Property Category() As Definitions.CommandGroup
        Get
            Return _category
        End Get
    End Property

    Friend ReadOnly Property CheckMode() As Definitions.CheckState3
        Get
            Return _checkMode
        End Get
    End Property

    Friend ReadOnly Property Command() As Definitions.CommandFlags
        Get
            Return _command
        End Get
    End Property

    Friend Property Caption() As String
        Get
            Return _caption
        End Get
        Set(ByVal value As String)
            ' The new text goes to the button and to any menu already attached. A menu attached
            ' later does not get this caption through this setter.
            _caption = value
            If _button IsNot Nothing Then
                _button.Text = value
            End If
            If _primaryMenu IsNot Nothing Then
                _primaryMenu.Caption = value
            End If
            If _secondaryMenu IsNot Nothing Then
                _secondaryMenu.Caption = value
            End If
        End Set
    End Property

    Friend ReadOnly Property Hint() As String
        Get
            Return _hint
        End Get
    End Property

    ''' <summary>
    ''' Write-only partner of Hint. Only the button gets the tooltip; the menus do not.
    ''' </summary>
    Friend WriteOnly Property ToolTipText() As String
        Set(ByVal value As String)
            _hint = value
            If _button IsNot Nothing Then
                _button.ToolTipText = value
            End If
        End Set
    End Property

    Friend Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            ' The state is mirrored to the button and to both menus, so all three stay in step.
            _enabled = value
            If _button IsNot Nothing Then
                _button.Enabled = value
            End If
            If _primaryMenu IsNot Nothing Then
                _primaryMenu.Enabled = value
            End If
            If _secondaryMenu IsNot Nothing Then
                _secondaryMenu.Enabled = value
            End If
        End Set
    End Property

    Friend Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            _visible = value
            If _button IsNot Nothing Then
                _button.Visible = value
            End If
            If _primaryMenu IsNot Nothing Then
                _primaryMenu.Visible = value
            End If
            If _secondaryMenu IsNot Nothing Then
                _secondaryMenu.Visible = value
            End If
        End Set
    End Property

    Friend Property Checked() As Boolean
        Get
            Return _checked
        End Get
        Set(ByVal value As Boolean)
            ' Unlike Enabled and Visible, the checked state reaches only the button and not the
            ' menus. CheckMode is not consulted.
            _checked = value
            If _button IsNot Nothing Then
                _button.Checked = value
            End If
        End Set
    End Property

    Friend ReadOnly Property Item() As ToolStripButton
        Get
            Return _button
        End Get
    End Property

    Friend Property PrimaryMenu() As ToolbarButton
        Get
            Return _primaryMenu
        End Get
        Set(ByVal value As ToolbarButton)
            ' Only stores the menu. The current Caption, Enabled and Visible are not applied to
            ' it, so set them again after attaching it if they must match.
            _primaryMenu = value
        End Set
    End Property

    Friend Property SecondaryMenu() As ToolbarButton
        Get
            Return _secondaryMenu
        End Get
        Set(ByVal value As ToolbarButton)
            _secondaryMenu = value
        End Set
    End Property

    Private Sub _button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _button.Click
        ' Only the entry's name, not the entry itself, is passed to the manager.
        _manager.ExecuteItem(_name)
    End Sub
End Class
