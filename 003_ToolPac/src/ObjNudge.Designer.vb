<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjNudge
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.NudLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.NudSel = New System.Windows.Forms.Button()
        Me.NudCnt = New System.Windows.Forms.Label()
        Me.NudDis = New System.Windows.Forms.TextBox()
        Me.NudUpp = New System.Windows.Forms.Button()
        Me.NudDwn = New System.Windows.Forms.Button()
        Me.NudLft = New System.Windows.Forms.Button()
        Me.NudRgt = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.NudLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'NudLyo
        '
        Me.NudLyo.AutoSize = True
        Me.NudLyo.ColumnCount = 3
        Me.NudLyo.Controls.Add(Me.NudSel, 0, 0)
        Me.NudLyo.Controls.Add(Me.NudCnt, 1, 0)
        Me.NudLyo.Controls.Add(Me.NudUpp, 1, 1)
        Me.NudLyo.Controls.Add(Me.NudLft, 0, 2)
        Me.NudLyo.Controls.Add(Me.NudDis, 1, 2)
        Me.NudLyo.Controls.Add(Me.NudRgt, 2, 2)
        Me.NudLyo.Controls.Add(Me.NudDwn, 1, 3)
        Me.NudLyo.Controls.Add(Me.Cancel, 2, 4)
        Me.NudLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NudLyo.Name = "NudLyo"
        Me.NudLyo.RowCount = 5
        '
        'NudSel
        '
        Me.NudSel.Name = "NudSel"
        Me.NudSel.Text = "Select"
        '
        'NudCnt
        '
        Me.NudCnt.AutoSize = True
        Me.NudLyo.SetColumnSpan(Me.NudCnt, 2)
        Me.NudCnt.Name = "NudCnt"
        Me.NudCnt.Text = "0 selected"
        '
        'NudDis
        '
        Me.NudDis.Name = "NudDis"
        Me.NudDis.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NudUpp
        '
        Me.NudUpp.Name = "NudUpp"
        Me.NudUpp.Text = "Up"
        '
        'NudDwn
        '
        Me.NudDwn.Name = "NudDwn"
        Me.NudDwn.Text = "Down"
        '
        'NudLft
        '
        Me.NudLft.Name = "NudLft"
        Me.NudLft.Text = "Left"
        '
        'NudRgt
        '
        Me.NudRgt.Name = "NudRgt"
        Me.NudRgt.Text = "Right"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        '
        'ObjNudge
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(260, 150)
        Me.Controls.Add(Me.NudLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ObjNudge"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Nudge Objects"
        Me.NudLyo.ResumeLayout(False)
        Me.NudLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents NudLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents NudSel As System.Windows.Forms.Button
    Friend WithEvents NudCnt As System.Windows.Forms.Label
    Friend WithEvents NudDis As System.Windows.Forms.TextBox
    Friend WithEvents NudUpp As System.Windows.Forms.Button
    Friend WithEvents NudDwn As System.Windows.Forms.Button
    Friend WithEvents NudLft As System.Windows.Forms.Button
    Friend WithEvents NudRgt As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
