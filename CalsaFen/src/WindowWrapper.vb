Option Strict On
Option Explicit On
Imports System.Windows.Forms

''' <summary>
''' Wraps one EnvDTE.Window. Each automation call catches exceptions. Non-fatal ones are swallowed
''' and a default is returned, while fatal ones are rethrown.
''' </summary>
Friend Class WindowWrapper

	' Class that wraps the EnvDTE.Window class

	Private ReadOnly _ide As AddInHost
	Private ReadOnly _window As EnvDTE.Window
	''' <summary>
	''' Only stored and returned here. The wrapper never sets or reads it for itself.
	''' </summary>
	Private _userLabel As String

	Friend Sub New(ByVal ide As AddInHost, ByVal window As EnvDTE.Window)
		_ide = ide
		_window = window
	End Sub

	' Gets or sets a label associated to this window
	Friend Property UserLabel() As String
		Get
			Return _userLabel
		End Get
		Set(ByVal value As String)
			_userLabel = value
		End Set
	End Property

	''' <summary>
	''' Determines if the object of this window is a workbook or a document
	''' </summary>
	''' <returns>True or False</returns>
	Friend Function IsWorkbookObject() As Boolean

		Dim retValue As Boolean = False
		Dim obj As Object = Me.WindowObject
		If obj IsNot Nothing Then
			' Matches the COM type name as text, so only these exact names count.
			Select Case TypeName(obj)
				Case "Workbook", "DocumentClass"
					retValue = True
			End Select
		End If
		Return retValue

	End Function

    ''' <summary>
    ''' Determines if this is a document window or a docked visible window
    ''' </summary>
    ''' <returns>True or False</returns>
    ''' <remarks></remarks>
	Friend ReadOnly Property IsDockedVisible() As Boolean
		Get

			Dim retValue As Boolean = False

			' The main window is never counted. Document windows always count. Tool windows count
			' only when not linkable, not floating and visible. A failed query gives False.
			Select Case Kind
				Case Definitions.WindowKind.MainWindow ' main window
				Case Definitions.WindowKind.Document ' document window
					retValue = True
				Case Else ' tool or other window
					Try
						If Not _window.Linkable AndAlso Not _window.IsFloating AndAlso Visible Then
							retValue = True
						End If
					Catch ex As Exception
						If FilterHelper.IsFatalException(ex) Then Throw
					End Try
			End Select

			Return retValue
		End Get

	End Property

	' Gets the EnvDTE.Window contained by this wrapper
	Friend ReadOnly Property Target() As EnvDTE.Window
		Get
			Return _window
		End Get
	End Property

	' Determines if this Window is the same that the specified one
	Friend Function IsSameWindow(ByVal lWindow As WindowWrapper) As Boolean
		Dim retValue As Boolean = False
		If _window IsNot Nothing AndAlso lWindow IsNot Nothing Then
			Dim w As EnvDTE.Window = lWindow.Target
			' Compares the COM references themselves, not captions or documents. It is False when
			' either window is missing.
			If w IsNot Nothing AndAlso _window Is w Then
				retValue = True
			End If
		End If
		Return retValue
	End Function

	''' <summary>
	''' Activates this window and selects a range in its document
	''' </summary>
	''' <remarks></remarks>
	Friend Sub SelectRange(ByVal startLine As Integer, ByVal startColumn As Integer, ByVal endLine As Integer, ByVal endColumn As Integer)
		Dim oldCursor As Cursor = Cursor.Current
		Cursor.Current = Cursors.WaitCursor
		' Activates first so that the range is selected in this window's document.
		Activate()
		Dim windowDocument As DocumentWrapper = Document
		If windowDocument IsNot Nothing Then
			EditHelper.SelectRange(_ide, windowDocument, startLine, startColumn, endLine, endColumn, Definitions.FieldState.b)
		End If
		Cursor.Current = oldCursor
	End Sub

	' Gets the HTML window Tab (with the HTML/Design/Script buttons) in an ASPX page
	Friend Property CurrentTab() As EnvDTE.vsHTMLTabs
		Get
			' Returns the enum's default value when this is not an HTML window or the call fails.
			Dim retValue As EnvDTE.vsHTMLTabs = Nothing
			Try
				Dim html As EnvDTE.HTMLWindow = DTEHTMLWindow()
				If html IsNot Nothing Then retValue = html.CurrentTab
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
			Return retValue
		End Get
		Set(ByVal value As EnvDTE.vsHTMLTabs)
			Try
				Dim html As EnvDTE.HTMLWindow = DTEHTMLWindow()
				If html IsNot Nothing Then html.CurrentTab = value
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
		End Set
	End Property

	' Gets the DTE.HTMLWindow associated to an ASPX page
	Private Function DTEHTMLWindow() As EnvDTE.HTMLWindow
		Dim retValue As EnvDTE.HTMLWindow = Nothing
		Try
			If _window IsNot Nothing AndAlso _window.Object IsNot Nothing Then
				If TypeOf _window.Object Is EnvDTE.HTMLWindow Then
					retValue = CType(_window.Object, EnvDTE.HTMLWindow)
				End If
			End If
		Catch ex As Exception
			If FilterHelper.IsFatalException(ex) Then Throw
		End Try
		Return retValue
	End Function

	' Activates this window
	Friend Sub Activate()
		Try
			_window.Activate()
		Catch ex As Exception
			If FilterHelper.IsFatalException(ex) Then Throw
		End Try
	End Sub

	' Gets the underlying object for this window (i.e. a TextDocument)
	Friend ReadOnly Property WindowObject() As Object
		Get
			Dim retValue As Object = Nothing
			Try
				retValue = _window.Object
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
			Return retValue
		End Get
	End Property

	' Gets a string that identifies an object type attached to the Window
	Friend ReadOnly Property KindName() As String
		Get
			' Returns "" when the call fails.
			Dim retValue As String = ""
			Try
				retValue = _window.ObjectKind
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
			Return retValue
		End Get
	End Property

    ''' <summary>
    ''' Gets the type of this window
    ''' </summary>
    Friend ReadOnly Property Kind() As Definitions.WindowKind
        Get
            Try
                Select Case _window.Type
                    Case EnvDTE.vsWindowType.vsWindowTypeMainWindow
                        Return Definitions.WindowKind.MainWindow
                    Case EnvDTE.vsWindowType.vsWindowTypeDocument
                        Return Definitions.WindowKind.Document
                    Case EnvDTE.vsWindowType.vsWindowTypePreview, EnvDTE.vsWindowType.vsWindowTypeToolWindow
                        Return Definitions.WindowKind.Other
                    Case Else
                        Return Definitions.WindowKind.Other
                End Select
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Sets or gets the window width in pixels
    ''' </summary>
    ''' <value>The width in pixels</value>
    ''' <returns>The width in pixels</returns>
    ''' <remarks></remarks>
    Friend Property Width() As Integer
		Get
			Try
				' If the call fails the getter falls through and returns 0.
				Return _window.Width
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
		End Get
		Set(ByVal value As Integer)
			Try
				' Reads the current width first and writes only when it differs. A failed read
				' skips the write.
				If Width <> value Then
					_window.Width = value
				End If
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
		End Set
	End Property

	' Gets or sets the window height in pixels
	Friend Property Height() As Integer
		Get
			Try
				' If the call fails the getter falls through and returns 0.
				Return _window.Height
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
		End Get
		Set(ByVal value As Integer)
			Try
				If Height <> value Then
					_window.Height = value
				End If
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
		End Set
	End Property

	' Gets or sets the window caption
	Friend Property Caption() As String
		Get
			' Returns "" when the call fails, so DisplayName and IsXaml see an empty caption.
			Dim retValue As String = ""
			Try
				retValue = _window.Caption
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
			Return retValue
		End Get
		Set(ByVal value As String)
			Try
				_window.Caption = value
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
		End Set
	End Property

	' Gets the part of the caption after the last "\" char
	Friend ReadOnly Property DisplayName() As String
		Get
			Dim retValue As String = Caption
			If retValue <> "" Then
				' Example: "C:\Src\Form1.vb" gives "Form1.vb". A caption with no "\" is returned
				' whole, and an empty caption stays empty.
				retValue = StringHelpers.TextAfterLast(retValue, "\", Definitions.NotFoundBehavior.ReturnText, StringComparison.InvariantCulture)
			End If
			Return retValue
		End Get
	End Property

	' Finds and selects a Designer control
	Friend Function FindControl(ByVal controlName As String) As ControlWrapper
		Dim retValue As ControlWrapper = Nothing
		If SupportsView(Definitions.DocumentFlag.DesignView) Then
			Dim designer As DesignerContext = Me.Context()
			' An empty name or no designer returns Nothing with no message.
			If designer IsNot Nothing AndAlso controlName <> "" Then
				retValue = designer.FindComponent(controlName)
				If retValue Is Nothing Then
					' A name that is not found shows a timed message and returns Nothing.
					_ide.ShowMessage(_ide.GetString("MsgControlNotFound", New String() {controlName}), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Else
					' A found control is selected as well as returned.
					designer.SelectComponent(retValue)
				End If
			End If
		End If
		Return retValue
	End Function

	' Gets the ProjectItem that is associated to this window
	Friend ReadOnly Property ProjectItem() As ProjectItemWrapper
		Get
			Dim projItem As EnvDTE.ProjectItem = Nothing
			Try
				projItem = _window.ProjectItem
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
			If projItem IsNot Nothing Then
				' Returns Nothing when the window has no project item. A new wrapper is made on
				' each read.
				Return New ProjectItemWrapper(_ide, projItem, Nothing, Nothing, Nothing)
			End If
		End Get
	End Property

	' Determines if the window is a text or HTML editor window
	Friend ReadOnly Property IsEditorWindow() As Boolean
		Get
			Dim retValue As Boolean = False
			Try
				Dim obj As Object = _window.Object
				If obj IsNot Nothing Then
					If TypeOf obj Is EnvDTE.TextWindow Then
						retValue = True
					ElseIf TypeOf obj Is EnvDTE.HTMLWindow Then
						retValue = True
					Else
						' Nothing to do
					End If
				Else
					Dim p As ProjectItemWrapper = ProjectItem
					If p IsNot Nothing AndAlso p.IsOpen Then
						retValue = True
					End If
				End If
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
			Return retValue
		End Get
	End Property

    ''' <summary>
    ''' Determines if this is a XAML window (WPF or Silverlight)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Friend ReadOnly Property IsXaml() As Boolean
		Get
			Dim retValue As Boolean = False
			Try
				' Trimmed and lowered, so " Page.XAML " counts. The check relies only on the
				' caption.
				Dim l As String = Caption.Trim().ToLower()
				If l.EndsWith(".xaml") Then
					retValue = True
				End If
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
			Return retValue
		End Get
	End Property

    ''' <summary>
    ''' Determines if this is a HTML window
    ''' </summary>
    ''' <returns>True or False</returns>
    ''' <remarks></remarks>
	Friend ReadOnly Property IsHtml() As Boolean
		Get
			Dim retValue As Boolean = False
			Try
	            If _window.Object IsNot Nothing AndAlso TypeOf _window.Object Is EnvDTE.HTMLWindow Then
	                retValue = True
	            End If
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
			Return retValue
		End Get
	End Property

	' Determines if the window is an editor window with an open text document
	Friend ReadOnly Property IsDesignerOpen() As Boolean
		Get
			Dim retValue As Boolean = False
			' True only for an editor window whose project item is open with its text document
			' available.
			If IsEditorWindow Then
				Dim projItem As ProjectItemWrapper = Me.ProjectItem
				If projItem IsNot Nothing AndAlso projItem.IsOpenAndTextDocumentAvailable() Then
					retValue = True
				End If
			End If
			Return retValue
		End Get
	End Property

    ''' <summary>
    ''' Determines if this window contains a designer
    ''' </summary>
    ''' <param name="searchType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Friend ReadOnly Property SupportsView(ByVal searchType As Definitions.DocumentFlag) As Boolean
		Get

			Dim hasDesigInWindow As Boolean = False

			Try
				' Return false if it doesnt have a project item
				Dim projItem As ProjectItemWrapper = Me.ProjectItem
				If projItem IsNot Nothing Then

	                Dim it As Definitions.ItemKind = projItem.ItemKind()
	                Select Case it
	                    ' Folder items never have a designer.
	                    Case Definitions.ItemKind.Folder, Definitions.ItemKind.VirtualFolder, Definitions.ItemKind.SolutionFolder

	                    Case Else

	                        Dim obj As Object = Me.WindowObject
	                        If obj IsNot Nothing Then

	                            ' A designer host counts for any search type.
	                            If TypeOf obj Is System.ComponentModel.Design.IDesignerHost Then
	                                hasDesigInWindow = True

	                            ElseIf TypeOf obj Is EnvDTE.HTMLWindow AndAlso ASPXWindow() Then
	                                ' An HTML window counts for DesignView only while its Design
	                                ' tab is current. For other search types any tab counts.
	                                If searchType = Definitions.DocumentFlag.DesignView Then
	                                    Dim html As EnvDTE.HTMLWindow = DirectCast(obj, EnvDTE.HTMLWindow)
	                                    If html.CurrentTab = EnvDTE.vsHTMLTabs.vsHTMLTabsDesign Then
	                                        hasDesigInWindow = True
	                                    End If
	                                Else
	                                    hasDesigInWindow = True
	                                End If
	                            End If
	                        End If
	                End Select
	            End If
	        Catch ex As Exception
	            If FilterHelper.IsFatalException(ex) Then Throw
	        End Try

	        Return hasDesigInWindow
		End Get

    End Property

    ''' <summary>
    ''' Determines if a window is visible
    ''' </summary>
    ''' <param name="windows"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Friend Shared Function IsWindowVisible(ByVal windows As EnvDTE.Window) As Boolean
		Dim retValue As Boolean = False
		' A missing window, or a failed query, is reported as not visible.
		If windows IsNot Nothing Then
			Try
				retValue = windows.Visible
			Catch ex As Exception
				If FilterHelper.IsFatalException(ex) Then Throw
			End Try
		End If
		Return retValue
	End Function

    ''' <summary>
    ''' Gets or sets the visibility of this window
    ''' </summary>
    ''' <value>The new value</value>
    ''' <returns>The current visibility state</returns>
    ''' <remarks></remarks>
    Friend Property Visible() As Boolean
        Get
            Dim retValue As Boolean = False
            Try
                retValue = _window.Visible
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
            Return retValue
        End Get
        Set(ByVal value As Boolean)
            ' Setting Visible alone may leave an auto-hidden tool window in the wrong state, so it
            ' is set again with AutoHides off and AutoHides is then turned back on. AutoHides was
            ' True on entry, so restoring True keeps the user's setting. Browser windows skip this
            ' step.
            Try
                _window.Visible = value
                If _window.Type <> EnvDTE.vsWindowType.vsWindowTypeBrowser AndAlso _window.AutoHides Then
                    ' Set the visibility again with AutoHides turned off
                    _window.AutoHides = False
                    If _window.Visible <> value Then
                        _window.Visible = value
                    End If
                    _window.AutoHides = True
                End If
                ' Only showing pumps the message loop, so the window can paint before the caller
                ' goes on. Hiding does not pump it.
                If value Then Application.DoEvents()
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then Throw
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Closes this window
    ''' </summary>
    ''' <param name="saveAction">The save action to do</param>
    ''' <returns>The success status</returns>
    ''' <remarks></remarks>
    Friend Function CloseWindow(ByVal saveAction As AddInSupport.CloseMode) As Boolean

        Dim retValue As Boolean = True
        Try
            ' For XAML, the Save mode saves the document itself and then closes with no save.
            ' Other modes, and non-XAML windows, pass the mode to Close through ToSaveChanges.
            If IsXaml Then
                If saveAction = AddInSupport.CloseMode.Save Then
                    _window.Document.Save("")
                    _window.Close(EnvDTE.vsSaveChanges.vsSaveChangesNo)
                Else
                    _window.Close(FilterHelper.ToSaveChanges(saveAction))
                End If
            Else
                _window.Close(FilterHelper.ToSaveChanges(saveAction))
            End If
        Catch ex As Exception
            ' Any failure reports False, so HandleClose can show the window again. Fatal
            ' exceptions are still rethrown.
            retValue = False
            If FilterHelper.IsFatalException(ex) Then Throw
        End Try

        Return retValue

    End Function

    ''' <summary>
    ''' Determines if the document of this window is not saved
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Friend Function IsUnsaved() As Boolean
        Dim retValue As Boolean = False
        Dim codeDoc As DocumentWrapper = Document
        ' A window with no document is never reported as unsaved.
        If codeDoc IsNot Nothing Then
            retValue = Not codeDoc.IsSaved()
        End If
        Return retValue
    End Function

    ''' <summary>
    ''' Closes this window according to the specified mode
    ''' </summary>
    ''' <param name="projItem"></param>
    ''' <param name="keepOpen"></param>
    ''' <param name="closeMode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Friend Function HandleClose(ByVal projItem As ProjectItemWrapper, ByVal keepOpen As Boolean, ByVal closeMode As DisplayMode) As Boolean

		Dim success As Boolean = True
		' With keepOpen set, nothing is closed and the result is True.
		If Not keepOpen Then
			Select Case closeMode
				Case DisplayMode.Compact
					' In Compact mode unsaved changes are saved on close. The window is never left
					' open.
					If IsUnsaved() Then
						success = CloseWindow(AddInSupport.CloseMode.Save)
					Else
						success = CloseWindow(AddInSupport.CloseMode.DoNotSave)
					End If
				Case DisplayMode.Full
					Dim doClose As Boolean = True
					' In Full mode a project item whose document the run changed keeps the window,
					' and nothing is saved or discarded.
					If projItem IsNot Nothing AndAlso IsUnsaved() Then
						doClose = False
					End If
					If doClose Then
						success = CloseWindow(AddInSupport.CloseMode.DoNotSave)
					End If
				Case DisplayMode.Default
					' In Default mode an unsaved window is kept and shown, and counts as success.
					If IsUnsaved() Then
						Me.Visible = True
					Else
						success = CloseWindow(AddInSupport.CloseMode.DoNotSave)
					End If
			End Select
		End If
		' A failed close shows the window so it is not left hidden while still open.
		If Not success Then
			Me.Visible = True
		End If
		Return success
	End Function


