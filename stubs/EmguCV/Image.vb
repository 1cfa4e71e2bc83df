' Stand-in for Emgu.CV.Image(Of TColor, TDepth) (Emgu.CV replacement): an 8-bit Bgr or Gray image held in an OpenCvSharp Mat, with the operations GotABot and GotAKinect call.
Imports Emgu.CV.Structure
Imports Emgu.CV.Util
Imports OpenCvSharp

Namespace Global.Emgu.CV

    ''' <summary>An image of colour type Bgr (3 channels) or Gray (1 channel) and depth Byte.</summary>
    Public Class Image(Of TColor, TDepth)
        Inherits Global.Emgu.Util.DisposableObject

        Friend ReadOnly Mat As Mat

        ''' <summary>Copies the bitmap's pixels (any pixel format) into a new image.</summary>
        Public Sub New(bmp As Bitmap)
            Me.New(BitmapMatConverter.BitmapToMat(bmp, ChannelsOf(GetType(TColor))))
        End Sub

        Shared Sub New()
            NativeLoader.EnsureLoaded()
        End Sub

        Friend Sub New(mat As Mat)
            If GetType(TDepth) IsNot GetType(Byte) Then Throw New NotSupportedException("Only Byte depth is supported, not " & GetType(TDepth).Name)
            If mat.Channels() <> ChannelsOf(GetType(TColor)) Then Throw New ArgumentException("Mat has " & mat.Channels() & " channels")
            Me.Mat = mat
        End Sub

        ''' <summary>Copy of this image in another colour type (Bgr to Gray uses OpenCV's luminance weights).</summary>
        Public Function Convert(Of TOtherColor, TOtherDepth)() As Image(Of TOtherColor, TOtherDepth)
            Dim target As Integer = ChannelsOf(GetType(TOtherColor))
            Dim result As New Mat()
            If target = Mat.Channels() Then
                Mat.CopyTo(result)
            ElseIf target = 1 Then
                Cv2.CvtColor(Mat, result, ColorConversionCodes.BGR2GRAY)
            Else
                Cv2.CvtColor(Mat, result, ColorConversionCodes.GRAY2BGR)
            End If
            Return New Image(Of TOtherColor, TOtherDepth)(result)
        End Function

        ''' <summary>Gaussian-blurred half-size image ((width + 1) \ 2 by (height + 1) \ 2).</summary>
        Public Function PyrDown() As Image(Of TColor, TDepth)
            Dim result As New Mat()
            Cv2.PyrDown(Mat, result)
            Return New Image(Of TColor, TDepth)(result)
        End Function

        ''' <summary>Double-size image, smoothed by a Gaussian.</summary>
        Public Function PyrUp() As Image(Of TColor, TDepth)
            Dim result As New Mat()
            Cv2.PyrUp(Mat, result)
            Return New Image(Of TColor, TDepth)(result)
        End Function

        ''' <summary>Gaussian blur with a kernelSize x kernelSize kernel (odd size), sigma taken from the size.</summary>
        Public Function SmoothGaussian(kernelSize As Integer) As Image(Of TColor, TDepth)
            Dim result As New Mat()
            Cv2.GaussianBlur(Mat, result, New OpenCvSharp.Size(kernelSize, kernelSize), 0)
            Return New Image(Of TColor, TDepth)(result)
        End Function

        ''' <summary>Pixels above threshold become maxValue, the others 0 (per channel).</summary>
        Public Function ThresholdBinary(threshold As TColor, maxValue As TColor) As Image(Of TColor, TDepth)
            Dim result As New Mat()
            Dim t As Scalar = ColorToScalar(threshold)
            Dim m As Scalar = ColorToScalar(maxValue)
            If Mat.Channels() = 1 Then
                Cv2.Threshold(Mat, result, t.Val0, m.Val0, ThresholdTypes.Binary)
            Else
                ' One threshold per channel: split, threshold each, merge.
                Dim planes() As Mat = Cv2.Split(Mat)
                For i As Integer = 0 To planes.Length - 1
                    Cv2.Threshold(planes(i), planes(i), t(i), m(i), ThresholdTypes.Binary)
                Next
                Cv2.Merge(planes, result)
                For Each p As Mat In planes
                    p.Dispose()
                Next
            End If
            Return New Image(Of TColor, TDepth)(result)
        End Function

        ''' <summary>Canny edge image: edges 255, the rest 0. thresh and threshLinking are the two gradient thresholds (either order).</summary>
        Public Function Canny(thresh As TColor, threshLinking As TColor) As Image(Of TColor, TDepth)
            Dim result As New Mat()
            Cv2.Canny(Mat, result, ColorToScalar(thresh).Val0, ColorToScalar(threshLinking).Val0)   ' OpenCV takes the lower of the two as the low threshold
            Return New Image(Of TColor, TDepth)(result)
        End Function

        ''' <summary>Inverted image (255 - value in every channel).</summary>
        Public Function [Not]() As Image(Of TColor, TDepth)
            Dim result As New Mat()
            Cv2.BitwiseNot(Mat, result)
            Return New Image(Of TColor, TDepth)(result)
        End Function

        ''' <summary>Draws the outline of rect in color, thickness pixels wide, onto this image.</summary>
        Public Sub Draw(rect As Rectangle, color As TColor, thickness As Integer)
            Cv2.Rectangle(Mat, New Rect(rect.X, rect.Y, rect.Width, rect.Height), ColorToScalar(color), thickness)
        End Sub

        ''' <summary>A new 24bpp bitmap with this image's pixels (grey images give equal red, green and blue).</summary>
        Public Function ToBitmap() As Bitmap
            Return BitmapMatConverter.MatToBitmap(Mat)
        End Function

        Protected Overrides Sub DisposeObject()
            Mat.Dispose()
        End Sub

        Private Shared Function ChannelsOf(colorType As Type) As Integer
            If colorType Is GetType(Gray) Then Return 1
            If colorType Is GetType(Bgr) Then Return 3
            Throw New NotSupportedException("Colour type " & colorType.Name & " is not supported")
        End Function

        Private Shared Function ColorToScalar(color As Object) As Scalar
            If TypeOf color Is Gray Then Return New Scalar(DirectCast(color, Gray).Intensity)
            Dim c As Bgr = DirectCast(color, Bgr)
            Return New Scalar(c.Blue, c.Green, c.Red)
        End Function

    End Class

End Namespace
