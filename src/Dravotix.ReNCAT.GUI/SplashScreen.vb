Public NotInheritable Class SplashScreen

  Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    'Set up the dialog text at runtime according to the application's assembly information.  

    'Application title
    If My.Application.Info.Title <> "" Then
      ApplicationTitle.Text = My.Application.Info.Title
    Else
      'If the application title is missing, use the application name, without the extension
      ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
    End If

    Version.Text = System.String.Format("Version {0}.{1}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)

    'Copyright info
    Copyright.Text = My.Application.Info.Copyright


    LegalNotice.Text = My.Resources.COPYRIGHT
    ' Anchored to the bottom edge, so subtracting the label height puts the notice flush with the
    ' form's bottom once its text is set.
    LegalNotice.Top = Me.Height - LegalNotice.Height

  End Sub

End Class
