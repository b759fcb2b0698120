<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AttEvaluation
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TagLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.TagLst = New System.Windows.Forms.ComboBox()
        Me.EvaBtn = New System.Windows.Forms.Button()
        Me.ResLst = New System.Windows.Forms.ListBox()
        Me.TagLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'TagLyo
        '
        Me.TagLyo.AutoSize = True
        Me.TagLyo.ColumnCount = 2
        Me.TagLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TagLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TagLyo.Controls.Add(Me.TagLst, 0, 0)
        Me.TagLyo.Controls.Add(Me.EvaBtn, 1, 0)
        Me.TagLyo.Dock = System.Windows.Forms.DockStyle.Top
        Me.TagLyo.Name = "TagLyo"
        Me.TagLyo.RowCount = 1
        '
        'TagLst
        '
        Me.TagLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TagLst.Name = "TagLst"
        '
        'EvaBtn
        '
        Me.EvaBtn.AutoSize = True
        Me.EvaBtn.Name = "EvaBtn"
        Me.EvaBtn.Text = "Evaluate"
        '
        'ResLst
        '
        Me.ResLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResLst.Name = "ResLst"
        '
        'AttEvaluation
        '
        Me.Controls.Add(Me.ResLst)
        Me.Controls.Add(Me.TagLyo)
        Me.Name = "AttEvaluation"
        Me.Size = New System.Drawing.Size(275, 200)
        Me.TagLyo.ResumeLayout(False)
        Me.TagLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents TagLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TagLst As System.Windows.Forms.ComboBox
    Friend WithEvents EvaBtn As System.Windows.Forms.Button
    Friend WithEvents ResLst As System.Windows.Forms.ListBox
End Class
