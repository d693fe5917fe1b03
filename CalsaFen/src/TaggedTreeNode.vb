Imports System.Windows.Forms

''' <summary>
''' A basic treeview node which stores a key
''' </summary>
Friend Class TaggedTreeNode
    Inherits TreeNode

    ''' <summary>
    ''' Stored apart from Text and Tag; Nothing until assigned.
    ''' </summary>
    Friend Property Key() As String
End Class
