' Converts bitmaps for COM picture consumers, centred on the chroma green (0,254,0) transparency
' key. ReplaceColor does a GDI+ color remap, and ReplaceGreenWithMagenta uses it to swap the key
' for magenta. ToMonochromeMask builds a white-on-black mask for one exact color, and
' MakeTransparentCopy turns the key transparent on a 32-bit copy. ToMonochromeMask, ReplaceColor
' and MakeTransparentCopy only read their input and draw into a fresh bitmap. ToPictureDisp passes
' an image to a nested AxHost subclass that returns an stdole.IPictureDisp.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Friend Class ImageUtilities
    ''' <summary>
    ''' Magenta (255,0,255) is the color ReplaceGreenWithMagenta writes in place of the chroma
    ''' green.
    ''' </summary>
    Private Shared ReadOnly MagentaColor As Color = Color.FromArgb(255, 0, 255)
    ' Classic VB transparent color (0,254,0)
    Private Shared ReadOnly ChromaGreen As Color = Color.FromArgb(0, 254, 0)

    ' Make a black and white mask: white where the pixel has the given color, black elsewhere
    Friend Shared Function ToMonochromeMask(ByVal pBitmap As Bitmap, ByVal pColor As Color) As Bitmap
        Dim vtX As Integer
        Dim vtY As Integer
        Dim cWidth As Integer = pBitmap.Width
        Dim cHeight As Integer = pBitmap.Height

        ' The mask is 24-bit RGB with no alpha, so each pixel ends up pure white or pure black.
        Dim vReturn As New Bitmap(cWidth, cHeight, PixelFormat.Format24bppRgb)

        For vtX = 0 To cWidth - 1
            For vtY = 0 To cHeight - 1
                Dim vColor As Color = pBitmap.GetPixel(vtX, vtY)
                ' All four channels must match exactly, so a pixel of (0,254,0) at alpha 128 comes
                ' out black against an opaque (0,254,0) key.
                If vColor.R = pColor.R AndAlso vColor.G = pColor.G AndAlso vColor.B = pColor.B AndAlso vColor.A = pColor.A Then
                    vReturn.SetPixel(vtX, vtY, Color.White)
                Else
                    vReturn.SetPixel(vtX, vtY, Color.Black)
                End If
            Next
        Next

        Return vReturn
    End Function

    ' Replace the transparent green with magenta
    Friend Shared Function ReplaceGreenWithMagenta(ByVal pBitmap As Bitmap) As Bitmap
        If pBitmap IsNot Nothing Then
            Return ReplaceColor(pBitmap, ChromaGreen, MagentaColor)
        End If
        Return Nothing
    End Function

    ' Make a background of an image transparent
    Friend Shared Function MakeTransparentCopy(ByVal pBitmap As Bitmap) As Bitmap
        ' Drawing onto a 32bpp ARGB canvas gives the copy an alpha channel that MakeTransparent
        ' can write into.
        Dim vReturn As New Bitmap(pBitmap.Width, pBitmap.Height, PixelFormat.Format32bppArgb)
        Using vGR As Graphics = Graphics.FromImage(vReturn)
            vGR.DrawImage(pBitmap, 0, 0)
        End Using

        Dim vBiPPixel As Integer = Screen.PrimaryScreen.BitsPerPixel
        ' Green becomes transparent only when the primary screen runs at 24 or 32 bits per pixel;
        ' at any other depth the copy stays opaque.
        Select Case vBiPPixel
            Case 32, 24
                vReturn.MakeTransparent(ChromaGreen)
        End Select

        Return vReturn
    End Function

    Friend Shared Function ValidBitmap(ByVal pBitmap As Bitmap) As Bitmap
        If pBitmap IsNot Nothing Then
            Return pBitmap
        End If
        Return Nothing
    End Function

    Friend Shared Function ReplaceColor(ByVal pBitmap As Bitmap, ByVal pColorIn As Color, ByVal pColorOut As Color) As Bitmap
        Dim cWidth As Integer = pBitmap.Width
        Dim cHeight As Integer = pBitmap.Height
        ' The output is 24-bit RGB, so any source alpha is dropped after the remap.
        Dim vReturn As New Bitmap(cWidth, cHeight, PixelFormat.Format24bppRgb)

        Dim vColorMap As New ColorMap()
        vColorMap.OldColor = pColorIn
        vColorMap.NewColor = pColorOut

        Dim vColorMaps() As ColorMap = {vColorMap}

        Using vIA As New ImageAttributes()
        ' During DrawImage, the remap table swaps pixels exactly equal to pColorIn for pColorOut
        ' across the whole source rectangle.
        vIA.SetRemapTable(vColorMaps, ColorAdjustType.Bitmap)

        Dim vRectangle As New Rectangle(0, 0, cWidth, cHeight)
        Using vGR As Graphics = Graphics.FromImage(vReturn)
            vGR.DrawImage(pBitmap, vRectangle, 0, 0, cWidth, cHeight, GraphicsUnit.Pixel, vIA)
        End Using
        End Using

        Return vReturn
    End Function

    ' Make IPictureDisp from image
    Friend Shared Function ToPictureDisp(ByVal pImage As Image) As stdole.IPictureDisp
        If pImage IsNot Nothing Then
            ' The Using block disposes the converter host as soon as the conversion returns.
            Dim vPictureConverter As New PictureHost
            Using vPictureConverter
                Return vPictureConverter.ConvertImage(pImage)
            End Using
        End If
        Return Nothing
    End Function

    Friend Shared Function GetChromaKeyColor() As Color
        Return ChromaGreen
    End Function

    ''' <summary>
    ''' Subclassing AxHost gives access to its protected shared GetIPictureDispFromPicture.
    ''' </summary>
    Private Class PictureHost
        Inherits AxHost

        Friend Sub New()
            MyBase.New("{63109182-966B-4e3c-A8B2-8BC4A88D221C}")
        End Sub

        ' Create stdole.IPictureDisp from a System.Drawing.Image
        Friend Function ConvertImage(ByVal pImage As Image) As stdole.IPictureDisp
            Dim vReturn As stdole.IPictureDisp = Nothing

            Try
                vReturn = DirectCast(GetIPictureDispFromPicture(pImage), stdole.IPictureDisp)
            Catch ex As Exception
                ' Exceptions that FilterHelper.IsFatalException flags are rethrown; any other
                ' failure leaves the result as Nothing.
                If FilterHelper.IsFatalException(ex) Then
                    Throw
                End If
            End Try

            Return vReturn
        End Function

    End Class
End Class
