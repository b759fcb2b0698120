<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AnnStyleMerge
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SrcLst = New System.Windows.Forms.CheckedListBox()
        Me.TrgLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TrgLst = New System.Windows.Forms.ComboBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.TrgLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'SrcLst
        '
        Me.SrcLst.CheckOnClick = True
        Me.SrcLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SrcLst.Name = "SrcLst"
        '
        'TrgLyo
        '
        Me.TrgLyo.AutoSize = True
        Me.TrgLyo.Controls.Add(Me.Label1)
        Me.TrgLyo.Controls.Add(Me.TrgLst)
        Me.TrgLyo.Dock = System.Windows.Forms.DockStyle.Top
        Me.TrgLyo.Name = "TrgLyo"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(0, 6, 0, 0)
        Me.Label1.Text = "Merge Ticked Styles Into"
        '
        'TrgLst
        '
        Me.TrgLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TrgLst.Name = "TrgLst"
        Me.TrgLst.Width = 160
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
        'AnnStyleMerge
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(340, 300)
        Me.Controls.Add(Me.SrcLst)
        Me.Controls.Add(Me.TrgLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "AnnStyleMerge"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Merge Text Styles"
        Me.TrgLyo.ResumeLayout(False)
        Me.TrgLyo.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents SrcLst As System.Windows.Forms.CheckedListBox
    Friend WithEvents TrgLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TrgLst As System.Windows.Forms.ComboBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
