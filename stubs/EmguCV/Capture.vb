' Stand-in for Emgu.CV.Capture (Emgu.CV replacement): GotAKinect creates one for the Kinect's id but never reads from it, so this opens nothing.
Namespace Global.Emgu.CV

    ''' <summary>A camera capture that is created and kept but never read; it opens no device.</summary>
    Public Class Capture
        Private ReadOnly deviceId As String

        Public Sub New(deviceId As String)
            Me.deviceId = deviceId
        End Sub
    End Class

End Namespace
