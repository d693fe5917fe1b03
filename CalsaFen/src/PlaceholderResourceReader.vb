Imports System.IO
Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.Serialization

''' <summary>
''' Reads the form resources that hold the add-in's icons. The embedded resource files carry only a
''' header naming this reader, and the reader makes blank images of the sizes and counts the forms
''' ask for. IconResourceForm reads "ImageList...Icons[Gray|GrayInverted].ImageStream" and
''' BugReportForm reads "PictureBoxIcon.Image".
''' </summary>
Friend NotInheritable Class PlaceholderResourceReader
    Implements IResourceReader

    ''' <summary>
    ''' Icon set name, image count and square image size. Each set has a normal, a gray and a
    ''' gray-inverted list; the counts are those of the key names the designer sets.
    ''' </summary>
    Private Shared ReadOnly IconSets As Object(,) = { _
        {"General", 300, 16}, {"ExplanationPanel", 55, 32}, {"ResultWindow", 12, 16}, _
        {"ControlExplorer", 10, 16}, {"UnitTesting", 9, 16}, {"FavoriteSolutions", 7, 16}, _
        {"CollectionEditor", 6, 16}, {"FavoriteCodeElements", 5, 16}, {"TristateTreeView", 4, 16}, _
        {"MoveableItemsListView", 4, 16}, {"MessageBoxAssistant", 4, 32}, {"CodeLibrary", 4, 16}, _
        {"ToolbarButtonsAndMenus", 3, 16}, {"TabIndexAssistant", 2, 16}, {"ColorSelector", 2, 16}}

    Private Shared ReadOnly Variants As String() = {"", "Gray", "GrayInverted"}

    ''' <summary>
    ''' The resource manager passes the resource stream; its content past the header is not used.
    ''' </summary>
    Public Sub New(ByVal stream As Stream)
    End Sub

    Public Function GetEnumerator() As IDictionaryEnumerator Implements IResourceReader.GetEnumerator
        Dim entries As New Hashtable()
        For index As Integer = 0 To IconSets.GetUpperBound(0)
            For Each suffix As String In Variants
                entries("ImageList" & CStr(IconSets(index, 0)) & "Icons" & suffix & ".ImageStream") = CreateImageStream(CInt(IconSets(index, 1)), CInt(IconSets(index, 2)))
            Next
        Next
        entries("PictureBoxIcon.Image") = New Bitmap(32, 32)
        Return entries.GetEnumerator()
    End Function

    Private Function GetEnumeratorCore() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Public Sub Close() Implements IResourceReader.Close
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    ''' <summary>
    ''' An image list stream of count blank images of size x size pixels. The data is the stored
    ''' form of an image list: "MSFt", then (count, byte) run-length pairs over the list header and
    ''' a bitmap with four images a row, 24 bits a pixel and no mask. ImageListStreamer is built
    ''' through its deserialization constructor, which is the one way every runtime reads that form.
    ''' </summary>
    Private Shared Function CreateImageStream(ByVal count As Integer, ByVal size As Integer) As ImageListStreamer
        Dim raw As New MemoryStream()
        Dim writer As New BinaryWriter(raw)
        writer.Write(CUShort(&H4C49))             ' "IL"
        writer.Write(CUShort(&H101))              ' version
        writer.Write(CUShort(count))              ' images
        writer.Write(CUShort(count))              ' capacity
        writer.Write(CUShort(4))                  ' grow
        writer.Write(CUShort(size))               ' width
        writer.Write(CUShort(size))               ' height
        writer.Write(&HFFFFFFFFUI)                ' no background colour
        writer.Write(CUShort(&H18))               ' 24-bit colour, no mask
        For overlay As Integer = 1 To 4
            writer.Write(CShort(-1))
        Next
        Using strip As New Bitmap(4 * size, ((count + 3) \ 4) * size, PixelFormat.Format24bppRgb)
            strip.Save(raw, ImageFormat.Bmp)
        End Using

        Dim packed As New MemoryStream()
        packed.Write(New Byte() {77, 83, 70, 116}, 0, 4)  ' "MSFt"
        Dim bytes As Byte() = raw.ToArray()
        Dim position As Integer = 0
        While position < bytes.Length
            Dim run As Integer = 1
            While run < 255 AndAlso position + run < bytes.Length AndAlso bytes(position + run) = bytes(position)
                run += 1
            End While
            packed.WriteByte(CByte(run))
            packed.WriteByte(bytes(position))
            position += run
        End While

        Dim info As New SerializationInfo(GetType(ImageListStreamer), New FormatterConverter())
        info.AddValue("Data", packed.ToArray())
        Dim constructor As ConstructorInfo = GetType(ImageListStreamer).GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(SerializationInfo), GetType(StreamingContext)}, Nothing)
        Return DirectCast(constructor.Invoke(New Object() {info, New StreamingContext(StreamingContextStates.All)}), ImageListStreamer)
    End Function

End Class
