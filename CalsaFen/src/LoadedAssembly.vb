' Wraps one assembly that is either already loaded or known only by its AssemblyName, and loads it
' through AssemblyScanner the first time its types are requested. GetTypes turns the assembly's
' exported types, or all of its types, into ComboSource items tied to the add-in host. It returns
' an empty list when the assembly cannot be loaded or when reflection fails with a non-fatal
' exception. ToString gives the short name for display, while GetFullName gives the full assembly
' identity.
Imports System.Reflection

''' <summary>
''' Wraps an assembly that is loaded on demand from its name.
''' </summary>
Friend Class LoadedAssembly

    Private _host As AddInHost
    Private _assembly As Assembly
    Private _assemblyName As AssemblyName

    ''' <summary>
    ''' Private, so every instance has a host and an assembly name.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Sub New(ByVal host As AddInHost, ByVal assembly As Assembly)
        _host = host
        _assembly = assembly
        _assemblyName = assembly.GetName()
    End Sub

    ''' <summary>
    ''' Only the name is stored here, so loading waits until GetAssembly runs.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal assemblyName As AssemblyName)
        _host = host
        _assemblyName = assemblyName
    End Sub

    Private Function GetAssembly() As Assembly
        ' If the load gives Nothing, _assembly stays Nothing and the next call tries the load
        ' again.
        If _assembly Is Nothing Then
            _assembly = AssemblyScanner.LoadAssemblyByName(_assemblyName.FullName)
        End If
        Return _assembly
    End Function

    Friend Function GetTypes(ByVal source As Definitions.ItemSource) As List(Of ComboSource)
        Dim types As Type() = Nothing
        Dim result As New List(Of ComboSource)
        Dim assembly As Assembly = GetAssembly()
        Dim item As ComboSource

        If assembly IsNot Nothing Then
            Try
                ' An ItemSource value other than these two leaves types as Nothing, which gives an
                ' empty list.
                Select Case source
                    Case Definitions.ItemSource.ExportedTypes
                        types = assembly.GetExportedTypes()
                    Case Definitions.ItemSource.AllTypes
                        types = assembly.GetTypes()
                End Select
            Catch ex As Exception
                ' Non-fatal failures, such as a type that cannot be loaded, are swallowed, so the
                ' caller gets an empty list instead of a partial one.
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try
        End If

        If types IsNot Nothing Then
            For Each t As Type In types
                item = New ComboSource(_host, t)
                result.Add(item)
            Next
        End If
        Return result
    End Function

    Friend ReadOnly Property GetFullName() As String
        Get
            Dim fullName As String = ""
            ' The full name carries version, culture and public key token, whereas ToString
            ' returns only the simple name.
            fullName = _assemblyName.FullName
            Return fullName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Dim shortName As String = ""
        shortName = _assemblyName.Name
        Return shortName
    End Function
End Class
