' Wraps one command bar button under a name and forwards its clicks to the owning
' CommandBarManager. The constructor hooks the button through a CommandBarButtonBinder whose
' callback, OnClick, calls the manager's OnButtonInvoked. Unbind releases that hook. Enabled,
' Visible and Caption read and write the underlying button directly.
Imports Microsoft.VisualStudio.CommandBars

Friend Class ToolbarButton

    Private mManager As CommandBarManager
    Private mName As String
    Private mBinder As CommandBarButtonBinder
    Private mButton As CommandBarButton

    Friend Sub New(ByVal host As AddInHost, ByVal button As CommandBarButton, ByVal name As String, ByVal manager As CommandBarManager)
        mName = name
        mManager = manager
        mBinder = New CommandBarButtonBinder(host, button, AddressOf OnClick)
        mButton = button
        mButton.OnAction = "DummyOnAction"
    End Sub

    Private Sub OnClick()
        mManager.OnButtonInvoked(Me)
    End Sub

    ''' <summary>
    ''' Called from CommandBarManager.Delete before the bar is removed.
    ''' </summary>
    Friend Sub Unbind()
        mBinder.Unbind()
    End Sub

    Friend ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Friend Property Enabled() As Boolean
        Get
            Return mButton.Enabled
        End Get
        Set(ByVal value As Boolean)
            mButton.Enabled = value
        End Set
    End Property

    Friend Property Visible() As Boolean
        Get
            Return mButton.Visible
        End Get
        Set(ByVal value As Boolean)
            mButton.Visible = value
        End Set
    End Property

    Friend Property Caption() As String
        Get
            Return mButton.Caption
        End Get
        Set(ByVal value As String)
            mButton.Caption = value
        End Set
    End Property

End Class
