Imports System.Windows.Forms

''' <summary>
''' The tree of one run's results. It keeps the run's context and command, so a result can be
''' executed again later, and the number of result nodes it holds.
''' </summary>
Friend Class ResultTreeView
    Inherits TreeView

    Private ReadOnly _host As AddInHost
    Private _context As ContextualOperation
    Private _command As CommandBase2
    Private _resultCount As Integer

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New()
        _host = host
        Me.ShowNodeToolTips = True
    End Sub

    ''' <summary>
    ''' Removes every node and sets the result count back to 0.
    ''' </summary>
    Friend Sub ClearResults()
        Me.Nodes.Clear()
        _resultCount = 0
    End Sub

    Friend Sub SetContext(ByVal context As ContextualOperation)
        _context = context
    End Sub

    Friend Sub SetCommand(ByVal command As CommandBase2)
        _command = command
    End Sub

    Friend Function Context() As ContextualOperation
        Return _context
    End Function

    Friend Function Command() As CommandBase2
        Return _command
    End Function

    ''' <summary>
    ''' The number of result nodes, kept by the pane as it adds and removes them.
    ''' </summary>
    Friend Property ResultCount() As Integer
        Get
            Return _resultCount
        End Get
        Set(ByVal value As Integer)
            _resultCount = Math.Max(0, value)
        End Set
    End Property

    ''' <summary>
    ''' The texts that describe the run of this tree: what was run, on which scope, and with
    ''' which options. Errors follow the given policy and leave the texts built so far.
    ''' </summary>
    Friend Sub GetCaptions(ByVal policy As Definitions.ErrorPolicy, ByRef operationText As String, ByRef scopeText As String, ByRef detailsText As String)
        operationText = ""
        scopeText = ""
        detailsText = ""
        Try
            If _command IsNot Nothing Then
                operationText = _command.DisplayName
                scopeText = _command.FullName
                detailsText = _command.Details
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
            If policy = Definitions.ErrorPolicy.Log Then _host.ShowException(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The tooltip of the tree's tab: the given heading, then the run's texts, one a line.
    ''' </summary>
    Friend Function TextForToolTip(ByVal heading As String) As String
        Dim operationText As String = Nothing
        Dim scopeText As String = Nothing
        Dim detailsText As String = Nothing
        Dim lines As New List(Of String)

        GetCaptions(Definitions.ErrorPolicy.Log, operationText, scopeText, detailsText)
        For Each line As String In New String() {heading, operationText, scopeText}
            If line <> "" AndAlso Not lines.Contains(line) Then lines.Add(line)
        Next
        lines.Add(_host.GetString("MsgResults") & ": " & StringHelpers.FormatThousands(_resultCount))
        Return String.Join(Environment.NewLine, lines.ToArray())
    End Function

End Class
