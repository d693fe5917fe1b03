Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization

''' <summary>
''' General utility methods for strings
''' </summary>
Friend Class StringHelpers

    ''' <summary>
    ''' There is no instance state, and all members are Shared, so the class is not meant to be
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Trim"

    ''' <summary>
    ''' Trims the given first and last characters from both ends of the text as long as it is enclosed by them
    ''' </summary>
    Friend Shared Function TrimEnclosing(ByVal text As String, _
                                         ByVal firstChar As Char, _
                                         ByVal lastChar As Char) As String

        Dim result As String = ""
        If (Not text Is Nothing) Then
            result = text
            result = result.Trim
            ' Length >= 2 keeps a single character from being stripped when firstChar equals
            ' lastChar, since Substring(1, -1) would throw. For example, "( (a) )" with "(" and
            ' ")" gives "a".
            Do While result.Length >= 2 And result.StartsWith(firstChar.ToString) And result.EndsWith(lastChar.ToString)
                result = result.Substring(1, result.Length - 2)
                result = result.Trim
                ' Stops once everything inside the markers is gone. Nothing as input gives "".
                If result = "" Then Exit Do
            Loop
        End If
        Return result
    End Function

#End Region

#Region "Casing"

    ''' <summary>
    ''' Changes first letter of text to lower or upper
    ''' </summary>
    Friend Shared Function ChangeFirstLetterCase(ByVal text As String, _
                                                 ByVal casing As AddInSupport.CaseMode) As String

        Dim result As String = ""
        If casing = AddInSupport.CaseMode.Unchanged Then
            result = text
        Else
            ' In VB, Nothing equals "", so both Nothing and "" give "" here. With Unchanged, text
            ' is returned as is, including Nothing.
            If text = "" Then
            Else
                Dim firstLetter As String = text.Substring(0, 1)
                Select Case casing
                    Case AddInSupport.CaseMode.Lower
                        result = firstLetter.ToLower
                    Case AddInSupport.CaseMode.Upper
                        result = firstLetter.ToUpper
                End Select
                If text.Length > 1 Then result += text.Substring(1)
            End If
        End If
        Return result
    End Function

#End Region

#Region "Accents"

    ''' <summary>
    ''' Removes accents from the parameter
    ''' </summary>
    Friend Shared Function RemoveDiacritics(ByVal text As String) As String

        Dim category As UnicodeCategory
        ' FormD splits an accented letter into its base letter and combining marks. The marks are
        ' NonSpacingMark and are dropped, for example "café" becomes "cafe". FormC then recomposes
        ' what is left. text must not be Nothing.
        Dim decomposed As String = text.Normalize(NormalizationForm.FormD)
        Dim builder As New StringBuilder
        For index As Integer = 0 To decomposed.Length - 1
            category = CharUnicodeInfo.GetUnicodeCategory(decomposed(index))
            Select Case category
                Case System.Globalization.UnicodeCategory.NonSpacingMark
                Case Else
                    builder.Append(decomposed(index))
            End Select
        Next
        Dim result As String = builder.ToString
        result = result.Normalize(NormalizationForm.FormC)
        Return result
    End Function

#End Region

#Region "Reverse"

    ''' <summary>
    ''' Reverses a string
    ''' </summary>
    Friend Shared Function Reverse(ByVal text As String) As String

        Dim index As Integer
        Dim result As String = ""
        ' Nothing gives "". Characters are appended one UTF-16 char at a time, from last to first.
        If text Is Nothing Then
        Else
            Dim builder As New StringBuilder
            For index = text.Length - 1 To 0 Step -1
                builder.Append(text(index))
            Next
            result = builder.ToString
        End If
        Return result
    End Function

#End Region

#Region "Qualifiers"

    ''' <summary>
    ''' Removes the qualifier before the last dot of a name, leaving its generic part untouched
    ''' </summary>
    Friend Shared Function RemoveQualifierBefore(ByVal name As String, _
                                                 ByVal kind As ExecutionFlags) As String

        Dim baseName As String
        Dim genericPart As String
        Dim position As Integer
        Dim genericOpen As String
        Dim result As String = name
        If name <> "" Then
            genericOpen = LanguageSyntax.GenericOpen(kind)
            baseName = name
            genericPart = ""
            If genericOpen <> "" Then
                ' The generic part is split off before looking for the last dot, so dots inside
                ' type arguments are never taken as a qualifier.
                position = name.IndexOf(genericOpen)
                If position <> -1 Then
                    baseName = name.Substring(0, position)
                    genericPart = name.Substring(position)
                End If
            End If
            position = baseName.LastIndexOf(".")
            If position <> -1 Then baseName = baseName.Substring(position + 1)
            result = baseName + genericPart
        End If
        Return result
    End Function

