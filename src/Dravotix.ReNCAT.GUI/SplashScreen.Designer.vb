<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim PictureBox1 As System.Windows.Forms.PictureBox
    Me.ApplicationTitle = New System.Windows.Forms.Label()
    Me.Version = New System.Windows.Forms.Label()
    Me.Copyright = New System.Windows.Forms.Label()
    Me.LegalNotice = New System.Windows.Forms.Label()
    PictureBox1 = New System.Windows.Forms.PictureBox()
    CType(PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'PictureBox1
    '
    PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
    PictureBox1.Image = My.Resources.splash
    PictureBox1.Location = New System.Drawing.Point(24, 12)
    PictureBox1.Name = "PictureBox1"
    PictureBox1.Size = New System.Drawing.Size(570, 465)
    PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
    PictureBox1.TabIndex = 1
    PictureBox1.TabStop = False
    '
    'ApplicationTitle
    '
    Me.ApplicationTitle.BackColor = System.Drawing.Color.Transparent
    Me.ApplicationTitle.Font = New System.Drawing.Font("Calibri", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ApplicationTitle.ForeColor = System.Drawing.SystemColors.ControlDarkDark
    Me.ApplicationTitle.Location = New System.Drawing.Point(30, 20)
    Me.ApplicationTitle.Name = "ApplicationTitle"
    Me.ApplicationTitle.Size = New System.Drawing.Size(139, 27)
    Me.ApplicationTitle.TabIndex = 0
    Me.ApplicationTitle.Text = "Application Name"
    '
    'Version
    '
    Me.Version.AutoSize = True
    Me.Version.BackColor = System.Drawing.Color.Transparent
    Me.Version.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Version.ForeColor = System.Drawing.SystemColors.ControlDarkDark
    Me.Version.Location = New System.Drawing.Point(57, 41)
    Me.Version.Name = "Version"
    Me.Version.Size = New System.Drawing.Size(94, 15)
    Me.Version.TabIndex = 0
    Me.Version.Text = "Version Number"
    '
    'Copyright
    '
    Me.Copyright.AutoSize = True
    Me.Copyright.BackColor = System.Drawing.Color.Transparent
    Me.Copyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Copyright.ForeColor = System.Drawing.SystemColors.ControlDarkDark
    Me.Copyright.Location = New System.Drawing.Point(30, 74)
    Me.Copyright.Name = "Copyright"
    Me.Copyright.Size = New System.Drawing.Size(65, 16)
    Me.Copyright.TabIndex = 0
    Me.Copyright.Text = "Copyright"
    '
    'LegalNotice
    '
    Me.LegalNotice.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.LegalNotice.AutoSize = True
    Me.LegalNotice.BackColor = System.Drawing.Color.Transparent
    Me.LegalNotice.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.LegalNotice.ForeColor = System.Drawing.SystemColors.ControlDarkDark
    Me.LegalNotice.Location = New System.Drawing.Point(0, 545)
    Me.LegalNotice.Name = "LegalNotice"
    Me.LegalNotice.Padding = New System.Windows.Forms.Padding(5, 10, 5, 10)
    Me.LegalNotice.Size = New System.Drawing.Size(94, 36)
    Me.LegalNotice.TabIndex = 0
    Me.LegalNotice.Text = "Legal Notice"
    Me.LegalNotice.TextAlign = System.Drawing.ContentAlignment.BottomLeft
    '
    'SplashScreen
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
    Me.ClientSize = New System.Drawing.Size(533, 581)
    Me.ControlBox = False
    Me.Controls.Add(Me.Copyright)
    Me.Controls.Add(Me.Version)
    Me.Controls.Add(Me.ApplicationTitle)
    Me.Controls.Add(PictureBox1)
    Me.Controls.Add(Me.LegalNotice)
    Me.DoubleBuffered = True
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "SplashScreen"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    CType(PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents ApplicationTitle As System.Windows.Forms.Label
  Friend WithEvents Version As System.Windows.Forms.Label
  Friend WithEvents Copyright As System.Windows.Forms.Label
  Friend WithEvents LegalNotice As System.Windows.Forms.Label

End Class
