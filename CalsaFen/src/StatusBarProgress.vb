''' <summary>
''' Shows the progress of an operation on the IDE's status bar: the label and a progress bar that
''' advances with Width against the total set through Height. Dispose clears the bar. The status
''' bar offers no way to cancel, so IsVisible (cancel requested) stays False.
''' </summary>
Friend NotInheritable Class StatusBarProgress
    Implements IDisplaySettings, IDisposable

    Private _statusBar As EnvDTE.StatusBar
    Private _label As String = ""
    Private _total As Integer
    Private _done As Integer

    Friend Sub Start(ByVal host As AddInHost, ByVal label As String)
        _statusBar = host.Ide.StatusBar
        _label = label
        _done = 0
        _total = 0
        Update()
    End Sub

    Private Sub Update()
        If _statusBar Is Nothing Then Return
        If _total > 0 Then
            _statusBar.Progress(True, _label, Math.Min(_done, _total), _total)
        Else
            _statusBar.Text = _label
        End If
    End Sub

    Private ReadOnly Property CancelRequested() As Boolean Implements IDisplaySettings.CancelRequested
        Get
            Return False
        End Get
    End Property

    Private Property Position() As Integer Implements IDisplaySettings.Position
        Get
            Return _done
        End Get
        Set(ByVal value As Integer)
            _done = value
            Update()
        End Set
    End Property

    Private WriteOnly Property Total() As Integer Implements IDisplaySettings.Total
        Set(ByVal value As Integer)
            _total = value
            Update()
        End Set
    End Property

    Private ReadOnly Property Done() As Integer Implements IDisplaySettings.Done
        Get
            Return _done
        End Get
    End Property

    Private Sub ShowTitle(ByVal text As String) Implements IDisplaySettings.Title
        _label = text
        Update()
    End Sub

    Private Sub ShowCaption(ByVal text As String) Implements IDisplaySettings.Caption
        If _statusBar IsNot Nothing Then _statusBar.Text = text
    End Sub

    Private Sub EndProgress() Implements IDisplaySettings.EndProgress
        If _statusBar IsNot Nothing AndAlso _total > 0 Then
            _statusBar.Progress(True, _label, _total, _total)
        End If
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        If _statusBar IsNot Nothing Then
            _statusBar.Progress(False)
            _statusBar.Text = ""
            _statusBar = Nothing
        End If
    End Sub

End Class
