' Wraps a Windows Forms tree node around a symbol: its kind, key, owning builder and a data
' object, all set by the constructor. The caption and icon come from the constructor arguments,
' and the typed navigation properties cast the base tree links back to this class.
Imports System.Windows.Forms

''' <summary>
''' Tree node that describes a symbol.
''' </summary>
Friend Class SymbolTreeNode
    Inherits TreeNode

    Private nodeKind As Definitions.NodeKind
    Private nodeKey As String
    Private ownerBuilder As INodeBuilder
    Private nodeData As Object
    Private prefixText As String
    Private collapsedImageIndex As Integer
    Private expandedImageIndex As Integer

    ''' <summary>
    ''' Only the full constructor can create a node from outside the class.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A non-empty prefix is shown in brackets before the label, so label "Count" with prefix "R"
    ''' gives the caption "[R] Count". The raw prefix is still kept for GetPrefix.
    ''' </summary>
    Friend Sub New(ByVal label As String, ByVal prefix As String, ByVal imageIndexCollapsed As Integer, ByVal imageIndexExpanded As Integer, ByVal kind As Definitions.NodeKind, ByVal key As String, _
ByVal owner As INodeBuilder, ByVal data As Object)
        prefixText = prefix

        Dim caption As String = label
        If prefix <> "" Then
            caption = "[" & prefix & "] " & caption
        End If
        Me.Text = caption

        collapsedImageIndex = imageIndexCollapsed
        expandedImageIndex = imageIndexExpanded
        ApplyImageIndex()

        nodeKind = kind
        nodeKey = key
        ownerBuilder = owner

        nodeData = data
    End Sub

    ''' <summary>
    ''' Picks the expanded or collapsed icon from IsExpanded at the time of the call and uses it for
    ''' both the normal and the selected image, so selecting the node does not change its icon. It
    ''' must run again after the node expands or collapses.
    ''' </summary>
    Friend Sub ApplyImageIndex()
        Dim index As Integer
        If IsExpanded = True Then
            index = expandedImageIndex
        Else
            index = collapsedImageIndex
        End If
        Me.ImageIndex = index
        Me.SelectedImageIndex = index
    End Sub

    Friend ReadOnly Property GetTag() As Object
        Get
            Return nodeData
        End Get
    End Property

    Friend ReadOnly Property GetOwner() As INodeBuilder
        Get
            Return ownerBuilder
        End Get
    End Property

    Friend ReadOnly Property GetKind() As Definitions.NodeKind
        Get
            Return nodeKind
        End Get
    End Property

    Friend ReadOnly Property GetKey() As String
        Get
            Return nodeKey
        End Get
    End Property

    Friend ReadOnly Property GetPrefix() As String
        Get
            Return prefixText
        End Get
    End Property

    ''' <summary>
    ''' These casts return Nothing when there is no such node, and raise InvalidCastException if the
    ''' linked node is a plain TreeNode rather than a SymbolTreeNode.
    ''' </summary>
    Friend ReadOnly Property GetParentItem() As SymbolTreeNode
        Get
            Return CType(Me.Parent, SymbolTreeNode)
        End Get
    End Property

    Friend ReadOnly Property GetNextItem() As SymbolTreeNode
        Get
            Return CType(Me.NextNode, SymbolTreeNode)
        End Get
    End Property

    Friend ReadOnly Property GetPreviousItem() As SymbolTreeNode
        Get
            Return CType(Me.PrevNode, SymbolTreeNode)
        End Get
    End Property

    Friend ReadOnly Property GetFirstChildItem() As SymbolTreeNode
        Get
            Return CType(Me.FirstNode, SymbolTreeNode)
        End Get
    End Property

    Friend ReadOnly Property GetLastChildItem() As SymbolTreeNode
        Get
            Return CType(Me.LastNode, SymbolTreeNode)
        End Get
    End Property
End Class
