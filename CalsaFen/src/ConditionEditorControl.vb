''' <summary>
''' A user control used to edit a condition: property, operator and value
''' </summary>
Friend Class ConditionEditorControl

    Private m_addin As AddInHost
    ' The property kind of the condition
    Private m_propertyKind As AddInSupport.PropertyKind = AddInSupport.PropertyKind.Unknown
    ' The currently selected operator
    Private m_operator As AddInSupport.CountOperatorKind = AddInSupport.CountOperatorKind.OperatorNone
    Private m_editFlags As Definitions.EditFlags
    Private m_listViewHandler As CheckedListViewHandler

    ''' <summary>
    ''' The designer-generated InitializeComponent call creates the child controls. LoadProperty
    ''' must run after construction and before any other member, because the other members use
    ''' m_addin and m_listViewHandler.
    ''' </summary>
    Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' User control initialization
    ''' </summary>
    Friend Sub LoadProperty(ByVal addin As AddInHost, _
                            ByVal target As String, _
                            ByVal flags As Definitions.ConditionFlags)

        ' m_addin is stored first because ResetValueControl, the list view handler and SetLabels
        ' below all rely on it, and later members use it without a null check.
        m_addin = addin

        ' Edit flags start from None on every load. They become Restricted as soon as any
        ' condition flag is passed. SetOperatorControlValue starts from this value each time it
        ' recomputes the editor flags.
        m_editFlags = Definitions.EditFlags.None
        If flags <> Definitions.ConditionFlags.None Then
            m_editFlags = m_editFlags Or Definitions.EditFlags.Restricted
        End If

        Me.ColorSelectorValue.SetImageManager(addin)

        ' The multi-value editor gets the same host and target as the list view handler below, so
        ' string values and column-list values work from the same context.
        Me.MultiValueEditor.BindContext(addin, target)

        MultiValueEditor.SetValueSource(flags)

        ' Starts with only the empty text box visible and the description labels cleared, before
        ' any property is chosen.
        ResetValueControl()

        ' Set the number of items shown in the drop-down lists
        ComboBoxHelper2.SetDropDownItemCount(Me.ComboBoxPropertyName, 20)
        ' The same item count of 20 is used for all three drop-downs, so they open with the same
        ' height.
        ComboBoxHelper2.SetDropDownItemCount(Me.ComboBoxOperator, 20)
        ComboBoxHelper2.SetDropDownItemCount(Me.ComboBoxValue, 20)

        ' The handler is created once per load and kept in m_listViewHandler. UnbindValues
        ' releases it, and ApplyCondition switches it between read-only and editable.
        m_listViewHandler = New CheckedListViewHandler(addin, ListViewValues, target, Nothing, Nothing)

        ' Captions are set last because SetLabels reads localized strings through m_addin and also
        ' refreshes the multi-value editor's labels after it has been bound.
        SetLabels()

    End Sub

    ''' <summary>
    ''' Undoes what LoadProperty set up: it clears the editor values, releases the list view handler
    ''' and releases the theme on ListViewValues. m_addin must already be set, since it is used here
    ''' without a check.
    ''' </summary>
    Friend Sub UnbindValues()

        ' Release the internal controls
        MultiValueEditor.ClearValues()

        ' The handler exists only after LoadProperty, so the null check lets this run even when
        ' loading never completed.
        If m_listViewHandler IsNot Nothing Then
            m_listViewHandler.Release()
        End If

        m_addin.ThemeManager.ReleaseListView(Me.ListViewValues)

    End Sub

    ''' <summary>
    ''' Clear the selections of the control
    ''' </summary>
    Friend Sub ClearSelections()

        ' Setting the index to -1 raises SelectedIndexChanged. That handler sees no selected item,
        ' resets m_propertyKind to Unknown and refills the operator list for Unknown.
        ComboBoxPropertyName.SelectedIndex = -1
        ComboBoxOperator.SelectedIndex = -1

        ' Only the multi-value editor is reset here. The numeric, date, color and list controls
        ' keep their contents until a property is chosen again.
        MultiValueEditor.ResetValue()

    End Sub

    ''' <summary>
    ''' Fill the content of the current control from the given condition.
    ''' Populate the Property combo box if propertyItems is not nothing
    ''' </summary>
    ''' <returns>True if sucessful, false otherwise</returns>
    Friend Function ApplyCondition(ByVal condition As ItemCondition, _
                                   ByVal setFocus As Boolean, _
                                   ByVal propertyItems As List(Of PropertyItem)) As Boolean
        ' Starts as True, so when condition is Nothing the call succeeds after only clearing or
        ' refilling the lists.
        Dim result As Boolean = True

        ' With a new property list, FillPropertyList clears both combos and the value control
        ' itself. Without one, the property items are kept unless condition is Nothing, but the
        ' operator list and value control are always cleared.
        If propertyItems IsNot Nothing Then
            ' Set properties list
            FillPropertyList(propertyItems)
        Else
            ' Clear the property names if condition is nothing
            If condition Is Nothing Then
                Me.ComboBoxPropertyName.Items.Clear()
            End If
            Me.ComboBoxOperator.Items.Clear()
            ResetValueControl()
        End If

        If condition IsNot Nothing Then

            ' Selecting the property must come first. When the helper changes the selected index,
            ' ComboBoxPropertyName_SelectedIndexChanged sets m_propertyKind, fills the operator
            ' combo and builds the value control that the next two steps depend on.
            result = SelectComboByItemData(Me.ComboBoxPropertyName, Me.LabelPropertyName.Text, condition.PropertyName)
            ' If the property name is not in the list, the operator and value are left untouched
            ' and the method returns False.
            If result Then
                ' Look for the operator in combo
                result = ComboBoxHelper2.SelectByObjectValue(Me.m_addin, ComboBoxOperator, Me.LabelOperator.Text, condition.ComparisonOperator, Definitions.CommandBarLookupError.ExactMatch)
                ' SetValueInControl throws instead of returning False. So this method returns
                ' False only when the property or the operator cannot be found.
                If result Then

                    ' Sets the value in control
                    result = SetValueInControl(condition.Values)

                Else
                    ' Operator not in combo anymore, reset the value control
                    ResetValueControl()
                End If

            End If

        End If

        ' The setFocus argument drives both the list view handler's read-only state and, when
        ' True, the disabling of every child control. When it is False, the handler is made
        ' editable again but the controls are not re-enabled here. m_listViewHandler must exist,
        ' so LoadProperty has to have run.
        m_listViewHandler.SetReadOnly(setFocus)
        If setFocus Then
            m_addin.ThemeManager.SetControlsEnabled(Me.Controls, False)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Write the content of the current control to the given condition
    ''' </summary>
    ''' <returns>True if sucessful, false otherwise</returns>
    Friend Function CommitCondition(ByVal condition As ItemCondition) As Boolean

        ' Stays False, and the condition is left unmodified, when validation fails or no property
        ' is selected.
        Dim result As Boolean = False
        Dim selectedProperty As PropertyItem

        ' Validation runs before anything is written. A failing Single, Double or Decimal parse
        ' shows a message and leaves the condition as it was.
        If Me.IsValueControlValid() Then

            ' The property combo holds PropertyItem objects added by FillPropertyList, so the cast
            ' returns the item itself rather than its display text.
            selectedProperty = CType(ComboBoxPropertyName.SelectedItem, PropertyItem)
            If Not selectedProperty Is Nothing Then
                ' Populate property attributes
                condition.PropertyName = selectedProperty.Name
                ' Name, Key and PropertyKind are copied together, so the condition stays
                ' consistent with the item the value control was built from.
                condition.PropertyPath = selectedProperty.Key
                condition.PropertyKind = selectedProperty.PropertyKind

                ' Populate operator
                condition.ComparisonOperator = GetSelectedOperator()

                ' Set the value from the current UI value control
                SetConditionValue(condition)

                ' Reaching this line means the value was written too. SetConditionValue can still
                ' throw on a cast, which would propagate to the caller.
                result = True

            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' Set the list of properties in the list
    ''' </summary>
    Friend Sub FillPropertyList(ByVal propertyItems As List(Of PropertyItem))

        ' The operator list and value control depend on the chosen property. They are cleared with
        ' it so no stale operator or value survives a list change.
        ComboBoxPropertyName.Items.Clear()
        ComboBoxOperator.Items.Clear()
        ResetValueControl()

        ' Init property kind
        m_propertyKind = AddInSupport.PropertyKind.Unknown

        ' Populate properties names combo box
        If propertyItems IsNot Nothing Then
            ' Items are added in the given order. Duplicate entries are added as they come.
            For Each item As PropertyItem In propertyItems
                ComboBoxPropertyName.Items.Add(item)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reset the value control to an initial state
    ''' </summary>
    Private Sub ResetValueControl()

        ' Every value control is hidden first, so the plain text box ends up as the only visible
        ' one.
        HideValueControls()

        TextBoxValue.Text = ""
        TextBoxValue.Visible = True
        LabelPropertyKindDescription.Text = ""
        LabelPropertyDescription.Text = ""

    End Sub

    ''' <summary>
    ''' Called on each property change. It clears the remembered operator so SetOperatorControlValue
    ''' does not keep a multi-value mode from an operator that may not apply to the new kind.
    ''' </summary>
    Private Sub SetProperty(ByVal kind As AddInSupport.PropertyKind)

        ' Reset the operator
        m_operator = AddInSupport.CountOperatorKind.OperatorNone

        ' Populate operator list
        ComboBoxHelper2.FillByCategory(m_addin, ComboBoxOperator, kind)

    End Sub

    ''' <summary>
    ''' Hide all the value controls
    ''' </summary>
    Private Sub HideValueControls()

        ' Exactly one of these controls is made visible again by SetControlFromPropertyKind or
        ' ResetValueControl.
        MultiValueEditor.Visible = False
        TextBoxValue.Visible = False
        ComboBoxValue.Visible = False
        ListViewValues.Visible = False
        NumericUpDownValue.Visible = False
        DateTimePickerValue.Visible = False
        ColorSelectorValue.Visible = False

    End Sub

    ''' <summary>
    ''' Chooses and prepares the single value control matching the property kind. SetValueInControl
    ''' and SetConditionValue later read from that same control for the same kind, so the three
    ''' Select Case blocks must cover the kinds in step.
    ''' </summary>
    Private Sub SetControlFromPropertyKind(ByVal item As PropertyItem)

        Dim nameValue As NameValuePair
        Dim listItem As NameValueListItem
        Dim colorValue As Color

        HideValueControls()

        ' A kind with no matching Case leaves every value control hidden.
        Select Case item.PropertyKind

            Case AddInSupport.PropertyKind.String
                MultiValueEditor.Visible = True

            Case AddInSupport.PropertyKind.Byte
                ' Minimum and Maximum are set before Value, so the start value of 1 is always
                ' within range. The range also keeps committed values inside what the CByte to
                ' CULng casts in SetConditionValue accept. For example, a Byte property allows 0
                ' to 255.
                NumericUpDownValue.Minimum = Decimal.Zero
                NumericUpDownValue.Maximum = Byte.MaxValue
                NumericUpDownValue.Value = Decimal.One
                NumericUpDownValue.Visible = True

            Case AddInSupport.PropertyKind.SByte
                NumericUpDownValue.Minimum = SByte.MinValue
                NumericUpDownValue.Maximum = SByte.MaxValue
                NumericUpDownValue.Value = Decimal.One
                NumericUpDownValue.Visible = True

            Case AddInSupport.PropertyKind.Int16
                NumericUpDownValue.Minimum = Int16.MinValue
                NumericUpDownValue.Maximum = Int16.MaxValue
                NumericUpDownValue.Value = Decimal.One
                NumericUpDownValue.Visible = True

            Case AddInSupport.PropertyKind.UInt16
                NumericUpDownValue.Minimum = UInt16.MinValue
                NumericUpDownValue.Maximum = UInt16.MaxValue
                NumericUpDownValue.Value = Decimal.One
                NumericUpDownValue.Visible = True

            Case AddInSupport.PropertyKind.Int32
                NumericUpDownValue.Minimum = Int32.MinValue
                NumericUpDownValue.Maximum = Int32.MaxValue
                NumericUpDownValue.Value = Decimal.One
                NumericUpDownValue.Visible = True

            Case AddInSupport.PropertyKind.UInt32
                NumericUpDownValue.Minimum = UInt32.MinValue
                NumericUpDownValue.Maximum = UInt32.MaxValue
                NumericUpDownValue.Value = Decimal.One
                NumericUpDownValue.Visible = True

            Case AddInSupport.PropertyKind.Int64
                NumericUpDownValue.Minimum = Int64.MinValue
                NumericUpDownValue.Maximum = Int64.MaxValue
                NumericUpDownValue.Value = Decimal.One
                NumericUpDownValue.Visible = True

            ' UInt64.MaxValue (18446744073709551615) fits in Decimal, so the full unsigned range
            ' can be used as the maximum.
            Case AddInSupport.PropertyKind.UInt64
                NumericUpDownValue.Minimum = UInt64.MinValue
                NumericUpDownValue.Maximum = UInt64.MaxValue
                NumericUpDownValue.Value = Decimal.One
                NumericUpDownValue.Visible = True

            Case AddInSupport.PropertyKind.Single, _
                 AddInSupport.PropertyKind.Double, _
                 AddInSupport.PropertyKind.Decimal
                ' Floating-point and decimal values are typed as text. They are parsed only in
                ' IsValueControlValid and SetConditionValue.
                TextBoxValue.Text = ""
                TextBoxValue.Visible = True

            Case AddInSupport.PropertyKind.Enum
                ' Fill combo box with enum values
                ComboBoxValue.Items.Clear()
                ' Each NameValuePair becomes a combo item, so SetConditionValue can read back both
                ' its Name and Value.
                If item.PropertyValueCollection IsNot Nothing Then
                    For Each nameValue In item.PropertyValueCollection
                        ComboBoxValue.Items.Add(nameValue)
                    Next
                End If
                ' The first enum value is preselected, so a commit without user interaction still
                ' stores a value instead of leaving the single value empty.
                If Me.ComboBoxValue.Items.Count > 0 Then
                    ComboBoxValue.SelectedIndex = 0
                End If
                ComboBoxValue.Visible = True

            Case AddInSupport.PropertyKind.DateTime
                DateTimePickerValue.Visible = True

            Case AddInSupport.PropertyKind.kPTColumnWindowSizingColumnList, _
                 AddInSupport.PropertyKind.kPTColumnList

                ' Both lists are filled from the same collection, but only the list view is shown
                ' for these kinds. The combo box is filled and preselected while staying hidden.
                ComboBoxValue.Items.Clear()
                ListViewValues.Items.Clear()
                If item.PropertyValueCollection IsNot Nothing Then
                    For Each nameValue In item.PropertyValueCollection
                        ComboBoxValue.Items.Add(nameValue)

                        ' Each row wraps its NameValuePair. SetValueInControl checks rows against
                        ' stored values, and SetConditionValue turns checked rows into
                        ' PropertyValue entries.
                        listItem = New NameValueListItem(nameValue)
                        ListViewValues.Items.Add(listItem)
                        If item.ValuesHeaderKey <> "TextNone" Then
                            ' The second column shows the pair's Value as text, matching the two
                            ' columns built when the property was selected.
                            listItem.SubItems.Add(listItem.GetNameValue().Value.ToString)
                        End If
                    Next
                    ' Columns are sized only after all rows are added, so the widths fit the
                    ' longest text.
                    ListViewHelper.AutoSizeColumns(Me.ListViewValues)
                End If
                If Me.ComboBoxValue.Items.Count > 0 Then
                    ComboBoxValue.SelectedIndex = 0
                End If
                ListViewValues.Visible = True

            Case AddInSupport.PropertyKind.Color
                ' colorValue is never assigned in this method, so it holds the default Color,
                ' Color.Empty.
                ColorSelectorValue.SelectedColor = colorValue
                ColorSelectorValue.Visible = True

            Case AddInSupport.PropertyKind.Unknown
                ' Empty value
                TextBoxValue.Text = ""
                TextBoxValue.Visible = True

        End Select

    End Sub

    ''' <summary>
    ''' Select the item of the combo box with the given value
    ''' </summary>
    Private Function SelectComboByItemData(ByVal combo As ComboBox, _
                                           ByVal enumText As String, _
                                           ByVal value As String) As Boolean

        Dim result As Boolean

        ' ExactMatch is passed to the helper, and the caption text goes along with the combo and
        ' the searched value.
        result = ComboBoxHelper2.SelectByStringValue(Me.m_addin, combo, enumText, value, Definitions.CommandBarLookupError.ExactMatch)

        Return result

    End Function

    ''' <summary>
    ''' Show the given value in the value control
    ''' </summary>
    Private Function SetValueInControl(ByVal value As PropertyValueSet) As Boolean

        ' Every case that cannot show the value leaves this False, and the check after the Select
        ' turns that into an exception.
        Dim result As Boolean = False
        Dim byteValue As Byte
        Dim dateValue As Date
        Dim intValue As Int32
        Dim longValue As Int64
        Dim colorValue As Color
        Dim listItem As NameValueListItem
        Dim selected As Boolean
        ' The single value is read before the Select for every kind, including the column-list
        ' kinds that use MultipleValues. So value and its SingleValue must never be Nothing.
        Dim objectValue As Object = value.SingleValue.Value

        Select Case Me.m_propertyKind

            Case AddInSupport.PropertyKind.String
                MultiValueEditor.ApplyItem(value, Definitions.EditMode.AllowPartialOnly)
                result = True

            ' Numeric kinds accept a missing value only by failing. A Nothing value leaves result
            ' False and ends in the exception below. A value outside the control's range makes the
            ' NumericUpDown assignment throw.
            Case AddInSupport.PropertyKind.Byte
                If objectValue IsNot Nothing Then
                    byteValue = CByte(objectValue)
                    NumericUpDownValue.Value = byteValue
                    result = True
                End If

            Case AddInSupport.PropertyKind.SByte
                If objectValue IsNot Nothing Then
                    Dim sbytevalue As SByte = CSByte(objectValue)
                    NumericUpDownValue.Value = sbytevalue
                    result = True
                End If

            Case AddInSupport.PropertyKind.Int16
                If objectValue IsNot Nothing Then
                    Dim shortValue As Short = CShort(objectValue)
                    NumericUpDownValue.Value = shortValue
                    result = True
                End If

            Case AddInSupport.PropertyKind.UInt16
                If objectValue IsNot Nothing Then
                    Dim ushortValue As UShort = CUShort(objectValue)
                    NumericUpDownValue.Value = ushortValue
                    result = True
                End If

            Case AddInSupport.PropertyKind.Int32
                If objectValue IsNot Nothing Then
                    intValue = CInt(objectValue)
                    NumericUpDownValue.Value = intValue
                    result = True
                End If

            Case AddInSupport.PropertyKind.UInt32
                If objectValue IsNot Nothing Then
                    Dim uintValue As UInt32 = CUInt(objectValue)
                    NumericUpDownValue.Value = uintValue
                    result = True
                End If

            Case AddInSupport.PropertyKind.Int64
                If objectValue IsNot Nothing Then
                    longValue = CLng(objectValue)
                    NumericUpDownValue.Value = longValue
                    result = True
                End If

            Case AddInSupport.PropertyKind.UInt64
                If objectValue IsNot Nothing Then
                    Dim ulongValue As UInt64 = CULng(objectValue)
                    NumericUpDownValue.Value = ulongValue
                    result = True
                End If

            ' Single, Double and Decimal are shown through ToString, which uses the current
            ' culture. This matches the culture-dependent Parse calls used when reading the text
            ' back.
            Case AddInSupport.PropertyKind.Single
                If objectValue IsNot Nothing Then
                    TextBoxValue.Text = objectValue.ToString
                    result = True
                End If

            Case AddInSupport.PropertyKind.Double
                If objectValue IsNot Nothing Then
                    TextBoxValue.Text = objectValue.ToString
                    result = True
                End If

            Case AddInSupport.PropertyKind.Decimal
                If objectValue IsNot Nothing Then
                    TextBoxValue.Text = objectValue.ToString
                    result = True
                End If

            Case AddInSupport.PropertyKind.Enum
                If objectValue IsNot Nothing Then
                    ' The result comes from the helper's exact lookup, so an enum value that is no
                    ' longer in the list makes this fail and throws below.
                    result = ComboBoxHelper2.SelectByObjectValue(Me.m_addin, Me.ComboBoxValue, Me.LabelValue.Text, objectValue, Definitions.CommandBarLookupError.ExactMatch)
                End If

            Case AddInSupport.PropertyKind.DateTime
                If objectValue IsNot Nothing Then
                    dateValue = CDate(objectValue)
                    Me.DateTimePickerValue.Value = dateValue
                    result = True
                End If

            Case AddInSupport.PropertyKind.kPTColumnWindowSizingColumnList, _
                 AddInSupport.PropertyKind.kPTColumnList

                ' Every row is set, checked or unchecked, so checks left over from an earlier
                ' condition are cleared.
                For Each listItem In Me.ListViewValues.Items
                    selected = IsInMultiValueCollection(value.MultipleValues, listItem.GetNameValue().Value)
                    listItem.Checked = selected
                Next
                ' In Local run mode, the number of checked rows must equal the number of stored
                ' values. For example, 3 stored values with only 2 present in the list leaves 2
                ' rows checked, and the exception is thrown.
                If m_addin.RunMode = Definitions.CommandDefinition.Local AndAlso _
                    value.MultipleValues.Count <> Me.ListViewValues.CheckedItems.Count Then
                    Throw New ApplicationException("objPropertyValue.MultipleValues.Count <> Me.ListViewValues.CheckedItems.Count")
                End If
                result = True

            Case AddInSupport.PropertyKind.Color
                ' The type test requires an actual Color. Nothing or any other type leaves result
                ' False and leads to the exception.
                If TypeOf objectValue Is Color Then
                    colorValue = CType(objectValue, Color)
                    ColorSelectorValue.SelectedColor = colorValue
                    result = True
                End If

            ' Unknown never sets result, so reaching this case with Unknown always ends in the
            ' exception below.
            Case AddInSupport.PropertyKind.Unknown
                ' Nothing to do

        End Select

        If result = False Then
            Dim msg As String
            ' The message reports the kind and the value, showing "(null)" when there is no value.
            If objectValue Is Nothing Then
                msg = "(null)"
            Else
                msg = objectValue.ToString
            End If
            Throw New ApplicationException("SetValueInControl failed for PropertyKind " & Me.m_propertyKind.ToString & " and value " & msg)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Check wether the value is in the given collection
    ''' </summary>
    ''' <param name="values">The collection to check</param>
    ''' <param name="value">The value to search</param>
    ''' <returns>True if the value is in the collection, False otherwise</returns>
    Private Function IsInMultiValueCollection(ByVal values As List(Of PropertyValue), ByVal value As Object) As Boolean
        ' Linear search that stops at the first match. An empty list returns False.
        Dim result As Boolean = False
        For Each item As PropertyValue In values
            ' Object.Equals compares boxed values by type as well as value. For example, an Int32
            ' 5 does not match an Int64 5, so stored values must have the same type as the list
            ' rows.
            If Object.Equals(item.Value, value) Then
                result = True
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Set the value held by this control to the given condition
    ''' </summary>
    Private Sub SetConditionValue(ByVal condition As ItemCondition)

        Dim listItem As NameValueListItem
        Dim nameValue As NameValuePair
        Dim multipleValueItem As PropertyValue
        Dim valueText As String

        ' Clear the single value
        condition.Values.SingleValue.Value = Nothing
        ' The single value is cleared first, so kinds that set nothing (Unknown, or Enum with no
        ' selection) leave Nothing and "" instead of the previous value.
        condition.Values.SingleValue.Text = ""

        ' Set value depending of the property kind
        Select Case Me.m_propertyKind

            Case AddInSupport.PropertyKind.String
                ' For String properties the editor writes into condition.Values itself, single or
                ' multiple, as its insert mode allows.
                MultiValueEditor.CommitItem(condition.Values)

            Case AddInSupport.PropertyKind.Byte
                ' The NumericUpDown range set in SetControlFromPropertyKind keeps this cast in
                ' range. The text is the cast value's ToString, for example "42".
                Dim byteValue As Byte = CByte(Me.NumericUpDownValue.Value)
                valueText = byteValue.ToString
                condition.Values.SingleValue.Value = byteValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.SByte
                Dim sbyteValue As SByte = CSByte(Me.NumericUpDownValue.Value)
                valueText = sbyteValue.ToString
                condition.Values.SingleValue.Value = sbyteValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.Int16
                Dim shortValue As Int16 = CShort(Me.NumericUpDownValue.Value)
                valueText = shortValue.ToString
                condition.Values.SingleValue.Value = shortValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.UInt16
                Dim ushortValue As UInt16 = CUShort(Me.NumericUpDownValue.Value)
                valueText = ushortValue.ToString
                condition.Values.SingleValue.Value = ushortValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.Int32
                Dim integerValue As Int32 = CInt(Me.NumericUpDownValue.Value)
                valueText = integerValue.ToString
                condition.Values.SingleValue.Value = integerValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.UInt32
                Dim uintegerValue As UInt32 = CUInt(Me.NumericUpDownValue.Value)
                valueText = uintegerValue.ToString
                condition.Values.SingleValue.Value = uintegerValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.Int64
                Dim longValue As Int64 = CLng(Me.NumericUpDownValue.Value)
                valueText = longValue.ToString
                condition.Values.SingleValue.Value = longValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.UInt64
                Dim ulongValue As UInt64 = CULng(Me.NumericUpDownValue.Value)
                valueText = ulongValue.ToString
                condition.Values.SingleValue.Value = ulongValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.Single
                ' Parse runs again here after IsValueControlValid. The stored text is the raw
                ' input, not the reformatted number: "1.50" is stored with text "1.50" and value
                ' 1.5.
                Dim singleValue As System.Single = Single.Parse(Me.TextBoxValue.Text)
                valueText = Me.TextBoxValue.Text
                condition.Values.SingleValue.Value = singleValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.Double
                Dim doubleValue As System.Double = Double.Parse(Me.TextBoxValue.Text)
                valueText = Me.TextBoxValue.Text
                condition.Values.SingleValue.Value = doubleValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.Decimal
                Dim decimalValue As System.Decimal = Decimal.Parse(Me.TextBoxValue.Text)
                valueText = Me.TextBoxValue.Text
                condition.Values.SingleValue.Value = decimalValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.Enum
                ' With no enum item selected, the single value stays as cleared above.
                If Me.ComboBoxValue.SelectedItem IsNot Nothing Then
                    nameValue = CType(Me.ComboBoxValue.SelectedItem, NameValuePair)
                    Dim value As Object = nameValue.Value
                    valueText = nameValue.Name
                    condition.Values.SingleValue.Value = value
                    condition.Values.SingleValue.Text = valueText
                End If

            Case AddInSupport.PropertyKind.DateTime
                Dim dateValue As Date = DateTimePickerValue.Value
                ' The text keeps only the short date, while Value keeps the picker's full date and
                ' time.
                valueText = Me.DateTimePickerValue.Value.ToShortDateString
                condition.Values.SingleValue.Value = dateValue
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.kPTColumnWindowSizingColumnList, _
                 AddInSupport.PropertyKind.kPTColumnList

                ' The list is rebuilt from scratch in list view order, which is ascending when
                ' sorting was switched on for column lists. Unchecked rows are dropped.
                condition.Values.MultipleValues.Clear()

                For Each listItem In ListViewValues.Items
                    If listItem.Checked Then
                        ' Set the value
                        nameValue = listItem.GetNameValue()
                        ' Each checked row becomes a new PropertyValue with the row's Name as text
                        ' and its Value as value.
                        multipleValueItem = New PropertyValue(m_addin)
                        multipleValueItem.Text = nameValue.Name
                        multipleValueItem.Value = nameValue.Value
                        condition.Values.MultipleValues.Add(multipleValueItem)
                    End If
                Next

            Case AddInSupport.PropertyKind.Color
                Dim colorValue As System.Drawing.Color = ColorSelectorValue.SelectedColor
                Dim value As Object = colorValue
                ' An empty color is stored as Color.Empty with empty text. Otherwise the text is
                ' the color's Name, and ToString is used only when Name is empty.
                If colorValue.IsEmpty Then
                    valueText = ""
                Else
                    valueText = colorValue.Name
                    If valueText = "" Then
                        valueText = colorValue.ToString
                    End If
                End If
                condition.Values.SingleValue.Value = value
                condition.Values.SingleValue.Text = valueText

            Case AddInSupport.PropertyKind.Unknown
                ' Nothing to do
        End Select

    End Sub

    ''' <summary>
    ''' Check wether the current value control is valid
    ''' </summary>
    Private Function IsValueControlValid() As Boolean

        ' Stays False unless both combos have a selection and, for the numeric text kinds, the
        ' text parses.
        Dim result As Boolean = False

        ' AndAlso stops at the first failed check, so the operator check runs only once a property
        ' is selected. The label captions are passed with their accelerator markers removed.
        If ComboBoxHelper2.RequireSelection(Me.m_addin, ComboBoxPropertyName, StringHelpers.RemoveAccelerators(LabelPropertyName.Text)) AndAlso _
           ComboBoxHelper2.RequireSelection(Me.m_addin, ComboBoxOperator, StringHelpers.RemoveAccelerators(LabelOperator.Text)) Then

            ' Check value control
            Select Case Me.m_propertyKind

                ' A color always counts as valid, including Color.Empty.
                Case AddInSupport.PropertyKind.Color
                    result = True

                Case AddInSupport.PropertyKind.Single
                    ' The parsed number is discarded. Only whether Parse throws matters. On
                    ' failure a message names the value field and the focus returns to the text
                    ' box.
                    Try
                        Dim value As Single = Single.Parse(TextBoxValue.Text)
                        result = True
                    Catch ex As Exception
                        m_addin.ShowMessage(m_addin.GetString("MsgInvalidFieldValue", StringHelpers.RemoveAccelerators(LabelValue.Text)), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        TextBoxValue.Focus()
                    End Try

                Case AddInSupport.PropertyKind.Double
                    Try
                        Dim value As Double = Double.Parse(TextBoxValue.Text)
                        result = True
                    Catch ex As Exception
                        m_addin.ShowMessage(m_addin.GetString("MsgInvalidFieldValue", StringHelpers.RemoveAccelerators(LabelValue.Text)), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        TextBoxValue.Focus()
                    End Try

                Case AddInSupport.PropertyKind.Decimal
                    Try
                        Dim value As Decimal = Decimal.Parse(TextBoxValue.Text)
                        result = True
                    Catch ex As Exception
                        m_addin.ShowMessage(m_addin.GetString("MsgInvalidFieldValue", StringHelpers.RemoveAccelerators(LabelValue.Text)), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        TextBoxValue.Focus()
                    End Try

                ' Integer, enum, date, string and list kinds need no extra check, because their
                ' controls can only hold values of the right kind.
                Case Else
                    ' General case
                    result = True

            End Select

        End If

        Return result

    End Function

    ''' <summary>
    ''' Event handler called when the Property combo selected item changes
    ''' </summary>
    Private Sub ComboBoxPropertyName_SelectedIndexChanged(ByVal sender As Object, _
                                                          ByVal e As System.EventArgs) Handles ComboBoxPropertyName.SelectedIndexChanged

        Dim propertyKindDescription As String

        ' Errors in this handler are shown through ShowException instead of propagating out of the
        ' event.
        Try

            ' With no selection, the kind falls back to Unknown and the operator list is refilled
            ' for Unknown. The visible value control is left as it was.
            If Me.ComboBoxPropertyName.SelectedItem Is Nothing Then
                m_propertyKind = AddInSupport.PropertyKind.Unknown
                Me.LabelPropertyKindDescription.Text = ""
                Me.LabelPropertyDescription.Text = ""
                SetProperty(AddInSupport.PropertyKind.Unknown)
                Return
            End If

            Dim selectedProperty As PropertyItem = CType(ComboBoxPropertyName.SelectedItem, PropertyItem)

            ' Set the property description
            propertyKindDescription = FilterHelper.GetTypeName(Me.m_addin, selectedProperty.PropertyKind)
            Me.LabelPropertyKindDescription.Text = "(" & propertyKindDescription & ")"
            Me.LabelPropertyDescription.Text = selectedProperty.Description

            ' Set the property kind and populate operators
            m_propertyKind = selectedProperty.PropertyKind
            ' The operator list must be refilled before the value control is built, and
            ' SetOperatorControlValue runs last so it sees the new kind.
            SetProperty(m_propertyKind)

            ' Sorting
            If selectedProperty.AllowedValueKind = Definitions.ItemAccess.ColumnList Then
                ' Only properties whose allowed value kind is ColumnList show their rows sorted
                ' ascending. Others keep the order of the property's value collection.
                Me.ListViewValues.Sorting = SortOrder.Ascending
            Else
                Me.ListViewValues.Sorting = SortOrder.None
            End If

            ' Columns are rebuilt before SetControlFromPropertyKind adds items. That method adds
            ' the second subitem only when ValuesHeaderKey is not "TextNone", which matches the two columns
            ' made here.
            Me.ListViewValues.Columns.Clear()
            If selectedProperty.ValuesHeaderKey <> "TextNone" Then
                Me.ListViewValues.HeaderStyle = ColumnHeaderStyle.Nonclickable
                Me.ListViewValues.Columns.Add(Me.m_addin.GetString("TextDescription"))
                Me.ListViewValues.Columns.Add(Me.m_addin.GetString(selectedProperty.ValuesHeaderKey))

                Me.m_addin.ThemeManager.ApplyNativeListViewTheme(Me.ListViewValues)
            Else
                Me.ListViewValues.Columns.Add("")
                Me.ListViewValues.HeaderStyle = ColumnHeaderStyle.None
            End If

            ' Set value control
            SetControlFromPropertyKind(selectedProperty)

            ' Recomputes the editor's flags for the new kind. Any multi-value mode from the
            ' previous property is dropped, since m_operator was just reset.
            Me.SetOperatorControlValue()

        Catch ex As Exception
            m_addin.ShowException(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Event handler called when the operator combo selected item changes
    ''' </summary>
    Private Sub ComboBoxOperator_SelectedIndexChanged(ByVal sender As Object, _
                                                      ByVal e As System.EventArgs) Handles ComboBoxOperator.SelectedIndexChanged

        Try
            ' m_operator must be updated before SetOperatorControlValue reads it.
            Me.m_operator = GetSelectedOperator()
            Me.SetOperatorControlValue()
        Catch ex As Exception
            m_addin.ShowException(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Set the edit flags of the multi-value editor depending of the current property kind and operator
    ''' </summary>
    Private Sub SetOperatorControlValue()

        ' Each call starts again from the flags set at load, so MultipleValues is added only while
        ' the current choice warrants it and is removed otherwise.
        Dim flags As Definitions.EditFlags = m_editFlags
        Dim kind As AddInSupport.PropertyKind = m_propertyKind

        ' Multiple values are allowed only for String properties with the "one of" or "not in"
        ' operators. Every other combination keeps the load-time flags.
        If kind = AddInSupport.PropertyKind.String Then
            Select Case m_operator
                Case AddInSupport.CountOperatorKind.OperatorOneOfSelectedValues, _
                     AddInSupport.CountOperatorKind.OperatorNotInSelectedValues
                    flags = m_editFlags Or Definitions.EditFlags.MultipleValues
            End Select
        End If

        Me.MultiValueEditor.SetInsertVisibility(flags)

    End Sub

    ''' <summary>
    ''' Retrieve the currently selected operator in the operator list
    ''' </summary>
    Private Function GetSelectedOperator() As AddInSupport.CountOperatorKind

        Dim operatorKind As AddInSupport.CountOperatorKind

        ' No selection maps to OperatorNone, which is also the value SetProperty resets m_operator
        ' to.
        If ComboBoxOperator.SelectedItem Is Nothing Then
            operatorKind = AddInSupport.CountOperatorKind.OperatorNone
        Else
            Dim operatorItem As NameValuePair = DirectCast(Me.ComboBoxOperator.SelectedItem, NameValuePair)
            ' Operator items must be NameValuePair objects whose Value converts to Integer. Any
            ' other item type makes DirectCast throw.
            operatorKind = CType(CInt(operatorItem.Value), AddInSupport.CountOperatorKind)
        End If

        Return operatorKind

    End Function

    ''' <summary>
    ''' Set the localized captions of the labels
    ''' </summary>
    Private Sub SetLabels()

        FormLayout.SetCaption(Me.LabelPropertyName, m_addin.GetString("TextPropertyName"))
        FormLayout.SetCaption(Me.LabelOperator, m_addin.GetString("TextOperator"))
        FormLayout.SetCaption(Me.LabelValue, m_addin.GetString("TextValue"))
        ' The editor's own labels are refreshed after the captions here, so both use the same
        ' localized strings.
        Me.MultiValueEditor.RefreshLabels()

    End Sub

End Class
