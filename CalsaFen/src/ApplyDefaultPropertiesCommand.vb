' Applies configured default values to the components selected in the active designer, grouping
' every change in one designer transaction that is committed only when all of them succeed.
' Execute finds the active designer window, its context and its selection, then calls
' ApplyToComponent for each component. ApplyToComponent sends forms to ApplyFormDefaults and other
' components to ApplyToProperties, which sets the default access modifier, then a generated name,
' then each matching configured property. ApplyToComponent and ApplyToProperties are Friend and
' Shared, so other callers can reuse them with their own target and Yes/No/Ask setting;
' GetApplyOption turns Ask into a confirmation prompt.
Imports System.ComponentModel.Design
Imports System.Windows.Forms

Friend Class ApplyDefaultPropertiesCommand
    Inherits CommandBase

    Friend Sub New(ByVal addInHost As AddInHost)
        ' Registers the command under the name ApplyDefaultProperties for form, user control,
        ' component, web form and web user control designers, and places it on the designer
        ' context menu.
        MyBase.New(addInHost, "ApplyDefaultProperties", 142, AddInSupport.CommandFlags2.FormDesigner Or AddInSupport.CommandFlags2.UserControlDesigner Or AddInSupport.CommandFlags2.ComponentDesigner Or AddInSupport.CommandFlags2.WebFormDesigner Or AddInSupport.CommandFlags2.WebUserControlDesigner, AddInSupport.CommandFlags2.DesignerContextMenu, SearchOptions.Option1, AddInSupport.CommandCategory.General)
    End Sub

    ''' <summary>
    ''' Builds the undo label: the localized command text with accelerator markers removed, the
    ''' count, then the localized controls text, so a selection of 3 gives "&lt;command text&gt; 3
    ''' &lt;controls text&gt;".
    ''' </summary>
    Friend Shared Function BuildTransactionText(ByVal addInHost As AddInHost, ByVal selectionCount As Integer) As String
        Return StringHelpers.RemoveAccelerators(addInHost.GetString("TextCommandApplyDefaultProperties")) & " " & selectionCount & " " & addInHost.GetString("TextControls")
    End Function

    ''' <summary>
    ''' Returns True only when a window, a context and a non-empty selection exist and every
    ''' selected component is updated; with no window, no context or an empty selection, nothing is
    ''' changed and False is returned.
    ''' </summary>
    Protected Overrides Function Execute() As Boolean
        Dim transaction As DesignerTransaction = Nothing
        Dim success As Boolean = False
        Dim selectedComponents As NamedItemList
        Dim context As DesignerContext
        Dim window As WindowWrapper = DocumentFactory.GetWindow(Host, Definitions.ElementSource.ActiveDesigner, ExecutionFlags.Option1, Definitions.ErrorPolicy.ShowMessage)

        If window IsNot Nothing Then
            context = window.Context
            If context IsNot Nothing Then
                selectedComponents = context.GetSelectedComponents()
                If selectedComponents IsNot Nothing AndAlso selectedComponents.Count > 0 Then
                    Try
                        ' The wait cursor is always put back to the default in the Finally block,
                        ' whether the loop ends normally or by an exception.
                        Cursor.Current = Cursors.WaitCursor
                        Dim transactionText As String = BuildTransactionText(Host, selectedComponents.Count)
                        ' The transaction is opened before any change, so all edits to the
                        ' selection form one undoable unit; the Finally block later decides
                        ' whether to commit it or cancel it.
                        transaction = context.CreateTransaction(transactionText)

                        For Each component As ControlWrapper In selectedComponents
                            ' Target ExistingControls makes ApplyToProperties skip any configured
                            ' Text item; the first failure exits the loop with success False, so
                            ' after the loop success is True only if every component succeeded.
                            success = ApplyToComponent(Host, context, component, AddInSupport.ApplyTarget.ExistingControls)
                            If Not success Then Exit For
                        Next

                    Catch ex As StopRequestException
                        ' Setting success to False makes the Finally block cancel the transaction
                        ' before the stop request is rethrown to the caller.
                        success = False
                        Throw
                    Catch ex As Exception
                        success = False
                        ' Non-fatal errors are absorbed here: the transaction is cancelled and
                        ' False is returned; errors FilterHelper rates as fatal propagate once the
                        ' Finally block has run.
                        If FilterHelper.IsFatalException(ex) Then Throw
                    Finally
                        If transaction IsNot Nothing Then
                            ' A partly finished loop leaves success False, so edits already made
                            ' to earlier components are cancelled together with the rest instead
                            ' of being kept.
                            If success Then
                                transaction.Commit()
                            Else
                                transaction.Cancel()
                            End If
                        End If
                        Cursor.Current = Cursors.Default
                    End Try
                End If
            End If
        End If

        Return success
    End Function

    Protected Overrides ReadOnly Property CommandText() As String
        Get
            Return Host.GetString("TextCommandApplyDefaultProperties")
        End Get
    End Property

    ''' <summary>
    ''' Picks the defaults by component kind: a form gets the form option page's property list,
    ''' while any other component gets the component page's access, name and property list with
    ''' applyOption fixed to Yes, so no confirmation is asked. A Nothing component returns True. The
    ''' target matters only on the non-form path, and the height and width flags are not used here.
    ''' </summary>
    Friend Shared Function ApplyToComponent(ByVal addInHost As AddInHost, ByVal context As DesignerContext, ByVal component As ControlWrapper, ByVal target As AddInSupport.ApplyTarget) As Boolean
        Dim heightApplied As Boolean
        Dim widthApplied As Boolean
        Dim success As Boolean = True

        If component IsNot Nothing Then
            Dim options As ComponentDefaultPropertiesOptions
            Dim tagsEditor As ComponentTagsEditor

            If component.IsForm Then
                Dim formOptions As FormDefaultPropertiesOptions = addInHost.OptionsManager.GetPage(Of FormDefaultPropertiesOptions)()
                success = ApplyFormDefaults(addInHost, context, component, formOptions)
            Else
                options = addInHost.OptionsManager.GetPage(Of ComponentDefaultPropertiesOptions)()
                tagsEditor = addInHost.OptionsManager.GetPage(Of ComponentTagsEditor)()
                success = ApplyToProperties(addInHost, AddInSupport.YesNoValue.Yes, context, component, target, options, tagsEditor, heightApplied, widthApplied)
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' Yes and No pass through unchanged; Ask shows a Yes/No warning naming the component and
    ''' returns the answer as Yes or No. Callers store the result back into their own applyOption,
    ''' so within one ApplyToProperties call the user is asked at most once.
    ''' </summary>
    Private Shared Function GetApplyOption(ByVal addInHost As AddInHost, ByVal applyOption As AddInSupport.YesNoValue, ByVal text As String) As AddInSupport.YesNoValue
        Dim result As AddInSupport.YesNoValue = applyOption
        If result = AddInSupport.YesNoValue.Ask Then
            If addInHost.ShowMessage(addInHost.GetString("MsgConfirmApplyDefaultProperties", text), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.Yes Then
                result = AddInSupport.YesNoValue.Yes
            Else
                result = AddInSupport.YesNoValue.No
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Apply the default access modifier and the default properties to a control
    ''' </summary>
    ''' <param name="heightApplied">Set to true if the default height has been applied</param>
    ''' <param name="widthApplied">Set to true if the default width has been applied</param>
    Friend Shared Function ApplyToProperties(ByVal addInHost As AddInHost, _
                                             ByVal applyOption As AddInSupport.YesNoValue, _
                                             ByVal context As DesignerContext, _
                                             ByVal component As ControlWrapper, _
                                             ByVal target As AddInSupport.ApplyTarget, _
                                             ByVal options As ComponentDefaultPropertiesOptions, _
                                             ByVal tagsEditor As ComponentTagsEditor, _
                                             ByRef heightApplied As Boolean, _
                                             ByRef widthApplied As Boolean) As Boolean
        Dim isMatch As Boolean
        Dim success As Boolean = True
        ' Cleared first, so callers see False unless a Size.Height or Size.Width item is actually
        ' set, even when the component is Nothing or an error occurs.
        heightApplied = False
        widthApplied = False

        If component IsNot Nothing Then
            Dim access As AddInSupport.AccessLevel
            Dim item As DefaultPropertyItem
            Dim assemblyName As String
            Dim typeFullName As String

            Try
                access = options.DefaultAccess
                ' NotSet means no default access is configured, so the modifier is left alone and
                ' nothing is asked. If the user answers No here, applyOption stays No and every
                ' later property is skipped too, while the generated name is still applied.
                If access <> AddInSupport.AccessLevel.NotSet Then
                    applyOption = GetApplyOption(addInHost, applyOption, component.Name)
                    If applyOption = AddInSupport.YesNoValue.Yes Then
                        success = component.SetAccessModifier(access)
                    End If
                End If

                If success Then
                    ' Runs whatever the Yes/No answer was; if it fails, no property is set.
                    success = ApplyGeneratedName(component, tagsEditor)
                End If

                If success Then
                    typeFullName = component.TypeFullName
                    assemblyName = component.AssemblyName

                    ' An item applies only when its assembly and full type name both equal the
                    ' component's. With ExistingControls an item named Text is skipped, so an item
                    ' for Text on type X in assembly A applies to a new X control but not to an
                    ' existing one.
                    For Each item In options.PropertyList
                        isMatch = True
                        If item.Assembly <> assemblyName Then
                            isMatch = False
                        ElseIf item.ComponentType <> typeFullName Then
                            isMatch = False
                        ElseIf target = AddInSupport.ApplyTarget.ExistingControls AndAlso item.ItemName = "Text" Then
                            isMatch = False
                        End If

                        If isMatch Then
                            applyOption = GetApplyOption(addInHost, applyOption, component.Name)
                            If applyOption = AddInSupport.YesNoValue.Yes Then
                                If ApplyProperty(component, item, tagsEditor) Then
                                    ' Only the exact names Size.Height and Size.Width raise the
                                    ' ByRef flags; any other name, Size included, leaves them
                                    ' False.
                                    Select Case item.ItemName
                                        Case "Size.Height"
                                            heightApplied = True
                                        Case "Size.Width"
                                            widthApplied = True
                                    End Select
                                Else
                                    ' The first property that cannot be set stops the loop;
                                    ' properties already set stay set here, and undoing them is up
                                    ' to the caller's transaction, as Execute does.
                                    success = False
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If

            Catch ex As StopRequestException
                ' Stop requests pass through unchanged, while every other exception is shown
                ' through the host and turned into a False result.
                Throw
            Catch ex As Exception
                success = False
                addInHost.ShowException(ex, "")
            End Try
        End If

        Return success
    End Function

    ''' <summary>
    ''' Sets every entry of the form page in list order with immediate update, with no assembly or
    ''' type matching and no confirmation, and stops at the first value that cannot be set. Fatal
    ''' exceptions always propagate, and in Testing run mode every exception does, so in that mode
    ''' failures surface as exceptions instead of False.
    ''' </summary>
    Private Shared Function ApplyFormDefaults(ByVal addInHost As AddInHost, _
                                              ByVal context As DesignerContext, _
                                              ByVal component As ControlWrapper, _
                                              ByVal formOptions As FormDefaultPropertiesOptions) As Boolean
        Dim success As Boolean = True
        If component IsNot Nothing Then
            Try
                For Each item As FormDefaultPropertyItem In formOptions.Properties
                    If Not component.SetPropertyValue(item.Name, item.Value, Definitions.UpdateMode.Immediate) Then
                        success = False
                        Exit For
                    End If
                Next

            Catch ex As Exception
                success = False
                If FilterHelper.IsFatalException(ex) Then Throw
                If addInHost.RunMode = Definitions.CommandDefinition.Testing Then
                    Throw
                End If
            End Try
        End If
        Return success
    End Function

    ''' <summary>
    ''' Returns False for a Nothing component, whereas ApplyToProperties treats Nothing as success;
    ''' the tags editor page is passed on to the wrapper.
    ''' </summary>
    Private Shared Function ApplyGeneratedName(ByVal component As ControlWrapper, _
                                               ByVal tagsEditor As ComponentTagsEditor) As Boolean
        Dim success As Boolean = False
        If component IsNot Nothing Then
            success = component.ApplyGeneratedName(tagsEditor)
        End If
        Return success
    End Function

    Private Shared Function ApplyProperty(ByVal component As ControlWrapper, _
                                          ByVal item As DefaultPropertyItem, _
                                          ByVal tagsEditor As ComponentTagsEditor) As Boolean
        Dim success As Boolean = False
        If component IsNot Nothing Then
            ' The stored value stays a string; the wrapper's result alone decides success.
            success = component.SetPropertyValue(item.ItemName, item.ItemValue, Definitions.UpdateMode.Immediate)
        End If
        Return success
    End Function
End Class
