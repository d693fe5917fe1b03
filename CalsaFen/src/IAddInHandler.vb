' Defines a handler that works with the add-in host and an options page, and that processes,
' filters and reports on IExportable items.
Imports System.Windows.Forms

Friend Interface IAddInHandler
    Sub Handle(host As AddInHost, owner As IWin32Window, page As IOptionsPage)

    Function Process(item As IExportable, flag As Boolean, state As Object) As Boolean
    Function Current() As IExportable
    Function Accepts(item As IExportable) As Boolean

    Sub Reset()

    Function Describe() As String
End Interface
