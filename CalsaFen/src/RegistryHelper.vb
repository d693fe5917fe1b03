' Wraps Windows registry access in shared helpers that take a hive, a subkey path and a value
' name. Each helper resolves the hive through GetRootKey, then opens, creates or enumerates the
' subkey and closes it before returning. The typed readers turn their fallback into an object,
' pass it to TryReadValue, and keep the fallback when the key is missing or the conversion fails.
' The writers all go through WriteValue, which creates the subkey when needed. Booleans are stored
' as the strings in TrueValue and FalseValue, so reads and writes match. Most helpers catch errors
' and either report them through the add-in host or drop them, but they rethrow exceptions that
' FilterHelper classifies as fatal.
Imports Microsoft.Win32

''' <summary>
''' The constructor is private, so the class is only a holder for shared members and is never
''' instantiated.
''' </summary>
Friend Class RegistryHelper
    ''' <summary>
    ''' These are the text forms of a boolean. WriteBooleanValue writes them, and ReadBooleanValue
    ''' treats a stored value as true only when its text equals TrueValue exactly.
    ''' </summary>
    Friend Const TrueValue As String = "1"
    Friend Const FalseValue As String = "0"

    '-------------------------------------------------------------------------------
    ' New
    '-------------------------------------------------------------------------------
    Private Sub New()

    End Sub

    '-------------------------------------------------------------------------------
    ' ReadIntegerValue
    '-------------------------------------------------------------------------------
    Friend Shared Function ReadIntegerValue(ByVal AddIn As AddInHost, ByVal eHive As RegistryHive, _
                                            ByVal strRegKey$, ByVal strItem$, ByVal nDefault As Integer) As Integer
        Dim objValue As Object = Nothing
        Dim strCurDefault As String
        Dim nValue As Integer

        ' initialize
        nValue = nDefault

        ' convert to string
        strCurDefault = nDefault.ToString()

        ' get the key from the registry
        If TryReadValue(AddIn, eHive, strRegKey, strItem, CType(strCurDefault, Object), objValue) Then

            ' When the key exists but the value name does not, GetValue returns the string
            ' default, for example "5", and CType parses it back to 5. A DWORD written by
            ' WriteIntegerValue comes back as a boxed Int32. Text that cannot be converted, such
            ' as "abc", throws here.
            Try
                ' convert to integer
                nValue = CType(objValue, Int32)

            Catch ex As Exception
                ' Non-fatal conversion errors are dropped, so nValue keeps nDefault.
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        ' return the value
        Return nValue

    End Function

    '-------------------------------------------------------------------------------
    ' ReadBooleanValue
    '-------------------------------------------------------------------------------
    Friend Shared Function ReadBooleanValue(ByVal AddIn As AddInHost, ByVal eHive As RegistryHive, _
                                            ByVal strRegKey$, ByVal strItem$, ByVal bDefault As Boolean) As Boolean
        Dim objValue As Object = Nothing
        Dim strCurDefault As String
        Dim bValue As Boolean

        ' initialize
        bValue = bDefault

        ' convert to string
        If bDefault Then strCurDefault = TrueValue Else strCurDefault = FalseValue

        ' get the key from the registry
        If TryReadValue(AddIn, eHive, strRegKey, strItem, CType(strCurDefault, Object), objValue) Then

            ' convert to boolean
            If objValue.ToString = TrueValue Then
                ' The value's text equals "1". This covers both the string written by
                ' WriteBooleanValue and a DWORD holding 1.
                bValue = True
            Else
                ' Any other text, for example "true", "yes" or "0", gives False even when bDefault
                ' is True.
                bValue = False
            End If

        End If

        ' return the value
        Return bValue

    End Function

    '-------------------------------------------------------------------------------
    ' ReadStringValue
    '-------------------------------------------------------------------------------
    Friend Shared Function ReadStringValue(ByVal AddIn As AddInHost, _
                                            ByVal eHive As RegistryHive, _
                                            ByVal strRegKey$, _
                                            ByVal strItem$, _
                                            ByVal strDefault$) As String
        Dim objValue As Object = Nothing
        Dim strValue As String

        ' The default is set first so that a missing key or a failed read returns it unchanged.
        strValue = strDefault

        ' strDefault is also passed as the GetValue fallback, so a missing value name inside an
        ' existing key yields strDefault as well.
        If TryReadValue(AddIn, eHive, strRegKey, strItem, CType(strDefault, Object), objValue) Then
            If Not (objValue Is Nothing) Then
                strValue = objValue.ToString()
            End If
        End If

        Return strValue

    End Function

    '-------------------------------------------------------------------------------
    ' TryReadValue
    '-------------------------------------------------------------------------------
    Friend Shared Function TryReadValue(ByVal AddIn As AddInHost, _
                                            ByVal eHive As RegistryHive, _
                                            ByVal strRegKey$, _
                                            ByVal strItem$, _
                                            ByVal objDefault As Object, _
                                            ByRef objValue As Object) As Boolean
        Dim objRegRoot As RegistryKey
        Dim objRegKey As RegistryKey = Nothing
        Dim bResult As Boolean = False

        ' An empty path returns False before the registry is touched, and the caller's objValue is
        ' left as it was.
        If strRegKey = "" Then
            Return bResult
        End If

        Try

            objRegRoot = GetRootKey(eHive)
            If Not (objRegRoot Is Nothing) Then

                ' The subkey is opened read-only. Nothing comes back when the path does not exist,
                ' and the method then returns False.
                objRegKey = objRegRoot.OpenSubKey(strRegKey, False)
                If Not (objRegKey Is Nothing) Then
                    ' GetValue substitutes objDefault when strItem is absent. A True result
                    ' therefore means the key exists, not that the value does.
                    objValue = objRegKey.GetValue(strItem, objDefault)
                    bResult = True
                End If
            End If

        Catch ex As Exception

            ' The exception is shown only when a host is supplied. Either way the method returns
            ' False with bResult unchanged.
            If Not (AddIn Is Nothing) Then
                AddIn.ShowException(ex, "")
            End If

        Finally
            ' Only the opened subkey is closed. The hive keys from GetRootKey are shared static
            ' Registry fields and stay open.
            If Not objRegKey Is Nothing Then
                objRegKey.Close()
            End If

        End Try

        Return bResult

    End Function

    '-------------------------------------------------------------------------------
    ' WriteStringValue
    '-------------------------------------------------------------------------------
    Friend Shared Function WriteStringValue(ByVal AddIn As AddInHost, ByVal eHive As RegistryHive, _
                                            ByVal strRegKey$, ByVal strItem$, ByVal strValue$) As Boolean
        ' Boxing a String makes SetValue store a string value, which ReadStringValue and
        ' ReadBooleanValue read back through ToString.
        Return WriteValue(AddIn, eHive, strRegKey, strItem, CType(strValue, Object))
    End Function

    '-------------------------------------------------------------------------------
    ' ContainsSubKey
    '-------------------------------------------------------------------------------
    Friend Shared Function ContainsSubKey(ByVal objRegKey As RegistryKey, ByVal strSubKey$) As Boolean
        Dim bExists As Boolean = False
        Dim strKey As String
        Dim arSubKeys() As String

        ' The caller owns objRegKey. It is neither opened nor closed here, and a Nothing key gives
        ' False.
        If Not (objRegKey Is Nothing) Then

            arSubKeys = objRegKey.GetSubKeyNames
            If Not (arSubKeys Is Nothing) Then
                ' Only the immediate children of objRegKey are checked, not deeper descendants.
                For Each strKey In arSubKeys
                    ' The comparison ignores case, matching how the registry treats key names. For
                    ' example, "Settings" matches "SETTINGS".
                    If String.Compare(strKey, strSubKey, True) = 0 Then
                        bExists = True
                        Exit For
                    End If
                Next
            End If
        End If

        Return bExists

    End Function

    '-------------------------------------------------------------------------------
    ' SubKeyExists
    '-------------------------------------------------------------------------------
    Friend Shared Function SubKeyExists(ByVal eHive As RegistryHive, ByVal strKey$) As Boolean
        Dim objRegRoot As RegistryKey
        Dim objRegKey As RegistryKey = Nothing
        Dim bResult As Boolean = False

        objRegRoot = GetRootKey(eHive)
        If Not (objRegRoot Is Nothing) Then

            Try
                ' The key is opened read-only just to test that it exists, and the handle is
                ' closed again in Finally.
                objRegKey = objRegRoot.OpenSubKey(strKey, False)
                If Not (objRegKey Is Nothing) Then
                    bResult = True
                End If

            Catch ex As Exception
                ' Non-fatal errors while opening, such as denied access, are dropped, and the
                ' result is False.
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If

            Finally
                If Not objRegKey Is Nothing Then
                    objRegKey.Close()
                End If

            End Try
        End If

        Return bResult

    End Function

    '-------------------------------------------------------------------------------
    ' WriteIntegerValue
    '-------------------------------------------------------------------------------
    Friend Shared Function WriteIntegerValue(ByVal AddIn As AddInHost, ByVal eHive As RegistryHive, _
                                            ByVal strRegKey$, ByVal strItem$, ByVal nValue As Integer) As Boolean
        ' Boxing the Integer makes SetValue store a DWORD. ReadIntegerValue converts that back
        ' with CType.
        Return WriteValue(AddIn, eHive, strRegKey, strItem, CType(nValue, Object))
    End Function

    '-------------------------------------------------------------------------------
    ' WriteBooleanValue
    '-------------------------------------------------------------------------------
    Friend Shared Function WriteBooleanValue(ByVal AddIn As AddInHost, ByVal eHive As RegistryHive, _
                                            ByVal strRegKey$, ByVal strItem$, ByVal bValue As Boolean) As Boolean
        Dim strValue As String

        ' The boolean becomes "1" or "0" text rather than a DWORD, matching the string comparison
        ' in ReadBooleanValue.
        If bValue Then strValue = TrueValue Else strValue = FalseValue
        Return WriteStringValue(AddIn, eHive, strRegKey, strItem, strValue)
    End Function

    '-------------------------------------------------------------------------------
    ' WriteValue
    '-------------------------------------------------------------------------------
    Private Shared Function WriteValue(ByVal AddIn As AddInHost, ByVal eHive As RegistryHive, _
                                            ByVal strRegKey$, ByVal strItem$, ByVal v As Object) As Boolean
        Dim objRegRoot As RegistryKey
        Dim objRegKey As RegistryKey = Nothing
        Dim bResult As Boolean = False

        ' An empty path is rejected early, as in TryReadValue, and gives False.
        If strRegKey = "" Then
            Return bResult
        End If

        objRegRoot = GetRootKey(eHive)

        If Not (objRegRoot Is Nothing) Then

            Try
                ' CreateSubKey opens the path for writing, creating any missing levels. A first
                ' write to a new path therefore succeeds without a separate create step.
                objRegKey = objRegRoot.CreateSubKey(strRegKey)

                If Not (objRegKey Is Nothing) Then
                    objRegKey.SetValue(strItem, v)
                    bResult = True
                End If

            Catch ex As Exception
                ' Write failures are shown through the host, and the method returns False.
                AddIn.ShowException(ex, "")

            Finally
                If Not objRegKey Is Nothing Then
                    objRegKey.Close()
                End If

            End Try
        End If

        Return bResult

    End Function

    '-------------------------------------------------------------------------------
    ' DeleteSubKeyTree
    '-------------------------------------------------------------------------------
    Friend Shared Function DeleteSubKeyTree(ByVal AddIn As AddInHost, _
                                        ByVal eHive As RegistryHive, _
                                        ByVal strKey$, _
                                        ByVal eSilenceMode As Definitions.ErrorPolicy) As Boolean
        Dim objRegRoot As RegistryKey
        Dim bResult As Boolean = False

        objRegRoot = GetRootKey(eHive)
        If Not (objRegRoot Is Nothing) Then
            Try
                ' Removes the key together with all its descendants. A path that does not exist
                ' raises an exception, so the result is False.
                objRegRoot.DeleteSubKeyTree(strKey)
                bResult = True

            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If

                ' With any other ErrorPolicy, a non-fatal failure is silent and is visible to the
                ' caller only through the False result.
                If eSilenceMode = Definitions.ErrorPolicy.ShowMessage Then
                    AddIn.ShowException(ex, "")
                End If
            End Try
        End If

        Return bResult

    End Function

    '-------------------------------------------------------------------------------
    ' GetSubKeyNames
    '-------------------------------------------------------------------------------
    Friend Shared Function GetSubKeyNames(ByVal eHive As RegistryHive, ByVal strRegKey$) As String()
        Dim objRegRoot As RegistryKey
        Dim objRegKey As RegistryKey
        Dim arSubKeys() As String = Nothing

        objRegRoot = GetRootKey(eHive)

        If Not (objRegRoot Is Nothing) Then
            ' Unlike the other helpers, this one catches nothing, so exceptions from OpenSubKey
            ' reach the caller. A missing root or key returns Nothing rather than an empty array.
            objRegKey = objRegRoot.OpenSubKey(strRegKey, False)

            If Not (objRegKey Is Nothing) Then
                Try
                    arSubKeys = objRegKey.GetSubKeyNames()
                Finally
                    ' Finally closes the key even when enumeration throws.
                    objRegKey.Close()
                End Try
            End If
        End If

        Return arSubKeys

    End Function

    '-------------------------------------------------------------------------------
    ' DeleteValue
    '-------------------------------------------------------------------------------
    Friend Shared Function DeleteValue(ByVal AddIn As AddInHost, ByVal eHive As RegistryHive, _
                                          ByVal strRegKey$, ByVal strItem$, _
                                          ByVal eSilenceMode As Definitions.ErrorPolicy) As Boolean
        Dim objRegRoot As RegistryKey
        Dim objRegKey As RegistryKey = Nothing
        Dim bResult As Boolean = False

        Try
            objRegRoot = GetRootKey(eHive)
            If Not objRegRoot Is Nothing Then
                ' The key must be opened writable, because deleting a value from a read-only
                ' handle fails.
                objRegKey = objRegRoot.OpenSubKey(strRegKey, True)
                If Not objRegKey Is Nothing Then
                    ' The single-argument DeleteValue throws when strItem does not exist. That
                    ' failure goes through the catch and the ErrorPolicy check.
                    objRegKey.DeleteValue(strItem)
                End If
                ' True is also returned when the subkey itself is missing. For example, deleting a
                ' value under a nonexistent path counts as success because there is nothing to
                ' remove.
                bResult = True
            End If

        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If

            If eSilenceMode = Definitions.ErrorPolicy.ShowMessage Then
                AddIn.ShowException(ex, "")
            End If

        Finally
            If Not objRegKey Is Nothing Then
                objRegKey.Close()
            End If
        End Try

        Return bResult

    End Function

    '-------------------------------------------------------------------------------
    ' GetRootKey
    '-------------------------------------------------------------------------------
    Friend Shared Function GetRootKey(ByVal eHive As RegistryHive) As RegistryKey
        Dim objRegHive As RegistryKey = Nothing

        ' A hive not listed here, such as DynData, leaves Nothing. Callers treat that as a failure
        ' and return their default or False.
        Select Case eHive
            Case RegistryHive.ClassesRoot
                objRegHive = Microsoft.Win32.Registry.ClassesRoot

            Case RegistryHive.CurrentConfig
                objRegHive = Microsoft.Win32.Registry.CurrentConfig

            Case RegistryHive.CurrentUser
                objRegHive = Microsoft.Win32.Registry.CurrentUser

            Case RegistryHive.LocalMachine
                objRegHive = Microsoft.Win32.Registry.LocalMachine

            Case RegistryHive.PerformanceData
                objRegHive = Microsoft.Win32.Registry.PerformanceData

            Case RegistryHive.Users
                objRegHive = Microsoft.Win32.Registry.Users
        End Select

        Return objRegHive

    End Function

End Class
