''' <summary>
''' Tree node that stores a group id, a position, an icon index and an arbitrary tag, all fixed at
''' construction and exposed only through read-only properties. IsRoot is computed live from the
''' inherited Parent, so it becomes False once the node is added under another node.
''' </summary>
Friend Class CommandTreeNode
    Inherits TreeNode

    Private m_iconIndex As Integer
    Private m_groupId As Integer
    Private m_position As Integer
    Private m_tag As Object

    Friend Sub New(ByVal text As String, ByVal groupId As Integer, _
                    ByVal position As Integer, ByVal iconIndex As Integer, ByVal tag As Object)
        ' Text goes to the base TreeNode; the four extra values are kept apart from TreeNode's own
        ' Tag and ImageIndex.
        MyBase.New(text)
        Me.m_groupId = groupId
        Me.m_position = position
        m_iconIndex = iconIndex
        m_tag = tag
    End Sub

    Friend ReadOnly Property GetIconIndex() As Integer
        Get
            Return m_iconIndex
        End Get
    End Property

    Friend ReadOnly Property GetGroupId() As Integer
        Get
            Return m_groupId
        End Get
    End Property

    Friend ReadOnly Property GetPosition() As Integer
        Get
            Return m_position
        End Get
    End Property

    Friend ReadOnly Property GetTag() As Object
        Get
            Return m_tag
        End Get
    End Property

    Friend ReadOnly Property IsRoot() As Boolean
        Get
            Return Parent Is Nothing
        End Get
    End Property

End Class
