''' <summary>
''' Wraps one assembly reference, either a VSLangProj.Reference from a project or a
''' VsWebSite.AssemblyReference from a web site, and exposes its name, kind, version parts, culture
''' and path through one set of properties. Each public constructor sets exactly one of the two
''' fields. Every property checks the project reference first, then the web reference, and returns a
''' default value when neither applies. For web references the version parts and culture are parsed
''' out of the StrongName text. Calls into the project objects sit in Try blocks, where
''' FilterHelper.IsFatalException decides whether an error is rethrown or the default is kept.
''' </summary>
Friend Class ReferenceInfo

    Private mApp As AddInHost

    ''' <summary>
    ''' Set only by the project-reference constructor; every property tests it first.
    ''' </summary>
    Private mReference As VSLangProj.Reference

    ''' <summary>
    ''' Set only by the web-site constructor and read only when mReference is Nothing.
    ''' </summary>
    Private mWebReference As VsWebSite.AssemblyReference

    ' Private constructor
    Private Sub New()
    End Sub

    Friend Sub New(ByVal host As AddInHost, ByVal reference As VSLangProj.Reference)
        mApp = host
        mReference = reference
    End Sub

    Friend Sub New(ByVal host As AddInHost, ByVal webReference As VsWebSite.AssemblyReference)
        mApp = host
        mWebReference = webReference
    End Sub

    ''' <summary>
    ''' Returns whichever wrapped object is set, or Nothing when neither is.
    ''' </summary>
    Friend ReadOnly Property Reference() As Object
        Get
            Dim result As Object = Nothing

            If Not mReference Is Nothing Then
                result = mReference
            ElseIf Not mWebReference Is Nothing Then
                result = mWebReference
            End If

            Return result
        End Get
    End Property

    Friend ReadOnly Property Kind() As Definitions.ReferenceType
        Get
            Dim result As Definitions.ReferenceType = Definitions.ReferenceType.Unknown

            ' Calls on the wrapped objects can throw; non-fatal exceptions are swallowed and the
            ' Unknown default is returned. The other properties follow the same pattern with their
            ' own defaults.
            Try
                If Not mReference Is Nothing Then
                    ' Project reference types other than ActiveX and Assembly stay Unknown.
                    Select Case mReference.Type
                        Case VSLangProj.prjReferenceType.prjReferenceTypeActiveX
                            result = Definitions.ReferenceType.ActiveX
                        Case VSLangProj.prjReferenceType.prjReferenceTypeAssembly
                            result = Definitions.ReferenceType.Assembly
                    End Select
                ElseIf Not mWebReference Is Nothing Then
                    ' Bin maps to Assembly, Config to GlobalAssembly and ClientProject to Project;
                    ' any other kind stays Unknown.
                    Select Case mWebReference.ReferenceKind
                        Case VsWebSite.AssemblyReferenceType.AssemblyReferenceBin
                            result = Definitions.ReferenceType.Assembly
                        Case VsWebSite.AssemblyReferenceType.AssemblyReferenceConfig
                            result = Definitions.ReferenceType.GlobalAssembly
                        Case VsWebSite.AssemblyReferenceType.AssemblyReferenceClientProject
                            result = Definitions.ReferenceType.Project
                    End Select
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property IsExternal() As Boolean
        Get
            ' Starts as True, so web references, references without a source project and failed
            ' lookups all count as external.
            Dim result As Boolean = True

            Try
                If Not mReference Is Nothing AndAlso Not mReference.SourceProject Is Nothing Then
                    result = False
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property


    Friend ReadOnly Property Project() As ProjectInfo
        Get
            Dim proj As EnvDTE.Project = Nothing

            Try
                If Not mReference Is Nothing Then
                    proj = mReference.SourceProject
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            If Not proj Is Nothing Then
                ' A new ProjectInfo is built on every read, so two reads give distinct objects;
                ' the last argument is passed as Nothing.
                Return New ProjectInfo(mApp, proj, Nothing)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Friend ReadOnly Property CopyLocal() As Boolean
        Get
            ' Web references report False, because only the project reference exposes CopyLocal
            ' here.
            Dim result As Boolean = False

            Try
                If Not mReference Is Nothing Then
                    result = mReference.CopyLocal
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property StrongName() As String
        Get
            Dim result As String = ""

            Try
                If Not mReference Is Nothing Then
                    result = Me.AssemblyName & ", Version = " & Me.Version & ", Culture = neutral, PublicKeyToken = " & Me.PublicKeyToken
                ElseIf Not mWebReference Is Nothing Then
                    ' A web reference supplies its own strong name text, which Version, the number
                    ' properties and Culture below all parse.
                    result = mWebReference.StrongName
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property Version() As String
        Get
            Dim result As String = ""

            Try
                If Not mReference Is Nothing Then
                    result = mReference.Version
                ElseIf Not mWebReference Is Nothing Then
                    ' The AssemblyName constructor throws on empty or malformed text, and Version
                    ' is Nothing when the text has no version part; either failure goes through
                    ' the same catch, leaving the empty default.
                    Dim asmName As New Reflection.AssemblyName(Me.StrongName)
                    result = asmName.Version.ToString()
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property PublicKeyToken() As String
        Get
            Dim result As String = ""

            Try
                If Not mReference Is Nothing Then
                    ' Only project references carry a token here; web references return an empty
                    ' string.
                    result = mReference.PublicKeyToken
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property MajorVersion() As Integer
        Get
            Dim result As Integer = 0

            Try
                If Not mReference Is Nothing Then
                    result = mReference.MajorVersion
                ElseIf Not mWebReference Is Nothing Then
                    Dim asmName As New Reflection.AssemblyName(Me.StrongName)
                    result = asmName.Version.Major
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property MinorVersion() As Integer
        Get
            Dim result As Integer = 0

            Try
                If Not mReference Is Nothing Then
                    result = mReference.MinorVersion
                ElseIf Not mWebReference Is Nothing Then
                    Dim asmName As New Reflection.AssemblyName(Me.StrongName)
                    result = asmName.Version.Minor
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property RevisionNumber() As Integer
        Get
            Dim result As Integer = 0

            Try
                If Not mReference Is Nothing Then
                    result = mReference.RevisionNumber
                ElseIf Not mWebReference Is Nothing Then
                    Dim asmName As New Reflection.AssemblyName(Me.StrongName)
                    result = asmName.Version.Revision
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property BuildNumber() As Integer
        Get
            Dim result As Integer = 0

            Try
                If Not mReference Is Nothing Then
                    result = mReference.BuildNumber
                ElseIf Not mWebReference Is Nothing Then
                    Dim asmName As New Reflection.AssemblyName(Me.StrongName)
                    result = asmName.Version.Build
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property Description() As String
        Get
            Dim result As String = ""

            Try
                If Not mReference Is Nothing Then
                    result = mReference.Description
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property Culture() As String
        Get
            Dim result As String = ""

            Try
                If Not mReference Is Nothing Then
                    result = mReference.Culture
                ElseIf Not mWebReference Is Nothing Then
                    Dim asmName As New Reflection.AssemblyName(Me.StrongName)
                    ' A neutral culture yields an empty name, and text without a Culture part
                    ' leaves CultureInfo Nothing, which ends in the catch with "".
                    result = asmName.CultureInfo.Name
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    Friend ReadOnly Property Identity() As String
        Get
            Dim result As String = ""

            Try
                If Not mReference Is Nothing Then
                    ' Identity and Description above are read only for project references; web
                    ' references give "".
                    result = mReference.Identity
                End If
            Catch ex As Exception
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Handles a null reference or a null name by returning "", so callers never get Nothing from
    ''' this overload.
    ''' </summary>
    Friend Shared Function GetReferenceName(ByVal reference As VSLangProj.Reference) As String
        Dim result As String = Nothing

        Try
            If Not reference Is Nothing Then
                result = reference.Name
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        If result Is Nothing Then
            result = ""
        End If

        Return result
    End Function

    ''' <summary>
    ''' The same null handling as the overload above, for web references.
    ''' </summary>
    Friend Shared Function GetReferenceName(ByVal webReference As VsWebSite.AssemblyReference) As String
        Dim result As String = Nothing

        Try
            If Not webReference Is Nothing Then
                result = webReference.Name
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try
        If result Is Nothing Then
            result = ""
        End If

        Return result
    End Function

    Friend ReadOnly Property AssemblyName() As String
        Get
            ' Unlike the shared helpers, this returns Nothing when neither reference is set;
            ' StrongName still works, because concatenation treats Nothing as empty.
            Dim result As String = Nothing

            If Not mReference Is Nothing Then
                result = GetReferenceName(mReference)
            ElseIf Not mWebReference Is Nothing Then
                result = GetReferenceName(mWebReference)
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Returns the project reference's path in lower case, or "" for web references and on failure.
    ''' </summary>
    Friend Function GetPath(ByVal nameKind As Definitions.NameKind) As String
        Dim result As String = ""

        Try
            If Not mReference Is Nothing Then
                result = mReference.Path.ToLower()
            End If
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        ' Only CleanFileName cuts the path down; for example, "C:\Lib\Foo.DLL" becomes
        ' "c:\lib\foo.dll" and then "foo.dll". Other name kinds keep the full lower-case path.
        If result.Length <> 0 AndAlso nameKind = Definitions.NameKind.CleanFileName Then
            result = System.IO.Path.GetFileName(result)
        End If

        Return result
    End Function

End Class