#End Region

#Region "Word"

    ''' <summary>
    ''' Indicates if the char is a separator
    ''' </summary>
    Private Shared Function IsWordSeparator(ByVal ch As String) As Boolean
        Dim result As Boolean = False
        Select Case ch
            Case "", " ", "(", "[", ".", vbTab
                result = True
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Indicates if the string starts with specified word
    ''' </summary>
    ''' <remarks>Ex : ("Private toto", "Private") returns True</remarks>
    Friend Shared Function StartsWithWord(ByVal text As String, _
                                          ByVal word As String) As Boolean

        Dim result As Boolean = False
        ' The word must be followed by a space or a tab, so text equal to the word alone returns
        ' False.
        If text <> "" AndAlso word <> "" Then
            If text.StartsWith(word & " ") Then
                result = True
            ElseIf text.StartsWith(word & vbTab) Then
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the position of a specific word within a string.
    ''' </summary>
    Friend Shared Function IndexOfWord(ByVal text As String, _
                                       ByVal word As String) As Integer

        Dim result As Integer = -1
        If text <> "" AndAlso word <> "" Then
            Dim startIndex As Integer = 0
            Do While startIndex <= text.Length - 1
                Dim position As Integer = text.IndexOf(word, startIndex)
                If position = -1 Then Exit Do
                Dim isWord As Boolean = True

                'check about previous character
                If position > 0 Then
                    Dim previousChar As String = text.Substring(position - 1, 1)
                    isWord = IsWordSeparator(previousChar)
                End If

                'check 2nd word delimiter
                If isWord = True AndAlso position + word.Length <= text.Length - 1 Then
                    Dim nextChar As String = text.Substring(position + word.Length, 1)
                    isWord = IsWordSeparator(nextChar)
                End If

                If isWord = True Then
                    result = position
                    Exit Do
                End If
                ' The search moves on by one character, not by the word length, so overlapping
                ' candidates are still checked.
                startIndex = position + 1
            Loop
        End If
        Return result
    End Function

#End Region

