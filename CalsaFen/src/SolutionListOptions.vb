''' <summary>
''' Base options page that stores a list of solution paths as repeated "Solution" XML elements. The
''' page has no options UI and no header.
''' </summary>
Friend MustInherit Class SolutionListOptions
    Inherits OptionsPageBase

    Private Const SolutionElementName As String = "Solution"
    Private _solutions As Dictionary(Of String, String)

    Friend ReadOnly Property Solutions() As Dictionary(Of String, String)
        Get
            ' EnsureLoaded runs before the dictionary is returned, so callers see the stored list
            ' rather than an unloaded, empty one.
            EnsureLoaded()
            Return _solutions
        End Get
    End Property

    Friend Sub New(ByVal addIn As AddInHost, ByVal id As String, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(addIn, id, resources, "", "TextNone", -1, AddInSupport.OptionsCategory.None)
        _solutions = New Dictionary(Of String, String)
    End Sub

    Protected NotOverridable Overrides Function CreateOptionsControl() As System.Windows.Forms.UserControl
        Return Nothing
    End Function

    Protected NotOverridable Overrides Sub LoadSettings(ByVal node As System.Xml.XmlNode)
        ' Clearing first means each load replaces the list instead of appending to it.
        _solutions.Clear()

        Dim solutionNodes As Xml.XmlNodeList
        If Not node Is Nothing Then
            solutionNodes = node.SelectNodes(SolutionElementName)
            If Not solutionNodes Is Nothing Then
                For Each solutionNode As Xml.XmlNode In solutionNodes
                    ' Key and value are both the node text; Dictionary.Add throws
                    ' ArgumentException if the same text appears twice.
                    _solutions.Add(solutionNode.InnerText, solutionNode.InnerText)
                Next
            End If
        End If
    End Sub

    Protected NotOverridable Overrides Sub SaveSettings(ByVal writer As System.Xml.XmlTextWriter)
        ' One Solution element is written per stored path, in the dictionary's enumeration order,
        ' and LoadSettings reads these elements back.
        For Each solutionFileName As String In _solutions.Values
            OptionsPageBase.WriteValue(writer, SolutionElementName, solutionFileName)
        Next
    End Sub

    Friend Overrides ReadOnly Property ShowsHeader() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
