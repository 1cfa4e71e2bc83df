' Stand-in for Emgu.Util, Emgu.CV.Util and Emgu.CV.UI (Emgu.CV replacement): disposal base class, Bitmap <-> OpenCvSharp Mat copying, and a marker for the UI namespace.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports OpenCvSharp

Namespace Global.Emgu.Util

    ''' <summary>Base of the classes here that hold native OpenCV memory; Dispose may be called more than once.</summary>
    Public MustInherit Class DisposableObject
        Implements IDisposable

        Private disposed As Boolean

        ''' <summary>Frees what the object holds.</summary>
        Protected MustOverride Sub DisposeObject()

        Public Sub Dispose() Implements IDisposable.Dispose
            If disposed Then Return
            disposed = True
            DisposeObject()
        End Sub
    End Class

End Namespace

Namespace Global.Emgu.CV.Util

    ''' <summary>Copies pixels between System.Drawing bitmaps and OpenCvSharp 8-bit Mats.</summary>
    Public NotInheritable Class BitmapMatConverter

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A new Mat with the bitmap's pixels: CV_8UC3 (blue, green, red) for channels = 3, CV_8UC1 (grey) for channels = 1.
        ''' 24bpp, 32bpp and 8bpp-indexed bitmaps are read directly; other formats are first drawn onto a 24bpp bitmap.
        ''' </summary>
        Friend Shared Function BitmapToMat(bmp As Bitmap, channels As Integer) As Mat
            Dim w As Integer = bmp.Width
            Dim h As Integer = bmp.Height
            Dim src As Bitmap = bmp
            Dim srcFormat As PixelFormat = bmp.PixelFormat
            If srcFormat <> PixelFormat.Format24bppRgb AndAlso srcFormat <> PixelFormat.Format32bppRgb AndAlso
               srcFormat <> PixelFormat.Format32bppArgb AndAlso srcFormat <> PixelFormat.Format8bppIndexed Then
                src = New Bitmap(w, h, PixelFormat.Format24bppRgb)
                Using g As Graphics = Graphics.FromImage(src)
                    g.DrawImage(bmp, New Rectangle(0, 0, w, h))
                End Using
                srcFormat = PixelFormat.Format24bppRgb
            End If

            Dim bgr As New Mat(h, w, MatType.CV_8UC3)
            Dim data As BitmapData = src.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, srcFormat)
            Try
                Dim stride As Integer = Math.Abs(data.Stride)
                Dim srcRow(stride - 1) As Byte
                Dim dstRow(w * 3 - 1) As Byte
                Dim palette() As Color = Nothing
                If srcFormat = PixelFormat.Format8bppIndexed Then palette = src.Palette.Entries
                For y As Integer = 0 To h - 1
                    Marshal.Copy(IntPtr.Add(data.Scan0, y * data.Stride), srcRow, 0, stride)
                    Select Case srcFormat
                        Case PixelFormat.Format24bppRgb
                            Array.Copy(srcRow, dstRow, w * 3)
                        Case PixelFormat.Format8bppIndexed
                            For x As Integer = 0 To w - 1
                                Dim c As Color = palette(srcRow(x))
                                dstRow(x * 3) = c.B
                                dstRow(x * 3 + 1) = c.G
                                dstRow(x * 3 + 2) = c.R
                            Next
                        Case Else ' 32bpp: blue, green, red, alpha/unused
                            For x As Integer = 0 To w - 1
                                dstRow(x * 3) = srcRow(x * 4)
                                dstRow(x * 3 + 1) = srcRow(x * 4 + 1)
                                dstRow(x * 3 + 2) = srcRow(x * 4 + 2)
                            Next
                    End Select
                    Marshal.Copy(dstRow, 0, New IntPtr(bgr.Data.ToInt64() + y * bgr.Step()), w * 3)
                Next
            Finally
                src.UnlockBits(data)
                If src IsNot bmp Then src.Dispose()
            End Try

            If channels = 3 Then Return bgr
            Dim gray As New Mat()
            Cv2.CvtColor(bgr, gray, ColorConversionCodes.BGR2GRAY)
            bgr.Dispose()
            Return gray
        End Function

        ''' <summary>A new 24bpp bitmap with the pixels of an 8-bit Mat of 1 (grey) or 3 (blue, green, red) channels.</summary>
        Friend Shared Function MatToBitmap(mat As Mat) As Bitmap
            Dim bgr As Mat = mat
            If mat.Channels() = 1 Then
                bgr = New Mat()
                Cv2.CvtColor(mat, bgr, ColorConversionCodes.GRAY2BGR)
            End If
            Dim w As Integer = bgr.Cols
            Dim h As Integer = bgr.Rows
            Dim bmp As New Bitmap(w, h, PixelFormat.Format24bppRgb)
            Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
            Try
                Dim row(w * 3 - 1) As Byte
                For y As Integer = 0 To h - 1
                    Marshal.Copy(New IntPtr(bgr.Data.ToInt64() + y * bgr.Step()), row, 0, w * 3)
                    Marshal.Copy(row, 0, IntPtr.Add(data.Scan0, y * data.Stride), w * 3)
                Next
            Finally
                bmp.UnlockBits(data)
                If bgr IsNot mat Then bgr.Dispose()
            End Try
            Return bmp
        End Function

    End Class

End Namespace

Namespace Global.Emgu.CV.UI

    ''' <summary>The programs import this namespace but use nothing from it; this marker makes it exist.</summary>
    Public NotInheritable Class NamespaceMarker
        Private Sub New()
        End Sub
    End Class

End Namespace
