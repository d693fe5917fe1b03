''' <summary>
''' A run whose parameters page is introduced by a picture and has a help topic of its own.
''' </summary>
Friend MustInherit Class CommandButtonBase
    Inherits CodeCommand

    Private ReadOnly _helpKeyword As String
    Private ReadOnly _image As Image

    Protected Sub New(ByVal operation As CodeOperationBase, ByVal result As ResultCode, ByVal options As OptionFlags, ByVal modifiedDocumentAction As DisplayMode, ByVal helpKeyword As String, ByVal image As Image)
        MyBase.New(operation, result, options, modifiedDocumentAction)
        _helpKeyword = helpKeyword
        _image = image
    End Sub

    ''' <summary>
    ''' The help topic of the run's parameters page (e.g. "Split_Lines").
    ''' </summary>
    Friend ReadOnly Property HelpKeyword() As String
        Get
            Return _helpKeyword
        End Get
    End Property

    Friend ReadOnly Property Image() As Image
        Get
            Return _image
        End Get
    End Property

End Class
