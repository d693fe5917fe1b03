Imports System.Xml

''' <summary>
''' Settings of the quality review: the reviews run before a build, and, as child pages, the
''' settings page of every review rule. The per-run operation of ReviewQualityCommand.
''' </summary>
Friend Class ReviewContext
    Inherits ContextualOperation

    Private Const ReviewsBeforeBuildElement As String = "ReviewsBeforeBuild"
    Private Const ReviewElement As String = "Review"

    Private ReadOnly _reviewsBeforeBuild As New List(Of String)
    Private ReadOnly _command As ReviewQualityCommand

    Friend Sub New(ByVal command As ReviewQualityCommand, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(command, "QualityReviewAdminOptions", resources, "", "TextCommandReviewQuality", 40, AddInSupport.OptionsCategory.Administration)
        _command = command
        For Each rule As ReviewItem In command.GetRules().Values
            AddChildPage(rule.CreatePage())
        Next
        SetDefaults()
    End Sub

    ''' <summary>
    ''' The keys of the reviews an automated run (before a build) runs, in run order.
    ''' </summary>
    Friend ReadOnly Property ReviewsBeforeBuild() As List(Of String)
        Get
            EnsureLoaded()
            Return _reviewsBeforeBuild
        End Get
    End Property

    ''' <summary>
    ''' The settings page of a rule.
    ''' </summary>
    Friend Function GetPage(ByVal rule As ReviewItem) As SymbolNodeBase
        For Each page As OptionsPageBase In ChildPages
            Dim rulePage As SymbolNodeBase = TryCast(page, SymbolNodeBase)
            If rulePage IsNot Nothing AndAlso rulePage.SourceName = rule.Key Then
                rulePage.EnsureLoaded()
                Return rulePage
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The settings page of the given type.
    ''' </summary>
    Friend Function GetReview(Of T As OptionsPageBase)() As T
        For Each page As OptionsPageBase In ChildPages
            If TypeOf page Is T Then
                page.EnsureLoaded()
                Return DirectCast(page, T)
            End If
        Next
        Return Nothing
    End Function

    Private Sub SetDefaults()
        _reviewsBeforeBuild.Clear()
    End Sub

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return Nothing
    End Function

    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
        Dim listNode As XmlNode = node.SelectSingleNode(ReviewsBeforeBuildElement)
        If listNode Is Nothing Then
            ' An empty element (a reset) gives the defaults: no review runs on a build.
            SetDefaults()
        Else
            _reviewsBeforeBuild.Clear()
            For Each reviewNode As XmlNode In listNode.SelectNodes(ReviewElement)
                If reviewNode.InnerText <> "" Then _reviewsBeforeBuild.Add(reviewNode.InnerText)
            Next
        End If
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
        writer.WriteStartElement(ReviewsBeforeBuildElement)
        For Each key As String In _reviewsBeforeBuild
            WriteValue(writer, ReviewElement, key)
        Next
        writer.WriteEndElement()
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
