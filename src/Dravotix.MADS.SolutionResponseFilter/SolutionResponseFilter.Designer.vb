<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SolutionResponseFilter
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._pcc = New MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl()
        Me.SuspendLayout()
        '
        '_pcc
        '
        Me._pcc.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me._pcc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me._pcc.ColorAxis = Nothing
        Me._pcc.ColorScheme = MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl.ColorSchemes.gradient
        Me._pcc.ConstantSchemeColor = System.Drawing.Color.Red
        Me._pcc.DataMember = Nothing
        Me._pcc.DataSource = Nothing
        Me._pcc.Dock = System.Windows.Forms.DockStyle.Fill
        Me._pcc.GradientBackgroundColor = True
        Me._pcc.GradientSchemeColor1 = System.Drawing.Color.SlateGray
        Me._pcc.GradientSchemeColor2 = System.Drawing.Color.White
        Me._pcc.Location = New System.Drawing.Point(0, 0)
        Me._pcc.Name = "mPCC"
        Me._pcc.ReadOnlyGrids = False
        Me._pcc.RealTimeFilter = False
        Me._pcc.ScrollPosition = New System.Drawing.Point(0, 0)
        Me._pcc.SecondaryBackgroundColor = System.Drawing.Color.White
        Me._pcc.SelectedLine = Nothing
        Me._pcc.ShowGrids = False
        Me._pcc.ShowMenu = False
        Me._pcc.ShowStatusStrip = True
        Me._pcc.ShowStems = True
        Me._pcc.Size = New System.Drawing.Size(719, 186)
        Me._pcc.SlidersEnabled = True
        Me._pcc.TabIndex = 0
        '
        'SolutionResponseFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._pcc)
        Me.Name = "SolutionResponseFilter"
        Me.Size = New System.Drawing.Size(719, 186)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents _pcc As MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl
End Class
