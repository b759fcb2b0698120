<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class InqDotNet
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.AsmGrd = New System.Windows.Forms.DataGridView()
        Me.RunLbl = New System.Windows.Forms.Label()
        Me.Accept = New System.Windows.Forms.Button()
        CType(Me.AsmGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AsmGrd
        '
        Me.AsmGrd.AllowUserToAddRows = False
        Me.AsmGrd.AllowUserToDeleteRows = False
        Me.AsmGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.AsmGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AsmGrd.Name = "AsmGrd"
        Me.AsmGrd.ReadOnly = True
        Me.AsmGrd.RowHeadersVisible = False
        '
        'RunLbl
        '
        Me.RunLbl.Dock = System.Windows.Forms.DockStyle.Top
        Me.RunLbl.Name = "RunLbl"
        Me.RunLbl.Padding = New System.Windows.Forms.Padding(3)
        Me.RunLbl.Size = New System.Drawing.Size(600, 22)
        '
        'Accept
        '
        Me.Accept.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Accept.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'InqDotNet
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Accept
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.Controls.Add(Me.AsmGrd)
        Me.Controls.Add(Me.RunLbl)
        Me.Controls.Add(Me.Accept)
        Me.MinimizeBox = False
        Me.Name = "InqDotNet"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac .NET Assemblies Loaded"
        CType(Me.AsmGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents AsmGrd As System.Windows.Forms.DataGridView
    Friend WithEvents RunLbl As System.Windows.Forms.Label
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
