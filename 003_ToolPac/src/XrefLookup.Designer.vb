<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class XrefLookup
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DwgLbl = New System.Windows.Forms.Label()
        Me.DwgNam = New System.Windows.Forms.TextBox()
        Me.FolLbl = New System.Windows.Forms.Label()
        Me.FolNam = New System.Windows.Forms.TextBox()
        Me.ResLst = New System.Windows.Forms.ListBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Search = New System.Windows.Forms.Button()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'DwgLbl
        '
        Me.DwgLbl.AutoSize = True
        Me.DwgLbl.Dock = System.Windows.Forms.DockStyle.Top
        Me.DwgLbl.Name = "DwgLbl"
        Me.DwgLbl.Text = "Drawing Referenced:"
        '
        'DwgNam
        '
        Me.DwgNam.Dock = System.Windows.Forms.DockStyle.Top
        Me.DwgNam.Name = "DwgNam"
        '
        'FolLbl
        '
        Me.FolLbl.AutoSize = True
        Me.FolLbl.Dock = System.Windows.Forms.DockStyle.Top
        Me.FolLbl.Name = "FolLbl"
        Me.FolLbl.Text = "Folder Searched (with Subfolders):"
        '
        'FolNam
        '
        Me.FolNam.Dock = System.Windows.Forms.DockStyle.Top
        Me.FolNam.Name = "FolNam"
        '
        'ResLst
        '
        Me.ResLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ResLst.HorizontalScrollbar = True
        Me.ResLst.Name = "ResLst"
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Search)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        '
        'Search
        '
        Me.Search.Name = "Search"
        Me.Search.Text = "Search"
        '
        'XrefLookup
        '
        Me.AcceptButton = Me.Search
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(400, 300)
        Me.Controls.Add(Me.ResLst)
        Me.Controls.Add(Me.FolNam)
        Me.Controls.Add(Me.FolLbl)
        Me.Controls.Add(Me.DwgNam)
        Me.Controls.Add(Me.DwgLbl)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "XrefLookup"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Reverse Reference Lookup"
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents DwgLbl As System.Windows.Forms.Label
    Friend WithEvents DwgNam As System.Windows.Forms.TextBox
    Friend WithEvents FolLbl As System.Windows.Forms.Label
    Friend WithEvents FolNam As System.Windows.Forms.TextBox
    Friend WithEvents ResLst As System.Windows.Forms.ListBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Search As System.Windows.Forms.Button
End Class
