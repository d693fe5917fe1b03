Imports System.Xml

''' <summary>
''' Base class of the programming rules, creates a rule from its XML node
''' </summary>
Friend MustInherit Class ProgrammingRuleBase
    Inherits RuleNode

    Private Const XmlNodeName As String = "ProgrammingRule"
    Protected Const TypeAttributeName As String = "Type"
    ''' <summary>
    ''' Type attribute values that select the subclass. Each subclass's WriteTo must write the
    ''' same value that CreateFromXml maps to it.
    ''' </summary>
    Protected Const ObjectPropertiesRuleType As String = "1"
    Protected Const CollectionCountRuleType As String = "2"
    Protected Const CollectionItemRuleType As String = "3"

#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ProgrammingRuleBase" /> class
    ''' </summary>
    ''' <param name="host">The host.</param>
    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host, XmlNodeName)
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Function Value() As Integer
        Return 40
    End Function

    ''' <summary>
    ''' Creates the rule stored in a node, according to its type attribute
    ''' </summary>
    ''' <param name="node">Node where to read the data</param>
    Friend Shared Function CreateFromXml(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal node As XmlNode) As IExportable
        ' A missing or unknown type yields Nothing. The rule returned is empty, and its data
        ' is read from the node separately.
        Dim ruleType As String = OptionsPageBase.ReadValue(node, TypeAttributeName, "")
        Select Case ruleType
            Case ObjectPropertiesRuleType
                Return New ObjectPropertiesConditionCheck(host)

            Case CollectionCountRuleType
                Return New CollectionCountRule(host)

            Case CollectionItemRuleType
                Return New CollectionItemRule(host)
        End Select

        Return Nothing
    End Function

#End Region

End Class
