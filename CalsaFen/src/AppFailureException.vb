' An ApplicationException subtype with only a parameterless constructor, so no custom message or
' inner exception can be passed in.
Imports System.Resources

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualStudio.CommandBars
Imports Microsoft.VisualStudio.Shell.Interop

Friend Class AppFailureException
    Inherits ApplicationException
    Public Sub New()
    End Sub
End Class
