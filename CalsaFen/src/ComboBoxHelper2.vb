''' <summary>
''' Fills Windows Forms combo boxes with option entries and selects among them by a chosen match
''' rule. The Fill methods clear the box, add entries (NameValuePair, TypedNameEntry,
''' LanguageNameMap or plain strings) and mostly set a starting selection. FillByCategory picks an
''' operator set per property kind and hands it to FillFromOptionValues. Every Select method routes
''' through SelectMatchingItem, passing one of the equality functions as a MatchPredicate.
''' ItemDataEquals, ItemNameEquals and FlagEquals cast each item, so the box must hold the item type
''' their cast expects. Only shared members and a private constructor exist, so no state is kept
''' between calls.
''' </summary>
Friend Class ComboBoxHelper2

    Private Sub New()
    End Sub

#Region "Shared"

    ''' <summary>
    ''' IntegralHeight is switched off before MaxDropDownItems is set so the drop-down height
    ''' follows the requested row count. FillFromOptionValues passes its item count, so the list
    ''' opens tall enough for every operator it added.
    ''' </summary>
    Friend Shared Sub SetDropDownItemCount(ByVal combo As ComboBox, ByVal number As Integer)
        combo.IntegralHeight = False
        combo.MaxDropDownItems = number
    End Sub

    ''' <summary>
    ''' Adds three entries in the fixed order All, Any, None. Each label is a localized word whose
    ''' first letter is recased per caseStyle, and each entry carries the matching
    ''' ConditionsOperator as its value. All is selected, and SelectByObjectValue can later match on
    ''' the enum value.
    ''' </summary>
    Friend Shared Sub FillConditionsOperatorOptions(ByVal application As AddInHost, ByVal combo As ComboBox, _
        ByVal caseStyle As AddInSupport.CaseMode)

        combo.Items.Clear()
        combo.Items.Add(New NameValuePair(StringHelpers.ChangeFirstLetterCase(application.GetString("TextFemaleAll"), caseStyle), AddInSupport.ConditionsOperator.All))
        combo.Items.Add(New NameValuePair(StringHelpers.ChangeFirstLetterCase(application.GetString("TextFemaleAny"), caseStyle), AddInSupport.ConditionsOperator.Any))
        combo.Items.Add(New NameValuePair(StringHelpers.ChangeFirstLetterCase(application.GetString("TextFemaleNone"), caseStyle), AddInSupport.ConditionsOperator.None))
        combo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Entries appear in the order the kinds are passed, each labelled by
    ''' FilterHelper.GetOperatorLabel and storing the kind as the pair's value. The drop-down is
    ''' sized to the item count. The first item is selected only when at least one kind was given.
    ''' </summary>
    Friend Shared Sub FillFromOptionValues(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal ParamArray l() As AddInSupport.CountOperatorKind)
        combo.Items.Clear()
        For Each i As AddInSupport.CountOperatorKind In l
            Dim text As String = FilterHelper.GetOperatorLabel(application, i)
            Dim data As New NameValuePair(text, i)
            combo.Items.Add(data)
        Next
        SetDropDownItemCount(combo, combo.Items.Count)
        If combo.Items.Count > 0 Then
            combo.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' The operator list depends on the property kind. Name gets ten operators: equality,
    ''' starts-with, ends-with, containing and matching, each with its negation. The twelve
    ''' count-like kinds get six comparisons. Visibility and TypeName get equal and not equal, Flag
    ''' gets true and false, and Scope gets three selected-values operators. None, or any kind not
    ''' listed, leaves the box empty. The theme manager then disables an empty box and enables a
    ''' filled one.
    ''' </summary>
    Friend Shared Sub FillByCategory(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal l As AddInSupport.PropertyKind)
        combo.Items.Clear()
        Select Case l
            Case AddInSupport.PropertyKind.Name
                FillFromOptionValues(application, combo, AddInSupport.CountOperatorKind.OperatorEqual, AddInSupport.CountOperatorKind.OperatorNotEqual, _
                    AddInSupport.CountOperatorKind.OperatorStartingWith, AddInSupport.CountOperatorKind.OperatorNotStartingWith, _
                    AddInSupport.CountOperatorKind.OperatorEndingWith, AddInSupport.CountOperatorKind.OperatorNotEndingWith, _
                    AddInSupport.CountOperatorKind.OperatorContaining, AddInSupport.CountOperatorKind.OperatorNotContaining, _
                    AddInSupport.CountOperatorKind.OperatorMatching, AddInSupport.CountOperatorKind.OperatorNotMatching)
            Case AddInSupport.PropertyKind.LineCount, AddInSupport.PropertyKind.CodeLineCount, AddInSupport.PropertyKind.CommentLineCount, _
                AddInSupport.PropertyKind.BlankLineCount, AddInSupport.PropertyKind.ParameterCount, AddInSupport.PropertyKind.MemberCount, _
                AddInSupport.PropertyKind.MethodCount, AddInSupport.PropertyKind.PropertyCount, AddInSupport.PropertyKind.FieldCount, _
                AddInSupport.PropertyKind.EventCount, AddInSupport.PropertyKind.NestingLevel, AddInSupport.PropertyKind.Complexity
                FillFromOptionValues(application, combo, AddInSupport.CountOperatorKind.OperatorEqual, AddInSupport.CountOperatorKind.OperatorNotEqual, _
                    AddInSupport.CountOperatorKind.OperatorGreaterThan, AddInSupport.CountOperatorKind.OperatorLessThan, _
                    AddInSupport.CountOperatorKind.OperatorGreaterOrEqualThan, AddInSupport.CountOperatorKind.OperatorLessOrEqualThan)
            Case AddInSupport.PropertyKind.Visibility
                FillFromOptionValues(application, combo, AddInSupport.CountOperatorKind.OperatorEqual, AddInSupport.CountOperatorKind.OperatorNotEqual)
            Case AddInSupport.PropertyKind.Flag
                FillFromOptionValues(application, combo, AddInSupport.CountOperatorKind.IsTrue, AddInSupport.CountOperatorKind.IsFalse)
            Case AddInSupport.PropertyKind.Scope
                FillFromOptionValues(application, combo, AddInSupport.CountOperatorKind.OperatorOneOrMoreOfSelectedValues, AddInSupport.CountOperatorKind.OperatorAllSelectedValues, AddInSupport.CountOperatorKind.OperatorNoneOfSelectedValues)
            Case AddInSupport.PropertyKind.TypeName
                FillFromOptionValues(application, combo, AddInSupport.CountOperatorKind.OperatorEqual, AddInSupport.CountOperatorKind.OperatorNotEqual)
            Case AddInSupport.PropertyKind.None
        End Select

        If combo.Items.Count > 0 Then
            application.ThemeManager.SetComboBoxEnabled(combo, True)
        Else
            application.ThemeManager.SetComboBoxEnabled(combo, False)
        End If
    End Sub

    ''' <summary>
    ''' Width is fixed at 80 pixels. No and Yes are always added, in that order, and Ask is appended
    ''' only in IncludeAsk mode. No is selected as a fallback, then the loop selects the entry whose
    ''' Kind equals value. Example: value Ask without IncludeAsk finds no match, so No stays
    ''' selected.
    ''' </summary>
    Friend Shared Sub FillYesNoOptions(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal display As Definitions.YesNoAskMode, ByVal value As AddInSupport.YesNoValue)
        combo.Width = 80
        combo.Items.Clear()
        combo.Items.Add(New TypedNameEntry(application.GetString("TextNo"), AddInSupport.YesNoValue.No))
        combo.Items.Add(New TypedNameEntry(application.GetString("TextYes"), AddInSupport.YesNoValue.Yes))
        If display = Definitions.YesNoAskMode.IncludeAsk Then
            combo.Items.Add(New TypedNameEntry(application.GetString("TextAsk"), AddInSupport.YesNoValue.Ask))
        End If
        combo.SelectedIndex = 0

        Dim item As TypedNameEntry
        For Each item In combo.Items
            If item.Kind = value Then
                combo.SelectedItem = item
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Compares the ToString text of both sides, so it works for any item type, plain strings
    ''' included. Both arguments must be non-null.
    ''' </summary>
    Friend Shared Function TextEquals(ByVal item As Object, ByVal value As Object) As Boolean
        Return item.ToString = value.ToString
    End Function

    ''' <summary>
    ''' Used by SelectByFlags. The item must be a LanguageNameMap, as FillFlagOptions adds, and the
    ''' value an ExecutionFlags. They match when the map's Language equals that flag.
    ''' </summary>
    Friend Shared Function FlagEquals(ByVal item As Object, ByVal value As Object) As Boolean
        Dim ms As LanguageNameMap, t As ExecutionFlags
        ms = CType(item, LanguageNameMap)
        t = CType(value, ExecutionFlags)
        Return (ms.Language = t)
    End Function

    ''' <summary>
    ''' Uses the shared Object.Equals on the pair's stored value, so boxed enums compare by type and
    ''' value. An item holding ConditionsOperator.Any matches a boxed ConditionsOperator.Any but not
    ''' a plain integer.
    ''' </summary>
    Friend Shared Function ItemDataEquals(ByVal item As Object, ByVal value As Object) As Boolean
        Dim objItemData As NameValuePair = CType(item, NameValuePair)
        Return Equals(objItemData.Value, value)
    End Function

    ''' <summary>
    ''' Same as ItemDataEquals but on the entry's Name, so value must equal the name by
    ''' Object.Equals rather than by ToString text.
    ''' </summary>
    Friend Shared Function ItemNameEquals(ByVal item As Object, ByVal value As Object) As Boolean
        Dim objItemData As NameValuePair = CType(item, NameValuePair)
        Return Equals(objItemData.Name, value)
    End Function

    Friend Shared Function SelectByStringValue(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal caption As String, ByVal value As String, ByVal behavior As Definitions.CommandBarLookupError) As Boolean
        Return SelectMatchingItem(application, combo, caption, value, AddressOf TextEquals, behavior)
    End Function

    ''' <summary>
    ''' The selection is cleared first, so on a miss the box is left with SelectedIndex -1 rather
    ''' than the previous choice. The first item the comparer accepts wins. On a miss with
    ''' ShowMessage behavior, a warning naming the value and the caption (passed through
    ''' RemoveAccelerators) is shown, and focus returns to the box if it can take it. Returns
    ''' whether a match was found.
    ''' </summary>
    Friend Shared Function SelectMatchingItem(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal caption As String, ByVal value As Object, ByVal comparer As MatchPredicate, ByVal behavior As Definitions.CommandBarLookupError) As Boolean
        Dim result As Boolean = False
        combo.SelectedIndex = -1
        For i As Integer = 0 To combo.Items.Count - 1
            Dim current As Object = combo.Items.Item(i)
            If comparer(current, value) Then
                combo.SelectedIndex = i
                result = True
                Exit For
            End If
        Next

        If (Not result AndAlso behavior = Definitions.CommandBarLookupError.ShowMessage) Then
            Dim userMessage As String = application.GetString("MsgItemNotFound", value.ToString(), StringHelpers.RemoveAccelerators(caption))
            application.ShowMessage(userMessage, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            If combo.CanFocus Then combo.Focus()
        End If

        Return result
    End Function

    Friend Shared Function SelectByFlags(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal caption As String, ByVal value As ExecutionFlags, ByVal behavior As Definitions.CommandBarLookupError) As Boolean
        Return SelectMatchingItem(application, combo, caption, value, AddressOf FlagEquals, behavior)
    End Function

    Friend Shared Function SelectByObjectValue(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal caption As String, ByVal value As Object, ByVal behavior As Definitions.CommandBarLookupError) As Boolean
        Return SelectMatchingItem(application, combo, caption, value, AddressOf ItemDataEquals, behavior)
    End Function

    Friend Shared Function SelectByText(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal caption As String, ByVal value As String, ByVal behavior As Definitions.CommandBarLookupError) As Boolean
        Return SelectMatchingItem(application, combo, caption, value, AddressOf ItemNameEquals, behavior)
    End Function

    ''' <summary>
    ''' Checks only that some item is selected, so an empty box, or one cleared by a failed
    ''' SelectMatchingItem, fails. On failure it shows the mandatory-field message with the cleaned
    ''' caption and focuses the box.
    ''' </summary>
    Friend Shared Function RequireSelection(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal caption As String) As Boolean
        Dim result As Boolean = False

        If combo.SelectedIndex <> -1 Then result = True

        If Not result Then
            Dim softLabel As String = StringHelpers.RemoveAccelerators(caption)
            application.ShowMessage(application.GetString("MsgMandatoryField", softLabel), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            combo.Focus()
        End If

        Return result
    End Function

    ''' <summary>
    ''' Adds each installed font family name as a plain string, in the collection's order. The Using
    ''' block disposes the collection after the names are copied. The first name is selected when
    ''' any exist.
    ''' </summary>
    Friend Shared Sub FillInstalledFonts(ByVal combo As ComboBox)
        combo.Items.Clear()
        Using fonts As New Drawing.Text.InstalledFontCollection
            Dim f As Drawing.FontFamily
            For Each f In fonts.Families
                combo.Items.Add(f.Name)
            Next
        End Using
        If combo.Items.Count > 0 Then
            combo.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Items follow the host's FilterMode. StartWithWildcards gives the start-with text followed by
    ''' the wildcard label, while StartWith gives only the start-with text. Index 0 is then
    ''' selected.
    ''' </summary>
    Friend Shared Sub FillWildcardOptions(ByVal application As AddInHost, ByVal combo As ComboBox)
        combo.Items.Clear()
        Select Case application.FilterMode
            Case Definitions.FilterMode.StartWithWildcards
                combo.Items.Insert(0, application.StartWithText)
                combo.Items.Insert(1, application.GetString("TextWildcards"))
            Case Definitions.FilterMode.StartWith
                combo.Items.Insert(0, application.StartWithText)
        End Select
        combo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Adds one LanguageNameMap per bit set in mask, in the fixed order Option1, Option4, Option2,
    ''' Option8, Option32, Option16 rather than bit order. For example, mask Option2 Or Option4
    ''' lists Option4 first. These are the items FlagEquals expects.
    ''' </summary>
    Friend Shared Sub FillFlagOptions(ByVal application As AddInHost, ByVal combo As ComboBox, ByVal mask As ExecutionFlags)
        combo.Items.Clear()
        If (mask And ExecutionFlags.Option1) <> 0 Then combo.Items.Add(New LanguageNameMap(application, ExecutionFlags.Option1))
        If (mask And ExecutionFlags.Option4) <> 0 Then combo.Items.Add(New LanguageNameMap(application, ExecutionFlags.Option4))
        If (mask And ExecutionFlags.Option2) <> 0 Then combo.Items.Add(New LanguageNameMap(application, ExecutionFlags.Option2))
        If (mask And ExecutionFlags.Option8) <> 0 Then combo.Items.Add(New LanguageNameMap(application, ExecutionFlags.Option8))
        If (mask And ExecutionFlags.Option32) <> 0 Then combo.Items.Add(New LanguageNameMap(application, ExecutionFlags.Option32))
        If (mask And ExecutionFlags.Option16) <> 0 Then combo.Items.Add(New LanguageNameMap(application, ExecutionFlags.Option16))

        combo.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Signature shared by the four equality functions. SelectMatchingItem calls it with each combo
    ''' item first and the sought value second.
    ''' </summary>
    Friend Delegate Function MatchPredicate(ByVal item As Object, ByVal value As Object) As Boolean

#End Region

End Class
