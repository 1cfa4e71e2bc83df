' Stand-in for Emgu.CV.Structure (Emgu.CV replacement): the colours Bgr and Gray and the face-search result MCvAvgComp.
Namespace Global.Emgu.CV.[Structure]

    ''' <summary>A colour in blue, green, red order (0..255 each).</summary>
    Public Structure Bgr
        Friend Blue As Double
        Friend Green As Double
        Friend Red As Double

        Public Sub New(color As Color)
            Blue = color.B
            Green = color.G
            Red = color.R
        End Sub
    End Structure

    ''' <summary>A grey level (0..255).</summary>
    Public Structure Gray
        Friend Intensity As Double

        Public Sub New(intensity As Double)
            Me.Intensity = intensity
        End Sub
    End Structure

    ''' <summary>One object found by HaarCascade.Detect.</summary>
    Public Structure MCvAvgComp
        ''' <summary>Where the object is in the image, in pixels.</summary>
        Public rect As Rectangle
    End Structure

End Namespace