#Region "Code documents"

	' Gets the EnvDTE.TextDocument for this window
	Friend ReadOnly Property ActiveTextDocument() As EnvDTE.TextDocument
		Get
			Dim codeDoc As DocumentWrapper = Document
			If codeDoc IsNot Nothing Then
				' Returns Nothing when the window has no document.
				Return codeDoc.GetTextDocument()
			End If
		End Get
	End Property

	' Gets the code document for this window
    Friend ReadOnly Property Document() As DocumentWrapper
        Get
            Dim doc As EnvDTE.Document = Nothing
            If _window IsNot Nothing Then
                Try
                    doc = _window.Document
                Catch ex As Exception
                    If FilterHelper.IsFatalException(ex) Then Throw
                End Try

            End If
            ' Returns Nothing when there is no document. A new wrapper is made on each read.
            If doc IsNot Nothing Then
                Return New DocumentWrapper(_ide, doc)
            End If
        End Get
    End Property

#End Region


#Region "ASPX code"

	' Gets the object of the current tab of an ASPX window
	Private Function ASPXObject(ByVal html As EnvDTE.HTMLWindow) As Object
		Dim retValue As Object = Nothing
		If html IsNot Nothing Then
			Dim tab As EnvDTE.vsHTMLTabs = html.CurrentTab
			' The Source tab has no tab object, so Nothing is returned for it.
			If tab <> EnvDTE.vsHTMLTabs.vsHTMLTabsSource Then
				retValue = html.CurrentTabObject
			End If
		End If
		Return retValue
	End Function

	' Determines if this is a ASPX window
	Private Function ASPXWindow() As Boolean

		Dim retValue As Boolean = False

		Return retValue

	End Function

