' Groups the two language-specific sort option pages under one administration entry. The
' constructor creates a VbNetSortOptions and a CSharpSortOptions page, registers both as child
' pages, and keeps them so GetPage and the two properties can hand them out. Its own control is
' ExplanationControl, and it reads and writes no XML settings of its own.
Imports System.Xml

''' <summary>
''' Options page for sort code elements admin options.
''' </summary>
Friend Class SortCodeElementsAdminOptionsPage
    Inherits OptionsPageBase

    Private Const OptionsPageName As String = "SortCodeElementsAdminOptions"

    Private mVbNetOptions As VbNetSortOptions
    Private mCSharpOptions As CSharpSortOptions

    Friend Sub New(ByVal host As AddInHost, ByVal resources As Definitions.ResourceProvider)
        MyBase.New(host, OptionsPageName, resources, "", "TextCodeElementsOrder", 24, AddInSupport.OptionsCategory.Administration)
        mVbNetOptions = New VbNetSortOptions(host, resources)
        mCSharpOptions = New CSharpSortOptions(host, resources)
        ' The C# page is registered first, then the VB.NET page.
        AddChildPage(mCSharpOptions)
        AddChildPage(mVbNetOptions)
    End Sub

    ''' <summary>
    ''' Option4 maps to the C# page and Option2 to the VB.NET page; any other flag returns Nothing.
    ''' </summary>
    Friend Function GetPage(ByVal kind As ExecutionFlags) As SortOptionsBase
        Dim page As SortOptionsBase = Nothing
        Select Case kind
            Case ExecutionFlags.Option4
                page = mCSharpOptions
            Case ExecutionFlags.Option2
                page = mVbNetOptions
        End Select
        Return page
    End Function

    ''' <summary>
    ''' Despite its name, returns the VB.NET page.
    ''' </summary>
    Friend ReadOnly Property ParentPage() As VbNetSortOptions
        Get
            Return mVbNetOptions
        End Get
    End Property

    ''' <summary>
    ''' Despite its name, returns the C# page.
    ''' </summary>
    Friend ReadOnly Property ChildrenPage() As CSharpSortOptions
        Get
            Return mCSharpOptions
        End Get
    End Property

    Protected Overrides Function CreateOptionsControl() As System.Windows.Forms.UserControl
        Return New ExplanationControl()
    End Function

    ''' <summary>
    ''' Left empty; this page reads nothing from its XML node.
    ''' </summary>
    Protected Overrides Sub LoadSettings(ByVal node As XmlNode)
    End Sub

    Protected Overrides Sub SaveSettings(ByVal writer As XmlTextWriter)
    End Sub

    Protected Overrides ReadOnly Property IsEnabled() As Boolean
        Get
            ' Always False, whatever the host or the child pages hold.
            Return False
        End Get
    End Property

End Class
