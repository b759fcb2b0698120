<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PntExport
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.OutFil = New System.Windows.Forms.TextBox()
        Me.OutBrw = New System.Windows.Forms.Button()
        Me.DelCbo = New System.Windows.Forms.ComboBox()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.PrmLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrmLyo
        '
        Me.PrmLyo.ColumnCount = 3
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.PrmLyo.Controls.Add(Me.OutFil, 0, 0)
        Me.PrmLyo.SetColumnSpan(Me.OutFil, 2)
        Me.PrmLyo.Controls.Add(Me.OutBrw, 2, 0)
        Me.PrmLyo.Controls.Add(Me.DelCbo, 0, 1)
        Me.PrmLyo.Controls.Add(Me.Accept, 1, 1)
        Me.PrmLyo.Controls.Add(Me.Cancel, 2, 1)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 2
        '
        'OutFil
        '
        Me.OutFil.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OutFil.Name = "OutFil"
        '
        'OutBrw
        '
        Me.OutBrw.AutoSize = True
        Me.OutBrw.Name = "OutBrw"
        Me.OutBrw.Text = "..."
        '
        'DelCbo
        '
        Me.DelCbo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DelCbo.Items.AddRange(New Object() {"Comma", "Tab", "Space"})
        Me.DelCbo.Name = "DelCbo"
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
        'PntExport
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 70)
        Me.Controls.Add(Me.PrmLyo)
        Me.Name = "PntExport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export Points"
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OutFil As System.Windows.Forms.TextBox
    Friend WithEvents OutBrw As System.Windows.Forms.Button
    Friend WithEvents DelCbo As System.Windows.Forms.ComboBox
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
