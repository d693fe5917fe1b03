' Defines one registry review rule: a description, a hive, a key, a value name, a comparison
' operator, an expected value and a fix hint, loaded from and saved to XML. The shared methods
' take a list of such rules, test each enabled rule against the live registry, and either open a
' dialog listing the failures or report that all passed. GetItems supplies the five display
' columns in the same order as the CategoryNames attribute above the class. A rule passes when its
' key exists and, unless the operator only demands existence, the named value compares as
' required, ignoring case.
#Region "Imports directives"
Imports System.Collections.Generic
Imports System.Xml
Imports System.Windows.Forms
Imports Microsoft.Win32
#End Region

<CategoryNames(New String() { _
"TextDescription", _
"TextRegistryHive", _
"TextRegistryKey", _
"TextCondition", _
"TextHowToFix"})> _
Partial Friend Class RegistryReviewRule
    Implements IItemProvider, IToggleable


#Region "Member variables"
    ' XML node names
    Private Const NodeReview As String = "Review"
    Private Const NodeActive As String = "Active"
    Private Const NodeDescription As String = "Description"
    Private Const NodeRegistryHive As String = "RegistryHive"
    Private Const NodeRegistryKey As String = "RegistryKey"
    Private Const NodeName As String = "Name"
    Private Const NodeOperator As String = "Operator"
    Private Const NodeValue As String = "Value"
    Private Const NodeHowToFix As String = "HowToFix"
    Private Const NodeHkeyLocalMachine As String = "HKEY_LOCAL_MACHINE"
    Private Const NodeHkeyCurrentUser As String = "HKEY_CURRENT_USER"

    ' Import/export
    Private mHost As AddInHost
    ''' <summary>
    ''' Backs IsEnabled; only rules with this set are checked by GetFailedReviews.
    ''' </summary>
    Private mActive As Boolean
    Private mDescription As String
    Private mRegistryHive As Definitions.RegistryHive2
    Private mRegistryKey As String
    Private mValueName As String
    Private mOperator As AddInSupport.CountOperatorKind
    ''' <summary>
    ''' Backs ExpectedValue, stored as text and compared case-insensitively in IsValidReview.
    ''' </summary>
    Private mValue As String
    Private mHowToFix As String
#End Region


#Region "Constructor"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="host"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal host As AddInHost)
        Me.mHost = host
    End Sub
#End Region


