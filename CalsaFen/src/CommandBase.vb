Imports Microsoft.VisualStudio.CommandBars

''' <summary>
''' One command of the add-in: a named IDE command (registered by the host as
''' "TalsaLin.&lt;Name&gt;") with a button picture, the bars it is placed on and the state the IDE
''' must be in for it to run. A subclass gives the caption text and the action.
''' </summary>
Friend MustInherit Class CommandBase

    Private ReadOnly _host As AddInHost
    Private ReadOnly _name As String
    Private ReadOnly _imageId As Integer
    Private _barFlags As AddInSupport.CommandFlags2
    Private ReadOnly _commandFlags As AddInSupport.CommandFlags2
    Private ReadOnly _category As AddInSupport.CommandCategory
    Private _dteCommand As EnvDTE.Command
    Private ReadOnly _buttons As New List(Of CommandBarButton)
    Private _resolverCache As Dictionary(Of String, SymbolResolver)

    ''' <summary>
    ''' barFlags places the command (and asks for an IDE state); commandFlags adds the state it
    ''' needs and whether its button begins a group. bitmapId -1 means no picture.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal name As String, ByVal bitmapId As Integer, ByVal barFlags As AddInSupport.CommandFlags2, ByVal commandFlags As AddInSupport.CommandFlags2, Optional ByVal searchOptions As SearchOptions = SearchOptions.Option1, Optional ByVal category As AddInSupport.CommandCategory = AddInSupport.CommandCategory.Default)
        _host = host
        _name = name
        _imageId = bitmapId
        _barFlags = barFlags
        _commandFlags = commandFlags
        _category = category
    End Sub

    ''' <summary>
    ''' The action. True when the command did its work.
    ''' </summary>
    Protected MustOverride Function Execute() As Boolean

    ''' <summary>
    ''' The text of the command's menu item and button, with its access key.
    ''' </summary>
    Protected MustOverride ReadOnly Property CommandText() As String

    Friend ReadOnly Property Host() As AddInHost
        Get
            Return _host
        End Get
    End Property

    ''' <summary>
    ''' The short name; the IDE knows the command by CommandBarHelper.GetFullCommandName(Name).
    ''' </summary>
    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Friend ReadOnly Property ImageId() As Integer
        Get
            Return _imageId
        End Get
    End Property

    Friend ReadOnly Property Caption() As String
        Get
            Return CommandText
        End Get
    End Property

    ''' <summary>
    ''' The bars the command is placed on; the host adds the flag of each bar it fills.
    ''' </summary>
    Friend Property BarFlags() As AddInSupport.CommandFlags2
        Get
            Return _barFlags
        End Get
        Set(ByVal value As AddInSupport.CommandFlags2)
            _barFlags = value
        End Set
    End Property

    Friend ReadOnly Property CommandFlags() As AddInSupport.CommandFlags2
        Get
            Return _commandFlags
        End Get
    End Property

    ''' <summary>
    ''' How the button shows: picture, caption or both (CommandBarHelper.AddButton).
    ''' </summary>
    Friend ReadOnly Property Category() As AddInSupport.CommandCategory
        Get
            Return _category
        End Get
    End Property

    ''' <summary>
    ''' Runs the action for the host.
    ''' </summary>
    Friend Function Run() As Boolean
        Try
            Return Execute()
        Finally
            _resolverCache = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The symbol resolvers of the projects the running command looked into, by project; kept for
    ''' one run, since the code may change between runs.
    ''' </summary>
    Protected Function ResolverCache() As Dictionary(Of String, SymbolResolver)
        If _resolverCache Is Nothing Then _resolverCache = New Dictionary(Of String, SymbolResolver)
        Return _resolverCache
    End Function

    ''' <summary>
    ''' Registers the named IDE command, keeping the key bindings of an earlier one.
    ''' </summary>
    Friend Sub Register()
        _dteCommand = CommandBarHelper.GetOrAddCommand(_host, _name, Caption, _imageId, Definitions.ErrorPolicy.Silent)
    End Sub

    Friend Sub Unregister()
        If _dteCommand IsNot Nothing Then
            CommandBarHelper.DeleteCommand(_host, _dteCommand, Definitions.ErrorPolicy.Silent)
            _dteCommand = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds the command's button at the end of bar.
    ''' </summary>
    Friend Function AddButton(ByVal bar As CommandBar) As CommandBarButton
        Dim beginGroup As Boolean = ((_commandFlags Or _barFlags) And AddInSupport.CommandFlags2.BeginGroup) <> 0
        Return CommandBarHelper.AddButton(bar, Me, beginGroup)
    End Function

    ''' <summary>
    ''' Adds a control of the registered command to owner at position and keeps it, so that
    ''' RemoveButtons can take it away; its picture is the command's bitmap id, given at
    ''' registration. Nothing when the command is not registered.
    ''' </summary>
    Friend Function AddControl(ByVal owner As CommandBar, ByVal position As Integer) As CommandBarButton
        Dim button As CommandBarButton = Nothing
        If _dteCommand IsNot Nothing Then
            button = TryCast(_dteCommand.AddControl(owner, position), CommandBarButton)
            If button IsNot Nothing Then _buttons.Add(button)
        End If
        Return button
    End Function

    ''' <summary>
    ''' Enables the command's buttons when it can run now, disables them otherwise.
    ''' </summary>
    Friend Sub UpdateButtons()
        Dim enabled As Boolean = (QueryStatus() And AddInSupport.CommandStatusFlags.Enabled) <> 0
        For Each button As CommandBarButton In _buttons
            If button.Enabled <> enabled Then button.Enabled = enabled
        Next
    End Sub

    Friend Sub RemoveButtons()
        For Each button As CommandBarButton In _buttons
            Try
                button.Delete()
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        Next
        _buttons.Clear()
    End Sub

    ''' <summary>
    ''' Supported always; Enabled when the IDE offers what the flags ask for: a solution, an
    ''' active document, a selection in it, or a designer as the active window.
    ''' </summary>
    Friend Overridable Function QueryStatus() As AddInSupport.CommandStatusFlags
        Dim status As AddInSupport.CommandStatusFlags = AddInSupport.CommandStatusFlags.Supported
        Try
            If IsAvailable() Then
                status = status Or AddInSupport.CommandStatusFlags.Enabled
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try
        Return status
    End Function

    Private Function IsAvailable() As Boolean
        Dim flags As AddInSupport.CommandFlags2 = _barFlags Or _commandFlags
        Dim ide As VisualStudioEnvironment = _host.Ide

        Const NeedsSolution As AddInSupport.CommandFlags2 = AddInSupport.CommandFlags2.Solution Or AddInSupport.CommandFlags2.Project Or AddInSupport.CommandFlags2.SolutionFolder Or AddInSupport.CommandFlags2.WebSite Or AddInSupport.CommandFlags2.RequireActiveProject
        Const NeedsDocument As AddInSupport.CommandFlags2 = AddInSupport.CommandFlags2.ActiveDocument Or AddInSupport.CommandFlags2.RequireActiveTextWindow Or AddInSupport.CommandFlags2.RequireValidDocument Or AddInSupport.CommandFlags2.RequiresEditable Or AddInSupport.CommandFlags2.RequiresSelection Or AddInSupport.CommandFlags2.RequiresCodeElement
        Const NeedsDesigner As AddInSupport.CommandFlags2 = AddInSupport.CommandFlags2.FormDesigner Or AddInSupport.CommandFlags2.UserControlDesigner Or AddInSupport.CommandFlags2.ComponentDesigner Or AddInSupport.CommandFlags2.WebFormDesigner Or AddInSupport.CommandFlags2.WebUserControlDesigner Or AddInSupport.CommandFlags2.DesignerContext

        If (flags And NeedsSolution) <> 0 Then
            Dim solution As EnvDTE.Solution = ide.Dte.Solution
            If solution Is Nothing OrElse Not solution.IsOpen Then Return False
        End If
        If (flags And NeedsDocument) <> 0 Then
            Dim document As EnvDTE.Document = ide.ActiveDocument
            If document Is Nothing Then Return False
            If (flags And AddInSupport.CommandFlags2.RequiresSelection) <> 0 Then
                Dim selection As EnvDTE.TextSelection = TryCast(document.Selection, EnvDTE.TextSelection)
                If selection Is Nothing OrElse selection.IsEmpty Then Return False
            End If
            If (flags And AddInSupport.CommandFlags2.RequiresEditable) <> 0 AndAlso document.ReadOnly Then Return False
        End If
        If (flags And NeedsDesigner) <> 0 Then
            Dim window As EnvDTE.Window = ide.ActiveWindow
            If window Is Nothing OrElse Not TypeOf window.Object Is System.ComponentModel.Design.IDesignerHost Then Return False
        End If
        Return True
    End Function

End Class
