''' <summary>
''' Runs a callback when its toolbar button is clicked. Both the button's own Click and the
''' command bar Click invoke the same handler.
''' </summary>
Friend Class CommandBarButtonBinder

    Private _handler As ClickHandler
    Private WithEvents _button As Microsoft.VisualStudio.CommandBars.CommandBarButton
    Private WithEvents _commandBarEvents As EnvDTE.CommandBarEvents

    Friend Sub New(ByVal host As AddInHost, ByVal button As Microsoft.VisualStudio.CommandBars.CommandBarButton, ByVal handler As ClickHandler)
        _button = button
        _handler = handler
    End Sub

    ''' <summary>
    ''' Clearing the WithEvents fields detaches their handlers, so no further clicks reach the
    ''' callback.
    ''' </summary>
    Friend Sub Unbind()
        _button = Nothing
        _commandBarEvents = Nothing
    End Sub

    Private Sub OnCommandBarEventsClick(ByVal commandBarControl As Object, ByRef handled As Boolean, ByRef cancelDefault As Boolean) Handles _commandBarEvents.Click
        _handler.Invoke()
    End Sub

    Private Sub OnButtonClick(ByVal ctrl As Microsoft.VisualStudio.CommandBars.CommandBarButton, ByRef cancelDefault As Boolean) Handles _button.Click
        ' Only a click whose caption and parent bar name match the bound button runs the
        ' handler. Clicks from other buttons raising this event are ignored.
        If ctrl.Caption = _button.Caption AndAlso ctrl.Parent.Name = _button.Parent.Name Then
            _handler.Invoke()
        End If
    End Sub

    Friend Delegate Sub ClickHandler()

End Class
