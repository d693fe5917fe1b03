' Imports an IUnknown-based COM interface with one QueryService call; PreserveSig makes it return
' the HRESULT as an Integer instead of throwing, and the service object comes back through the
' ByRef argument.
Imports System.Runtime.InteropServices

<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("6D5140C1-7436-11CE-8034-00AA006009FA"), ComVisible(True)>
Friend Interface IServiceLocator
    <PreserveSig()>
    Function QueryService(<[In]()> ByRef guidService As Guid, <[In]()> ByRef riid As Guid, <MarshalAs(UnmanagedType.Interface)> ByRef service As Object) As Integer
End Interface
