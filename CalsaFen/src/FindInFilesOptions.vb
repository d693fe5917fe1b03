''' <summary>
''' Keeps the settings of a find-in-files run and renders them as host-localized display text. The
''' properties only store the search text, the option flags and the comment and literal filters.
''' BuildDisplayName and Details read the current values each time they are called. So the
''' properties may be set in any order after the constructor hands the command and activation state
''' to the base class.
''' </summary>
Friend Class FindInFilesOptions
    Inherits ConfigurableCommandBase

    Private _searchText As String
    ''' <summary>
    ''' A bit mask: Details tests four of its flags one by one with And, so any combination of them
    ''' is listed.
    ''' </summary>
    Private _searchFlags As AddInSupport.FindOption
    ''' <summary>
    ''' Details compares this and _literalHandling by equality rather than by bit test, so only
    ''' SkipComments and SkipStrings add their exclude labels.
    ''' </summary>
    Private _commentHandling As AddInSupport.CommentHandling
    Private _literalHandling As AddInSupport.ContentFilter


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


    Friend Property CommentHandling() As AddInSupport.CommentHandling
        Get
            Return _commentHandling
        End Get
        Set(ByVal value As AddInSupport.CommentHandling)
            _commentHandling = value
        End Set
    End Property


    Friend Property LiteralHandling() As AddInSupport.ContentFilter
        Get
            Return _literalHandling
        End Get
        Set(ByVal value As AddInSupport.ContentFilter)
            _literalHandling = value
        End Set
    End Property


    Friend Property SearchFlags() As AddInSupport.FindOption
        Get
            Return _searchFlags
        End Get
        Set(ByVal value As AddInSupport.FindOption)
            _searchFlags = value
        End Set
    End Property


    Protected Overrides Function BuildDisplayName() As String

        ' A Nothing search text concatenates as empty, which leaves only the pair of quotes.
        Return Me.Host.GetString("TextSearchedText") + ": """ + _searchText + """"

    End Function


    Friend Overrides ReadOnly Property Details() As String
        Get
            ' Each enabled option adds ', ' and then its label, so a non-empty list starts with a
            ' spare separator that is cut off below.
            Dim message As String = ""

            If (_searchFlags And AddInSupport.FindOption.MatchCase) <> 0 Then
                message = message + ", " + Me.Host.GetString("TextMatchCase")
            End If

            If (_searchFlags And AddInSupport.FindOption.MatchWholeWord) <> 0 Then
                message = message + ", " + Me.Host.GetString("TextMatchWholeWord")
            End If

            If (_searchFlags And AddInSupport.FindOption.Wildcards) <> 0 Then
                message = message + ", " + Me.Host.GetString("TextWildcards")
            End If

            If (_searchFlags And AddInSupport.FindOption.RegularExpression) <> 0 Then
                message = message + ", " + Me.Host.GetString("TextRegularExpressions")
            End If

            If _commentHandling = AddInSupport.CommentHandling.SkipComments Then
                message = message + ", " + Me.Host.GetString("TextExcludeComments")
            End If

            If _literalHandling = AddInSupport.ContentFilter.SkipStrings Then
                message = message + ", " + Me.Host.GetString("TextExcludeLiterals")
            End If

            ' For example, MatchCase with SkipComments builds ', <match case>, <exclude
            ' comments>', which is trimmed here to '<match case>, <exclude comments>'. With
            ' nothing set, the result is just the options label followed by ': '.
            If message.StartsWith(", ") Then
                message = message.Substring(", ".Length)
            End If

            message = Me.Host.GetString("TextSearchOptions") + ": " + message

            ' A non-empty Filter goes in front with '; ' after it, so the file-name filter reads
            ' before the options.
            If Me.Filter <> "" Then
                message = Me.Host.GetString("TextOperationScopeFilesWithNameMatchingRegEx") + ": " + Me.Filter + "; " + message
            End If

            Return message
        End Get
    End Property

End Class
