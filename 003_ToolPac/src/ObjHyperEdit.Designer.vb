<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjHyperEdit
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.HypLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.HypSel = New System.Windows.Forms.Button()
        Me.HypCnt = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.HypNam = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.HypDsc = New System.Windows.Forms.TextBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.HypLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'HypLyo
        '
        Me.HypLyo.ColumnCount = 2
        Me.HypLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.HypLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.HypLyo.Controls.Add(Me.HypSel, 0, 0)
        Me.HypLyo.Controls.Add(Me.HypCnt, 1, 0)
        Me.HypLyo.Controls.Add(Me.Label1, 0, 1)
        Me.HypLyo.Controls.Add(Me.HypNam, 1, 1)
        Me.HypLyo.Controls.Add(Me.Label2, 0, 2)
        Me.HypLyo.Controls.Add(Me.HypDsc, 1, 2)
        Me.HypLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HypLyo.Name = "HypLyo"
        Me.HypLyo.RowCount = 3
        '
        'HypSel
        '
        Me.HypSel.Name = "HypSel"
        Me.HypSel.Text = "Select"
        '
        'HypCnt
        '
        Me.HypCnt.AutoSize = True
        Me.HypCnt.Name = "HypCnt"
        Me.HypCnt.Text = "0 selected"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Link to"
        '
        'HypNam
        '
        Me.HypNam.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HypNam.Name = "HypNam"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Description"
        '
        'HypDsc
        '
        Me.HypDsc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HypDsc.Name = "HypDsc"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        '
        'Accept
        '
        Me.Accept.Enabled = False
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'ObjHyperEdit
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(420, 130)
        Me.Controls.Add(Me.HypLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ObjHyperEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Hyperlink"
        Me.HypLyo.ResumeLayout(False)
        Me.HypLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents HypLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HypSel As System.Windows.Forms.Button
    Friend WithEvents HypCnt As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents HypNam As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents HypDsc As System.Windows.Forms.TextBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
