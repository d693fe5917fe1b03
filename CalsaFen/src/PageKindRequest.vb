''' <summary>
''' Version and kind of the hosting environment, and the code model services. The version values
''' are the major version numbers.
''' </summary>
Friend Enum PageKindRequest As Integer
    None = 0
    VS2005 = 8
    VS2008 = 9
    VS2010 = 10
    VS2012 = 11
    Dte80 = VS2005
    Dte90 = VS2008
    Dte100 = VS2010
    Dte110 = VS2012
    VisualStudio2005 = VS2005
    VisualStudio2008 = VS2008
    VisualStudio2010 = VS2010
    Legacy = 20
    Embedded = 21
    Standalone = 22
    Never = 30
    Conditional = 31
    Vb = 40
    CSharp = 41
    Css = 42
End Enum
