''' <summary>
''' Options for a find-in-files command: the search text, match flags and comment and literal
''' handling, plus the text that describes them.
''' </summary>
Friend Class FindInFilesOptions
    Inherits ConfigurableCommandBase

    Private _searchText As String
    Private _searchFlags As AddInSupport.ParseFlags
    Private _commentHandling As AddInSupport.ScanStep
    Private _literalHandling As AddInSupport.ScanMode


    Friend Sub New(ByVal command As FindInFilesCommand, ByVal state As AddInSupport.ActivationState)

        MyBase.New(command, state, ResultCode.Failed, OptionFlags.Option1 Or OptionFlags.Option2 Or OptionFlags.Option4 Or OptionFlags.Option8)

    End Sub


    Friend Property SearchText() As String
        Get
            Return _searchText
        End Get
        Set(ByVal value As String)
            _searchText = value
        End Set
    End Property


    Friend Property CommentHandling() As AddInSupport.ScanStep
        Get
            Return _commentHandling
        End Get
        Set(ByVal value As AddInSupport.ScanStep)
            _commentHandling = value
        End Set
    End Property


    Friend Property LiteralHandling() As AddInSupport.ScanMode
        Get
            Return _literalHandling
        End Get
        Set(ByVal value As AddInSupport.ScanMode)
            _literalHandling = value
        End Set
    End Property


    Friend Property SearchFlags() As AddInSupport.ParseFlags
        Get
            Return _searchFlags
        End Get
        Set(ByVal value As AddInSupport.ParseFlags)
            _searchFlags = value
        End Set
    End Property


    Protected Overrides Function BuildDisplayName() As String

        ' The search text is wrapped in double quotes so leading or trailing spaces stay visible.
        Dim result As String = Me.Host.GetString("TextSearchedText") + ": """ + _searchText + """"
        Return result

    End Function


    ''' <summary>
    ''' Each active option adds ", " and its text. With MatchCase and the comment exclusion set, the
    ''' result is "&lt;search options&gt;: &lt;match case&gt;, &lt;exclude comments&gt;". With no
    ''' option set, nothing follows the colon.
    ''' </summary>
    Protected Overrides ReadOnly Property DescribeOptions() As String
        Get
            Dim message As String = ""

            If (_searchFlags And AddInSupport.ParseFlags.MatchCase) <> 0 Then
                message = message + ", " + Me.Host.GetText("TextMatchCase")
            End If

            If (_searchFlags And AddInSupport.ParseFlags.MatchWholeWord) <> 0 Then
                message = message + ", " + Me.Host.GetText("TextMatchWholeWord")
            End If

            If (_searchFlags And AddInSupport.ParseFlags.Wildcards) <> 0 Then
                message = message + ", " + Me.Host.GetString("TextWildcards")
            End If

            If (_searchFlags And AddInSupport.ParseFlags.RegularExpression) <> 0 Then
                message = message + ", " + Me.Host.RegularExpressionsText()
            End If

            If _commentHandling = AddInSupport.ScanStep.Exclude Then
                message = message + ", " + Me.Host.GetText("TextExcludeComments")
            End If

            If _literalHandling = AddInSupport.ScanMode.Exclude Then
                message = message + ", " + Me.Host.GetText("TextExcludeLiterals")
            End If

            ' Drops the separator left in front of the first item.
            If message.StartsWith(", ") Then
                message = message.Substring(", ".Length)
            End If

            message = Me.Host.GetText("TextSearchOptions") + ": " + message

            ' A file filter is put before the option list, separated by "; ".
            If Me.FileFilter <> "" Then
                message = Me.Host.GetText("TextOperationScopeFilesWithNameMatchingRegEx") + ": " + Me.FileFilter + "; " + message
            End If

            Return message
        End Get
    End Property

End Class
