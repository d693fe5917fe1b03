''' <summary>
''' Carries one method-callers search: the target member's full name, role and flags, plus the
''' CallerItem names to look for, and turns those names into one search pattern with matching find
''' options. MethodCallersCommand.BuildCallersResult creates it. Its QueryStatus reads TargetNames
''' and CallerFlags to run the text search, and the resolve methods read Callers, TargetKind,
''' IsTypeMember and IsExactMatch to judge each match. CallerItem pairs a type name with the text
''' searched for and records whether it comes from the member's own declaration or from an
''' implemented interface. SymbolNodeBase is a separate options-page base that is always disabled
''' and keeps its source item's key.
''' </summary>
Friend Class MethodCallersResult
    Inherits ConfigurableCommandBase

    Private mMethodName As String
    Private mTargetKind As AddInSupport.MemberRole
    Private mIsOverloaded As Boolean
    ''' <summary>
    ''' Receives memberElement.IsSharedMember from BuildCallersResult; only when it is True do the
    ''' enclosing-type check and the imports check take part in resolution.
    ''' </summary>
    Private mIsTypeMember As Boolean
    Private mCallers As List(Of CallerItem)
    ''' <summary>
    ''' BuildCallersResult passes whether the target's type is a Module; ResolveCall then accepts
    ''' any unqualified match as found.
    ''' </summary>
    Private mIsExactMatch As Boolean
    ''' <summary>
    ''' Built once by BuildTargetNames; stays Nothing when mCallers is Nothing or empty.
    ''' </summary>
    Private mTargetNames As String
    ''' <summary>
    ''' Set to MatchWholeWord Or CodeOnly whenever there is a caller list, even an empty one;
    ''' MultipleNames is added only on the multi-caller path.
    ''' </summary>
    Private mCallerFlags As AddInSupport.FindOption

    ''' <summary>
    ''' Stores the arguments and derives the search pattern; the empty string and the project, item
    ''' and element lists go to ConfigurableCommandBase as given.
    ''' </summary>
    Friend Sub New(ByVal command As MethodCallersCommand, _
            ByVal state As AddInSupport.ActivationState, _
            ByVal kind As Definitions.CommandKind, _
            ByVal projects As List(Of ProjectInfo), _
            ByVal items As List(Of ProjectItemWrapper), _
            ByVal targetElement As CodeModelItem, _
            ByVal methodName As String, _
            ByVal callers As List(Of CallerItem), _
            ByVal isExactMatch As Boolean, _
            ByVal targetKind As AddInSupport.MemberRole, _
            ByVal isTypeMember As Boolean, _
            ByVal isOverloaded As Boolean)

        MyBase.New(command, state, kind, "", projects, items, targetElement)
        mCallers = callers
        mIsExactMatch = isExactMatch
        mMethodName = methodName
        mTargetKind = targetKind
        mIsTypeMember = isTypeMember
        mIsOverloaded = isOverloaded
        ' Must run after mCallers is assigned, because it reads the list to build mTargetNames and
        ' mCallerFlags.
        Me.BuildTargetNames()

    End Sub

#Region "Properties - Friend"

    Friend ReadOnly Property MethodName() As String
        Get
            Return mMethodName
        End Get
    End Property

    Friend ReadOnly Property IsExactMatch() As Boolean
        Get
            Return mIsExactMatch
        End Get
    End Property

    Friend ReadOnly Property IsTypeMember() As Boolean
        Get
            Return mIsTypeMember
        End Get
    End Property

    Friend ReadOnly Property Callers() As List(Of CallerItem)
        Get
            Return mCallers
        End Get
    End Property

    Friend ReadOnly Property TargetKind() As AddInSupport.MemberRole
        Get
            Return mTargetKind
        End Get
    End Property

    Friend ReadOnly Property TargetNames() As String
        Get
            Return mTargetNames
        End Get
    End Property

    Friend ReadOnly Property CallerFlags() As AddInSupport.FindOption
        Get
            Return mCallerFlags
        End Get
    End Property

#End Region

#Region "Properties - Protected"

    Friend Overrides ReadOnly Property Details() As String
        Get
            ' Resource text followed by the quoted full member name, with an overloaded note
            ' appended when mIsOverloaded is set.
            Dim description As String = Me.Host.GetString("TextCallsToMethod") & " '" & mMethodName & "'"

            If mIsOverloaded Then
                description = description & " (" & Me.Host.GetString("TextOverloadedMethod") & ")"
            End If

            Return description
        End Get
    End Property

#End Region

#Region "Utility Methods"

    ''' <summary>
    ''' With one caller the pattern is just its display text. Otherwise each distinct display text
    ''' is wrapped in parentheses and the pieces are joined with '|', with duplicates skipped
    ''' through the dictionary; display texts Run, Run, Start give '(Run)|(Start)'. MultipleNames is
    ''' set on that path even when only one distinct name remains.
    ''' </summary>
    Private Sub BuildTargetNames()
        Dim names As Dictionary(Of String, String)
        Dim caller As CallerItem
        Dim displayText As String

        If mCallers IsNot Nothing Then
            mCallerFlags = AddInSupport.FindOption.MatchWholeWord Or AddInSupport.FindOption.CodeOnly
            If mCallers.Count = 1 Then
                caller = mCallers(0)
                mTargetNames = caller.DisplayText

            Else
                names = New Dictionary(Of String, String)

                For Each caller In mCallers
                    displayText = caller.DisplayText
                    If Not names.ContainsKey(displayText) Then
                        names.Add(displayText, displayText)

                        mCallerFlags = mCallerFlags Or AddInSupport.FindOption.MultipleNames

                        ' mTargetNames begins as Nothing, which VB compares equal to an empty
                        ' string, so no separator precedes the first name.
                        If mTargetNames <> "" Then
                            mTargetNames &= "|"
                        End If
                        mTargetNames = mTargetNames & "(" & displayText & ")"
                    End If
                Next caller

            End If

        End If

    End Sub

#End Region

End Class

''' <summary>
''' Name is the full name of the declaring type or resolved interface the member is reached through,
''' DisplayText is the text searched for in code, and Kind tells a name from the member's own
''' declaration apart from an implemented-interface name.
''' </summary>
Friend Class CallerItem

