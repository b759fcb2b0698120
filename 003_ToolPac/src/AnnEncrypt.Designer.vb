<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AnnEncrypt
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PasTxt = New System.Windows.Forms.TextBox()
        Me.EncOpt = New System.Windows.Forms.RadioButton()
        Me.DecOpt = New System.Windows.Forms.RadioButton()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PrmLyo
        '
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.Controls.Add(Me.Label1, 0, 0)
        Me.PrmLyo.Controls.Add(Me.PasTxt, 1, 0)
        Me.PrmLyo.Controls.Add(Me.EncOpt, 0, 1)
        Me.PrmLyo.Controls.Add(Me.DecOpt, 1, 1)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 2
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Password"
        '
        'PasTxt
        '
        Me.PasTxt.Name = "PasTxt"
        Me.PasTxt.UseSystemPasswordChar = True
        Me.PasTxt.Width = 180
        '
        'EncOpt
        '
        Me.EncOpt.AutoSize = True
        Me.EncOpt.Name = "EncOpt"
        Me.EncOpt.Text = "Encrypt"
        '
        'DecOpt
        '
        Me.DecOpt.AutoSize = True
        Me.DecOpt.Name = "DecOpt"
        Me.DecOpt.Text = "Decrypt"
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
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'AnnEncrypt
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 110)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "AnnEncrypt"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Encrypt Text"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PasTxt As System.Windows.Forms.TextBox
    Friend WithEvents EncOpt As System.Windows.Forms.RadioButton
    Friend WithEvents DecOpt As System.Windows.Forms.RadioButton
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
