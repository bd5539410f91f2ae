Public Class frmAbout

#Region "Methods"

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' If either variable is unset, GetEnvironmentVariable returns Nothing and String.Format
        ' prints it as empty text.
        Dim user As String = Environment.GetEnvironmentVariable("UserName")
        Dim computername As String = Environment.GetEnvironmentVariable("COMPUTERNAME")

        Text = String.Format("About {0} Version {1}", Application.ProductName, Application.ProductVersion)

        lbLegalNotice.Text = My.Resources.COPYRIGHT & vbCrLf & vbCrLf & My.Resources.README

        ' The date is a literal and is shown in the current culture's short date pattern.
        lbHeading.Text = String.Format("{0}", Application.ProductName) & vbCrLf &
                         String.Format("Version {0}", Application.ProductVersion) & vbCrLf &
                         String.Format("Compiled on {0:d}", #3/6/2025#)

        tbLicensed.Text = String.Format("User:  {0}", user) & vbCrLf & String.Format("Computer:  {0}", computername)

    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Close()
    End Sub

#End Region 'Methods
End Class
