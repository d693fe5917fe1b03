''' <summary>
''' Property page for sort code elements admin options.
''' </summary>
Friend Class ExplanationControl
    Implements IOptionsPage

    ''' <summary>
    ''' Set in Initialize; Description reads it, so LoadOptions must run before Description is asked
    ''' for.
    ''' </summary>
    Private mApplication As AddInHost

    ''' <summary>
    ''' Translate captions
    ''' </summary>
    Private Sub Translate()
        ExplanationLabel.Text = mApplication.GetString("TextSortCodeElementsAdminOptionsExplanation2")
    End Sub

#Region "IOptionsPage interface"

    Private Sub Initialize(ByVal options As OptionsPageBase) Implements IOptionsPage.LoadOptions
        ' The DirectCast ties this control to SortCodeElementsAdminOptionsPage, whose
        ' CreateOptionsControl creates it; any other options page throws InvalidCastException.
        Dim optionsForm As SortCodeElementsAdminOptionsPage = DirectCast(options, SortCodeElementsAdminOptionsPage)
        mApplication = optionsForm.Host
        Translate()
    End Sub

    ''' <summary>
    ''' Nothing to release: the control holds no editors or lists.
    ''' </summary>
    Private Sub ApplyToLanguageRelativeEditors() Implements IOptionsPage.DisposePage

    End Sub

    Private ReadOnly Property HelpFile() As String Implements IOptionsPage.HelpKeyword
        Get
            ' Same help keyword as the per-language ChildrenOrderControl pages.
            Return "Code_Elements_Order_Options"
        End Get
    End Property

    Private ReadOnly Property Description() As String Implements IOptionsPage.Description
        Get
            Return mApplication.GetString("TextSortCodeElementsAdminOptionsExplanation")
        End Get
    End Property

    Private ReadOnly Property Icon(ByVal request As PageKindRequest) As Definitions.ConditionTypes Implements IOptionsPage.IconIndex
        Get
            Return Definitions.ConditionTypes.Wrench
        End Get
    End Property

    Private Sub SetReadOnly(ByVal readOnlyValue As Boolean) Implements IOptionsPage.SetReadOnly

    End Sub

    ''' <summary>
    ''' Brackets are needed because Return is a keyword. Nothing is saved, and pCancel and
    ''' pErrorMessage are left as passed in.
    ''' </summary>
    Private Sub [Return](ByVal options As OptionsPageBase, ByRef pCancel As Boolean, ByRef pErrorMessage As String) Implements IOptionsPage.SaveOptions

    End Sub

    Private Sub SetErrors(ByVal errors As System.Collections.Generic.Dictionary(Of String, PageHost)) Implements IOptionsPage.SetPageHosts

    End Sub

    Private Sub ShowToolTip(ByVal tooltip As Object) Implements IOptionsPage.Navigate

    End Sub

#End Region
End Class
