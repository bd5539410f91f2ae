Partial Class Header
    Inherits System.Windows.Forms.Label

#Region "Autogen Code"

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Header
        '
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class 'Header
