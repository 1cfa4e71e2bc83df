''' <summary>
''' Form class that shows a large picture box and handles its click event.
''' </summary>
Public Class frmLM_Image

    Private Sub picLM_Large_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picLM_Large.Click

    End Sub
End Class
