<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DwgProcess
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DwgLst = New ToolPac.CtlDwgProc()
        Me.PrmPnl = New System.Windows.Forms.Panel()
        Me.JobLbl = New System.Windows.Forms.Label()
        Me.JobLst = New System.Windows.Forms.ComboBox()
        Me.FstLbl = New System.Windows.Forms.Label()
        Me.FstTxt = New System.Windows.Forms.TextBox()
        Me.SndLbl = New System.Windows.Forms.Label()
        Me.SndTxt = New System.Windows.Forms.TextBox()
        Me.DwgBak = New System.Windows.Forms.CheckBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.ShoHlp = New System.Windows.Forms.Button()
        Me.PrmPnl.SuspendLayout()
        Me.SuspendLayout()
        '
        'DwgLst
        '
        Me.DwgLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DwgLst.Name = "DwgLst"
        Me.DwgLst.TabIndex = 0
        '
        'PrmPnl
        '
        Me.PrmPnl.Controls.AddRange(New System.Windows.Forms.Control() {Me.JobLbl, Me.JobLst, Me.FstLbl, Me.FstTxt, Me.SndLbl, Me.SndTxt, Me.DwgBak, Me.Accept, Me.Cancel, Me.ShoHlp})
        Me.PrmPnl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PrmPnl.Name = "PrmPnl"
        Me.PrmPnl.Size = New System.Drawing.Size(484, 112)
        Me.PrmPnl.TabIndex = 1
        '
        'JobLbl
        '
        Me.JobLbl.AutoSize = True
        Me.JobLbl.Location = New System.Drawing.Point(6, 10)
        Me.JobLbl.Name = "JobLbl"
        Me.JobLbl.Text = "Process:"
        '
        'JobLst
        '
        Me.JobLst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.JobLst.Location = New System.Drawing.Point(90, 6)
        Me.JobLst.Name = "JobLst"
        Me.JobLst.Size = New System.Drawing.Size(290, 21)
        Me.JobLst.TabIndex = 1
        '
        'FstLbl
        '
        Me.FstLbl.AutoSize = True
        Me.FstLbl.Location = New System.Drawing.Point(6, 37)
        Me.FstLbl.Name = "FstLbl"
        '
        'FstTxt
        '
        Me.FstTxt.Location = New System.Drawing.Point(90, 33)
        Me.FstTxt.Name = "FstTxt"
        Me.FstTxt.Size = New System.Drawing.Size(290, 20)
        Me.FstTxt.TabIndex = 2
        '
        'SndLbl
        '
        Me.SndLbl.AutoSize = True
        Me.SndLbl.Location = New System.Drawing.Point(6, 63)
        Me.SndLbl.Name = "SndLbl"
        '
        'SndTxt
        '
        Me.SndTxt.Location = New System.Drawing.Point(90, 59)
        Me.SndTxt.Name = "SndTxt"
        Me.SndTxt.Size = New System.Drawing.Size(290, 20)
        Me.SndTxt.TabIndex = 3
        '
        'DwgBak
        '
        Me.DwgBak.AutoSize = True
        Me.DwgBak.Location = New System.Drawing.Point(90, 87)
        Me.DwgBak.Name = "DwgBak"
        Me.DwgBak.TabIndex = 4
        Me.DwgBak.Text = "Backup Existing Drawing"
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(400, 5)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(75, 24)
        Me.Accept.TabIndex = 5
        Me.Accept.Text = "Start"
        '
        'Cancel
        '
        Me.Cancel.Location = New System.Drawing.Point(400, 33)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(75, 24)
        Me.Cancel.TabIndex = 6
        Me.Cancel.Text = "Close"
        '
        'ShoHlp
        '
        Me.ShoHlp.Location = New System.Drawing.Point(400, 61)
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Size = New System.Drawing.Size(75, 24)
        Me.ShoHlp.TabIndex = 7
        Me.ShoHlp.Text = "Help"
        '
        'DwgProcess
        '
        Me.ClientSize = New System.Drawing.Size(484, 361)
        Me.Controls.Add(Me.DwgLst)
        Me.Controls.Add(Me.PrmPnl)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(500, 300)
        Me.Name = "DwgProcess"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Drawing Process"
        Me.PrmPnl.ResumeLayout(False)
        Me.PrmPnl.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DwgLst As CtlDwgProc
    Friend WithEvents PrmPnl As Panel
    Friend WithEvents JobLbl As Label
    Friend WithEvents JobLst As ComboBox
    Friend WithEvents FstLbl As Label
    Friend WithEvents FstTxt As TextBox
    Friend WithEvents SndLbl As Label
    Friend WithEvents SndTxt As TextBox
    Friend WithEvents DwgBak As CheckBox
    Public WithEvents Accept As Button
    Public WithEvents Cancel As Button
    Public WithEvents ShoHlp As Button
End Class
