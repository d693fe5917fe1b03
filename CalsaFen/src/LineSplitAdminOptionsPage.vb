' Options page that shows and edits the maximum number of characters per line used when splitting
' lines. LoadOptions takes the host from the LineSplitOptions object it is given. The caption,
' description and theming all go through that host, so Description and SetReadOnly depend on
' LoadOptions having run first. SaveOptions writes the number control's value back to the same
' options object.
#Region "Imports"

Imports System.Windows.Forms

#End Region

''' <summary>Property page for line-splitting commands</summary>
Friend Class LineSplitAdminOptionsPage
    Implements IOptionsPage

#Region "Fields"

    ''' <summary>
    ''' Set only in LoadOptions; Nothing until then.
    ''' </summary>
    Private m_host As AddInHost

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Lays out the caption row. It reads m_host, so it is called only from LoadOptions once the
    ''' host is set.
    ''' </summary>
    Private Sub InitLineSplittingCheckFrame()

        FormLayout.SetLocalizedCaption(m_host, SplitLinesLabel, "TextMaxNumberOfCharactersPerLine")
        MaxCharactersUpDown.Left = SplitLinesLabel.Right
        FormLayout.AlignVerticallyTo(MaxCharactersUpDown, SplitLinesLabel)

    End Sub
#End Region

#Region "IOptionsPage Interface"
    Private Sub DisposePage() Implements IOptionsPage.DisposePage

    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements IOptionsPage.HelpKeyword
        Get
            Return "Line_Splitting_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            Return m_host.GetString("TextLineSplittingAdminOptionsExplanation")
        End Get
    End Property

    Private ReadOnly Property IconIndex(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.Always
        End Get
    End Property

    Private Sub LoadOptions(ByVal page As OptionsPageBase) Implements IOptionsPage.LoadOptions

        ' CType throws if the page is not a LineSplitOptions; SaveOptions makes the same cast.
        Dim options = CType(page, LineSplitOptions)

        m_host = options.Host
        ' Must run after m_host is set, because the caption is looked up through it.
        InitLineSplittingCheckFrame()

        Try
            ' NumericUpDown throws when the value is outside its Minimum to Maximum range. A
            ' non-fatal exception is swallowed, so the control keeps its previous value.
            MaxCharactersUpDown.Value = options.MaxCharactersPerLine
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try

    End Sub

    Private Sub SetReadOnly(ByVal readOnlyState As Boolean) Implements IOptionsPage.SetReadOnly

        ' Before LoadOptions has run there is no host, so the controls are left as they
        ' are.
        If m_host IsNot Nothing Then
            m_host.ThemeManager.SetControlsEnabled(Me.Controls, Not readOnlyState)
        End If
    End Sub

    Private Sub SaveOptions(ByVal page As OptionsPageBase, ByRef cancel As Boolean, ByRef errorMessage As String) Implements IOptionsPage.SaveOptions

        Dim options = CType(page, LineSplitOptions)

        ' Value is a Decimal, and Convert.ToInt32 rounds it to the nearest integer with halves
        ' going to even, so 80.5 becomes 80.
        options.MaxCharactersPerLine = Convert.ToInt32(MaxCharactersUpDown.Value)

    End Sub

    Private Sub SetPageHosts(ByVal pages As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts

    End Sub

    Private Sub Navigate(ByVal target As Object) Implements IOptionsPage.Navigate

    End Sub

#End Region

End Class
