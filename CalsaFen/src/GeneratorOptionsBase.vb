''' <summary>
''' Shared base for the HTML and XML output-option commands: it passes the owning writer to
''' CodeCommand with fixed defaults and holds the chosen output file name.
''' </summary>
Friend MustInherit Class GeneratorOptionsBase
    Inherits CodeCommand

    Private m_outputFileName As String

    Protected Sub New(ByVal generator As ProjectStructureXmlWriter)
        MyBase.New(generator, ResultCode.Succeeded, OptionFlags.None, DisplayMode.Full)
    End Sub

    Friend Property OutputFileName() As String
        Get
            Return m_outputFileName
        End Get
        Set(ByVal value As String)
            m_outputFileName = value
        End Set
    End Property

End Class
