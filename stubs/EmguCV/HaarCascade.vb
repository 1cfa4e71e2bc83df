' Stand-in for Emgu.CV.HaarCascade (Emgu.CV replacement): loads a cascade XML file into OpenCvSharp's CascadeClassifier and finds objects in grey images.
Imports Emgu.CV.CvEnum
Imports Emgu.CV.Structure
Imports OpenCvSharp

Namespace Global.Emgu.CV

    ''' <summary>An object detector (e.g. faces) read from an OpenCV cascade XML file.</summary>
    Public Class HaarCascade
        Inherits Global.Emgu.Util.DisposableObject

        Private ReadOnly classifier As CascadeClassifier

        ''' <summary>Loads the cascade; fileName is a path, relative ones from the working directory.</summary>
        Shared Sub New()
            NativeLoader.EnsureLoaded()
        End Sub

        Public Sub New(fileName As String)
            If Not IO.File.Exists(fileName) Then Throw New IO.FileNotFoundException("Cascade file not found", fileName)
            classifier = New CascadeClassifier(fileName)
            If classifier.Empty() Then Throw New ArgumentException("Not a cascade file: " & fileName)
        End Sub

        ''' <summary>
        ''' Finds the objects in image. The search window grows by scaleFactor per pass, a hit needs
        ''' minNeighbors overlapping detections, and objects smaller than minSize are ignored.
        ''' </summary>
        Public Function Detect(image As Image(Of Gray, Byte), scaleFactor As Double, minNeighbors As Integer,
                               flag As HAAR_DETECTION_TYPE, minSize As System.Drawing.Size) As MCvAvgComp()
            Dim found() As Rect = classifier.DetectMultiScale(image.Mat, scaleFactor, minNeighbors,
                                                             CType(flag, HaarDetectionTypes),
                                                             New OpenCvSharp.Size(minSize.Width, minSize.Height))
            Dim result(found.Length - 1) As MCvAvgComp
            For i As Integer = 0 To found.Length - 1
                result(i).rect = New Rectangle(found(i).X, found(i).Y, found(i).Width, found(i).Height)
            Next
            Return result
        End Function

        Protected Overrides Sub DisposeObject()
            classifier.Dispose()
        End Sub

    End Class

End Namespace
