' Stand-in for Emgu.CV.CvEnum (Emgu.CV replacement): the detection flag HaarCascade.Detect takes.
Namespace Global.Emgu.CV.CvEnum

    ''' <summary>Flags for HaarCascade.Detect; the values are OpenCV's.</summary>
    Public Enum HAAR_DETECTION_TYPE
        ''' <summary>Skip image regions with too few edges to hold the object.</summary>
        DO_CANNY_PRUNING = 1
    End Enum

End Namespace
