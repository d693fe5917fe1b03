' Lets the user choose which quality reviews to run from a checked list and keeps that choice in
' QualityReviewSelection. The selection command supplies QualityReviewOptionsPage as its options
' control. The page's Connect fills the list with every rule from the review command and checks
' those whose Key matches an entry already in SelectedReviews. Apply then replaces SelectedReviews
' with the checked items. Connect also stores the host used for strings and images, so Caption,
' Icon and the button handlers depend on Connect having run first.
Imports System.Windows.Forms

Friend Class QualityReviewSelection
    Inherits CommandBase2

    ''' <summary>
    ''' Created along with the command and shared with the options page, which clears and refills
    ''' it; SelectedReviews hands out this same list instance.
    ''' </summary>
    Private mSelectedReviews As List(Of ReviewItem) = New List(Of ReviewItem)

    Friend Sub New(ByVal command As ReviewQualityCommand, ByVal state As AddInSupport.ActivationState)
        ' Call the base class constructor
        MyBase.New(command, state, ResultCode.Succeeded, OptionFlags.Option8)
    End Sub

    Protected Overrides Function CreateOptionsControl() As UserControl
        Return New QualityReviewOptionsPage
    End Function

    Protected Overrides ReadOnly Property Title() As String
        Get
            Return Me.Host.GetString("TextReviewsToExecute")
        End Get
    End Property

    Friend ReadOnly Property SelectedReviews() As List(Of ReviewItem)
        Get
            Return mSelectedReviews
        End Get
    End Property

End Class

Partial Friend Class QualityReviewOptionsPage
    Inherits UserControl
    Implements ICommandHost

    Private mHost As AddInHost
    Private mList As CheckedListViewHandler

    Public Sub New()

        ' Call the base class constructor
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Implementation of ICommandHost"

    ''' <summary>
    ''' Clearing first means reviews unchecked on the page drop out; the new order follows the list
    ''' view's checked items.
    ''' </summary>
    Private Sub Apply(ByVal result As CodeCommand, ByRef applied As Boolean, ByRef errorMessage As String) Implements ICommandHost.Apply
        Dim selection As QualityReviewSelection = CType(result, QualityReviewSelection)

        selection.SelectedReviews.Clear()
        Dim review As ReviewItem
        For Each item As CheckedReviewItem In Me.ReviewsListView.CheckedItems
            review = item.Review
            selection.SelectedReviews.Add(review)
        Next
    End Sub

    ''' <summary>
    ''' mList exists only after Connect has run, which is why it is checked for Nothing.
    ''' </summary>
    Private Sub ReleaseList() Implements ICommandHost.Release
        If mList IsNot Nothing Then
            mList.Release()
        End If
    End Sub

    Private Sub Connect(ByVal operation As CodeOperationBase, ByVal options As OptionsPageBase, ByVal result As CodeCommand) Implements ICommandHost.Connect
        Dim reviewCommand As ReviewQualityCommand = CType(operation, ReviewQualityCommand)
        Dim selection As QualityReviewSelection = CType(result, QualityReviewSelection)

        mHost = reviewCommand.Host
        LocalizeButtons()

        ' Fill listview with the exhaustive list of rules
        mList = New CheckedListViewHandler(mHost, Me.ReviewsListView, "CheckedListViewQualityReviewUserOptions", Nothing, Nothing)
        Me.ReviewsListView.SmallImageList = mHost.ThemeManager.GetPrimaryImages(Definitions.ImageKind.General).ImageList

        ' Rules are matched to the previous selection by Key, so a rule is checked whenever any
        ' selected review has the same key, even if it is a different instance.
        For Each rule As ReviewItem In reviewCommand.GetRules().Values
            Dim listViewItem As New CheckedReviewItem(rule)

            ' Check the listview item according to the user option
            For Each selectedReview As ReviewItem In selection.SelectedReviews
                If selectedReview.Key = rule.Key Then
                    listViewItem.Checked = True
                    Exit For
                End If
            Next

            Me.ReviewsListView.Items.Add(listViewItem)
        Next

        ListViewHelper.AutoSizeColumns(Me.ReviewsListView)
    End Sub

    Private ReadOnly Property HelpKeyword() As String Implements ICommandHost.HelpKeyword
        Get
            Return "Review_Quality"
        End Get
    End Property

    Private ReadOnly Property PageTitle() As String Implements ICommandHost.Caption
        Get
            Return mHost.GetString("TextQualityReviewUserOptionsExplanation")
        End Get
    End Property

    Private ReadOnly Property TabImage() As System.Drawing.Image Implements ICommandHost.Icon
        Get
            Return mHost.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images(8)
        End Get
    End Property

    Private Sub Disconnect(ByVal operation As CodeOperationBase, ByVal options As OptionsPageBase, ByVal result As CodeCommand) Implements ICommandHost.Disconnect
        ' Nothing to do
    End Sub

#End Region

    ''' <summary>
    ''' Sizes Uncheck All to its localized text, gives Check All the same width, and places Uncheck
    ''' All 10 pixels to its right, so the pair stays aligned whatever the text length.
    ''' </summary>
    Private Sub LocalizeButtons()
        Me.CheckAllButton.Text = mHost.GetString("TextCheckAll")
        Me.UncheckAllButton.Text = mHost.GetString("TextUncheckAll")
        FormLayout.AutoSizeToText(Me.UncheckAllButton)
        Me.CheckAllButton.Width = Me.UncheckAllButton.Width
        Me.UncheckAllButton.Left = Me.CheckAllButton.Right + 10
    End Sub

    ''' <summary>
    ''' Exceptions are shown through the host instead of escaping the click handler.
    ''' </summary>
    Private Sub CheckAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckAllButton.Click
        Try
            mList.CheckAll()
        Catch ex As Exception
            mHost.ShowException(ex, "")
        End Try
    End Sub

    Private Sub UncheckAllButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UncheckAllButton.Click
        Try
            mList.UncheckAll()
        Catch ex As Exception
            mHost.ShowException(ex, "")
        End Try
    End Sub

End Class