#Region "Replace word"

    ''' <summary>
    ''' Replaces regex characters in a word by their escaped form, or escaped characters by their plain form
    ''' </summary>
    Friend Shared Function EscapeRegexChars(ByVal text As String, _
                                            ByVal escape As AddInSupport.EscapeMode) As String

        Dim specialChar As String
        Dim specialChars As String() = {".", _
                                        "?", _
                                        "*", _
                                        "+", _
                                        "^", _
                                        "$", _
                                        "<", _
                                        ">", _
                                        "[", _
                                        "]", _
                                        "|", _
                                        "{", _
                                        "}", _
                                        ":", _
                                        "(", _
                                        ")"}

        'if there is nothing in the parameter
        Dim result As String = text
        If result <> "" Then

            Select Case escape
                ' Escaped special characters are restored first and "\\" is collapsed last.
                ' Reversing that order would let a restored backslash combine with the next
                ' character.
                Case AddInSupport.EscapeMode.Unescape
                    For Each specialChar In specialChars
                        result = result.Replace("\" & specialChar, specialChar)
                    Next
                    result = result.Replace("\\", "\")
                ' Backslashes are doubled before the other characters are escaped, so the
                ' backslashes added below are not doubled again. For example, "a.b" becomes "a\.b"
                ' and "a\b" becomes "a\\b".
                Case AddInSupport.EscapeMode.Escape
                    'for backslash
                    result = result.Replace("\", "\\")

                    'for each special character
                    For Each specialChar In specialChars
                        result = result.Replace(specialChar, "\" & specialChar)
                    Next
            End Select

        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns a string that is delimited by 2 other strings
    ''' </summary>
    ''' <param name="text">The complete text (ex : "(text)")</param>
    ''' <param name="startText">The beginning markup (ex : "(")</param>
    ''' <param name="endText">The ending markup (ex : ")")</param>
    ''' <returns>The string between the 2 markups (ex : "text") </returns>
    Friend Shared Function TextBetween(ByVal text As String, _
                                       ByVal startText As String, _
                                       ByVal endText As String) As String

        Dim length As Integer, _
         startPosition As Integer, _
         endPosition As Integer
        Dim result As String = ""
        If text = "" Then
        Else
            startPosition = text.IndexOf(startText)
            If startPosition >= 0 Then
                ' The end marker is searched only after the start marker, and only the first pair
                ' is used. For example, "(a(b)c)" gives "a(b". Adjacent markers give "".
                endPosition = text.IndexOf(endText, startPosition + startText.Length)
                If endPosition >= 0 Then
                    length = endPosition - (startPosition + startText.Length)
                    If length > 0 Then result = text.Substring(startPosition + startText.Length, length)
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Replaces a substring in a given string by another string
    ''' </summary>
    Friend Shared Function ReplaceAllBetween(ByVal text As String, _
                                             ByVal startText As String, _
                                             ByVal endText As String, _
                                             ByVal newValue As String) As String

        Dim startPosition As Integer, _
         endPosition As Integer, _
         searchFrom As Integer, _
         before As String,
            replaced As String, _
            after As String
        Dim result As String = text
        If result <> "" Then
            searchFrom = 0
            Do
                startPosition = result.IndexOf(startText, searchFrom)
                If startPosition < 0 Then Exit Do
                endPosition = result.IndexOf(endText, startPosition + startText.Length)
                If endPosition < 0 Then Exit Do

                'text before the start markup
                before = result.Substring(0, startPosition)
                replaced = before & newValue

                'text after the end markup
                after = result.Substring(endPosition + endText.Length)
                result = replaced & after

                'restart at end of replacement
                searchFrom = replaced.Length
            Loop While searchFrom < result.Length
        End If
        Return result
    End Function


    ''' <summary>
    ''' Replaces a substring in a given string by another string
    ''' </summary>
    Friend Shared Function ReplaceLastBetween(ByVal text As String, _
                                              ByVal startText As String, _
                                              ByVal endText As String, _
                                              ByVal newValue As String) As String

        Dim startPosition As Integer, _
         endPosition As Integer, _
         searchFrom As Integer
        Dim result As String = text
        If result <> "" Then
            searchFrom = 0
            Do
                startPosition = result.IndexOf(startText, searchFrom)
                If startPosition < 0 Then Exit Do
                endPosition = result.IndexOf(endText, startPosition + startText.Length)
                If endPosition < 0 Then Exit Do
                ' The search moves back to the start marker closest to the end marker, so the
                ' innermost pair is replaced first. Restarting from 0 then repeats this until no
                ' complete pair is left. For example, "[a[b]c]" with "[" and "]" first becomes
                ' "[aXc]", then "X".
                startPosition = result.LastIndexOf(startText, endPosition - 1)
                result = result.Substring(0, startPosition) & newValue & result.Substring(endPosition + endText.Length)
                searchFrom = 0
            Loop While searchFrom < result.Length
        End If
        Return result
    End Function

#End Region

