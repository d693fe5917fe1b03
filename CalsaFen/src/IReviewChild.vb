''' <summary>
''' An entry of a collection editor tree that sits under a group node.
''' </summary>
Friend Interface IReviewChild
    ReadOnly Property Parent() As Object
End Interface
