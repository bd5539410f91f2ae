<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SolutionScatterplot
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim TitleDockable2 As ChartFX.WinForms.TitleDockable = New ChartFX.WinForms.TitleDockable()
        Me.chrtPlot = New ChartFX.WinForms.Chart()
        CType(Me.chrtPlot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chrtPlot
        '
        Me.chrtPlot.AllSeries.Gallery = ChartFX.WinForms.Gallery.Scatter
        Me.chrtPlot.AxisX.LabelsFormat.Decimals = 3
        Me.chrtPlot.AxisX.LabelsFormat.Format = ChartFX.WinForms.AxisFormat.Number
        Me.chrtPlot.AxisX.Title.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chrtPlot.AxisX.Title.Text = "Investment Costs ($M)"
        Me.chrtPlot.AxisY.Grids.Interlaced = True
        Me.chrtPlot.AxisY.Title.Text = "Performance Fitness"
        Me.chrtPlot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chrtPlot.LegendBox.Visible = False
        Me.chrtPlot.Location = New System.Drawing.Point(0, 0)
        Me.chrtPlot.Margin = New System.Windows.Forms.Padding(1)
        Me.chrtPlot.Name = "chrtPareto"
        Me.chrtPlot.PlotAreaMargin.Bottom = 2
        Me.chrtPlot.PlotAreaMargin.Left = 2
        Me.chrtPlot.PlotAreaMargin.Right = 2
        Me.chrtPlot.PlotAreaMargin.Top = 2
        Me.chrtPlot.RandomData.Series = 1
        Me.chrtPlot.Size = New System.Drawing.Size(483, 382)
        Me.chrtPlot.TabIndex = 2
        TitleDockable2.Text = "Pareto Optimal Solutions"
        Me.chrtPlot.Titles.AddRange(New ChartFX.WinForms.TitleDockable() {TitleDockable2})
        Me.chrtPlot.ToolBar.Visible = True
        '
        'SolutionScatterplot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chrtPlot)
        Me.Name = "SolutionScatterplot"
        Me.Size = New System.Drawing.Size(483, 382)
        CType(Me.chrtPlot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents chrtPlot As ChartFX.WinForms.Chart

End Class
