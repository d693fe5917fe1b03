' Moves the caret to a code element that was captured earlier, finding it again in the current
' code model of its project item. The constructor stores the element's full name, complete
' declaration and kind, and the same three for its parent. From then on only these strings and
' kinds are used, not the element object. Execute calls LocateCodeElement, which opens the item
' again through TryGetSymbol and then either looks the element up directly by name and declaration
' or goes through FindInParent. Execute then shows the start of the element's body and hands the
' element to the processor.
Imports System.Windows.Forms

Friend Class GoToCodeElementOperation
    Inherits ScopedOperationBase

    Private mFullName As String
    Private mDeclaration As String
    Private mElementKind As AddInSupport.DeclarationKind
    ''' <summary>
    ''' The parent fields stay Nothing, and the parent kind keeps the enum default, when the element
    ''' or its parent was Nothing at construction.
    ''' </summary>
    Private mParentFullName As String
    Private mParentDeclaration As String
    Private mParentKind As AddInSupport.DeclarationKind

    Friend Sub New(ByVal host As AddInHost, ByVal project As ProjectInfo, ByVal item As ProjectItemWrapper, ByVal element As CodeModelItem)
        MyBase.New(host, project, item, ScopeFlags.Scope4)
        If element IsNot Nothing Then
            mFullName = element.FullName()
            mDeclaration = element.GetDeclarationText(AddInSupport.DeclarationKind.Complete)
            mElementKind = element.GetKind()
            Dim parent As CodeModelItem = element.GetParent()
            If parent IsNot Nothing Then
                mParentFullName = parent.FullName()
                mParentDeclaration = parent.GetDeclarationText(AddInSupport.DeclarationKind.Complete)
                mParentKind = parent.GetKind()
            End If
        End If
    End Sub

    Protected Overrides Function Execute(ByVal processor As GuardedTextCommand, ByVal context As ContextualOperation, ByVal command As CodeCommand, ByVal text As String, ByVal arguments As Object) As Boolean
        Dim result As Boolean = False
        Dim element As CodeModelItem = LocateCodeElement()
        If element IsNot Nothing Then
            ' The caret target is the start point of the element's body part. When the element has
            ' no such point, the not-found message is shown instead.
            Dim point As EnvDTE.EditPoint = element.GetEditPoint(Definitions.BoundaryKind.StartPoint, AddInSupport.ElementPart.Body)
            If point Is Nothing Then
                Dim message As String = Me.Host.GetString("MsgCodeElementWithFullNameNotFound", New String() {mFullName})
                Me.Host.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                ' The same line and offset are passed for both ends, so the document opens at a
                ' single point.
                element.GetContext().ShowTextDocument(point.Line, point.LineCharOffset, point.Line, point.LineCharOffset)
                If processor IsNot Nothing Then
                    processor.InvokeExecuteWithKind(context, command, text, element, arguments)
                End If
                ' True is returned even when there is no processor. Only a failed lookup or a
                ' missing body point gives False.
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the matching element, or Nothing after showing a message. When mFullName is empty,
    ''' no search is made but the not-found message still appears once the item has been resolved.
    ''' </summary>
    Private Function LocateCodeElement() As CodeModelItem
        Dim element As CodeModelItem = Nothing
        Dim item As ProjectItemWrapper = Nothing
        Dim window As WindowWrapper = Nothing
        Cursor.Current = Cursors.WaitCursor

        If TryGetSymbol(item, window) Then
            ' Attributes, locals, property accessors and parameters, and method or delegate
            ' parameters are looked up through their parent. Every other kind is matched by full
            ' name and declaration.
            Dim searchInParent As Boolean
            Dim message As String
            If mFullName <> "" Then
                searchInParent = False
                If mElementKind = AddInSupport.DeclarationKind.Attribute OrElse mElementKind = AddInSupport.DeclarationKind.LocalVariable OrElse mElementKind = AddInSupport.DeclarationKind.LocalConstant Then
                    searchInParent = True
                Else
                    ' For example, a Parameter whose parent kind is Method sets searchInParent,
                    ' while a Parameter under any other parent kind falls through to the direct
                    ' lookup.
                    Select Case mParentKind
                        Case AddInSupport.DeclarationKind.Property
                            Select Case mElementKind
                                Case AddInSupport.DeclarationKind.PropertyGetter, AddInSupport.DeclarationKind.PropertySetter, AddInSupport.DeclarationKind.Parameter
                                    searchInParent = True
                            End Select
                        Case AddInSupport.DeclarationKind.Method
                            If mElementKind = AddInSupport.DeclarationKind.Parameter Then
                                searchInParent = True
                            End If
                        Case AddInSupport.DeclarationKind.Delegate
                            If mElementKind = AddInSupport.DeclarationKind.Parameter Then
                                searchInParent = True
                            End If
                    End Select
                End If

                If searchInParent Then
                    element = FindInParent(item)
                Else
                    ' The direct lookup passes both the full name and the declaration text to the
                    ' item.
                    element = item.FindCodeElement(mFullName, mDeclaration)
                End If
            End If

            If element Is Nothing Then
                window.Activate()
                Dim messageArguments As String()
                ' The declaration appears in the message only when one was recorded. Otherwise the
                ' shorter message with just the name is used.
                If mDeclaration <> "" Then
                    messageArguments = New String() {mFullName, mDeclaration}
                    message = Me.Host.GetString("MsgCodeElementWithFullNameAndDeclarationNotFound", messageArguments)
                Else
                    messageArguments = New String() {mFullName}
                    message = Me.Host.GetString("MsgCodeElementWithFullNameNotFound", messageArguments)
                End If
                Me.Host.ShowMessage(message, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If

        Cursor.Current = Cursors.Default
        Return element
    End Function

    ''' <summary>
    ''' First finds the parent in item.CodeElements() by the parent's full name and declaration,
    ''' then searches that parent in a way that depends on mElementKind. Returns Nothing when the
    ''' item, its element list or the parent cannot be found, or when the kind matches no case.
    ''' </summary>
    Private Function FindInParent(ByVal item As ProjectItemWrapper) As CodeModelItem
        Dim children As List(Of CodeModelItem) = Nothing
        Dim element As CodeModelItem = Nothing
        If item IsNot Nothing Then
            Dim elements As List(Of CodeModelItem) = item.CodeElements()
            If elements IsNot Nothing Then
                Dim parent As CodeModelItem
                Dim name As String
                Select Case mElementKind
                    Case AddInSupport.DeclarationKind.Parameter
                        If mParentFullName <> "" And mParentDeclaration <> "" Then
                            parent = CodeModelItem.FindByNameAndType(elements, mParentFullName, mParentDeclaration)
                            If parent IsNot Nothing Then
                                children = parent.Parameters()
                                If children IsNot Nothing Then
                                    ' Parameters are matched by name and kind only, so the full
                                    ' name is first shortened with RemoveQualifierBefore for the
                                    ' item's language.
                                    name = StringHelpers.RemoveQualifierBefore(mFullName, item.Language())
                                    element = CodeModelItem.FindByNameAndKind(children, name, New AddInSupport.DeclarationKind() {mElementKind})
                                End If
                            End If
                        End If

                    Case AddInSupport.DeclarationKind.EventAddElement, AddInSupport.DeclarationKind.EventRemoveElement, AddInSupport.DeclarationKind.EventRaiseElement, AddInSupport.DeclarationKind.Field, AddInSupport.DeclarationKind.Constant, AddInSupport.DeclarationKind.EnumMember, AddInSupport.DeclarationKind.PropertyGetter, AddInSupport.DeclarationKind.PropertySetter
                        If mParentFullName <> "" And mParentDeclaration <> "" Then
                            parent = CodeModelItem.FindByNameAndType(elements, mParentFullName, mParentDeclaration)
                            If parent IsNot Nothing Then
                                name = StringHelpers.RemoveQualifierBefore(mFullName, item.Language())
                                ' Members are resolved under the parent by name with
                                ' DeclarationRole.Member. No declaration text is compared.
                                element = parent.ResolveChild(AddInSupport.ReviewState.Default, name, Nothing, Definitions.DeclarationRole.Member, Nothing)
                            End If
                        End If

                    ' Locals are not in the code model: they are found among the declarations
                    ' of the method that holds them.
                    Case AddInSupport.DeclarationKind.LocalVariable, AddInSupport.DeclarationKind.LocalConstant
                        If mParentFullName <> "" And mParentDeclaration <> "" Then
                            parent = CodeModelItem.FindByNameAndType(elements, mParentFullName, mParentDeclaration)
                            If parent IsNot Nothing Then
                                ' Unlike parameters and members, locals are compared by both full
                                ' name and declaration, so the name is not shortened here.
                                element = CodeModelItem.FindByNameAndType(parent.GetLocalDeclarations(AddInSupport.ReviewState.Default, New Dictionary(Of String, SymbolResolver), Definitions.DeclarationRole.Any), mFullName, mDeclaration)
                            End If
                        End If

                    Case AddInSupport.DeclarationKind.Attribute
                        If mParentFullName <> "" And mParentDeclaration <> "" Then
                            parent = CodeModelItem.FindByNameAndType(elements, mParentFullName, mParentDeclaration)
                            If parent IsNot Nothing Then
                                children = parent.GetAttributes()
                            End If
                        End If
                        ' When the parent or its attributes cannot be found, the search falls back
                        ' to all of the item's code elements. This also covers an element that was
                        ' stored without parent details.
                        If children Is Nothing Then
                            children = elements
                        End If
                        If children IsNot Nothing Then
                            name = StringHelpers.RemoveQualifierBefore(mFullName, item.Language())
                            element = CodeModelItem.FindByNameAndKind(children, name, New AddInSupport.DeclarationKind() {mElementKind})
                            ' The second try drops the Attribute suffix. For example,
                            ' "ObsoleteAttribute" (17 characters) keeps 17 - 9 = 8 characters and
                            ' is retried as "Obsolete".
                            If element Is Nothing AndAlso name.EndsWith("Attribute") Then
                                name = name.Substring(0, name.Length - "Attribute".Length)
                                element = CodeModelItem.FindByNameAndKind(children, name, New AddInSupport.DeclarationKind() {mElementKind})
                            End If
                        End If
                End Select
            End If
        End If
        Return element
    End Function
End Class