#Region "Fields - Private"

    Private mName As String
    Private mDisplayText As String
    Private mKind As AddInSupport.CallerItemKind

#End Region

#Region "Constructors"

    Friend Sub New(ByVal name As String, ByVal displayText As String, ByVal kind As AddInSupport.CallerItemKind)
        mName = name
        mDisplayText = displayText
        mKind = kind

    End Sub

#End Region

#Region "Properties - Friend"

    Friend ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Friend ReadOnly Property DisplayText() As String
        Get
            Return mDisplayText
        End Get
    End Property

    Friend ReadOnly Property Kind() As AddInSupport.CallerItemKind
        Get
            Return mKind
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Options page base built from a ReviewItem: host, titles and image index come from the item, and
''' the page sits in the Symbols category.
''' </summary>
Friend MustInherit Class SymbolNodeBase
    Inherits OptionsPageBase

    Private mSourceName As String

    Friend Sub New(ByVal item As ReviewItem, ByVal title As String)
        MyBase.New(item.Host, title, Definitions.ResourceProvider.Main, item.Title, item.TitleKey, item.ImageIndex, AddInSupport.OptionsCategory.Symbols)
        mSourceName = item.Key
    End Sub

#Region "Properties - Protected"

    ''' <summary>
    ''' Always reports disabled, for every derived page.
    ''' </summary>
    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Properties - Friend"

    Friend ReadOnly Property SourceName() As String
        Get
            Return mSourceName
        End Get
    End Property

#End Region

End Class
