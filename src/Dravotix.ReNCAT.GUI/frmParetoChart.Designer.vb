<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParetoChart
    Inherits Dravotix.ReNCAT.GUI.ReadOnlyUIForm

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ParetoChart = New Dravotix.MADS.SolutionScatterplot.SolutionScatterplot()
        Me.SolutionResponseFilter = New Dravotix.MADS.SolutionResponseFilter.SolutionResponseFilter()
        Me.SuspendLayout()
        '
        'ParetoChart
        '
        Me.ParetoChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ParetoChart.Location = New System.Drawing.Point(0, 0)
        Me.ParetoChart.Name = "ParetoChart"
        Me.ParetoChart.PointSize = CType(0, Short)
        Me.ParetoChart.Size = New System.Drawing.Size(892, 354)
        Me.ParetoChart.TabIndex = 0
        Me.ParetoChart.UseCustomMarkers = False
        '
        'SolutionResponseFilter
        '
        Me.SolutionResponseFilter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SolutionResponseFilter.Location = New System.Drawing.Point(0, 354)
        Me.SolutionResponseFilter.Name = "SolutionResponseFilter"
        Me.SolutionResponseFilter.Size = New System.Drawing.Size(892, 186)
        Me.SolutionResponseFilter.TabIndex = 1
        '
        'frmParetoChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(892, 540)
        Me.Controls.Add(Me.ParetoChart)
        Me.Controls.Add(Me.SolutionResponseFilter)
        Me.Name = "frmParetoChart"
        Me.Text = "Pareto Portfolios"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ParetoChart As MADS.SolutionScatterplot.SolutionScatterplot
    Friend WithEvents SolutionResponseFilter As MADS.SolutionResponseFilter.SolutionResponseFilter

End Class
