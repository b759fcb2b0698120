<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PlotMailMerge
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.DatFil = New System.Windows.Forms.TextBox()
        Me.OutDir = New System.Windows.Forms.TextBox()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.SuspendLayout()
        Me.PrmLyo.ColumnCount = 3
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.Controls.Add(Me.DatFil, 0, 0)
        Me.PrmLyo.SetColumnSpan(Me.DatFil, 3)
        Me.PrmLyo.Controls.Add(Me.OutDir, 0, 1)
        Me.PrmLyo.SetColumnSpan(Me.OutDir, 3)
        Me.PrmLyo.Controls.Add(Me.Accept, 1, 2)
        Me.PrmLyo.Controls.Add(Me.Cancel, 2, 2)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 3
        Me.DatFil.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DatFil.Name = "DatFil"
        Me.OutDir.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutDir.Name = "OutDir"
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 95)
        Me.Controls.Add(Me.PrmLyo)
        Me.Name = "PlotMailMerge"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Plot Mail Merge"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DatFil As System.Windows.Forms.TextBox
    Friend WithEvents OutDir As System.Windows.Forms.TextBox
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
