<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DwgPurgeBak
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.FolPth = New System.Windows.Forms.TextBox()
        Me.FolSel = New System.Windows.Forms.Button()
        Me.PurBak = New System.Windows.Forms.CheckBox()
        Me.PurSav = New System.Windows.Forms.CheckBox()
        Me.SubFol = New System.Windows.Forms.CheckBox()
        Me.Accept = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FolPth
        '
        Me.FolPth.Location = New System.Drawing.Point(6, 8)
        Me.FolPth.Name = "FolPth"
        Me.FolPth.Size = New System.Drawing.Size(240, 20)
        Me.FolPth.TabIndex = 0
        '
        'FolSel
        '
        Me.FolSel.Location = New System.Drawing.Point(250, 6)
        Me.FolSel.Name = "FolSel"
        Me.FolSel.Size = New System.Drawing.Size(30, 24)
        Me.FolSel.TabIndex = 1
        Me.FolSel.Text = "..."
        '
        'PurBak
        '
        Me.PurBak.Location = New System.Drawing.Point(8, 36)
        Me.PurBak.Name = "PurBak"
        Me.PurBak.Size = New System.Drawing.Size(270, 20)
        Me.PurBak.TabIndex = 2
        Me.PurBak.Text = "Backup Files (*.bak)"
        '
        'PurSav
        '
        Me.PurSav.Location = New System.Drawing.Point(8, 58)
        Me.PurSav.Name = "PurSav"
        Me.PurSav.Size = New System.Drawing.Size(270, 20)
        Me.PurSav.TabIndex = 3
        Me.PurSav.Text = "Autosave Files (*.sv$)"
        '
        'SubFol
        '
        Me.SubFol.Location = New System.Drawing.Point(8, 80)
        Me.SubFol.Name = "SubFol"
        Me.SubFol.Size = New System.Drawing.Size(270, 20)
        Me.SubFol.TabIndex = 4
        Me.SubFol.Text = "Include Subfolders"
        '
        'Accept
        '
        Me.Accept.Location = New System.Drawing.Point(132, 108)
        Me.Accept.Name = "Accept"
        Me.Accept.Size = New System.Drawing.Size(71, 26)
        Me.Accept.TabIndex = 5
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(209, 108)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(71, 26)
        Me.Cancel.TabIndex = 6
        Me.Cancel.Text = "Cancel"
        '
        'DwgPurgeBak
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(286, 140)
        Me.Controls.Add(Me.FolPth)
        Me.Controls.Add(Me.FolSel)
        Me.Controls.Add(Me.PurBak)
        Me.Controls.Add(Me.PurSav)
        Me.Controls.Add(Me.SubFol)
        Me.Controls.Add(Me.Accept)
        Me.Controls.Add(Me.Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DwgPurgeBak"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Purge Backup Files"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FolPth As System.Windows.Forms.TextBox
    Friend WithEvents FolSel As System.Windows.Forms.Button
    Friend WithEvents PurBak As System.Windows.Forms.CheckBox
    Friend WithEvents PurSav As System.Windows.Forms.CheckBox
    Friend WithEvents SubFol As System.Windows.Forms.CheckBox
    Friend WithEvents Accept As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
End Class
