Public NotInheritable Class SplashScreen1


  ''' <summary>
  ''' Version.Text is a format string, so format it only once; version 1.2.5 shows as "Version
  ''' 1.02.05".
  ''' </summary>
  Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    ' Set up the dialog text at runtime according to the application's assembly information (the text is set to design time values in Splash_Screen.Designer.vb)

    '  ApplicationTitle
    If My.Application.Info.Title <> "" Then
      GotABot.Text = My.Application.Info.Title
    Else
      ' Empty title: show the assembly name without extension.
      GotABot.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
    End If

    '  Version
    Version.Text = System.String.Format(Version.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)

    '  Copyright
    Copyright.Text = My.Application.Info.Copyright

  End Sub
End Class