#Region "Remove word"

    ''' <summary>
    ''' Returns the text before the last occurrence of a string
    ''' </summary>
    Friend Shared Function TextBeforeLast(ByVal text As String, _
                                          ByVal search As String, _
                                          ByVal notFound As Definitions.NotFoundBehavior, _
                                          Optional ByVal comparison As StringComparison = StringComparison.InvariantCulture) As String

        Dim position As Integer
        Dim result As String = ""
        If text = "" Then
        Else
            position = text.LastIndexOf(search, comparison)
            ' A match at position 0 counts as not found, because the text before it would be
            ' empty. The notFound rule then applies.
            If position > 0 Then
                result = text.Substring(0, position)
                result = result.TrimEnd()
            ElseIf notFound = Definitions.NotFoundBehavior.ReturnText Then
                result = text
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the text after the last occurrence of a string
    ''' </summary>
    Friend Shared Function TextAfterLast(ByVal text As String, _
                                         ByVal search As String, _
                                         ByVal notFound As Definitions.NotFoundBehavior, _
                                         Optional ByVal comparison As StringComparison = StringComparison.InvariantCulture) As String

        Dim position As Integer
        Dim result As String = ""
        If text = "" Then
        Else
            position = text.LastIndexOf(search, comparison)
            ' A match at position 0 is accepted here, unlike in the "before" functions.
            If position >= 0 Then
                result = text.Substring(position + search.Length)
                result = result.TrimStart()
            ElseIf notFound = Definitions.NotFoundBehavior.ReturnText Then
                result = text
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the text before the first occurrence of a string
    ''' </summary>
    Friend Shared Function TextBeforeFirst(ByVal text As String, _
                                           ByVal search As String, _
                                           ByVal notFound As Definitions.NotFoundBehavior, _
                                           Optional ByVal comparison As StringComparison = StringComparison.InvariantCulture) As String

        Dim position As Integer
        Dim result As String = ""
        If text = "" Then
        Else
            position = text.IndexOf(search, comparison)
            ' A match at position 0 counts as not found, as in TextBeforeLast.
            If position > 0 Then
                result = text.Substring(0, position)
                result = result.TrimEnd()
            ElseIf notFound = Definitions.NotFoundBehavior.ReturnText Then
                result = text
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the text after the first occurrence of a string
    ''' </summary>
    Friend Shared Function TextAfterFirst(ByVal text As String, _
                                          ByVal search As String, _
                                          ByVal notFound As Definitions.NotFoundBehavior, _
                                          Optional ByVal comparison As StringComparison = StringComparison.InvariantCulture) As String

        Dim position As Integer
        Dim result As String = ""
        If text = "" Then
        Else
            position = text.IndexOf(search, comparison)
            If position >= 0 Then
                result = text.Substring(position + search.Length)
                result = result.TrimStart()
            ElseIf notFound = Definitions.NotFoundBehavior.ReturnText Then
                result = text
            End If
        End If
        Return result
    End Function

#End Region