#End Region


    ''' <summary>
    ''' Gets the designer of a form or other classes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Private Function GetDesignerHost() As System.ComponentModel.Design.IDesignerHost

		Dim host As System.ComponentModel.Design.IDesignerHost = Nothing
		Try
			' Only the IDesignerHost branch yields a host. Every other case returns Nothing.
			If SupportsView(Definitions.DocumentFlag.Any) AndAlso _window IsNot Nothing Then
				Dim obj As Object = _window.Object
				If obj IsNot Nothing Then
					If TypeOf obj Is System.ComponentModel.Design.IDesignerHost Then
						host = CType(obj, System.ComponentModel.Design.IDesignerHost)
					ElseIf TypeOf obj Is EnvDTE.HTMLWindow AndAlso ASPXWindow() Then
						' ASPX page

					End If
				End If
			End If
		Catch ex As Exception
			If FilterHelper.IsFatalException(ex) Then Throw
		End Try

		Return host

	End Function

	' Gets the wrapper for the designer
	Friend Function Context() As DesignerContext

		Dim host As System.ComponentModel.Design.IDesignerHost = Nothing
		Try
			host = GetDesignerHost()
		Catch ex As Exception
			If FilterHelper.IsFatalException(ex) Then Throw
		End Try

		If host Is Nothing Then
			Return Nothing
		Else
			Dim language As ExecutionFlags = ExecutionFlags.None
			' ProjectItem builds a new wrapper on each read, so this creates two wrappers.
			If ProjectItem IsNot Nothing Then language = ProjectItem.Language()
			Return New DesignerContext(_ide, host, language)
		End If

	End Function

End Class
