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

    Protected Overrides Function DefaultFileName(ByVal operation As CodeOperationBase, ByVal page As OptionsPageBase) As String
        Return CType(operation, HtmlDocumentationGenerator).GetOutputFileName(CType(page, HtmlSettings))
    End Function

End Class