#Region "Trailing spaces"

    ''' <summary>
    ''' Returns the specified value as a string or empty string if it is nothing
    ''' </summary>
    ''' <param name="value">The value to convert</param>
    ''' <returns>The converted value</returns>
    Friend Shared Function ToStringOrEmpty(ByVal value As Object) As String
        Dim result As String = ""
        ' Nothing gives "" instead of throwing on ToString.
        If Not value Is Nothing Then
            result = value.ToString
        End If
        Return result
    End Function

    ''' <summary>
    ''' Removes 2 consecutive spaces and replace them with one space only
    ''' </summary>
    Friend Shared Function CollapseDoubleSpaces(ByVal value As String) As String

        Dim result As String = value
        ' A single Replace pass can leave pairs behind, so it repeats. For example, four spaces
        ' become two, then one. Tabs are left untouched.
        Do While result.IndexOf("  ") >= 0
            result = result.Replace("  ", " ")
        Loop
        Return result
    End Function

    ''' <summary>
    ''' Trim function that handles spaces and tabs.
    ''' </summary>
    Friend Shared Function TrimSpacesAndTabs(ByVal valueToTrim As String) As String

        ' handle spaces and tabs at both ends
        Dim value As String = valueToTrim
        ' Only spaces and tabs are removed, unlike Trim(), which also removes line breaks.
        ' valueToTrim must not be Nothing.
        Dim result As String = value.Trim(" "c, ControlChars.Tab)
        Return result
    End Function

#End Region

    ''' <summary>
    ''' Formats a string with parameters. Ex : format("blah %s blah %s", new string(){'aaa','bbb'})returns blah aaa blah bbb
    ''' </summary>
    ''' <param name="text">A string with one or more %s</param>
    ''' <param name="parameters">An array of string containing parameters</param>
    ''' <returns>A string with parameters replaced</returns>
    ''' <remarks>%s is a constant</remarks>
    Friend Shared Function FormatPlaceholders(ByVal text As String, _
                                              ByVal ParamArray parameters As String()) As String

        ' result starts as Nothing. VB string concatenation treats Nothing as empty, so the first
        ' += works.
        Dim result As String

        'get number of %s
        Dim count As Integer = StringHelpers.CountOccurrences(text, "%s")

        'if no parameter throw an error
        If count = 0 Then
            Throw New ApplicationException("The following string has no parameters: '" & text & "'")
        End If

        'if there is not the same number of parameter throw an error
        If parameters.GetUpperBound(0) + 1 <> count Then
            Throw New ApplicationException("The number of parameters of the following string is wrong: '" & text & "'")
        End If

        'replace all %s by params values
        Dim index As Integer
        Dim position As Integer
        For index = 0 To count - 1
            position = text.IndexOf("%s")
            If position >= 0 Then
                result += text.Substring(0, position) & parameters(index)
                ' Consumed text is dropped, so a parameter that contains "%s" is never replaced
                ' again. Placeholders are filled left to right, in parameter order.
                text = text.Substring(position + "%s".Length)
            End If
        Next
        result += text
        Return result
    End Function

    ''' <summary>
    ''' Formats the message shown while processing an item
    ''' </summary>
    Friend Shared Function BuildMessageItem(ByVal host As AddInHost, _
                                            ByVal item As ProjectItemWrapper, _
                                            ByVal total As Integer, _
                                            ByVal current As Integer) As String

        Dim itemName As String = item.Name()
        ' Both numbers use thousands separators. The array order is total, then current, then the
        ' item caption.
        Return host.GetString("MsgProcessingItem", New String() {StringHelpers.FormatThousands(total), StringHelpers.FormatThousands(current), itemName})
    End Function

    ''' <summary>
    ''' Converts a value to percent
    ''' </summary>
    ''' <param name="value">The value to convert</param>
    ''' <returns>The converted value</returns>
    Friend Shared Function PercentText(ByVal value As Integer) As String

        ' No culture formatting is applied: 45 becomes "45%".
        Dim result As String = value.ToString + "%"
        Return result
    End Function

    ''' <summary>
    ''' Conversion to String
    ''' </summary>
    ''' <returns>Returns passed value in its String representation including thousand separator.
    '''</returns>
    Friend Shared Function FormatThousands(ByVal value As Integer) As String
        ' "#,0" inserts the group separator of the current culture and still prints 0 as "0". For
        ' example, 1234567 becomes "1,234,567" with a comma separator.
        Dim result As String = value.ToString("#,0")
        Return result
    End Function

    ''' <summary>
    ''' Returns the number of occurences of a substring in a string
    ''' </summary>
    ''' <returns>0 if not found</returns>
    Friend Shared Function CountOccurrences(ByVal text As String, ByVal searchString As String) As Integer
        Dim position As Integer, count As Integer = 0, startIndex As Integer = 0
        Do
            ' Occurrences do not overlap: "aaa" contains "aa" once, and "%s%s" contains "%s"
            ' twice.
            position = text.IndexOf(searchString, startIndex)
            If position >= 0 Then
                count = count + 1
                startIndex = position + searchString.Length
            End If
        Loop Until position < 0
        Return count
    End Function

#Region "Accelerators"

    ''' <summary>
    ''' Removes accelerator, ellipsis and colon characters from a text that will be put in a message
    ''' </summary>
    Friend Shared Function RemoveAccelerators(ByVal text As String) As String
        ' The function value is only assigned for non-empty text, so "" or Nothing returns
        ' Nothing. Every "&" is removed, and so is every "..." and ":".
        If text <> "" Then
            RemoveAccelerators = text.Replace("&", "")
            RemoveAccelerators = RemoveAccelerators.Replace("...", "")
            RemoveAccelerators = RemoveAccelerators.Replace(":", "")
        End If
    End Function

#End Region

    ''' <summary>
    ''' Removes leading spaces
    ''' </summary>
    Friend Shared Function TrimLeadingWhitespace(ByVal source As String) As String
        Dim result As String = source.TrimStart()
        Return result
    End Function

    ''' <summary>
    ''' Changes the case of a text
    ''' </summary>
    Friend Shared Function ChangeCase(ByVal text As String, ByVal casing As AddInSupport.CaseStyle) As String
        ' FirstLetterLower changes only the first character. Lower and Upper use the current
        ' culture.
        Select Case casing
            Case AddInSupport.CaseStyle.CamelCase
                Return StringHelpers.ChangeFirstLetterCase(text, AddInSupport.CaseMode.Lower)
            Case AddInSupport.CaseStyle.LowerCase
                Return text.ToLower()
            Case AddInSupport.CaseStyle.Unchanged
                Return text
            Case AddInSupport.CaseStyle.UpperCase
                Return text.ToUpper()
        End Select
    End Function

End Class
