Imports System.Runtime.InteropServices

Namespace Internal

    ''' <summary>
    ''' The shell's theming service (IVsUIShell5, shells from version 11.0), with the members the
    ''' add-in calls. ComImport binds members by position, so the slots the add-in does not call
    ''' are kept as unnamed placeholders in the shell's order.
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("2B70EA30-51F2-48BB-ABA8-051946A37283")>
    Friend Interface IVsUIShell5

        Sub Slot1()

        ''' <summary>
        ''' The colour (0xAABBGGRR) of a colour name in a colour category of the current theme.
        ''' </summary>
        Function GetThemedColor(<[In]()> ByRef colorCategory As Guid, <[In](), MarshalAs(UnmanagedType.LPWStr)> ByVal colorName As String, <[In]()> ByVal colorType As UInteger) As UInteger

        Sub Slot3()
        Sub Slot4()

        ''' <summary>
        ''' Applies the theme to a native window (its scroll bars and header).
        ''' </summary>
        Function ThemeWindow(<[In]()> ByVal hwnd As IntPtr) As Boolean

        Sub Slot6()

        ''' <summary>
        ''' Recolours 32-bit pixels for the theme, against the given background colour.
        ''' </summary>
        Sub ThemeDIBits(<[In]()> ByVal bitmapLength As UInteger, <Out(), MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=0)> ByVal bitmap As Byte(), <[In]()> ByVal pixelWidth As UInteger, <[In]()> ByVal pixelHeight As UInteger, <[In]()> ByVal isTopDownBitmap As Boolean, <[In]()> ByVal backgroundColor As UInteger)

    End Interface

End Namespace
