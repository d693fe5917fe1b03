Partial Friend Class VisualStudioEnvironment

    ''' <summary>
    ''' The object the IDE's services are asked from (AddInHost.GetService): the DTE itself.
    ''' </summary>
    Friend ReadOnly Property ServiceProvider() As Object
        Get
            Return m_Dte
        End Get
    End Property

    ''' <summary>
    ''' The code model service of the active document's language: Vb, CSharp or Css; None when no
    ''' document is active or its language has none of them.
    ''' </summary>
    Friend ReadOnly Property ActiveDocumentKind() As PageKindRequest
        Get
            Dim document As EnvDTE.Document = m_Dte.ActiveDocument
            If document Is Nothing Then Return PageKindRequest.None
            Select Case document.Language
                Case "Basic"
                    Return PageKindRequest.Vb
                Case "CSharp"
                    Return PageKindRequest.CSharp
                Case "CSS"
                    Return PageKindRequest.Css
            End Select
            Return PageKindRequest.None
        End Get
    End Property

End Class
