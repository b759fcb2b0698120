<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LtypeScale
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.LtsLbl = New System.Windows.Forms.Label()
        Me.LtsVal = New System.Windows.Forms.TextBox()
        Me.CelLbl = New System.Windows.Forms.Label()
        Me.CelVal = New System.Windows.Forms.TextBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrmLyo
        '
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.Controls.Add(Me.LtsLbl, 0, 0)
        Me.PrmLyo.Controls.Add(Me.LtsVal, 1, 0)
        Me.PrmLyo.Controls.Add(Me.CelLbl, 0, 1)
        Me.PrmLyo.Controls.Add(Me.CelVal, 1, 1)
        Me.PrmLyo.Controls.Add(Me.Accept, 0, 2)
        Me.PrmLyo.Controls.Add(Me.Cancel, 1, 2)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 3
        '
        'LtsLbl
        '
        Me.LtsLbl.AutoSize = True
        Me.LtsLbl.Name = "LtsLbl"
        Me.LtsLbl.Text = "Global Scale"
        '
        'LtsVal
        '
        Me.LtsVal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LtsVal.Name = "LtsVal"
        '
        'CelLbl
        '
        Me.CelLbl.AutoSize = True
        Me.CelLbl.Name = "CelLbl"
        Me.CelLbl.Text = "New Objects"
        '
        'CelVal
        '
        Me.CelVal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CelVal.Name = "CelVal"
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        '
        'LtypeScale
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(240, 100)
        Me.Controls.Add(Me.PrmLyo)
        Me.Name = "LtypeScale"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Linetype Scale"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LtsLbl As System.Windows.Forms.Label
    Friend WithEvents LtsVal As System.Windows.Forms.TextBox
    Friend WithEvents CelLbl As System.Windows.Forms.Label
    Friend WithEvents CelVal As System.Windows.Forms.TextBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
