' Reports declarations that nothing appears to use. Members are looked up in the IL text produced
' by disassembling each project's compiled output. Local variables, private constants, events and
' parameters are instead searched for by name in the source text around them. For each element,
' CheckElement calls ReviewElement, which asks GetReviewOutcome whether to search the IL (Report),
' search the source text (Check) or skip the element; it then reports unused elements through
' ReportElement and may review the element's parameters. BeginSession must run before any element
' is checked, because it creates the caches and the temp folder that the lookups use without null
' checks. IL text and referencing-project lists are cached per project for the session, and
' m_sCurrentTypeName and m_oCurrentTypeBaseTypes carry the last visited type's base types across
' calls.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports EnvDTE

Friend Class DeadCodeRule
	Inherits ReviewItem

	''' <summary>
	''' Identifier handed to the rule builder in ConfigureRule; ReportElement passes Me.Name, not
	''' this constant, when it adds results.
	''' </summary>
	Private Const RuleName As String = "DeadCodeReview"
	''' <summary>
	''' An element carrying an attribute whose short name equals this text is not reported:
	''' ReportElement returns True for it, so the review goes on without a warning.
	''' </summary>
	Friend Const SkipAttributeName As String = "SkipCalsaFenDeadCodeReview"
	''' <summary>
	''' Compared ignoring case, so a method called Main, main or MAIN is kept out of method review
	''' by IsMainMethod and out of parameter review by ShouldReviewParameters.
	''' </summary>
	Private Const MainMethodName As String = "main"
	''' <summary>
	''' Wrapped around every name in the generated IL references, such as 'Ns'.'Type'::'Member', to
	''' match the quoting that /QUOTEALLNAMES gives the disassembler output.
	''' </summary>
	Private Const IlQuote As String = "'"

	''' <summary>
	''' Folder under the system temp path that holds one subfolder per disassembled project; set by
	''' CreateTempFolder and passed to DeleteTempFolder.
	''' </summary>
	Private m_sTempFolderPath As String
	''' <summary>
	''' Read once per session in BeginSession; CreateIlCallInfo throws if it is empty at the moment
	''' a project's output file exists and must be disassembled.
	''' </summary>
	Private m_sIldasmFileFullName As String

	''' <summary>
	''' Filtered IL text per project, keyed by ProjectInfo.UniqueName. Only non-Nothing results are
	''' stored, so a project whose output or listing was missing is tried again on each lookup.
	''' </summary>
	Private m_oIlCodeCache As Dictionary(Of String, IlCallInfo)
	''' <summary>
	''' All projects that reference a project, keyed by its UniqueName. GetReferencingProjects fills
	''' it in the same step as m_oFriendProjectsCache, so a key present in one is present in the
	''' other.
	''' </summary>
	Private m_oReferencingProjectsCache As Dictionary(Of String, List(Of ProjectInfo))
	''' <summary>
	''' For each project, the referencing projects whose assembly name appears in its
	''' InternalsVisibleTo names; IsUsedInProjects searches these for Friend members.
	''' </summary>
	Private m_oFriendProjectsCache As Dictionary(Of String, List(Of ProjectInfo))
	''' <summary>
	''' Full name of the type last given to CheckCurrentType. ImplementsBaseMember compares against
	''' it to avoid resolving base types again for each member of the same type.
	''' </summary>
	Private m_sCurrentTypeName As String
	''' <summary>
	''' Resolved base types of that type. It stays Nothing when
	''' LanguageSyntax.ImplementsInterfaceKeyword returns a non-empty keyword for the type's
	''' language.
	''' </summary>
	Private m_oCurrentTypeBaseTypes As List(Of ResolvedSymbol)


	''' <summary>
	''' Registers the rule's name, the title resource key, the scope flag and the image index with
	''' the host's rule builder.
	''' </summary>
	Protected Overrides Sub ConfigureRule(ByVal oRule As RuleBuilder)
		oRule.SetName(RuleName)
		oRule.SetTitleKey("TextDeadCodeReview")
		oRule.SetScope(ScopeFlags.Scope4)
		oRule.SetImageIndex(45)
	End Sub


	''' <summary>
	''' CheckElement casts the options page straight back to DeadCodeOptions, so the context created
	''' here must stay of that type.
	''' </summary>
	Protected Overrides Function CreateContext() As SymbolNodeBase
		Return New DeadCodeOptions(Me)
	End Function


	''' <summary>
	''' Fresh dictionaries drop anything cached in an earlier session, so rebuilt outputs are
	''' disassembled again. GetIlCallInfo and GetReferencingProjects index these caches without
	''' checking for Nothing.
	''' </summary>
	Protected Overrides Sub BeginSession(ByVal oPage As OptionsPageBase, ByRef bCancel As Boolean)
		m_sIldasmFileFullName = FilterHelper.GetIldasmPath(Me.Host)

		' Create cache
		m_oIlCodeCache = New Dictionary(Of String, IlCallInfo)
		m_oReferencingProjectsCache = New Dictionary(Of String, List(Of ProjectInfo))
		m_oFriendProjectsCache = New Dictionary(Of String, List(Of ProjectInfo))

		' Create temp folder
		CreateTempFolder()
	End Sub


	''' <summary>
	''' Both EndSession and CloseSession delete the temp folder. m_sTempFolderPath is not cleared
	''' afterwards, so a second call passes the same path to FileHelper.DeleteFolder again.
	''' </summary>
	Protected Overrides Sub EndSession(ByVal oPage As OptionsPageBase, ByRef bCancel As Boolean)
		' Delete temp folder
		DeleteTempFolder()
	End Sub


	Protected Overrides Sub CloseSession(ByVal oNode As SymbolNodeBase)
		' Delete temp folder
		DeleteTempFolder()
	End Sub


	''' <summary>
	''' Host callback for each code element. bCancel becomes True when ReviewElement returns False,
	''' which only happens when a call to AddCodeElementResult returns False.
	''' </summary>
	Protected Overrides Sub CheckElement(ByVal oPage As OptionsPageBase, ByVal oFile As ProjectItemWrapper, ByVal oCodeElement As CodeModelItem, ByVal oCodeContainer As CodeModelItem, ByRef bCancel As Boolean)
		Dim oOptions As DeadCodeOptions = DirectCast(CObj(oPage), DeadCodeOptions)
		bCancel = Not ReviewElement(oOptions, oFile, oCodeElement, oCodeContainer)
	End Sub


	''' <summary>
	''' A type element gives its own namespace; any other element gives the namespace of its
	''' enclosing type. The result is Nothing when there is no element or no enclosing type, and
	''' GetIlNames then builds references without a namespace prefix.
	''' </summary>
	Private Function GetNamespaceName(ByVal oCodeElement As CodeModelItem) As String
		Dim oType As CodeModelItem
		Dim sNamespaceName As String = Nothing

		If Not oCodeElement Is Nothing Then
			If oCodeElement.IsCodeTypeElement() Then
				sNamespaceName = oCodeElement.FullNamespaceName()
			Else
				oType = oCodeElement.FindEnclosingType()
				If Not oType Is Nothing Then
					sNamespaceName = oType.FullNamespaceName()
				End If
			End If
		End If

		Return sNamespaceName
	End Function


	' Returns True if the review should go on
	Private Function ReviewElement(ByVal oOptions As DeadCodeOptions, ByVal oFile As ProjectItemWrapper, ByVal oCodeElement As CodeModelItem, ByVal oCodeContainer As CodeModelItem) As Boolean
		' Stays True unless ReportElement, ReviewProperty or ReviewParameters returns False.
		Dim bContinue As Boolean = True

		If Not oFile Is Nothing AndAlso Not oCodeElement Is Nothing Then
			Dim bReviewPublicMembers, bUsed As Boolean
			Dim eAccess As AddInSupport.AccessLevel
			Dim eKind As AddInSupport.DeclarationKind
			Dim eLanguage As ExecutionFlags
			Dim eMemberKind As AddInSupport.MemberRole
			Dim sFullName As String = oCodeElement.FullName()

			' An element whose full name is empty is skipped completely, parameter review
			' included.
			If sFullName <> "" Then
				eLanguage = oFile.Language()
				Dim sNamespaceName As String
				Dim sName As String = oCodeElement.Name(AddInSupport.AttributeNameKind.ShortName)
				eAccess = oCodeElement.GetAccessLevel()
				eKind = oCodeElement.GetKind()
				eMemberKind = oCodeElement.GetMemberKind()

				' Each class or structure refreshes the current-type state before its members
				' arrive. ShouldReviewParameters reads m_oCurrentTypeBaseTypes directly, so its
				' check depends on the last type visited being the enclosing one.
				Select Case eKind
					Case AddInSupport.DeclarationKind.Class, AddInSupport.DeclarationKind.Structure
						CheckCurrentType(oCodeElement, sFullName)
				End Select

				bReviewPublicMembers = oOptions.ReviewPublicMembers()
				Dim oOutcome As ReviewOutcome = GetReviewOutcome(bReviewPublicMembers, oFile, oCodeElement, oCodeContainer, sFullName, sName, eAccess, eKind, eMemberKind, eLanguage)

				' Report searches the compiled IL, Check searches the source text over the ranges
				' chosen in the outcome, and None counts as used. A skipped element therefore gets
				' no warning, but its parameters may still be reviewed below.
				Select Case oOutcome.Kind
					Case OutcomeKind.Report
						sNamespaceName = GetNamespaceName(oCodeElement)
						' ReviewProperty reports the accessors itself, so bUsed is forced True
						' here to keep the property from also being reported as a whole.
						If eKind = AddInSupport.DeclarationKind.Property Then
							bUsed = True
							bContinue = ReviewProperty(bReviewPublicMembers, oFile, oCodeElement, sNamespaceName, sFullName, eAccess, eLanguage)
						Else
							bUsed = IsUsedInIlCode(oFile, sNamespaceName, sFullName, eKind, eAccess, eMemberKind, eLanguage)
						End If

					Case OutcomeKind.Check
						bUsed = IsUsedInContainer(oCodeElement, oCodeContainer, oOutcome.Members, oOutcome.Scope, oOutcome.ContainerStartPart, oOutcome.ElementStartPart, oOutcome.ElementEndPart, oOutcome.ContainerEndPart)

					Case Else
						bUsed = True
				End Select

				If Not bUsed Then
					bContinue = ReportElement(oFile, oCodeElement)
				End If

				' Parameters are reviewed whether or not the element itself was reported, but only
				' while no earlier report asked the review to stop.
				If bContinue AndAlso ShouldReviewParameters(oFile, oCodeElement, oCodeContainer, sFullName, eLanguage) Then
					bContinue = ReviewParameters(oFile, oCodeElement)
				End If
			End If
		End If

		Return bContinue
	End Function


	''' <summary>
	''' Builds the candidate IL references for the element and returns True at the first one found
	''' in its own project or, depending on access level, in projects that reference it. An empty
	''' candidate list gives False, so the element counts as unused. This happens for a full name
	''' without a dot, or for a kind that AddIlReferences does not handle.
	''' </summary>
	Private Function IsUsedInIlCode(ByVal oFile As ProjectItemWrapper, ByVal sNamespaceName As String, ByVal sFullName As String, ByVal eKind As AddInSupport.DeclarationKind, ByVal eAccess As AddInSupport.AccessLevel, ByVal eMemberKind As AddInSupport.MemberRole, ByVal eLanguage As ExecutionFlags) As Boolean
		Dim bUsed As Boolean = False

		If Not oFile Is Nothing Then
			Dim colIlReferences As List(Of String)
			Dim oProject As ProjectInfo = oFile.Project()

			If Not oProject Is Nothing Then
				colIlReferences = GetIlReferences(sNamespaceName, sFullName, eKind, eMemberKind, eLanguage)
				If Not colIlReferences Is Nothing Then
					For Each sIlReference As String In colIlReferences
						If sIlReference <> "" Then
							bUsed = IsUsedInProjects(sIlReference, oProject, eAccess)
							If bUsed Then
								Exit For
							End If
						End If
					Next
				End If
			End If
		End If

		Return bUsed
	End Function


	''' <summary>
	''' First searches the container's own text over the ranges given by the outcome. Only for a
	''' class container does it then search the partial parts in other files; a structure is
	''' searched only in its own text.
	''' </summary>
	Private Function IsUsedInContainer(ByVal oCodeElement As CodeModelItem, ByVal oCodeContainer As CodeModelItem, ByVal eMembers As MemberScope, ByVal eScope As ReferenceScope, ByVal eContainerStartPart As AddInSupport.ElementPart, ByVal eElementStartPart As AddInSupport.ElementPart, ByVal eElementEndPart As AddInSupport.ElementPart, ByVal eContainerEndPart As AddInSupport.ElementPart) As Boolean
		Dim bUsed As Boolean = False

		If Not oCodeElement Is Nothing AndAlso Not oCodeContainer Is Nothing Then
			bUsed = IsUsedInContainerText(oCodeElement, oCodeContainer, eScope, eMembers, eContainerStartPart, eElementStartPart, eElementEndPart, eContainerEndPart)
			If Not bUsed AndAlso oCodeContainer.GetKind() = AddInSupport.DeclarationKind.Class Then
				' Search the other parts of a partial class too
				bUsed = IsUsedInOtherPartialParts(oCodeElement, oCodeContainer)
			End If
		End If

		Return bUsed
	End Function


	''' <summary>
	''' The setter is checked first, through its set_ reference. If the setter is used, the getter
	''' is not checked at all. For example, a property whose Set is called somewhere but whose Get
	''' is never read produces no warning. The getter is checked when the setter is missing, is out
	''' of scope, or was reported as unused.
	''' </summary>
	Private Function ReviewProperty(ByVal bReviewPublicMembers As Boolean, ByVal oFile As ProjectItemWrapper, ByVal oProperty As CodeModelItem, ByVal sNamespaceName As String, ByVal sFullName As String, ByVal eAccess As AddInSupport.AccessLevel, ByVal eLanguage As ExecutionFlags) As Boolean
		Dim bGetterUsed, bSetterUsed As Boolean
		Dim bContinue As Boolean = True
		bSetterUsed = False
		Dim oGetter As CodeModelItem
		Dim oSetter As CodeModelItem = oProperty.GetSetterMember()

		If Not oSetter Is Nothing AndAlso IsInReviewScope(oSetter, bReviewPublicMembers) Then
			bSetterUsed = IsUsedInIlCode(oFile, sNamespaceName, sFullName, AddInSupport.DeclarationKind.Method, eAccess, AddInSupport.MemberRole.PropertySet, eLanguage)
			If Not bSetterUsed Then
				bContinue = ReportElement(oFile, oSetter)
			End If
		End If

		If bContinue Then
			If Not bSetterUsed Then
				oGetter = oProperty.GetGetterMember()
				If Not oGetter Is Nothing AndAlso IsInReviewScope(oGetter, bReviewPublicMembers) Then
					bGetterUsed = IsUsedInIlCode(oFile, sNamespaceName, sFullName, AddInSupport.DeclarationKind.Method, eAccess, AddInSupport.MemberRole.PropertyGet, eLanguage)
					If Not bGetterUsed Then
						bContinue = ReportElement(oFile, oGetter)
					End If
				End If
			End If
		End If

		Return bContinue
	End Function


	''' <summary>
	''' Stops at the first parameter whose report returns False, and passes that False on as the
	''' stop signal.
	''' </summary>
	Private Function ReviewParameters(ByVal oFile As ProjectItemWrapper, ByVal oMethod As CodeModelItem) As Boolean
		Dim bContinue As Boolean = True
		Dim colParameters As List(Of CodeModelItem) = oMethod.Parameters()

		If Not colParameters Is Nothing Then
			For Each oParameter As CodeModelItem In colParameters
				bContinue = ReviewParameter(oFile, oParameter, oMethod)
				If Not bContinue Then
					Exit For
				End If
			Next
		End If

		Return bContinue
	End Function


	Private Function ReviewParameter(ByVal oFile As ProjectItemWrapper, ByVal oParameter As CodeModelItem, ByVal oMethod As CodeModelItem) As Boolean
		Dim bContinue As Boolean = True

		If Not oParameter Is Nothing AndAlso Not oMethod Is Nothing Then
			' With MemberScope.Unfiltered, only the text from the end of the parameter's name to
			' the end of the whole method is searched. ReferenceScope.Local ignores matches
			' preceded by a dot, such as other.Name.
			Dim bUsed As Boolean = IsUsedInContainerText(oParameter, oMethod, ReferenceScope.Local, MemberScope.Unfiltered, AddInSupport.ElementPart.Body, AddInSupport.ElementPart.Name, AddInSupport.ElementPart.Name, AddInSupport.ElementPart.Whole)
			If Not bUsed Then
				bContinue = ReportElement(oFile, oParameter)
			End If
		End If

		Return bContinue
	End Function


	''' <summary>
	''' Maps the element's kind to how its use is checked. The structure starts with every field at
	''' its zero value and Kind set to None. Any kind not listed below, such as enum members,
	''' delegates or structure fields, keeps None and is never reported here.
	''' </summary>
	Private Function GetReviewOutcome(ByVal bReviewPublicMembers As Boolean, ByVal oFile As ProjectItemWrapper, ByVal oCodeElement As CodeModelItem, ByVal oCodeContainer As CodeModelItem, ByVal sFullName As String, ByVal sName As String, ByVal eAccess As AddInSupport.AccessLevel, ByVal eKind As AddInSupport.DeclarationKind, ByVal eMemberKind As AddInSupport.MemberRole, ByVal eLanguage As ExecutionFlags) As ReviewOutcome
		Dim oOutcome As ReviewOutcome
		Dim eContainerKind As AddInSupport.DeclarationKind = AddInSupport.DeclarationKind.Unknown

		oOutcome.Kind = OutcomeKind.None

		If Not oCodeElement Is Nothing Then
			If Not oCodeContainer Is Nothing Then
				' When there is no container, eContainerKind stays Unknown, so the element is not
				' treated as an interface member.
				eContainerKind = oCodeContainer.GetKind()
			End If

			' Members of interfaces are not reviewed
			If eContainerKind <> AddInSupport.DeclarationKind.Interface Then
				Select Case eKind
					' Events are searched in the source of the container: from the start of its
					' body up to the event, then from the end of the whole event to the end of the
					' container. Global scope also counts qualified uses such as Me.Changed.
					Case AddInSupport.DeclarationKind.Event
						If ShouldReviewEvent(oCodeElement, oCodeContainer) Then
							oOutcome.Kind = OutcomeKind.Check
							oOutcome.Members = MemberScope.Filtered
							oOutcome.Scope = ReferenceScope.[Global]
							oOutcome.ContainerStartPart = AddInSupport.ElementPart.Body
							oOutcome.ElementStartPart = AddInSupport.ElementPart.Whole
							oOutcome.ElementEndPart = AddInSupport.ElementPart.Whole
							oOutcome.ContainerEndPart = AddInSupport.ElementPart.Whole
						End If

					Case AddInSupport.DeclarationKind.Property
						If ShouldReviewProperty(oCodeElement, oCodeContainer) Then
							oOutcome.Kind = OutcomeKind.Report
						End If

					Case AddInSupport.DeclarationKind.Method
						If ShouldReviewMethod(bReviewPublicMembers, oFile, oCodeElement, oCodeContainer, sFullName, sName, eKind, eMemberKind, eLanguage) Then
							oOutcome.Kind = OutcomeKind.Report
						End If

					' Constants that are not private keep the outcome None and are never reported.
					Case AddInSupport.DeclarationKind.ClassConstant, AddInSupport.DeclarationKind.StructConstant, AddInSupport.DeclarationKind.ModuleConstant
						' Private constants are searched in the source code
						If eAccess = AddInSupport.AccessLevel.PrivateAccess Then
							oOutcome.Kind = OutcomeKind.Check
							oOutcome.Members = MemberScope.Filtered
							oOutcome.Scope = ReferenceScope.[Global]
							oOutcome.ContainerStartPart = AddInSupport.ElementPart.Body
							oOutcome.ElementStartPart = AddInSupport.ElementPart.Whole
							oOutcome.ElementEndPart = AddInSupport.ElementPart.Whole
							oOutcome.ContainerEndPart = AddInSupport.ElementPart.Whole
						End If

					' Fields are looked up in the IL, but only when IsInReviewScope accepts them.
					Case AddInSupport.DeclarationKind.ClassField, AddInSupport.DeclarationKind.ModuleField
						If IsInReviewScope(oCodeElement, bReviewPublicMembers) Then
							oOutcome.Kind = OutcomeKind.Report
						End If

					' Locals use only the range after the element, starting at the end of the
					' local's name. That range includes its own initializer and runs to the end of
					' the whole container. Qualified matches are rejected.
					Case AddInSupport.DeclarationKind.LocalVariable, AddInSupport.DeclarationKind.LocalConstant
						oOutcome.Kind = OutcomeKind.Check
						oOutcome.Members = MemberScope.Unfiltered
						oOutcome.Scope = ReferenceScope.Local
						oOutcome.ContainerStartPart = AddInSupport.ElementPart.Whole
						oOutcome.ElementStartPart = AddInSupport.ElementPart.Whole
						oOutcome.ElementEndPart = AddInSupport.ElementPart.Name
						oOutcome.ContainerEndPart = AddInSupport.ElementPart.Whole
				End Select
			End If
		End If

		Return oOutcome
	End Function


	''' <summary>
	''' Private and Friend elements are always in scope. Protected, Protected Friend and Public
	''' elements are in scope when some ancestor is Private or Friend, or when public members are
	''' being reviewed. Any other access value, and a Nothing element, count as in scope.
	''' </summary>
	Private Function IsInReviewScope(ByVal oCodeElement As CodeModelItem, ByVal bReviewPublicMembers As Boolean) As Boolean
		Dim bResult As Boolean = True

		If Not oCodeElement Is Nothing Then
			Dim eAccess As AddInSupport.AccessLevel = oCodeElement.GetAccessLevel()

			Select Case eAccess
				Case AddInSupport.AccessLevel.PrivateAccess, AddInSupport.AccessLevel.FriendAccess
					bResult = True
				Case AddInSupport.AccessLevel.ProtectedAccess, AddInSupport.AccessLevel.ProtectedFriendAccess, AddInSupport.AccessLevel.PublicAccess
					If HasPrivateOrFriendParent(oCodeElement) Then
						bResult = True
					Else
						bResult = bReviewPublicMembers
					End If
			End Select
		End If

		Return bResult
	End Function


	''' <summary>
	''' Walks every ancestor, not only the direct parent. For example, a Public method of a Public
	''' class nested in a Friend class gives True.
	''' </summary>
	Private Function HasPrivateOrFriendParent(ByVal oCodeElement As CodeModelItem) As Boolean
		Dim bResult As Boolean = False

		If Not oCodeElement Is Nothing Then
			Dim oParent As CodeModelItem = oCodeElement.GetParent()
			Do While Not oParent Is Nothing
				Select Case oParent.GetAccessLevel()
					Case AddInSupport.AccessLevel.PrivateAccess, AddInSupport.AccessLevel.FriendAccess
						bResult = True
						Exit Do
				End Select
				oParent = oParent.GetParent()
			Loop
		End If

		Return bResult
	End Function


	''' <summary>
	''' Refreshes the current-type state when oType is not the type it was computed for. After that
	''' the names are equal, and the element is tested against oType's resolved base types.
	''' </summary>
	Private Function ImplementsBaseMember(ByVal oCodeElement As CodeModelItem, ByVal oType As CodeModelItem) As Boolean
		Dim bResult As Boolean = False

		If Not oType Is Nothing Then
			Dim sTypeName As String = oType.FullName()
			If sTypeName <> m_sCurrentTypeName Then
				CheckCurrentType(oType, sTypeName)
			End If
			If sTypeName = m_sCurrentTypeName Then
				bResult = oCodeElement.ImplementsMemberOf(m_oCurrentTypeBaseTypes)
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' An event is reviewed only when it has a container and does not implement a member of a base
	''' type.
	''' </summary>
	Private Function ShouldReviewEvent(ByVal oCodeElement As CodeModelItem, ByVal oCodeContainer As CodeModelItem) As Boolean
		Dim bResult As Boolean = False

		If Not oCodeElement Is Nothing AndAlso Not oCodeContainer Is Nothing Then
			If Not ImplementsBaseMember(oCodeElement, oCodeContainer) Then
				bResult = True
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' A property is excluded if it overrides, if CanBeModified returns True in Standard mode, or
	''' if it implements a base member. A property without a container is also excluded.
	''' </summary>
	Private Function ShouldReviewProperty(ByVal oCodeElement As CodeModelItem, ByVal oCodeContainer As CodeModelItem) As Boolean
		Dim bResult As Boolean = False

		If Not oCodeElement Is Nothing AndAlso Not oCodeContainer Is Nothing Then
			If Not oCodeElement.IsOverrides() _
			AndAlso Not oCodeElement.CanBeModified(Definitions.RefactorMode.Standard) _
			AndAlso Not ImplementsBaseMember(oCodeElement, oCodeContainer) Then
				bResult = True
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' Applies the member-kind filter first, then the review scope and the same exclusions as
	''' properties. When the element or the container is Nothing, the kind filter's answer is
	''' returned unchanged.
	''' </summary>
	Private Function ShouldReviewMethod(ByVal bReviewPublicMembers As Boolean, ByVal oFile As ProjectItemWrapper, ByVal oCodeElement As CodeModelItem, ByVal oCodeContainer As CodeModelItem, ByVal sFullName As String, ByVal sName As String, ByVal eKind As AddInSupport.DeclarationKind, ByVal eMemberKind As AddInSupport.MemberRole, ByVal eLanguage As ExecutionFlags) As Boolean
		Dim bResult As Boolean = IsReviewableMethodKind(oFile, oCodeElement, sFullName, sName, eKind, eMemberKind, eLanguage)

		If bResult AndAlso Not oCodeElement Is Nothing AndAlso Not oCodeContainer Is Nothing Then
			If Not IsInReviewScope(oCodeElement, bReviewPublicMembers) Then
				bResult = False
			ElseIf oCodeElement.IsOverrides() Then
				bResult = False
			ElseIf oCodeElement.CanBeModified(Definitions.RefactorMode.Standard) Then
				bResult = False
			ElseIf ImplementsBaseMember(oCodeElement, oCodeContainer) Then
				bResult = False
			Else
				bResult = True
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' Member roles not listed here return False. The overriding, implementing, virtual and
	''' interface roles pass at this step, but ShouldReviewMethod may still exclude them through
	''' IsOverrides or ImplementsBaseMember.
	''' </summary>
	Private Function IsReviewableMethodKind(ByVal oFile As ProjectItemWrapper, ByVal oCodeElement As CodeModelItem, ByVal sFullName As String, ByVal sName As String, ByVal eKind As AddInSupport.DeclarationKind, ByVal eMemberKind As AddInSupport.MemberRole, ByVal eLanguage As ExecutionFlags) As Boolean
		Dim bResult As Boolean = False

		Select Case eMemberKind
			Case AddInSupport.MemberRole.Constructor
				bResult = False
			Case AddInSupport.MemberRole.Destructor
				bResult = False
			Case AddInSupport.MemberRole.PropertyGet, AddInSupport.MemberRole.PropertySet
				' Accessors are reviewed with their property
				bResult = False
			Case AddInSupport.MemberRole.DeclareMethod, AddInSupport.MemberRole.OverridingMethod, AddInSupport.MemberRole.ImplementingMethod, AddInSupport.MemberRole.VirtualMethod, AddInSupport.MemberRole.InterfaceMethod
				bResult = True
			' Shared methods are excluded only by the main-name check.
			Case AddInSupport.MemberRole.SharedMethod
				If IsMainMethod(oCodeElement, sName) Then
					bResult = False
				Else
					bResult = True
				End If
			' Plain methods are excluded when they carry a COM registration attribute, look like
			' event handlers, or are named main.
			Case AddInSupport.MemberRole.Method, AddInSupport.MemberRole.Sub, AddInSupport.MemberRole.Function
				If IsComRegistrationMethod(oCodeElement, eKind) Then
					bResult = False
				ElseIf IsEventHandler(oFile, oCodeElement, sFullName, eLanguage) Then
					bResult = False
				ElseIf IsMainMethod(oCodeElement, sName) Then
					bResult = False
				Else
					bResult = True
				End If
		End Select

		Return bResult
	End Function


	''' <summary>
	''' Counts as an event handler when the method's address is taken with ldftn or ldvirtftn in its
	''' own project's IL, or when HasSenderEventArgs returns True. Function pointers in other
	''' projects are not searched.
	''' </summary>
	Private Function IsEventHandler(ByVal oFile As ProjectItemWrapper, ByVal oCodeElement As CodeModelItem, ByVal sFullName As String, ByVal eLanguage As ExecutionFlags) As Boolean
		Dim bResult As Boolean = False

		If Not oFile Is Nothing Then
			Dim oProject As ProjectInfo = oFile.Project()
			If Not oProject Is Nothing AndAlso Not oCodeElement Is Nothing Then
				Dim sNamespaceName As String = GetNamespaceName(oCodeElement)
				bResult = IsFunctionPointerInProject(sNamespaceName, sFullName, oProject, eLanguage)
				If Not bResult Then
					bResult = oCodeElement.HasSenderEventArgs()
				End If
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' The answer rests on sName alone, compared with the main name ignoring case; oCodeElement is
	''' not consulted.
	''' </summary>
	Private Function IsMainMethod(ByVal oCodeElement As CodeModelItem, ByVal sName As String) As Boolean
		Dim bResult As Boolean = False

		If String.Compare(sName, MainMethodName, True) = 0 Then
			bResult = True
		End If

		Return bResult
	End Function


	''' <summary>
	''' Only methods and properties qualify. They must be non-abstract, have a parent that is not an
	''' interface, and have a container that is not a property, so accessors inside a property are
	''' not reviewed here. They must also not be event handlers, overrides, base-member
	''' implementations, COM registration methods or main. This check reads m_oCurrentTypeBaseTypes
	''' as left by the last visited type rather than going through ImplementsBaseMember.
	''' </summary>
	Private Function ShouldReviewParameters(ByVal oFile As ProjectItemWrapper, ByVal oCodeElement As CodeModelItem, ByVal oCodeContainer As CodeModelItem, ByVal sFullName As String, ByVal eLanguage As ExecutionFlags) As Boolean
		Dim bResult As Boolean = False

		If Not oCodeElement Is Nothing Then
			Dim eKind As AddInSupport.DeclarationKind = oCodeElement.GetKind()

			Select Case eKind
				Case AddInSupport.DeclarationKind.Property, AddInSupport.DeclarationKind.Method
					If Not oCodeElement.IsAbstractMember() Then
						If oCodeElement.GetParent().GetKind() <> AddInSupport.DeclarationKind.Interface AndAlso Not oCodeContainer Is Nothing AndAlso oCodeContainer.GetKind() <> AddInSupport.DeclarationKind.Property Then
							If Not IsEventHandler(oFile, oCodeElement, sFullName, eLanguage) _
							AndAlso Not oCodeElement.IsOverrides() _
							AndAlso Not oCodeElement.CanBeModified(Definitions.RefactorMode.Standard) _
							AndAlso Not oCodeElement.ImplementsMemberOf(m_oCurrentTypeBaseTypes) _
							AndAlso Not IsComRegistrationMethod(oCodeElement, eKind) _
							AndAlso String.Compare(oCodeElement.Name(AddInSupport.AttributeNameKind.ShortName), MainMethodName, True) <> 0 Then

								' Even after the checks above pass, a member in one of these roles
								' is kept out of parameter review.
								Select Case oCodeElement.GetMemberKind()
									Case AddInSupport.MemberRole.OverridingMethod, AddInSupport.MemberRole.ImplementingMethod, AddInSupport.MemberRole.VirtualMethod, AddInSupport.MemberRole.InterfaceMethod
										' The signature can't be changed
										bResult = False
									Case Else
										bResult = True
								End Select
							End If
						End If
					End If
			End Select
		End If

		Return bResult
	End Function


	''' <summary>
	''' The element's own project is always searched with the plain reference. Friend members are
	''' then also looked for in the InternalsVisibleTo subset of referencing projects. Protected,
	''' Protected Friend and Public members are looked for in every referencing project. Any other
	''' access value searches the own project only.
	''' </summary>
	Private Function IsUsedInProjects(ByVal sIlReference As String, ByVal oProject As ProjectInfo, ByVal eAccess As AddInSupport.AccessLevel) As Boolean
		Dim bUsed As Boolean = False

		If Not oProject Is Nothing Then
			bUsed = IsUsedInProject(sIlReference, oProject)
			If Not bUsed Then
				Dim colProjects As List(Of ProjectInfo)

				Select Case eAccess
					Case AddInSupport.AccessLevel.PrivateAccess
						' Only used inside its own project
					Case AddInSupport.AccessLevel.FriendAccess
						colProjects = GetReferencingProjects(oProject, ProjectSearchScope.Referencing)
						bUsed = IsUsedInReferencingProjects(sIlReference, oProject, colProjects)
					Case AddInSupport.AccessLevel.ProtectedAccess, AddInSupport.AccessLevel.ProtectedFriendAccess, AddInSupport.AccessLevel.PublicAccess
						colProjects = GetReferencingProjects(oProject, ProjectSearchScope.Referenced)
						bUsed = IsUsedInReferencingProjects(sIlReference, oProject, colProjects)
				End Select
			End If
		End If

		Return bUsed
	End Function


	''' <summary>
	''' Inside another assembly's IL, the member appears with the defining assembly written in
	''' front. For example, 'Ns'.'T'::'M' is searched as ['Lib']'Ns'.'T'::'M' when the assembly is
	''' named Lib. An empty assembly name gives False without any search.
	''' </summary>
	Private Function IsUsedInReferencingProjects(ByVal sIlReference As String, ByVal oProject As ProjectInfo, ByVal colProjects As List(Of ProjectInfo)) As Boolean
		Dim bUsed As Boolean = False

		If Not colProjects Is Nothing Then
			Dim oReferencingProject As ProjectInfo
			Dim sAssemblyName As String = oProject.GetAssemblyName()

			If sAssemblyName <> "" Then
				For Each oReferencingProject In colProjects
					bUsed = IsUsedInProject("['" & sAssemblyName & "']" & sIlReference, oReferencingProject)
					If bUsed Then
						Exit For
					End If
				Next
			End If
		End If

		Return bUsed
	End Function


	''' <summary>
	''' Returns False when the project has no IL listing or its filtered calls text is empty.
	''' </summary>
	Private Function IsUsedInProject(ByVal sIlReference As String, ByVal oProject As ProjectInfo) As Boolean
		Dim bUsed As Boolean = False

		If Not oProject Is Nothing Then
			Dim oInfo As IlCallInfo = GetIlCallInfo(oProject)
			If Not oInfo Is Nothing Then
				Dim sCalls As String = oInfo.CallsText
				If sCalls <> "" Then
					bUsed = ContainsIlReference(sCalls, sIlReference)
				End If
			End If
		End If

		Return bUsed
	End Function


	''' <summary>
	''' Builds the same Type::'Member' form used for calls and looks for it only among the lines
	''' that load a function pointer.
	''' </summary>
	Private Function IsFunctionPointerInProject(ByVal sNamespaceName As String, ByVal sFullName As String, ByVal oProject As ProjectInfo, ByVal eLanguage As ExecutionFlags) As Boolean
		Dim bResult As Boolean = False
		Dim oInfo As IlCallInfo
		Dim sMemberName As String = Nothing
		Dim sTypeName As String = Nothing

		If Not oProject Is Nothing Then
			oInfo = GetIlCallInfo(oProject)
			If Not oInfo Is Nothing Then
				Dim sFunctionPointers As String = oInfo.FunctionPointersText
				If sFunctionPointers <> "" Then
					GetIlNames(sNamespaceName, sFullName, eLanguage, sTypeName, sMemberName)
					Dim sIlReference As String = GetIlMemberReference(sTypeName, sMemberName)
					bResult = ContainsIlReference(sFunctionPointers, sIlReference)
				End If
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' A plain reference is found by substring. Because every name is quoted, 'Add' cannot match
	''' inside 'AddRange'. A reference containing "&lt;" becomes a regex: each argument list between
	''' "&lt;" and "&gt;" is replaced by a pattern matching any argument list, so the generic
	''' arguments used at the call site need not match the declared ones. An empty reference always
	''' gives False.
	''' </summary>
	Private Function ContainsIlReference(ByVal sIlCode As String, ByVal sIlReference As String) As Boolean
		Dim bResult As Boolean = False

		If sIlReference <> "" Then
			If sIlReference.Contains("<") Then
				Dim sPattern As String = StringHelpers.EscapeRegexChars(sIlReference, AddInSupport.EscapeMode.Regex)
				Dim sArgumentsPattern As String = "<.+\>"
				sPattern = StringHelpers.ReplaceAllBetween(sPattern, "<", ">", sArgumentsPattern)
				If Regex.IsMatch(sIlCode, sPattern) Then
					bResult = True
				End If
			ElseIf sIlCode.IndexOf(sIlReference) >= 0 Then
				bResult = True
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' Splits the full name at its last dot into a type part and a member name, removes the
	''' namespace, quotes each remaining type segment and adds the namespace back as one quoted
	''' segment. For example, namespace A.B and full name A.B.Outer.Inner.Run give
	''' 'A.B'.'Outer'.'Inner' and Run. Both outputs stay empty when there is no dot, or when the
	''' type part does not start with the namespace.
	''' </summary>
	Private Sub GetIlNames(ByVal sNamespaceName As String, ByVal sFullName As String, ByVal eLanguage As ExecutionFlags, ByRef sIlTypeName As String, ByRef sIlMemberName As String)
		sIlTypeName = ""
		sIlMemberName = ""

		Dim iPosition As Integer = sFullName.LastIndexOf(".")
		If iPosition <> -1 Then
			Dim sGenericOpen, sMemberName As String
			Dim sTypeFullName As String = sFullName.Substring(0, iPosition)
			sMemberName = sFullName.Substring(iPosition + 1)

			If sNamespaceName = "" OrElse sTypeFullName.StartsWith(sNamespaceName) Then
				Dim sGenericClose, sTypeName, sTypeShortName As String

				If sNamespaceName <> "" Then
					sTypeShortName = sTypeFullName.Substring(sNamespaceName.Length + 1)
				Else
					sTypeShortName = sTypeFullName
				End If

				' The generic delimiters depend on the language, so generic type names are
				' recognised per language before conversion to IL arity form.
				sGenericOpen = LanguageSyntax.GenericOpen(eLanguage)
				sGenericClose = LanguageSyntax.GenericClose(eLanguage)
				sTypeName = GetIlTypeName(sTypeShortName, sGenericOpen, sGenericClose)

				If sNamespaceName <> "" Then
					sIlTypeName = IlQuote & sNamespaceName & "'." & sTypeName
				Else
					sIlTypeName = sTypeName
				End If

				sIlMemberName = RemoveGenericArguments(sMemberName, sGenericOpen)
			End If
		End If
	End Sub


	''' <summary>
	''' Cuts the member name at the first generic-open marker, so the IL reference names a generic
	''' method without its type arguments.
	''' </summary>
	Private Function RemoveGenericArguments(ByVal sName As String, ByVal sGenericOpen As String) As String
		Dim sResult As String = StringHelpers.TextBeforeFirst(sName, sGenericOpen, Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
		Return sResult
	End Function


	''' <summary>
	''' Quotes each dot-separated part. A part with generic arguments becomes Name`N, and all
	''' arguments go into one trailing list. For example, with delimiters "&lt;" and "&gt;",
	''' Outer.Pair&lt;K, V&gt; gives 'Outer'.'Pair`2'&lt;!'K',!'V'&gt;. A part with an open
	''' delimiter but no close stops the loop, and the later parts are dropped.
	''' </summary>
	Private Function GetIlTypeName(ByVal sTypeName As String, ByVal sGenericOpen As String, ByVal sGenericClose As String) As String
		Dim iIndex, iOpenPosition, iClosePosition As Integer
		Dim oName As StringBuilder
		Dim oArguments As StringBuilder = Nothing
		Dim sPart As String
		Dim arrParts As String()
		Dim sArgumentList, sArgument As String
		Dim arrArguments As String()
		Dim sGenericPart As String
		Dim sResult As String = Nothing

		If sTypeName <> "" Then
			oName = New StringBuilder(1000)
			arrParts = sTypeName.Split(".".ToCharArray())

			For Each sPart In arrParts
				iOpenPosition = sPart.IndexOf(sGenericOpen)
				If iOpenPosition = -1 Then
					AppendIlName(oName, sPart)
				Else
					iClosePosition = sPart.IndexOf(sGenericClose, iOpenPosition)
					If iClosePosition = -1 Then
						Exit For
					End If

					If oArguments Is Nothing Then
						oArguments = New StringBuilder(100)
					End If

					' The text strictly between the delimiters; splitting it on commas gives the
					' arity, e.g. "K, V" gives 2.
					sArgumentList = sPart.Substring(iOpenPosition + sGenericOpen.Length, iClosePosition - iOpenPosition - sGenericOpen.Length)
					arrArguments = sArgumentList.Split(","c)
					sGenericPart = sPart.Substring(0, iOpenPosition) & "`" & CStr(arrArguments.Length)
					AppendIlName(oName, sGenericPart)

					For iIndex = 1 To arrArguments.Length
						sArgument = arrArguments(iIndex - 1)
						If oArguments.Length <> 0 Then
							oArguments.Append(",")
						End If
						oArguments.Append("!")
						oArguments.Append(IlQuote)
						oArguments.Append(sArgument.Trim())
						oArguments.Append(IlQuote)
					Next
				End If
			Next

			If oArguments Is Nothing Then
				sResult = oName.ToString()
			Else
				sResult = oName.ToString() & "<" & oArguments.ToString() & ">"
			End If
		End If

		Return sResult
	End Function


	''' <summary>
	''' Returns an empty list, never Nothing, when either IL name comes out empty.
	''' </summary>
	Private Function GetIlReferences(ByVal sNamespaceName As String, ByVal sFullName As String, ByVal eKind As AddInSupport.DeclarationKind, ByVal eMemberKind As AddInSupport.MemberRole, ByVal eLanguage As ExecutionFlags) As List(Of String)
		Dim colReferences As New List(Of String)
		Dim sMemberName As String = Nothing
		Dim sTypeName As String = Nothing

		GetIlNames(sNamespaceName, sFullName, eLanguage, sTypeName, sMemberName)
		If Not sTypeName = "" And Not sMemberName = "" Then
			AddIlReferences(colReferences, sTypeName, sMemberName, eKind, eMemberKind)
		End If

		Return colReferences
	End Function


	''' <summary>
	''' A field gives its plain name and a set_ name. An accessor gives its get_ or set_ name. An
	''' ordinary, shared, overriding, implementing, virtual or interface method gives its own name.
	''' A delegate is read as Type::'Member' and gets ::'Invoke' and ::'BeginInvoke' appended. Other
	''' kinds add nothing.
	''' </summary>
	Private Sub AddIlReferences(ByVal colReferences As List(Of String), ByVal sTypeName As String, ByVal sMemberName As String, ByVal eKind As AddInSupport.DeclarationKind, ByVal eMemberKind As AddInSupport.MemberRole)
		Select Case eKind
			Case AddInSupport.DeclarationKind.ClassField, AddInSupport.DeclarationKind.StructField, AddInSupport.DeclarationKind.ModuleField
				AddIlReference(colReferences, sTypeName, sMemberName)
				AddIlReference(colReferences, sTypeName, "set_" & sMemberName)

			Case AddInSupport.DeclarationKind.Method
				Select Case eMemberKind
					Case AddInSupport.MemberRole.PropertyGet
						AddIlReference(colReferences, sTypeName, "get_" & sMemberName)
					Case AddInSupport.MemberRole.PropertySet
						AddIlReference(colReferences, sTypeName, "set_" & sMemberName)
					Case AddInSupport.MemberRole.Method, AddInSupport.MemberRole.Sub, AddInSupport.MemberRole.Function, AddInSupport.MemberRole.SharedMethod, AddInSupport.MemberRole.OverridingMethod, AddInSupport.MemberRole.ImplementingMethod, AddInSupport.MemberRole.VirtualMethod, AddInSupport.MemberRole.InterfaceMethod
						AddIlReference(colReferences, sTypeName, sMemberName)
				End Select

			Case AddInSupport.DeclarationKind.Delegate
				Dim sDelegateName As String = GetIlMemberReference(sTypeName, sMemberName)
				AddIlReference(colReferences, sDelegateName, "Invoke")
				AddIlReference(colReferences, sDelegateName, "BeginInvoke")
		End Select
	End Sub


	''' <summary>
	''' Forms Type::'Member'; the type part must already be quoted, as GetIlNames produces it.
	''' </summary>
	Private Function GetIlMemberReference(ByVal sTypeName As String, ByVal sMemberName As String) As String
		Dim sResult As String = sTypeName & "::'" & sMemberName & IlQuote
		Return sResult
	End Function


	Private Sub AddIlReference(ByVal colReferences As List(Of String), ByVal sTypeName As String, ByVal sMemberName As String)
		Dim sIlReference As String = GetIlMemberReference(sTypeName, sMemberName)
		colReferences.Add(sIlReference)
	End Sub


	''' <summary>
	''' Adds a dot only between segments, so the first segment has no leading dot.
	''' </summary>
	Private Sub AppendIlName(ByVal oBuilder As StringBuilder, ByVal sName As String)
		If oBuilder.Length <> 0 Then
			oBuilder.Append(".")
		End If
		oBuilder.Append(IlQuote)
		oBuilder.Append(sName)
		oBuilder.Append(IlQuote)
	End Sub


	''' <summary>
	''' The first request for a project fills both caches at once. Referenced returns every
	''' referencing project, Referencing returns only the InternalsVisibleTo subset, and any other
	''' scope returns Nothing. A Nothing answer from FindReferencingProjects throws and leaves both
	''' caches without the key.
	''' </summary>
	Private Function GetReferencingProjects(ByVal oProject As ProjectInfo, ByVal eScope As ProjectSearchScope) As List(Of ProjectInfo)
		Dim colResult As List(Of ProjectInfo) = Nothing

		If Not oProject Is Nothing Then
			Dim colReferencingProjects As List(Of ProjectInfo)
			Dim colFriendAssemblyNames As List(Of String)
			Dim colFriendProjects As List(Of ProjectInfo)
			Dim oReferencingProject As ProjectInfo
			Dim sKey As String = oProject.UniqueName()

			If Not m_oReferencingProjectsCache.ContainsKey(sKey) Then
				colReferencingProjects = oProject.FindReferencingProjects(ExecutionFlags.Option1)
				If colReferencingProjects Is Nothing Then
					Throw New ApplicationException("Couldn't get referencing projects of project " & sKey)
				End If
				m_oReferencingProjectsCache.Add(sKey, colReferencingProjects)

				' Projects that can see the Friend members
				colFriendAssemblyNames = oProject.GetInternalsVisibleToNames()
				colFriendProjects = New List(Of ProjectInfo)
				For Each oReferencingProject In colReferencingProjects
					' Only referencing projects named in InternalsVisibleTo can use Friend
					' members. The match is against the assembly name, exactly and
					' case-sensitively.
					If colFriendAssemblyNames.Contains(oReferencingProject.GetAssemblyName()) Then
						colFriendProjects.Add(oReferencingProject)
					End If
				Next
				m_oFriendProjectsCache.Add(sKey, colFriendProjects)
			End If

			Select Case eScope
				Case ProjectSearchScope.Referenced
					colResult = m_oReferencingProjectsCache(sKey)
				Case ProjectSearchScope.Referencing
					colResult = m_oFriendProjectsCache(sKey)
			End Select
		End If

		Return colResult
	End Function


	''' <summary>
	''' Disassembles a project's output at most once per session once a listing has been read; a
	''' Nothing result is not cached.
	''' </summary>
	Private Function GetIlCallInfo(ByVal oProject As ProjectInfo) As IlCallInfo
		Dim oInfo As IlCallInfo = Nothing

		If Not oProject Is Nothing Then
			Dim sKey As String = oProject.UniqueName()
			If Not m_oIlCodeCache.ContainsKey(sKey) Then
				oInfo = CreateIlCallInfo(oProject)
				If Not oInfo Is Nothing Then
					m_oIlCodeCache.Add(sKey, oInfo)
				End If
			Else
				oInfo = m_oIlCodeCache(sKey)
			End If
		End If

		Return oInfo
	End Function


	''' <summary>
	''' Writes the listing to &lt;temp&gt;\&lt;ProjectName&gt;\&lt;ProjectName&gt;.txt. When the
	''' project's output file does not exist, nothing is run and Nothing is returned, so that
	''' project's members then count as unused in its own IL.
	''' </summary>
	Private Function CreateIlCallInfo(ByVal oProject As ProjectInfo) As IlCallInfo
		Dim eSupportLevel As Definitions.SupportLevel
		Dim oProcess As System.Diagnostics.Process
		Dim oStartInfo As ProcessStartInfo
		Dim oInfo As IlCallInfo = Nothing
		Dim sOutputFileFullName, sIlFileFullName, sIlFileName As String
		Dim sProjectName As String = oProject.ProjectName()

		eSupportLevel = oProject.GetSupportLevel()
		sIlFileName = sProjectName & ".txt"
		Dim sProjectFolder As String = Path.Combine(m_sTempFolderPath, sProjectName)
		Directory.CreateDirectory(sProjectFolder)
		sIlFileFullName = Path.Combine(sProjectFolder, sIlFileName)
		sOutputFileFullName = oProject.GetOutputFilePath()

		If FileHelper.FileExists(Me.Host, sOutputFileFullName, Definitions.FileOptions.Silent) Then
			If m_sIldasmFileFullName = "" Then
				Throw New ApplicationException("m_sIldasmFileFullName is null")
			End If

			' Disassemble the output assembly
			oStartInfo = New ProcessStartInfo()
			oStartInfo.FileName = m_sIldasmFileFullName
			' /NOBAR suppresses the progress window, /QUOTEALLNAMES puts every name in single
			' quotes as the references expect, /UTF8 matches the encoding used when reading, and
			' /OUT names the listing file.
			oStartInfo.Arguments = " /NOBAR /QUOTEALLNAMES /UTF8 /OUT:""" & sIlFileFullName & """ """ & sOutputFileFullName & """"
			oStartInfo.WindowStyle = ProcessWindowStyle.Hidden
			oStartInfo.UseShellExecute = True
			oProcess = System.Diagnostics.Process.Start(oStartInfo)
			' Waits with no timeout, so the listing is complete before it is read.
			oProcess.WaitForExit()

			If FileHelper.FileExists(Me.Host, sIlFileFullName, Definitions.FileOptions.Silent) Then
				oInfo = ReadIlCallInfo(sIlFileFullName)
			End If
		End If

		Return oInfo
	End Function


	''' <summary>
	''' Keeps only lines with "::" that call a method or load or store a field; these go to the
	''' calls text. Lines that load a function pointer go to both texts, so address-of uses also
	''' count as calls. Every "/" is turned into ".", so a nested type written as Outer/Inner
	''' matches the dotted name that GetIlNames builds.
	''' </summary>
	Private Function ReadIlCallInfo(ByVal sIlFileFullName As String) As IlCallInfo
		Dim oCalls As New StringBuilder()
		Dim oFunctionPointers As New StringBuilder()
		Dim oInfo As IlCallInfo
		' The encoding is fixed to UTF-8 with byte-order-mark detection off, to match the /UTF8
		' option; the last argument is only the buffer size.
		Dim oReader As New StreamReader(sIlFileFullName, Encoding.UTF8, False, 100000)

		Do
			Dim sLine As String = oReader.ReadLine()
			If sLine Is Nothing Then
				Exit Do
			End If

			If sLine.IndexOf("::") <> -1 Then
				If sLine.IndexOf("call ") <> -1 OrElse sLine.IndexOf("callvirt ") <> -1 OrElse sLine.IndexOf("stfld ") <> -1 OrElse sLine.IndexOf("ldfld ") <> -1 OrElse sLine.IndexOf("stsfld ") <> -1 OrElse sLine.IndexOf("ldsfld ") <> -1 OrElse sLine.IndexOf("ldflda ") <> -1 OrElse sLine.IndexOf("ldsflda ") <> -1 Then
					sLine = sLine.Replace("/", ".")
					oCalls.AppendLine(sLine)
				ElseIf sLine.IndexOf("ldftn ") <> -1 OrElse sLine.IndexOf("ldvirtftn") <> -1 Then
					sLine = sLine.Replace("/", ".")
					oCalls.AppendLine(sLine)
					oFunctionPointers.AppendLine(sLine)
				End If
			End If
		Loop

		oReader.Close()

		' Both texts are set even when no line matched, in which case they are empty and every
		' lookup gives False.
		oInfo = New IlCallInfo()
		oInfo.CallsText = oCalls.ToString()
		oInfo.FunctionPointersText = oFunctionPointers.ToString()
		Return oInfo
	End Function


	''' <summary>
	''' The folder name is fixed, and CreateDirectory does not fail when the folder already exists.
	''' </summary>
	Private Sub CreateTempFolder()
		m_sTempFolderPath = Path.Combine(Path.GetTempPath(), "CalsaFenTemp")
		Directory.CreateDirectory(m_sTempFolderPath)
	End Sub


	Private Sub DeleteTempFolder()
		If m_sTempFolderPath <> "" Then
			FileHelper.DeleteFolder(Me.Host, m_sTempFolderPath)
		End If
	End Sub


	''' <summary>
	''' Always records the type name and resets the base types. They are resolved only when the
	''' language's implements-interface keyword is empty.
	''' </summary>
	Private Sub CheckCurrentType(ByVal oType As CodeModelItem, ByVal sTypeName As String)
		m_sCurrentTypeName = sTypeName
		m_oCurrentTypeBaseTypes = Nothing

		If LanguageSyntax.ImplementsInterfaceKeyword(oType.GetLanguage()) = "" Then
			m_oCurrentTypeBaseTypes = GetBaseTypes(oType)
		End If
	End Sub


	''' <summary>
	''' Compares each attribute's short name with the skip name; the first match ends the search.
	''' </summary>
	Private Function HasSkipAttribute(ByVal oCodeElement As CodeModelItem) As Boolean
		Dim bResult As Boolean = False

		If Not oCodeElement Is Nothing Then
			Dim colAttributes As List(Of CodeModelItem) = oCodeElement.GetAttributes()
			If Not colAttributes Is Nothing Then
				For Each oAttribute As CodeModelItem In colAttributes
					If oAttribute.Name(AddInSupport.AttributeNameKind.ShortName) = SkipAttributeName Then
						bResult = True
						Exit For
					End If
				Next
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' Returns True without reporting when the element carries the skip attribute. Otherwise it
	''' picks a message key by declaration kind, fills it with the display name and returns the
	''' results tree's answer, which ReviewElement and its helpers treat as the continue flag.
	''' </summary>
	Private Function ReportElement(ByVal oFile As ProjectItemWrapper, ByVal oCodeElement As CodeModelItem) As Boolean
		Dim bResult As Boolean = False
		Dim eKind As AddInSupport.DeclarationKind
		Dim sMsg As String
		Dim sResourceKey As String = Nothing

		If Not oCodeElement Is Nothing Then
			If HasSkipAttribute(oCodeElement) Then
				bResult = True
			Else
				eKind = oCodeElement.GetKind()
				Select Case eKind
					Case AddInSupport.DeclarationKind.Parameter
						sResourceKey = "MsgParameterNotUsed"
					Case AddInSupport.DeclarationKind.ClassConstant, AddInSupport.DeclarationKind.StructConstant, AddInSupport.DeclarationKind.ModuleConstant, AddInSupport.DeclarationKind.LocalConstant
						sResourceKey = "MsgConstantNotUsed"
					Case AddInSupport.DeclarationKind.LocalVariable
						sResourceKey = "MsgVariableNotUsed"
					Case AddInSupport.DeclarationKind.ClassField, AddInSupport.DeclarationKind.StructField, AddInSupport.DeclarationKind.ModuleField
						sResourceKey = "MsgFieldNotUsed"
					Case AddInSupport.DeclarationKind.EnumMember
						sResourceKey = "MsgEnumItemNotUsed"
					Case AddInSupport.DeclarationKind.Method
						sResourceKey = "MsgMethodNotUsed"
					Case AddInSupport.DeclarationKind.Event
						sResourceKey = "MsgEventNotUsed"
					Case AddInSupport.DeclarationKind.Class
						sResourceKey = "MsgClassNotUsed"
					Case AddInSupport.DeclarationKind.Structure
						sResourceKey = "MsgStructNotUsed"
					Case AddInSupport.DeclarationKind.Delegate
						sResourceKey = "MsgDelegateNotUsed"
					Case AddInSupport.DeclarationKind.Interface
						sResourceKey = "MsgInterfaceNotUsed"
					Case AddInSupport.DeclarationKind.Enum
						sResourceKey = "MsgEnumNotUsed"
					Case AddInSupport.DeclarationKind.Attribute
						sResourceKey = "MsgAttributeNotUsed"
				End Select

				' The display name is the only value substituted into the message.
				sMsg = Me.Host.GetString(sResourceKey, New String() {oCodeElement.Name(AddInSupport.AttributeNameKind.DisplayName)})

				' Add warning
				bResult = Me.Operation.ResultsTree.AddCodeElementResult(Me.Name, oFile, oCodeElement, sMsg, Nothing)
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' Only methods are checked. Both forms of each attribute name are listed because the short
	''' name may appear with or without the Attribute suffix.
	''' </summary>
	Private Function IsComRegistrationMethod(ByVal oCodeElement As CodeModelItem, ByVal eKind As AddInSupport.DeclarationKind) As Boolean
		Dim bResult As Boolean = False

		If Not oCodeElement Is Nothing Then
			If eKind = AddInSupport.DeclarationKind.Method Then
				Dim colAttributes As List(Of CodeModelItem) = oCodeElement.GetAttributes()
				If Not colAttributes Is Nothing Then
					For Each oAttribute As CodeModelItem In colAttributes
						Dim sAttributeName As String = oAttribute.Name(AddInSupport.AttributeNameKind.ShortName)
						Select Case sAttributeName
							Case "ComRegisterFunctionAttribute", "ComUnregisterFunctionAttribute", "ComRegisterFunction", "ComUnregisterFunction"
								bResult = True
								Exit For
						End Select
					Next
				End If
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' Resolves each base type in the project of the file that declares it, falling back to the
	''' type's own file when the base type has none. Resolution starts at the type's declaration
	''' header. Unresolved base types are left out. A non-fatal exception ends the loop and returns
	''' whatever was resolved before it.
	''' </summary>
	Private Function GetBaseTypes(ByVal oType As CodeModelItem) As List(Of ResolvedSymbol)
		Dim colBaseTypes As List(Of CodeModelItem)
		Dim colResult As New List(Of ResolvedSymbol)
		Dim oStartPoint As EditPoint
		Dim oBaseType As CodeModelItem
		Dim oFile As ProjectItemWrapper
		Dim oSymbol As ResolvedSymbol
		Dim oResolver As ProjectTypeResolver

		Try
			If Not oType Is Nothing Then
				colBaseTypes = oType.GetImplementedInterfaces(Definitions.ChildQuery.BaseTypes)
				If Not colBaseTypes Is Nothing Then
					oStartPoint = oType.FindDeclarationStart(Definitions.ElementKind.Header)

					For Each oBaseType In colBaseTypes
						oFile = oBaseType.GetContext()
						If oFile Is Nothing Then
							oFile = oType.GetContext()
						End If

						oResolver = Me.Operation.GetResultFor(oFile.Project())
						oSymbol = oResolver.ResolveType(oBaseType.FullName(), Definitions.DeclarationRole.BaseType, oType.GetContext(), oType, oStartPoint, Definitions.ErrorPolicy.Silent)
						If Not oSymbol Is Nothing Then
							colResult.Add(oSymbol)
						End If
					Next
				End If
			End If
		Catch ex As Exception
			If FilterHelper.IsFatalException(ex) Then
				Throw
			End If
			' Unable to get the base types
		End Try

		Return colResult
	End Function


	''' <summary>
	''' Filtered also searches from the container's start part up to the element's start part. Both
	''' modes then search from the element's end part to the container's end part, and the first
	''' range that finds a valid reference ends the search.
	''' </summary>
	Private Function IsUsedInContainerText(ByVal oCodeElement As CodeModelItem, ByVal oCodeContainer As CodeModelItem, ByVal eScope As ReferenceScope, ByVal eMembers As MemberScope, ByVal eContainerStartPart As AddInSupport.ElementPart, ByVal eElementStartPart As AddInSupport.ElementPart, ByVal eElementEndPart As AddInSupport.ElementPart, ByVal eContainerEndPart As AddInSupport.ElementPart) As Boolean
		Dim bUsed As Boolean = False

		If Not oCodeElement Is Nothing AndAlso Not oCodeContainer Is Nothing Then
			Dim eLanguage As ExecutionFlags = oCodeElement.GetLanguage()
			Dim oEndPoint, oStartPoint As EditPoint

			' Search between the start of the container and the element
			If eMembers = MemberScope.Filtered Then
				oStartPoint = oCodeContainer.GetEditPoint(Definitions.BoundaryKind.StartPoint, eContainerStartPart)
				oEndPoint = oCodeElement.GetEditPoint(Definitions.BoundaryKind.StartPoint, eElementStartPart)
				bUsed = IsUsedInRange(oCodeElement, oStartPoint, oEndPoint, eLanguage, eScope)
			End If

			' Search between the element and the end of the container
			If Not bUsed Then
				oStartPoint = oCodeElement.GetEditPoint(Definitions.BoundaryKind.EndPoint, eElementEndPart)
				oEndPoint = oCodeContainer.GetEditPoint(Definitions.BoundaryKind.EndPoint, eContainerEndPart)
				bUsed = IsUsedInRange(oCodeElement, oStartPoint, oEndPoint, eLanguage, eScope)
			End If
		End If

		Return bUsed
	End Function


	''' <summary>
	''' A missing edit point, or a start point past the end point, counts as used, so nothing is
	''' reported for that range. Matches are whole-word and literal, case-sensitive only for C-style
	''' languages, and string contents are skipped. Each match is tested until one is valid.
	''' </summary>
	Private Function IsUsedInRange(ByVal oCodeElement As CodeModelItem, ByVal oStartPoint As EditPoint, ByVal oEndPoint As EditPoint, ByVal eLanguage As ExecutionFlags, ByVal eScope As ReferenceScope) As Boolean
		Dim bFound As Boolean
		Dim bUsed As Boolean
		Dim eFlags As AddInSupport.FindOption
		Dim oPoint As EditPoint
		Dim oNextPoint As EditPoint = Nothing

		bUsed = False

		If Not oCodeElement Is Nothing Then
			If oStartPoint Is Nothing Or oEndPoint Is Nothing Then
				bUsed = True
			ElseIf EditHelper.ComparePoints(oStartPoint, oEndPoint) = 1 Then
				bUsed = True
			Else
				Dim sName As String = oCodeElement.Name(AddInSupport.AttributeNameKind.ShortName)
				If sName <> "" Then
					oPoint = EditHelper.CreateEditPoint(Me.Host, oStartPoint)
					If Not oPoint Is Nothing Then
						eFlags = AddInSupport.FindOption.MatchWholeWord Or AddInSupport.FindOption.Literal
						If LanguageSyntax.IsCStyleLanguage(eLanguage) Then
							eFlags = eFlags Or AddInSupport.FindOption.MatchCase
						End If

						Do
							' Stops once the search point reaches or passes the end point.
							If EditHelper.ComparePoints(oPoint, oEndPoint) <> -1 Then
								Exit Do
							End If

							Dim oRanges As TextRanges = Nothing
							If Not EditHelper.FindPatternInRange(Me.Host, oPoint, oEndPoint, sName, eFlags, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.SkipStrings, eLanguage, oPoint, oNextPoint, oRanges, bFound) Then
								Exit Do
							End If
							If Not bFound Then
								Exit Do
							End If

							If IsValidReference(oCodeElement, eLanguage, oPoint, eScope) Then
								bUsed = True
							End If
							If bUsed Then
								Exit Do
							End If

							' The next search resumes after the previous match, so the same
							' occurrence is never tested twice.
							oPoint = oNextPoint
							oNextPoint = Nothing
						Loop
					End If
				End If
			End If
		End If

		Return bUsed
	End Function


	''' <summary>
	''' A match is rejected if it lies in a comment, or if the rest of its line starts with the name
	''' and the language's named-argument separator. With local scope it is also rejected when a dot
	''' comes right before it on the same line.
	''' </summary>
	Private Function IsValidReference(ByVal oCodeElement As CodeModelItem, ByVal eLanguage As ExecutionFlags, ByVal oPoint As EditPoint, ByVal eScope As ReferenceScope) As Boolean
		Dim bResult As Boolean = True

		If EditHelper.IsInsideComment(Me.Host, oPoint, eLanguage) Then
			bResult = False
		ElseIf IsDeclarationAt(oCodeElement.Name(AddInSupport.AttributeNameKind.ShortName), eLanguage, oPoint) Then
			bResult = False
		ElseIf eScope = ReferenceScope.Local AndAlso IsQualifiedReference(oPoint) Then
			' A member of another object with the same name
			bResult = False
		End If

		Return bResult
	End Function


	''' <summary>
	''' Reads from the match point to the end of the line. With a separator such as ":=", text
	''' starting Count:= is treated as a named argument rather than a use. The comparison ignores
	''' case except for C-style languages, and a language with no separator never matches.
	''' </summary>
	Private Function IsDeclarationAt(ByVal sName As String, ByVal eLanguage As ExecutionFlags, ByVal oPoint As EditPoint) As Boolean
		Dim bCaseSensitive As Boolean
		Dim bResult As Boolean = False
		Dim sPrefix, sSeparator As String
		Dim sText As String = EditHelper.GetTextMoved(Me.Host, oPoint, AddInSupport.EditAction.EndOfLine)

		If sText <> "" Then
			sSeparator = LanguageSyntax.NamedArgumentSeparator(eLanguage)
			If sSeparator <> "" Then
				sPrefix = sName & sSeparator
				If sText.Length >= sPrefix.Length Then
					bCaseSensitive = LanguageSyntax.IsCStyleLanguage(eLanguage)
					Dim sStart As String = sText.Substring(0, sPrefix.Length)
					If String.Compare(sStart, sPrefix, Not bCaseSensitive) = 0 Then
						bResult = True
					End If
				End If
			End If
		End If

		Return bResult
	End Function


	''' <summary>
	''' Reads from the start of the line up to the match. For example, in "x = other.count" with the
	''' match at count, the text "x = other." ends with a dot. A space or a line break between the
	''' dot and the name is not detected.
	''' </summary>
	Private Function IsQualifiedReference(ByVal oPoint As EditPoint) As Boolean
		Dim bResult As Boolean = False
		Dim sText As String = EditHelper.GetTextMoved(Me.Host, oPoint, AddInSupport.EditAction.StartOfLine)

		If sText <> "" AndAlso sText.EndsWith(".") Then
			bResult = True
		End If

		Return bResult
	End Function


	''' <summary>
	''' Searches from the body start to the end of each partial part whose file path differs from
	''' the container's file, with global scope. It stops at the first part that contains a valid
	''' reference. Nothing is searched when the container's file or path is unavailable.
	''' </summary>
	Private Function IsUsedInOtherPartialParts(ByVal oCodeElement As CodeModelItem, ByVal oClass As CodeModelItem) As Boolean
		Dim bUsed As Boolean = False
		Dim colParts As List(Of CodeModelItem)
		Dim oEndPoint As EditPoint
		Dim oPart As CodeModelItem
		Dim oPartFile As ProjectItemWrapper
		Dim oFile As ProjectItemWrapper = oClass.GetContext()

		If Not oFile Is Nothing Then
			Dim oStartPoint As EditPoint
			Dim sFileName As String = oFile.GetPath(Definitions.NameKind.FullPath)

			If sFileName <> "" Then
				colParts = oClass.GetPartialClassParts()
				If Not colParts Is Nothing Then
					For Each oPart In colParts
						oPartFile = oPart.GetContext()
						If Not oPartFile Is Nothing Then
							Dim sPartFileName As String = oPartFile.GetPath(Definitions.NameKind.FullPath)
							If sPartFileName <> "" Then
								' The part in the same file was already searched
								If sFileName <> sPartFileName Then
									oStartPoint = oPart.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Body)
									oEndPoint = oPart.GetEditPoint(Definitions.BoundaryKind.EndPoint, AddInSupport.ElementPart.Whole)
									bUsed = IsUsedInRange(oCodeElement, oStartPoint, oEndPoint, oPart.GetLanguage(), ReferenceScope.[Global])
									If bUsed Then
										Exit For
									End If
								End If
							End If
						End If
					Next
				End If
			End If
		End If

		Return bUsed
	End Function


	''' <summary>
	''' Holds the filtered IL for one project: CallsText has every kept line, and
	''' FunctionPointersText has only the lines that load a function pointer.
	''' </summary>
	Private Class IlCallInfo
		Friend CallsText As String
		Friend FunctionPointersText As String
	End Class

	''' <summary>
	''' Filtered adds the range before the element to the search; Unfiltered searches only after it.
	''' </summary>
	Private Enum MemberScope As Integer
		Unfiltered = 0
		Filtered = 1
	End Enum

	''' <summary>
	''' GetReferencingProjects returns the InternalsVisibleTo subset for Referencing and every
	''' referencing project for Referenced.
	''' </summary>
	Private Enum ProjectSearchScope As Integer
		Referencing = 0
		Referenced = 1
	End Enum

	''' <summary>
	''' The scope and the four boundary parts are set only for Check outcomes and are read only by
	''' IsUsedInContainer.
	''' </summary>
	Private Structure ReviewOutcome
		Friend Kind As OutcomeKind
		Friend Scope As ReferenceScope
		Friend Members As MemberScope
		Friend ContainerStartPart As AddInSupport.ElementPart
		Friend ElementStartPart As AddInSupport.ElementPart
		Friend ElementEndPart As AddInSupport.ElementPart
		Friend ContainerEndPart As AddInSupport.ElementPart
	End Structure

	Private Enum OutcomeKind As Integer
		None = 0
		Check = 1
		Report = 2
	End Enum

	''' <summary>
	''' Local rejects matches preceded by a dot on their line; Global accepts them.
	''' </summary>
	Private Enum ReferenceScope As Integer
		Local = 0
		[Global] = 1
	End Enum

End Class
