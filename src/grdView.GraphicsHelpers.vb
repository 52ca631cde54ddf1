Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Partial Public Class grdView
    Inherits System.Windows.Forms.Control

#Region " Graphics Procedures "
#Region " Additions "
    Private Function ApplyColorTint(ByRef source As Bitmap, ByRef tintColor As Color) As Bitmap
        ' This is the tint's blend weight out of 255, not pixel alpha. For example, a tint channel
        ' of 255 over a channel of 0 gives 100.
        Dim alpha As Integer = 100
        Dim pixels As Byte()
        ' The work is done on a copy, so source is not changed. The caller owns the returned
        ' bitmap.
        Dim result As Bitmap = New Bitmap(source), data As BitmapData = New BitmapData

        ' Lock image
        data = result.LockBits(New Rectangle(0, 0, result.Width, result.Height), _
                              ImageLockMode.ReadWrite, _
                                        PixelFormat.Format32bppArgb)

        'reserve an array of bytes * num#pix * 4 bytes each pixel
        ReDim pixels(data.Stride * result.Height - 1)
        ' Copy image to system memory at pixels
        System.Runtime.InteropServices.Marshal.Copy(data.Scan0, pixels, 0, pixels.Length)

        Dim index As Integer
        ' Format32bppArgb stores each pixel as B, G, R, A, and 32-bit rows have no padding. Fully
        ' transparent pixels and every alpha byte stay unchanged.
        For index = 0 To pixels.Length - 4 Step 4
            'the pixels that don't have alpha 0 are the pixels to update
            If (pixels(index + 3) <> 0) Then
                'set B color
                pixels(index) = tintColor.B * alpha / 255 + pixels(index) * (255 - alpha) / 255
                'set G color
                pixels(index + 1) = tintColor.G * alpha / 255 + pixels(index + 1) * (255 - alpha) / 255
                'set R color
                pixels(index + 2) = tintColor.R * alpha / 255 + pixels(index + 2) * (255 - alpha) / 255
            End If
        Next

        'Copy set image back
        System.Runtime.InteropServices.Marshal.Copy(pixels, 0, data.Scan0, pixels.Length)
        'Unlock
        result.UnlockBits(data)

        Return result
    End Function

    Private Function ConvertToGrayscale(ByRef source As Bitmap) As Bitmap

        Dim pixels As Byte()
        Dim result As Bitmap = New Bitmap(source), data As BitmapData = New BitmapData

        ' Lock image
        data = result.LockBits(New Rectangle(0, 0, result.Width, result.Height), _
                                     ImageLockMode.ReadWrite, _
                                               PixelFormat.Format32bppArgb)

        'reserve an array of bytes * num#pix * 4 bytes each pixel
        ReDim pixels(data.Stride * result.Height - 1)
        ' Copy image to system memory at pixels
        System.Runtime.InteropServices.Marshal.Copy(data.Scan0, pixels, 0, pixels.Length)

        Dim index As Integer
        Dim gray As Byte
        For index = 0 To pixels.Length - 4 Step 4
            'the pixels that don't have alpha 0 are the pixels to update
            If (pixels(index + 3) <> 0) Then
                ' The weights add up to 32768, so dividing by 32768 keeps the result in 0..255.
                ' White stays 255 and red 255 alone gives 76.
                gray = ((CInt(pixels(index + 2)) * 9798 + CInt(pixels(index + 1)) * 19235 + CInt(pixels(index)) * 3735) \ 32768)
                'set B,G,R color
                pixels(index) = gray
                pixels(index + 1) = gray
                pixels(index + 2) = gray
            End If
        Next

        'Copy set image back
        System.Runtime.InteropServices.Marshal.Copy(pixels, 0, data.Scan0, pixels.Length)
        'Unlock
        result.UnlockBits(data)

        Return result
    End Function
#End Region

    ''' <summary>
    ''' rect needs a nonzero width and height, or the gradient brush cannot be created.
    ''' </summary>
    Private Sub FillGradientRect(ByRef g As Graphics, ByRef rect As RectangleF, ByRef colorFrom As Color, ByRef colorTo As Color, Optional ByRef vertical As Boolean = False)
        Dim brush As LinearGradientBrush
        If Not vertical Then
            brush = New LinearGradientBrush(rect, colorFrom, colorTo, LinearGradientMode.Horizontal)
        Else
            brush = New LinearGradientBrush(rect, colorFrom, colorTo, LinearGradientMode.Vertical)
        End If
        g.FillRectangle(brush, rect)
        brush.Dispose()
    End Sub
    Private Sub ScrollDeviceContext(ByRef g As Graphics, ByRef dx As Integer, ByRef dy As Integer, ByRef scrollRect As modWin32API.Rect, ByRef clipRect As modWin32API.Rect)
        ' The buffer's pixels in scrollRect move by dx, dy, clipped to clipRect. A device-context
        ' scroll moves nothing where GDI+ draws the buffer itself (Mono), so a snapshot of the
        ' buffer is drawn back shifted. The area left uncovered is not reported back, so the
        ' caller must repaint it.
        Using snapshot As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
            Using snapshotGraphics As Graphics = Graphics.FromImage(snapshot)
                DragBuffer.Render(snapshotGraphics)
            End Using
            g.SetClip(Rectangle.FromLTRB(clipRect.Left, clipRect.Top, clipRect.Right, clipRect.Bottom))
            g.DrawImage(snapshot, scrollRect.Left + dx, scrollRect.Top + dy, Rectangle.FromLTRB(scrollRect.Left, scrollRect.Top, scrollRect.Right, scrollRect.Bottom), GraphicsUnit.Pixel)
            g.ResetClip()
        End Using
    End Sub
#End Region
End Class
