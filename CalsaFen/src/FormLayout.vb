''' <summary>
''' Shared helpers for Windows Forms dialogs: they size and place controls, check mandatory inputs,
''' copy or export the contents of a TreeView or ListView, report missing or duplicate access keys,
''' and build identifier-like names from typed text. The private constructor keeps the class from
''' being instantiated, so every member is called through the class name. Captions flow from
''' SetLocalizedCaption through SetCaption into AutoSizeToText, which recomputes the control width
''' after each text change. The two Require methods share one pattern: on failure they show the
''' host's localized "MsgMandatoryField" message with the field name stripped of accelerators, move
''' focus to the offending control and return False. CheckAccessKeys depends on GetAllControls to
''' flatten the control tree before it inspects captions.
''' </summary>
Friend Class FormLayout

   Private Sub New()
      ' Prevents an instance of the class from being created.
   End Sub

   #Region "AutoSizeToText"

   ' ---------------------------------------------------------------------
   '   Adjust the width of the control depending on the width of the
   '   string it will contain
   ' ---------------------------------------------------------------------

   Friend Shared Sub AutoSizeToText(ByVal pControl As System.Windows.Forms.Control)
      ' Only the width changes; the height is left as it is. The measured text width gets fixed
      ' padding that depends on the control type, covering the check box or radio glyph, the
      ' button border or a plain margin.
      Dim lGraphics As System.Drawing.Graphics
      Dim lSize As System.Drawing.SizeF
      Dim lWidth As Integer
      Dim lNewWidth As Integer
      Dim lButton As System.Windows.Forms.ButtonBase

      ' The Graphics is created from the control itself so that MeasureString uses the control's
      ' device context, and the Using block disposes it as soon as the measurement is done.
      lGraphics = pControl.CreateGraphics()

      Using lGraphics
         lSize = lGraphics.MeasureString(pControl.Text, pControl.Font)
      End Using

      ' CInt rounds the fractional GDI+ width to the nearest integer, for example 57.6 becomes 58,
      ' so a CheckBox ends up 19 + 58 + 3 = 80 pixels wide.
      lWidth = CInt(lSize.Width)

      ' MeasureString is a GDI+ measurement, so button-like controls are switched to GDI+ text
      ' rendering to keep the drawn text the same width as the measured one.
      If TypeOf pControl Is System.Windows.Forms.ButtonBase Then
         lButton = DirectCast(pControl, System.Windows.Forms.ButtonBase)
         lButton.UseCompatibleTextRendering = True
      End If

      If TypeOf pControl Is System.Windows.Forms.CheckBox Then
         lNewWidth = 19 + lWidth + 3
      ElseIf TypeOf pControl Is System.Windows.Forms.RadioButton Then
         lNewWidth = 19 + lWidth + 2
      ElseIf TypeOf pControl Is System.Windows.Forms.Button Then
         lNewWidth = 13 + lWidth + 13
         ' A button with an ImageList gets 20 extra pixels for the image, for example a text width
         ' of 60 gives 13 + 60 + 13 + 20 = 106.
         If lButton.ImageList Is Nothing = False Then
            lNewWidth = lNewWidth + 20
         End If
      Else
         ' Labels and any other control get only a 2-pixel margin on each side.
         lNewWidth = 2 + lWidth + 2
      End If

      pControl.Width = lNewWidth
   End Sub

   #End Region

#Region "Panel"

   ' -------------------------------------------------------------------------
   '   Adjust the size of controls for the header of page
   ' -------------------------------------------------------------------------

   Friend Shared Sub ApplyHeaderLayout(ByVal pPanel As System.Windows.Forms.Panel, _
                                       ByVal pPictureBox As System.Windows.Forms.PictureBox, _
                                       ByVal pLabel As System.Windows.Forms.Label)
      ' The layout is a 48-pixel band docked at the top: a 32-pixel picture with an 8-pixel margin
      ' above and below (8 + 32 + 8 = 48), followed by a label that fills the rest of the width.
      pPanel.Dock = System.Windows.Forms.DockStyle.Top
      pPanel.Height = 48

      ' CenterImage keeps the icon at its natural size, centred in the 32x32 box rather than
      ' stretched.
      pPictureBox.SizeMode = PictureBoxSizeMode.CenterImage

      pPictureBox.Height = 32
      pPictureBox.Width = 32
      pPictureBox.Top = 8
      pPictureBox.Left = 8
      pPictureBox.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left

      ' The label starts at 48, which leaves an 8-pixel gap after the picture (8 + 32 = 40). Its
      ' top of 2 and height of 44 leave 2 pixels above and below inside the 48-pixel panel.
      pLabel.Left = 48
      pLabel.Top = 2
      pLabel.Height = 44
      ' The starting width comes from the panel's current client width with a 2-pixel right
      ' margin. The four-side anchor then keeps the label stretched when the panel is resized.
      pLabel.Width = pPanel.ClientSize.Width - pLabel.Left - 2
      pLabel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
      pLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
      pLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
   End Sub

#End Region

#Region "Other"

   ' -------------------------------------------------------------------------
   '   Size a control to fill its parent, keeping the same margin on
   '   both sides
   ' -------------------------------------------------------------------------

   Friend Shared Sub FillParentSize(ByVal pControl As System.Windows.Forms.Control)
      ' The control's current Left and Top are reused as the right and bottom margins. For
      ' example, a 400x300 parent client area with the control at (10, 8) gives a size of 380x284.
      ' The control must already have a parent.
      pControl.Width = pControl.Parent.ClientSize.Width - 2 * pControl.Left
      pControl.Height = pControl.Parent.ClientSize.Height - 2 * pControl.Top
   End Sub

   ' -------------------------------------------------------------------------
   '   Copy the items of a control to the clipboard
   ' -------------------------------------------------------------------------

   Friend Shared Sub CopyItemsToClipboard(ByVal pCommand As AddInHost, ByVal pControl As System.Windows.Forms.Control)
      ' Only a TreeView with at least one root node, or a ListView with at least one item, is
      ' copied. Any other control, or an empty one, leaves the clipboard untouched.
      Dim lPopulated As Boolean = False
      Dim lTreeView As System.Windows.Forms.TreeView
      Dim lListView As System.Windows.Forms.ListView

      If TypeOf pControl Is System.Windows.Forms.TreeView Then
         lTreeView = DirectCast(pControl, System.Windows.Forms.TreeView)
         If lTreeView.Nodes.Count > 0 Then lPopulated = True
      ElseIf TypeOf pControl Is System.Windows.Forms.ListView Then
         lListView = DirectCast(pControl, System.Windows.Forms.ListView)
         If lListView.Items.Count > 0 Then lPopulated = True
      End If

      If lPopulated Then
         Dim lText As String

         Cursor.Current = Cursors.WaitCursor

         ' Tree nodes are flattened by TreeViewHelper starting at level 1, and list items by
         ' ListViewHelper. The resulting text is then handed to FilterHelper for the clipboard.
         If lTreeView Is Nothing = False Then
            TreeViewHelper.AppendNodeTextTree(lTreeView.Nodes, 1, lText)
         ElseIf lListView Is Nothing = False Then
            lText = ListViewHelper.ExportToText(lListView)
         End If

         FilterHelper.CopyToClipboard(pCommand, lText)

         Cursor.Current = Cursors.Default
      End If
   End Sub

   ' -------------------------------------------------------------------------
   '   Export the items of a control to a text file and open it
   ' -------------------------------------------------------------------------

   Friend Shared Sub ExportItemsToFile(ByVal pCommand As AddInHost, _
                                       ByVal pHwnd As IntPtr, _
                                       ByVal pControl As System.Windows.Forms.Control)
      Dim lTreeView As System.Windows.Forms.TreeView
      Dim lListView As System.Windows.Forms.ListView
      Dim lFileName As String
      Dim lFilter As String
      Dim lStream As System.IO.StreamWriter
      Dim lDefaultFileName As String

      ' A control that is neither a TreeView nor a ListView passes this check, but nothing is
      ' written for it because both typed references stay Nothing.
      If pControl Is Nothing Then Exit Sub

      If TypeOf pControl Is System.Windows.Forms.TreeView Then
         lTreeView = DirectCast(pControl, System.Windows.Forms.TreeView)
      ElseIf TypeOf pControl Is System.Windows.Forms.ListView Then
         lListView = DirectCast(pControl, System.Windows.Forms.ListView)
      End If

      ' Ask for the name of the file to write
      lFilter = pCommand.GetString("TextTextFiles")
      ' The save dialog gets a preset file name only when unit testing is enabled; otherwise no
      ' default name is offered.
      lDefaultFileName = ""
      If pCommand.IsUnitTestingEnabled = AddInSupport.TestingMode.Enabled Then
         lDefaultFileName = "UnitTesting.txt"
      End If

      lFileName = FileHelper.AskSaveFileName(pCommand, pHwnd, "", "", lFilter, lDefaultFileName)
      ' An empty file name means the save dialog was cancelled, so nothing is created or opened.
      If lFileName = "" Then Exit Sub

      ' The Finally block restores the default cursor even if creating or writing the file throws.
      Try
         Cursor.Current = Cursors.WaitCursor

         ' Copy the control into the file
         lStream = FileHelper.CreateTextFile(pCommand, lFileName, Definitions.ErrorPolicy.ShowMessage)
         ' CreateTextFile is called with the ShowMessage policy; a Nothing stream means the file
         ' could not be created, and nothing is written.
         If lStream Is Nothing = False Then
            If lTreeView Is Nothing = False Then
               ' A tree is written node by node to the stream starting at level 1, while a list is
               ' first rendered as one text block and then written in a single call.
               TreeViewHelper.WriteNodesToStream(pCommand, lTreeView.Nodes, lStream, 1)
            ElseIf lListView Is Nothing = False Then
               Dim lText As String
               lText = ListViewHelper.ExportToText(lListView)
               FileHelper.WriteLine(pCommand, lStream, lText, False)
            End If
            lStream.Close()
         End If
      Finally
         Cursor.Current = Cursors.Default
      End Try

      ' Opening the file with the shell "open" verb is limited to runs where unit testing is
      ' disabled, so automated runs do not launch an external program.
      If pCommand.IsUnitTestingEnabled = AddInSupport.TestingMode.Disabled Then

         ' Open the file
         FileHelper.StartProcess(pCommand, lFileName, "open", "", System.Diagnostics.ProcessWindowStyle.Normal, Definitions.OpenOptions.Normal, Definitions.ErrorPolicy.ShowMessage)
      End If
   End Sub

   ' -------------------------------------------------------------------------
   '   Initialize a form (nothing to do)
   ' -------------------------------------------------------------------------

   Friend Shared Sub InitializeForm(ByVal pForm As System.Windows.Forms.Form, ByVal pControl As System.Windows.Forms.Control)
   End Sub

   ' -------------------------------------------------------------------------
   '   Add the child controls
   ' -------------------------------------------------------------------------

   Private Overloads Shared Sub GetAllControls(ByVal pControl As System.Windows.Forms.Control, _
                                               ByVal pControls As System.Collections.Generic.List(Of System.Windows.Forms.Control))
      ' Collects descendants depth first: each child is added before its own children. The
      ' starting control itself is not added.
      Dim lControl As System.Windows.Forms.Control

      For Each lControl In pControl.Controls
         pControls.Add(lControl)
         GetAllControls(lControl, pControls)
      Next
   End Sub

#End Region

#Region "Access keys"

   ' -------------------------------------------------------------------------
   '   Check if the access keys in the form are unique and complains if they
   '   are not.
   ' -------------------------------------------------------------------------

   Private Overloads Shared Sub CheckAccessKeys(ByVal pForm As System.Windows.Forms.Form, _
                                                ByVal pControl As System.Windows.Forms.Control, _
                                                ByRef pDescription As String)
      ' Inspects the named labels, radio buttons, check boxes and buttons under pControl. It
      ' appends one "- " line, followed by a blank line, to pDescription for each control that
      ' needs an access key but lacks one, and for each access key already taken by an earlier
      ' control in depth-first order.
      Dim lAddIt As Boolean
      Dim lDico As System.Collections.Generic.Dictionary(Of String, String)
      Dim lName As String
      Dim lText As String
      Dim lPos As Integer
      Dim lControls As System.Collections.Generic.List(Of System.Windows.Forms.Control)
      Dim lNext As System.Windows.Forms.Control
      Dim lKey As String
      Dim lExistingControlName As String
      Dim lDescription As String

      ' lDico maps an upper-cased access key to the name of the first control that claimed it, so
      ' the first owner wins and later controls with the same key are reported.
      If pControl Is Nothing Then Exit Sub

      lDico = New System.Collections.Generic.Dictionary(Of String, String)()

      ' Get all child controls
      lControls = New System.Collections.Generic.List(Of System.Windows.Forms.Control)()
      GetAllControls(pControl, lControls)

      ' If there are controls
      If lControls Is Nothing = False Then

         ' For each control
         For Each lChildControl As System.Windows.Forms.Control In lControls

            ' If the control has a name
            lName = lChildControl.Name
            ' Unnamed controls are skipped because the report identifies controls by name.
            If lName = "" Then Continue For

            lText = lChildControl.Text
            lAddIt = False

            If TypeOf lChildControl Is System.Windows.Forms.Label Then
               lAddIt = True
            ElseIf TypeOf lChildControl Is System.Windows.Forms.RadioButton Then
               lAddIt = True
            ElseIf TypeOf lChildControl Is System.Windows.Forms.CheckBox Then
               lAddIt = True
            ElseIf TypeOf lChildControl Is System.Windows.Forms.Button Then

               ' With no form there is no accept or cancel button to exempt, so every button is
               ' checked. The form's accept and cancel buttons are checked only when their text
               ' already contains an ampersand, because Enter and Esc already reach them.
               If pForm Is Nothing Then
                  lAddIt = True
               ElseIf pForm.AcceptButton Is lChildControl Then
                  ' Process the accept button only if it
                  ' has an access key
                  If lText.IndexOf("&") >= 0 Then
                     lAddIt = True
                  End If
               ElseIf pForm.CancelButton Is lChildControl Then
                  ' Process the cancel button only if it
                  ' has an access key
                  If lText.IndexOf("&") >= 0 Then
                     lAddIt = True
                  End If
               Else
                  lAddIt = True
               End If

            Else

               ' Do not process the other controls because
               ' the popup views do not have access keys
               lAddIt = False

            End If

            ' If it is a potential candidate
            If lAddIt Then

               ' Empty captions and pure symbol captions such as "..." or ">>" are navigation
               ' glyphs and are never expected to carry an access key.
               Select Case lText
                  Case "", "...", ">", ">>", "<", "<<", "#"
                     Continue For
               End Select

               ' Get the position of the access key
               lPos = lText.IndexOf("&")

               ' If it is a label without access key, it must be followed
               ' by a field. On the other hand, if it is not a label,
               ' it must have an access key

               If lPos = -1 OrElse lPos = lText.Length - 1 Then
                  ' A caption has no usable access key when it has no ampersand or when the
                  ' ampersand is its last character, for example "Name&". Such a caption is
                  ' reported unless a label exemption below applies.
                  Dim lMandatory As Boolean
                  lMandatory = True

                  ' A label's access key is only useful for moving focus to the next control in
                  ' tab order. No next control, a long multi-line text over 100 characters, or a
                  ' next control that is itself a label, container or bar all make the key
                  ' optional.
                  If TypeOf lChildControl Is System.Windows.Forms.Label AndAlso pControl Is Nothing = False Then
                     lNext = pControl.GetNextControl(lChildControl, True)

                     ' If the label is not followed by a control that could have an access key
                     ' it is normal that it does not have an access key
                     If lNext Is Nothing Then
                        lMandatory = False
                     ElseIf lText.Length > 100 Then
                        ' There are label on several lines without access keys
                        lMandatory = False
                     ElseIf TypeOf lNext Is System.Windows.Forms.Label Or _
                            TypeOf lNext Is System.Windows.Forms.GroupBox Or _
                            TypeOf lNext Is System.Windows.Forms.Panel Or _
                            TypeOf lNext Is System.Windows.Forms.StatusBar Or _
                            TypeOf lNext Is System.Windows.Forms.ToolBar Then
                        ' Do not process these cases because the label at the same
                        ' line will not have access key
                        lMandatory = False
                     End If

                  End If

                  If lMandatory Then

                     lDescription = "The control " & lName & " with text " & lText & " does not have access key."
                     pDescription = pDescription & "- " & lDescription & vbCrLf & vbCrLf

                  End If

               Else

                  ' The key is the single character right after the first ampersand, upper-cased
                  ' so that "&name" and "&Name" collide. For example, "Save &as" yields the key A.
                  lKey = lText.Substring(lPos + 1, 1).ToUpper
                  lExistingControlName = ""
                  If lDico.ContainsKey(lKey) Then lExistingControlName = lDico(lKey)

                  ' If the access key is already used by an other control
                  If lExistingControlName = "" Then
                     lDico.Add(lKey, lName)
                  Else
                     lDescription = "The control " & lName & " has an access key " & lKey & " that is already used in the control " & lExistingControlName
                     pDescription = pDescription & "- " & lDescription & vbCrLf & vbCrLf
                  End If

               End If

            End If

         Next

      End If

   End Sub

#End Region

#Region "ListView"

   ' -------------------------------------------------------------------------
   '   Check that at least one row of the list is selected
   ' -------------------------------------------------------------------------

   Friend Shared Function RequireListSelection(ByVal pCommand As AddInHost, ByVal pListView As System.Windows.Forms.ListView, ByVal pFieldName As String) As Boolean
      ' With CheckBoxes on, the requirement is at least one checked item; otherwise it is at least
      ' one selected item. On failure the user sees the mandatory-field message and focus moves to
      ' the list.
      Dim lIsOK As Boolean = False

      If pListView.CheckBoxes Then
         If pListView.CheckedItems.Count > 0 Then lIsOK = True
      Else
         If pListView.SelectedItems.Count > 0 Then lIsOK = True
      End If

      If lIsOK = False Then
         Dim lField As String
         lField = StringHelpers.RemoveAccelerators(pFieldName)
         pCommand.ShowMessage(pCommand.GetString("MsgMandatoryField", lField), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         pListView.Focus()
      End If

      Return lIsOK
   End Function

#End Region

#Region "Textbox"

   ' -------------------------------------------------------------------------
   '   Check whether the text of the TextBox is empty
   ' -------------------------------------------------------------------------

   Friend Shared Function RequireControlText(ByVal pCommand As AddInHost, ByVal pTextBox As System.Windows.Forms.Control, ByVal pFieldName As String) As Boolean
      Dim lIsOK As Boolean
      Dim lField As String

      ' Text made only of whitespace counts as empty. The field name has its accelerator
      ' ampersands removed before it is inserted into the message.
      If pTextBox.Text.Trim() = "" Then
         lIsOK = False
         lField = StringHelpers.RemoveAccelerators(pFieldName)
         pCommand.ShowMessage(pCommand.GetString("MsgMandatoryField", lField), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         pTextBox.Focus()
      Else
         lIsOK = True
      End If

      Return lIsOK
   End Function

#End Region

#Region "TabControl"

   ' -------------------------------------------------------------------------
   '   Get the TabPage containing a Control
   ' -------------------------------------------------------------------------

   Friend Shared Function GetParentTabPage(ByVal pControl As System.Windows.Forms.Control) As System.Windows.Forms.TabPage
      ' Walks up the Parent chain until it reaches a TabPage. The walk stops and returns Nothing
      ' at a Form or UserControl boundary, when it runs out of parents, or when the argument is
      ' Nothing.
      Dim lTabPage As System.Windows.Forms.TabPage

      If pControl Is Nothing = False Then

         ' A TabPage passed in directly is returned as is.
         If TypeOf pControl Is System.Windows.Forms.TabPage Then
            lTabPage = DirectCast(pControl, System.Windows.Forms.TabPage)
         ElseIf TypeOf pControl Is System.Windows.Forms.Form Then

         ElseIf TypeOf pControl Is System.Windows.Forms.UserControl Then

         Else
            ' Recursion ends because a control with no parent makes the next call receive Nothing.
            lTabPage = GetParentTabPage(pControl.Parent)
         End If

      End If

      Return lTabPage

   End Function

#End Region

#Region "Position"

   ' -------------------------------------------------------------------------
   '   Center a control horizontally in its parent
   '   The parent must be visible
   ' -------------------------------------------------------------------------

   Friend Shared Sub CenterInParent(ByVal pControl As System.Windows.Forms.Control)
      Dim lParent As System.Windows.Forms.Control

      lParent = pControl.Parent

      ' Raises an ApplicationException when the parent is hidden instead of positioning the
      ' control.
      If lParent.Visible = False Then
         Throw New System.ApplicationException("The parent control of a control must be visible to center it.")
      End If

      ' Only Left changes, using integer division. For example, a parent client width of 300 and a
      ' control width of 100 give Left = 100.
      pControl.Left = (lParent.ClientSize.Width - pControl.Width) \ 2
   End Sub

   ' -------------------------------------------------------------------------
   '   Center a control vertically on an other control
   ' -------------------------------------------------------------------------

   Friend Shared Sub AlignVerticallyTo(ByVal pControl As System.Windows.Forms.Control, ByVal pReference As System.Windows.Forms.Control)
      ' If either control is Nothing, nothing happens.
      If pControl Is Nothing = False AndAlso pReference Is Nothing = False Then
         Dim lDifference As Integer
         ' The vertical centres are matched using integer division. For example, a reference at
         ' Top 20 with Height 23 and a control of Height 13 give a difference of 10, so Top = 25.
         ' A taller control gets a negative offset and sits above the reference's top.
         lDifference = pReference.Height - pControl.Height
         pControl.Top = pReference.Top + lDifference \ 2
      End If
   End Sub

#End Region

#Region "TextBox"

   ' -------------------------------------------------------------------------
   '   Change the text of a control
   ' -------------------------------------------------------------------------

   Friend Shared Sub SetCaption(ByVal pControl As System.Windows.Forms.Control, ByVal pText As String)
      ' The text is assigned before resizing, because AutoSizeToText measures the control's
      ' current Text.
      pControl.Text = pText
      FormLayout.AutoSizeToText(pControl)
   End Sub

   ' -------------------------------------------------------------------------
   '   Change the text of a control from a key
   ' -------------------------------------------------------------------------

   Friend Shared Sub SetLocalizedCaption(ByVal pCommand As AddInHost, ByVal pControl As System.Windows.Forms.Control, ByVal pKey As String)
      ' The key is resolved through the host's string table and the result goes through
      ' SetCaption, so the control is resized to the localized text.
      Dim lText As String = pCommand.GetString(pKey)
      FormLayout.SetCaption(pControl, lText)
   End Sub

#End Region

#Region "Names"

   ' -------------------------------------------------------------------------
   '   Build a name from the text of a TextBox when the CheckBox is checked
   '   Keep letters and digits, upper case the first letter of each word
   ' -------------------------------------------------------------------------

   Friend Shared Sub CopyCheckedMnemonic(ByVal pCheckBox As System.Windows.Forms.CheckBox, _
                                         ByVal pSourceTextBox As System.Windows.Forms.TextBox, _
                                         ByVal pTargetTextBox As System.Windows.Forms.TextBox, _
                                         ByVal pAffix As String, _
                                         ByVal pAsSuffix As Boolean)
      ' Does nothing unless all three controls exist and the check box is checked, so the target
      ' box keeps any text typed by hand while the box is unchecked.
      If pCheckBox Is Nothing = False AndAlso pSourceTextBox Is Nothing = False AndAlso _
         pTargetTextBox Is Nothing = False AndAlso pCheckBox.Checked Then

         Dim lIndex As Integer
         Dim lBuilder As New System.Text.StringBuilder()
         Dim lChar As String
         Dim lText As String = pSourceTextBox.Text
         Dim lName As String

         ' Accents are removed first so that accented letters keep their base letter instead of
         ' being changed later.
         lText = StringHelpers.RemoveDiacritics(lText)

         For lIndex = 0 To lText.Length - 1
            lChar = lText.Substring(lIndex, 1)

            ' Every character that is not a letter or digit is dropped, including spaces and
            ' punctuation.
            If Char.IsLetterOrDigit(CChar(lChar)) = False Then
               lChar = ""
            End If

            If lChar <> "" Then
               ' Only a preceding space starts a new word. For example, "unit price" becomes
               ' "unitPrice" here and "UnitPrice" after the first letter is upper-cased, while
               ' "unit-price" becomes "Unitprice".
               If lIndex > 0 AndAlso lText.Substring(lIndex - 1, 1) = " " Then
                  lChar = lChar.ToUpper
               End If
               lBuilder.Append(lChar)
            End If
         Next

         lName = lBuilder.ToString
         lName = StringHelpers.ChangeFirstLetterCase(lName, AddInSupport.CaseMode.Upper)
         ' pAffix and pAsSuffix are passed straight to PrefixIfNeeded, which decides whether the
         ' affix goes before or after the built name.
         lName = PrefixIfNeeded(pAffix, lName, pAsSuffix)
         pTargetTextBox.Text = lName
      End If
   End Sub

   ' -------------------------------------------------------------------------
   '   Put a prefix before a name, or a suffix after it
   ' -------------------------------------------------------------------------

   Friend Shared Function PrefixIfNeeded(ByVal pAffix As String, ByVal pName As String, ByVal pAsSuffix As Boolean) As String
      Dim lResult As String

      ' As a suffix the affix gets an upper-case first letter, for example "Name" with "label"
      ' gives "NameLabel". As a prefix it is used unchanged, for example "txt" with "Name" gives
      ' "txtName".
      If pAsSuffix Then
         pAffix = StringHelpers.ChangeFirstLetterCase(pAffix, AddInSupport.CaseMode.Upper)
         lResult = pName & pAffix
      Else
         lResult = pAffix & pName
      End If

      Return lResult
   End Function

#End Region

End Class
