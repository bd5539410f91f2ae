<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptimizationExecution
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Label5 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Dim Label4 As System.Windows.Forms.Label
        Me.lblSearchSpace = New System.Windows.Forms.Label()
        Me.lblElapsedTime = New System.Windows.Forms.Label()
        Me.lblEvaluationCount = New System.Windows.Forms.Label()
        Me.lblGnerationCount = New System.Windows.Forms.Label()
        Me.ClockTimer = New System.Windows.Forms.Timer(Me.components)
        Me.txbOptimizationLog = New System.Windows.Forms.RichTextBox()
        Me.gbRunStats = New System.Windows.Forms.GroupBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnInterrupt = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.MetricsChart = New ChartFX.WinForms.Chart()
        Label5 = New System.Windows.Forms.Label()
        Label2 = New System.Windows.Forms.Label()
        Label3 = New System.Windows.Forms.Label()
        TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Label4 = New System.Windows.Forms.Label()
        TableLayoutPanel1.SuspendLayout()
        Me.gbRunStats.SuspendLayout()
        CType(Me.MetricsChart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label5
        '
        Label5.Anchor = System.Windows.Forms.AnchorStyles.Right
        Label5.AutoSize = True
        Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label5.Location = New System.Drawing.Point(183, 3)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(102, 18)
        Label5.TabIndex = 1
        Label5.Text = "Elapsed Time:"
        Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Label2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Label2.AutoSize = True
        Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!)
        Label2.Location = New System.Drawing.Point(192, 28)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(93, 18)
        Label2.TabIndex = 3
        Label2.Text = "Generations:"
        '
        'Label3
        '
        Label3.Anchor = System.Windows.Forms.AnchorStyles.Right
        Label3.AutoSize = True
        Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!)
        Label3.Location = New System.Drawing.Point(197, 53)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(88, 18)
        Label3.TabIndex = 3
        Label3.Text = "Evaluations:"
        '
        'TableLayoutPanel1
        '
        TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        TableLayoutPanel1.Controls.Add(Me.lblSearchSpace, 1, 3)
        TableLayoutPanel1.Controls.Add(Label3, 0, 2)
        TableLayoutPanel1.Controls.Add(Label5, 0, 0)
        TableLayoutPanel1.Controls.Add(Me.lblElapsedTime, 1, 0)
        TableLayoutPanel1.Controls.Add(Me.lblEvaluationCount, 1, 2)
        TableLayoutPanel1.Controls.Add(Label2, 0, 1)
        TableLayoutPanel1.Controls.Add(Me.lblGnerationCount, 1, 1)
        TableLayoutPanel1.Controls.Add(Label4, 0, 3)
        TableLayoutPanel1.Location = New System.Drawing.Point(0, 38)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 4
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        TableLayoutPanel1.Size = New System.Drawing.Size(576, 97)
        TableLayoutPanel1.TabIndex = 3
        '
        'lblSearchSpace
        '
        Me.lblSearchSpace.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSearchSpace.AutoSize = True
        Me.lblSearchSpace.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchSpace.Location = New System.Drawing.Point(291, 76)
        Me.lblSearchSpace.Name = "lblSearchSpace"
        Me.lblSearchSpace.Size = New System.Drawing.Size(18, 20)
        Me.lblSearchSpace.TabIndex = 5
        Me.lblSearchSpace.Text = "0"
        Me.lblSearchSpace.Visible = False
        '
        'lblElapsedTime
        '
        Me.lblElapsedTime.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblElapsedTime.AutoSize = True
        Me.lblElapsedTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblElapsedTime.Location = New System.Drawing.Point(291, 2)
        Me.lblElapsedTime.Name = "lblElapsedTime"
        Me.lblElapsedTime.Size = New System.Drawing.Size(40, 20)
        Me.lblElapsedTime.TabIndex = 1
        Me.lblElapsedTime.Text = "0:00"
        '
        'lblEvaluationCount
        '
        Me.lblEvaluationCount.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblEvaluationCount.AutoSize = True
        Me.lblEvaluationCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvaluationCount.Location = New System.Drawing.Point(291, 52)
        Me.lblEvaluationCount.Name = "lblEvaluationCount"
        Me.lblEvaluationCount.Size = New System.Drawing.Size(18, 20)
        Me.lblEvaluationCount.TabIndex = 1
        Me.lblEvaluationCount.Text = "0"
        '
        'lblGnerationCount
        '
        Me.lblGnerationCount.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblGnerationCount.AutoSize = True
        Me.lblGnerationCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGnerationCount.Location = New System.Drawing.Point(291, 27)
        Me.lblGnerationCount.Name = "lblGnerationCount"
        Me.lblGnerationCount.Size = New System.Drawing.Size(18, 20)
        Me.lblGnerationCount.TabIndex = 1
        Me.lblGnerationCount.Text = "0"
        '
        'Label4
        '
        Label4.Anchor = System.Windows.Forms.AnchorStyles.Right
        Label4.AutoSize = True
        Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label4.Location = New System.Drawing.Point(143, 77)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(142, 18)
        Label4.TabIndex = 4
        Label4.Text = "Possible Schedules:"
        Label4.Visible = False
        '
        'ClockTimer
        '
        Me.ClockTimer.Interval = 1000
        '
        'txbOptimizationLog
        '
        Me.txbOptimizationLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbOptimizationLog.BackColor = System.Drawing.SystemColors.Window
        Me.txbOptimizationLog.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txbOptimizationLog.Location = New System.Drawing.Point(12, 336)
        Me.txbOptimizationLog.Name = "txbOptimizationLog"
        Me.txbOptimizationLog.ReadOnly = True
        Me.txbOptimizationLog.Size = New System.Drawing.Size(576, 84)
        Me.txbOptimizationLog.TabIndex = 6
        Me.txbOptimizationLog.Text = ""
        Me.txbOptimizationLog.WordWrap = False
        '
        'gbRunStats
        '
        Me.gbRunStats.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbRunStats.BackColor = System.Drawing.SystemColors.Control
        Me.gbRunStats.Controls.Add(TableLayoutPanel1)
        Me.gbRunStats.Controls.Add(Me.StatusLabel)
        Me.gbRunStats.Location = New System.Drawing.Point(12, 36)
        Me.gbRunStats.Name = "gbRunStats"
        Me.gbRunStats.Size = New System.Drawing.Size(576, 141)
        Me.gbRunStats.TabIndex = 10
        Me.gbRunStats.TabStop = False
        '
        'StatusLabel
        '
        Me.StatusLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusLabel.Location = New System.Drawing.Point(6, 16)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(564, 18)
        Me.StatusLabel.TabIndex = 2
        Me.StatusLabel.Text = "Optimization In Progress..."
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(576, 24)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Optimization Status"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnInterrupt
        '
        Me.btnInterrupt.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInterrupt.Location = New System.Drawing.Point(432, 426)
        Me.btnInterrupt.Name = "btnInterrupt"
        Me.btnInterrupt.Size = New System.Drawing.Size(75, 23)
        Me.btnInterrupt.TabIndex = 12
        Me.btnInterrupt.Text = "Interrupt"
        Me.btnInterrupt.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Enabled = False
        Me.btnClose.Location = New System.Drawing.Point(513, 426)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 13
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'MetricsChart
        '
        Me.MetricsChart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MetricsChart.AxisY.Grids.Interlaced = True
        Me.MetricsChart.Border = New ChartFX.WinForms.Adornments.SimpleBorder(ChartFX.WinForms.Adornments.SimpleBorderType.Color, System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(125, Byte), Integer), CType(CType(138, Byte), Integer)))
        Me.MetricsChart.Location = New System.Drawing.Point(12, 180)
        Me.MetricsChart.Name = "chart"
        Me.MetricsChart.Size = New System.Drawing.Size(576, 150)
        Me.MetricsChart.TabIndex = 4
        '
        'frmOptimizationExecution
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 461)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnInterrupt)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.gbRunStats)
        Me.Controls.Add(Me.txbOptimizationLog)
        Me.Controls.Add(Me.MetricsChart)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptimizationExecution"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        Me.gbRunStats.ResumeLayout(False)
        CType(Me.MetricsChart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ClockTimer As Timer
    Friend WithEvents txbOptimizationLog As RichTextBox
    Friend WithEvents gbRunStats As GroupBox
    Friend WithEvents lblElapsedTime As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents StatusLabel As Label
    Friend WithEvents btnInterrupt As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents lblEvaluationCount As Label
    Friend WithEvents lblGnerationCount As Label
    Friend WithEvents lblSearchSpace As Label
    Private WithEvents MetricsChart As ChartFX.WinForms.Chart

End Class