#Region "Properties"
    Friend Property IsEnabled() As Boolean
        Get
            IsEnabled = mActive
        End Get
        Set(ByVal value As Boolean)
            mActive = value
        End Set
    End Property

    ''' <summary>
    ''' Thin wrappers over IsEnabled, so both paths read and write the same mActive field.
    ''' </summary>
    Private Function GetIsEnabled() As Boolean
        Return Me.IsEnabled
    End Function

    Private Sub SetIsEnabled(ByVal value As Boolean)
        Me.IsEnabled = value
    End Sub

    ''' <summary>
    ''' Description of the check
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property Description() As String
        Get
            Description = mDescription
        End Get
        Set(ByVal value As String)
            mDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Registry hive
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property RegistryHive() As Definitions.RegistryHive2
        Get
            RegistryHive = mRegistryHive
        End Get
        Set(ByVal value As Definitions.RegistryHive2)
            mRegistryHive = value
        End Set
    End Property

    ''' <summary>
    ''' Registry key
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property RegistryKey() As String
        Get
            RegistryKey = mRegistryKey
        End Get
        Set(ByVal value As String)
            mRegistryKey = value
        End Set
    End Property

    ''' <summary>
    ''' Name of the value in the registry key
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property ValueName() As String
        Get
            ValueName = mValueName
        End Get
        Set(ByVal value As String)
            mValueName = value
        End Set
    End Property

    ''' <summary>
    ''' Operator
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property [Operator]() As AddInSupport.CountOperatorKind
        Get
            [Operator] = mOperator
        End Get
        Set(ByVal value As AddInSupport.CountOperatorKind)
            mOperator = value
        End Set
    End Property

    ''' <summary>
    ''' Value that is compared to the actual value
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property ExpectedValue() As String
        Get
            ExpectedValue = mValue
        End Get
        Set(ByVal value As String)
            mValue = value
        End Set
    End Property

    ''' <summary>
    ''' How to fix the problem
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property HowToFix() As String
        Get
            HowToFix = mHowToFix
        End Get
        Set(ByVal value As String)
            mHowToFix = value
        End Set
    End Property

    ''' <summary>
    ''' Calls ResolveReviewNumber, which ignores the active document kind it is given, so the result
    ''' is the same fixed number on every read.
    ''' </summary>
    Friend ReadOnly Property ReviewNumber() As Integer
        Get
            ReviewNumber = ResolveReviewNumber(Me.mHost.Ide().ActiveDocumentKind())
        End Get
    End Property

    Private Function Level() As Integer
        Return Me.ReviewNumber
    End Function

    ''' <summary>
    ''' Two rules count as the same rule when their descriptions are equal; no other field is
    ''' compared.
    ''' </summary>
    Private Function Matches(ByVal other As IExportable) As Boolean Implements IExportable.Matches
        Dim returnValue As Boolean = False
        Dim otherReview As RegistryReviewRule

        otherReview = DirectCast(other, RegistryReviewRule)
        If otherReview.Description = Me.Description Then
            returnValue = True
        End If

        Return returnValue
    End Function

#End Region



#Region "Public methods (import/export)"
    ''' <summary>
    ''' Load the review from the XmlNode
    ''' </summary>
    ''' <param name="xmlNode"></param>
    ''' <remarks></remarks>
    Friend Sub ReadNode(ByVal xmlNode As XmlNode) Implements IExportable.ReadNode
        ' An unrecognised or empty hive name matches neither case, so RegistryHive keeps its
        ' previous value.
        Dim hiveName As String

        ' A missing Active element defaults to True, so rules without it are checked.
        Me.IsEnabled = OptionsPageBase.ReadValue(xmlNode, NodeActive, True)
        Me.Description = OptionsPageBase.ReadValue(xmlNode, NodeDescription, "")
        hiveName = OptionsPageBase.ReadValue(xmlNode, NodeRegistryHive, "")
        Select Case hiveName
            Case NodeHkeyCurrentUser
                Me.RegistryHive = Definitions.RegistryHive2.CurrentUser
            Case NodeHkeyLocalMachine
                Me.RegistryHive = Definitions.RegistryHive2.LocalMachine
        End Select
        Me.RegistryKey = OptionsPageBase.ReadValue(xmlNode, NodeRegistryKey, "")
        Me.ValueName = OptionsPageBase.ReadValue(xmlNode, NodeName, "")
        ' The operator goes through FilterHelper rather than ReadValue, and WriteTo uses the
        ' matching WriteOperator.
        Me.Operator = FilterHelper.ReadOperator(xmlNode, NodeOperator)
        Me.ExpectedValue = OptionsPageBase.ReadValue(xmlNode, NodeValue, "")
        Me.HowToFix = OptionsPageBase.ReadValue(xmlNode, NodeHowToFix, "")
    End Sub

    ''' <summary>
    ''' Export the review to the XmlTextWriter
    ''' </summary>
    ''' <param name="xtw"></param>
    ''' <remarks></remarks>
    Friend Sub WriteTo(ByVal xtw As XmlTextWriter) Implements IExportable.WriteTo
        xtw.WriteStartElement(NodeReview)
        OptionsPageBase.WriteValue(xtw, NodeActive, Me.IsEnabled)
        OptionsPageBase.WriteValue(xtw, NodeDescription, Me.Description)
        ' A hive other than these two writes no RegistryHive element, and reading such a node back
        ' leaves the hive unchanged.
        Select Case Me.RegistryHive
            Case Definitions.RegistryHive2.LocalMachine
                OptionsPageBase.WriteValue(xtw, NodeRegistryHive, NodeHkeyLocalMachine)
            Case Definitions.RegistryHive2.CurrentUser
                OptionsPageBase.WriteValue(xtw, NodeRegistryHive, NodeHkeyCurrentUser)
        End Select
        OptionsPageBase.WriteValue(xtw, NodeRegistryKey, Me.RegistryKey)
        OptionsPageBase.WriteValue(xtw, NodeName, Me.ValueName)
        FilterHelper.WriteOperator(xtw, NodeOperator, Me.Operator)
        ' A Nothing expected value is written as an empty string, so an empty Value element is
        ' always present.
        If Not Me.ExpectedValue Is Nothing Then
            OptionsPageBase.WriteValue(xtw, NodeValue, Me.ExpectedValue.ToString)
        Else
            OptionsPageBase.WriteValue(xtw, NodeValue, "")
        End If
        OptionsPageBase.WriteValue(xtw, NodeHowToFix, Me.HowToFix)
        xtw.WriteEndElement()
    End Sub
#End Region


#Region "Review implementation"
    ''' <summary>
    ''' The array order must match the CategoryNames attribute: description, hive, key, condition,
    ''' fix.
    ''' </summary>
    Private Function GetItems() As Object() Implements IItemProvider.GetColumnValues
        Dim condition As String
        Dim registryHiveStr As String = Nothing

        ' Get the condition, based on the operator
        If Me.[Operator] = AddInSupport.CountOperatorKind.OperatorMustExist Then
            condition = Me.mHost.GetString("TextRegistryKeyMustExist")
        Else
            ' With ValueName "Version" and ExpectedValue "12", the condition reads "Version", the
            ' operator label from FilterHelper, then "12", separated by single spaces.
            condition = Me.ValueName & " " & FilterHelper.GetOperatorLabel(Me.mHost, Me.Operator) & " " & Me.ExpectedValue
        End If

        ' Get the string representing the registry hive
        Select Case Me.RegistryHive
            Case Definitions.RegistryHive2.CurrentUser
                registryHiveStr = NodeHkeyCurrentUser
            Case Definitions.RegistryHive2.LocalMachine
                registryHiveStr = NodeHkeyLocalMachine
        End Select

        GetItems = New Object() {Me.Description, registryHiveStr, Me.RegistryKey, condition, Me.HowToFix}
    End Function
#End Region


#Region "Public shared methods"
    Friend Shared Function ResolveReviewNumber(ByVal codeModel As PageKindRequest) As Integer
        Dim number As Integer = 46
        ResolveReviewNumber = number
    End Function

    Friend Shared Function GetReviewSeverity(ByVal codeModel As PageKindRequest) As Definitions.ConditionTypes
        Dim severity As Definitions.ConditionTypes = Definitions.ConditionTypes.Registry
        GetReviewSeverity = severity
    End Function

    ''' <summary>
    ''' Neither flags nor xmlNode is used; the new rule holds default values until ReadNode fills
    ''' it.
    ''' </summary>
    Friend Shared Function CreateReview(ByVal host As AddInHost, ByVal flags As ExecutionFlags, ByVal xmlNode As XmlNode) As IExportable
        Return New RegistryReviewRule(host)
    End Function

    ''' <summary>
    ''' Keeps the input order; disabled rules are skipped entirely and so never appear as failures.
    ''' </summary>
    Friend Shared Function GetFailedReviews(ByVal host As AddInHost, ByVal reviews As List(Of RegistryReviewRule), ByVal scope As Definitions.ReviewScope) As List(Of RegistryReviewRule)
        Dim failedReviews As New List(Of RegistryReviewRule)

        For Each review As RegistryReviewRule In reviews
            If review.IsEnabled Then
                If Not IsValidReview(host, review, scope) Then
                    failedReviews.Add(review)
                End If
            End If
        Next

        GetFailedReviews = failedReviews
    End Function

    Friend Shared Sub ReportReviewResults(ByVal host As AddInHost, ByVal reviews As List(Of RegistryReviewRule), ByVal scope As Definitions.ReviewScope, ByVal mode As AddInSupport.ReportMode)
        Dim requested As Boolean
        Dim failedReviews As List(Of RegistryReviewRule)

        failedReviews = GetFailedReviews(host, reviews, scope)

        ' The dialog opens whenever something failed, and requested tells it whether the user
        ' asked for the report (Show mode) or it came up on its own.
        If failedReviews.Count > 0 Then
            If mode = AddInSupport.ReportMode.Show Then
                requested = True
            Else
                requested = False
            End If

            Using reviewForm As New ReviewDialog
                reviewForm.ShowResults(host, failedReviews, requested)
            End Using
        Else
            ' When everything passed, only an explicit Show request produces a message; any other
            ' mode stays silent.
            If mode = AddInSupport.ReportMode.Show Then
                host.ShowMessage(host.GetString("MsgAllReviewsPassed"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

#End Region

#Region "Private shared methods"
    ''' <summary>
    ''' Result starts False, so a missing key, any exception, or an unset hive all make the rule
    ''' fail. If the hive is neither case, hiveKey is Nothing, the OpenSubKey call throws, and the
    ''' Catch leaves the result False.
    ''' </summary>
    Private Shared Function IsValidReview(ByVal host As AddInHost, ByVal review As RegistryReviewRule, ByVal scope As Definitions.ReviewScope) As Boolean
        Dim hiveKey As Microsoft.Win32.RegistryKey = Nothing
        Dim subKey As Microsoft.Win32.RegistryKey = Nothing
        Dim comparisonResultExpected As Boolean
        Dim returnValue As Boolean = False

        comparisonResultExpected = True

        Select Case review.RegistryHive
            Case Definitions.RegistryHive2.LocalMachine
                hiveKey = Registry.LocalMachine
            Case Definitions.RegistryHive2.CurrentUser
                hiveKey = Registry.CurrentUser
        End Select

        Try
            ' Only in Silent scope are rules filtered through IsValidReviewExpected; in other
            ' scopes every rule is compared.
            If scope = Definitions.ReviewScope.Silent Then
                comparisonResultExpected = IsValidReviewExpected(host, review)
            End If

            If comparisonResultExpected Then
                ' Opened read-only; the Finally block closes it on every path.
                subKey = hiveKey.OpenSubKey(review.RegistryKey, False)
                If Not subKey Is Nothing Then
                    ' For the existence operator, an openable key is enough to pass and the value
                    ' is never read.
                    If review.Operator = AddInSupport.CountOperatorKind.OperatorMustExist Then
                        returnValue = True
                    Else
                        Dim value1 As String = review.ExpectedValue
                        If Not value1 Is Nothing Then
                            ' Both sides are upper-cased, so "yes" expected against "Yes" stored
                            ' compares "YES" with "YES" and passes.
                            value1 = value1.ToUpper
                        End If

                        Dim value2 As Object = subKey.GetValue(review.ValueName, Nothing)
                        Dim value2Str As String
                        If value2 Is Nothing Then
                            ' A missing value is compared as an empty string rather than skipped.
                            value2Str = ""
                        Else
                            value2Str = value2.ToString.ToUpper
                        End If

                        returnValue = FilterHelper.CompareValues(value1, review.Operator, value2Str).IsValid
                    End If
                End If
            Else
                ' A rule that is not expected for this IDE counts as passed, so it never appears
                ' among the failures.
                returnValue = True
            End If

        Catch ex As Exception
            ' Don't do anything, just continue with the current result

        Finally
            If Not subKey Is Nothing Then
                subKey.Close()
            End If
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Keys outside the Visual Studio branch are always expected. Keys inside it are expected only
    ''' when they also start with the host IDE's registry root, so settings belonging to another IDE
    ''' instance are not checked.
    ''' </summary>
    Private Shared Function IsValidReviewExpected(ByVal host As AddInHost, ByVal review As RegistryReviewRule) As Boolean
        Dim returnValue As Boolean = True
        ' The upper-cased copy lets the fixed prefix below match regardless of how the key was
        ' typed.
        Dim key As String = review.RegistryKey.ToUpper

        If key.StartsWith("SOFTWARE\MICROSOFT\VISUALSTUDIO") Then
            If Not key.StartsWith(host.Ide().RegistryRoot()) Then
                returnValue = False
            End If
        End If

        Return returnValue
    End Function

#End Region

End Class
