<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend MustInherit Class ResultsTreeViewNoTabs
    Inherits ResultsControlBase

    ''' <summary>
    ''' Override Dispose to clean up the component container
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not Components Is Nothing Then
                Components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' The container for any designer generated component
    ''' </summary>
    Private Components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Creates the child controls
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Name = "UserControlResultsTreeViewNoTabs"
        Me.Size = New System.Drawing.Size(704, 336)
    End Sub

End Class
