<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class BlkReview
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.RevLst = New System.Windows.Forms.ListView()
        Me.ColNam = New System.Windows.Forms.ColumnHeader()
        Me.ColCnt = New System.Windows.Forms.ColumnHeader()
        Me.ColTag = New System.Windows.Forms.ColumnHeader()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.RevZom = New System.Windows.Forms.Button()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'RevLst
        '
        Me.RevLst.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColNam, Me.ColCnt, Me.ColTag})
        Me.RevLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RevLst.FullRowSelect = True
        Me.RevLst.HideSelection = False
        Me.RevLst.MultiSelect = False
        Me.RevLst.Name = "RevLst"
        Me.RevLst.View = System.Windows.Forms.View.Details
        Me.ColNam.Text = "Block"
        Me.ColNam.Width = 180
        Me.ColCnt.Text = "Inserts"
        Me.ColTag.Text = "Attributes"
        Me.ColTag.Width = 70
        '
        'BtnLyo
        '
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.RevZom)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Close"
        Me.RevZom.Name = "RevZom"
        Me.RevZom.Text = "Zoom"
        '
        'BlkReview
        '
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(360, 320)
        Me.Controls.Add(Me.RevLst)
        Me.Controls.Add(Me.BtnLyo)
        Me.MinimizeBox = False
        Me.Name = "BlkReview"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Block Review"
        Me.BtnLyo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents RevLst As System.Windows.Forms.ListView
    Friend WithEvents ColNam As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColCnt As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColTag As System.Windows.Forms.ColumnHeader
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents RevZom As System.Windows.Forms.Button
End Class
