<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBurdenDetail
    Inherits ReadOnlyUIForm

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
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SolutionGrid = New Dravotix.ReNCAT.GUI.EntityGrid()
        Me.BurdenDetailGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.BurdenDetailGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SolutionGrid)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.BurdenDetailGrid)
        Me.SplitContainer1.Size = New System.Drawing.Size(800, 450)
        Me.SplitContainer1.SplitterDistance = 266
        Me.SplitContainer1.TabIndex = 1
        '
        'SolutionGrid
        '
        Me.SolutionGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SolutionGrid.Location = New System.Drawing.Point(0, 0)
        Me.SolutionGrid.Name = "SolutionGrid"
        Me.SolutionGrid.Size = New System.Drawing.Size(266, 450)
        Me.SolutionGrid.TabIndex = 0
        Me.SolutionGrid.View = Nothing
        '
        'BurdenDetailGrid
        '
        Me.BurdenDetailGrid.AllowEditing = False
        Me.BurdenDetailGrid.AutoClipboard = True
        Me.BurdenDetailGrid.ColumnInfo = "4,0,0,0,0,95,Columns:0{Caption:""Service"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Caption:""Burde" & _
    "n"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.BurdenDetailGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BurdenDetailGrid.Location = New System.Drawing.Point(0, 0)
        Me.BurdenDetailGrid.Name = "BurdenDetailGrid"
        Me.BurdenDetailGrid.Rows.Count = 2
        Me.BurdenDetailGrid.Rows.DefaultSize = 19
        Me.BurdenDetailGrid.Size = New System.Drawing.Size(530, 450)
        Me.BurdenDetailGrid.TabIndex = 0
        Me.BurdenDetailGrid.Tree.Column = 0
        '
        'frmBurdenDetail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "frmBurdenDetail"
        Me.Text = "Burden Detail"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.BurdenDetailGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SolutionGrid As EntityGrid
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents BurdenDetailGrid As C1.Win.C1FlexGrid.C1FlexGrid

End Class
