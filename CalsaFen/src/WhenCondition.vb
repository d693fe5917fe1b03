Imports System.Xml

''' <summary>
''' A condition that decides when a rule applies. Besides the property condition, it names the
''' kind of item (the rule's item, its parent, project or solution) whose property is read.
''' </summary>
Friend Class WhenCondition
    Inherits ItemCondition

    Private Const KindElement As String = "Kind"

    Private _kind As Definitions.RuleKind = Definitions.RuleKind.AnyItemProperties

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host)
    End Sub

    Friend Property Kind() As Definitions.RuleKind
        Get
            Return _kind
        End Get
        Set(ByVal value As Definitions.RuleKind)
            _kind = value
        End Set
    End Property

    Protected Overrides Sub ReadFields(ByVal node As XmlNode)
        MyBase.ReadFields(node)
        _kind = CType(OptionsPageBase.ReadValue(node, KindElement, CInt(Definitions.RuleKind.AnyItemProperties)), Definitions.RuleKind)
    End Sub

    Protected Overrides Sub WriteFields(ByVal writer As XmlTextWriter)
        MyBase.WriteFields(writer)
        OptionsPageBase.WriteValue(writer, KindElement, CInt(_kind))
    End Sub

    ''' <summary>
    ''' Creates a condition from its element in the list of a rule's conditions.
    ''' </summary>
    Friend Shared Shadows Function Create(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal node As XmlNode) As IExportable
        Return New WhenCondition(host)
    End Function

End Class
