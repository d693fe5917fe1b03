''' <summary>
''' Converts between language values of ExecutionFlags and their display text. GetDisplayName maps
''' each single Option member to a fixed short name, and uses the host's localized strings only for
''' Option1 under DisplayScope.All and for None; ParseLanguage maps the short names back to members.
''' An instance simply pairs a host with one value so that ToString can show it. Both directions
''' share the constants, so editing a constant changes what is written and what is parsed alike.
''' </summary>
Friend Class LanguageNameMap

    Private mApp As AddInHost
    Private mLanguage As ExecutionFlags

    ''' <summary>
    ''' These fixed, non-localized names are the text ParseLanguage matches against; text that comes
    ''' from the host's localized strings matches none of them.
    ''' </summary>
    Private Const ANY_DDI = "Any"
    Private Const VB_NET_DDI = "VB.NET"
    Private Const C_SHARP_DDI = "C#"
    Private Const V_JSHARP_DDI = "Visual J#"
    Private Const V_CPP_DDI = "Visual C++"
    Private Const MANAGED_CPP_DDI = "Managed C++"
    Private Const IDL_DDI = "IDL"
    Private Const SQL_DDI = "SQL"
    Private Const HTML_DDI = "HTML"
    Private Const CSS_DDI = "CSS"
    Private Const XML_DDI = "XML"
    Private Const XAML_DDI = "XAML"
    Private Const XOML_DDI = "XOML"
    Private Const JAVASCRIPT_DDI = "JavaScript"
    Private Const VBSCRIPT_DDI = "VBScript"
    Private Const PLAIN_TEXT_DDI = "PlainText"

    Friend Sub New(ByVal host As AddInHost, ByVal language As ExecutionFlags)
        mApp = host
        Me.mLanguage = language
    End Sub

    Friend ReadOnly Property Language() As ExecutionFlags
        Get
            Return mLanguage
        End Get
    End Property

    ''' <summary>
    ''' Uses DisplayScope.All, so Option1 shows the host's localized description instead of the
    ''' short "Any" name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return GetDisplayName(mApp, mLanguage, AddInSupport.DisplayScope.All)
    End Function

    Friend Shared Function GetDisplayName(ByVal host As AddInHost, ByVal language As ExecutionFlags, ByVal scope As AddInSupport.DisplayScope) As String
        Dim result As String

        ' Select Case tests for equality, so a value equal to none of the listed members, such as
        ' two options combined, lands in Case Else.
        Select Case language
            Case ExecutionFlags.Option1
                ' Only the All scope gets localized text; any other scope returns the short name,
                ' which ParseLanguage turns back into Option1 through its Case Else.
                If scope = AddInSupport.DisplayScope.All Then
                    result = host.GetString("TextLanguageAnyDescription")
                Else
                    result = ANY_DDI
                End If
            ' None is localized whatever the scope; ParseLanguage has no case for this text, so it
            ' parses back to Option1, not None.
            Case ExecutionFlags.None
                result = host.GetString("TextLanguageOtherDescription")
            Case ExecutionFlags.Option2
                result = VB_NET_DDI
            Case ExecutionFlags.Option4
                result = C_SHARP_DDI
            Case ExecutionFlags.Option8
                result = V_JSHARP_DDI
            Case ExecutionFlags.Option16
                result = V_CPP_DDI
            Case ExecutionFlags.Option32
                result = MANAGED_CPP_DDI
            Case ExecutionFlags.Option64
                result = IDL_DDI
            Case ExecutionFlags.Option128
                result = SQL_DDI
            Case ExecutionFlags.Option256
                result = HTML_DDI
            Case ExecutionFlags.Option512
                result = CSS_DDI
            Case ExecutionFlags.Option1024
                result = XML_DDI
            Case ExecutionFlags.Option2048
                result = XAML_DDI
            Case ExecutionFlags.Option4096
                result = XOML_DDI
            Case ExecutionFlags.Option8192
                result = JAVASCRIPT_DDI
            Case ExecutionFlags.Option16384
                result = VBSCRIPT_DDI
            Case ExecutionFlags.Option32768
                result = PLAIN_TEXT_DDI
            ' An unlisted value shows the same short name that Option1 shows in a narrow scope.
            Case Else
                result = ANY_DDI
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Reverses GetDisplayName for the fixed names by whole-string equality; null, empty, "Any" and
    ''' any unknown text all return Option1.
    ''' </summary>
    Friend Shared Function ParseLanguage(ByVal text As String) As ExecutionFlags
        Select Case text
            Case VB_NET_DDI
                Return ExecutionFlags.Option2
            Case C_SHARP_DDI
                Return ExecutionFlags.Option4
            Case V_JSHARP_DDI
                Return ExecutionFlags.Option8
            Case V_CPP_DDI
                Return ExecutionFlags.Option16
            Case MANAGED_CPP_DDI
                Return ExecutionFlags.Option32
            Case IDL_DDI
                Return ExecutionFlags.Option64
            Case SQL_DDI
                Return ExecutionFlags.Option128
            Case HTML_DDI
                Return ExecutionFlags.Option256
            Case CSS_DDI
                Return ExecutionFlags.Option512
            ' XAML is tested before XML, but each case needs the whole string to match, so the
            ' order has no effect.
            Case XAML_DDI
                Return ExecutionFlags.Option2048
            Case XML_DDI
                Return ExecutionFlags.Option1024
            Case XOML_DDI
                Return ExecutionFlags.Option4096
            Case JAVASCRIPT_DDI
                Return ExecutionFlags.Option8192
            Case VBSCRIPT_DDI
                Return ExecutionFlags.Option16384
            Case PLAIN_TEXT_DDI
                Return ExecutionFlags.Option32768
            Case Else
                Return ExecutionFlags.Option1
        End Select
    End Function
End Class
