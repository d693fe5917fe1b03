''' <summary>
''' Page shown before HTML documentation is generated: the file to write.
''' </summary>
Friend Class HtmlOptionsControl
    Inherits XmlOptionsControl

    Protected Overrides ReadOnly Property FileFilter() As String
        Get
            Return "HTML (*.htm;*.html)|*.htm;*.html"
        End Get
    End Property

End Class
