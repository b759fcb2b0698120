<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DrawTextOutline
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PrmLyo = New TableLayoutPanel()
        Me.Label1 = New Label()
        Me.TxtStr = New TextBox()
        Me.Label2 = New Label()
        Me.FntNam = New ComboBox()
        Me.Label3 = New Label()
        Me.TxtHgt = New TextBox()
        Me.BtnLyo = New TableLayoutPanel()
        Me.Accept = New Button()
        Me.Cancel = New Button()
        Me.ShoHlp = New Button()
        Me.PrmLyo.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrmLyo
        '
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.ColumnStyles.Add(New ColumnStyle())
        Me.PrmLyo.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        Me.PrmLyo.Controls.Add(Me.Label1, 0, 0)
        Me.PrmLyo.Controls.Add(Me.TxtStr, 1, 0)
        Me.PrmLyo.Controls.Add(Me.Label2, 0, 1)
        Me.PrmLyo.Controls.Add(Me.FntNam, 1, 1)
        Me.PrmLyo.Controls.Add(Me.Label3, 0, 2)
        Me.PrmLyo.Controls.Add(Me.TxtHgt, 1, 2)
        Me.PrmLyo.Controls.Add(Me.BtnLyo, 0, 3)
        Me.PrmLyo.SetColumnSpan(Me.BtnLyo, 2)
        Me.PrmLyo.Dock = DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 4
        '
        'Label1
        '
        Me.Label1.Anchor = AnchorStyles.Right
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Text:"
        '
        'TxtStr
        '
        Me.TxtStr.Anchor = CType((AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
        Me.TxtStr.Name = "TxtStr"
        '
        'Label2
        '
        Me.Label2.Anchor = AnchorStyles.Right
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Font:"
        '
        'FntNam
        '
        Me.FntNam.Anchor = CType((AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
        Me.FntNam.DropDownStyle = ComboBoxStyle.DropDownList
        Me.FntNam.Name = "FntNam"
        '
        'Label3
        '
        Me.Label3.Anchor = AnchorStyles.Right
        Me.Label3.AutoSize = True
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Height:"
        '
        'TxtHgt
        '
        Me.TxtHgt.Anchor = CType((AnchorStyles.Left Or AnchorStyles.Right), AnchorStyles)
        Me.TxtHgt.Name = "TxtHgt"
        '
        'BtnLyo
        '
        Me.BtnLyo.Anchor = AnchorStyles.None
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.ColumnCount = 3
        Me.BtnLyo.Controls.Add(Me.Accept, 0, 0)
        Me.BtnLyo.Controls.Add(Me.Cancel, 1, 0)
        Me.BtnLyo.Controls.Add(Me.ShoHlp, 2, 0)
        Me.BtnLyo.Name = "BtnLyo"
        Me.BtnLyo.RowCount = 1
        '
        'Accept
        '
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "OK"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        '
        'ShoHlp
        '
        Me.ShoHlp.Name = "ShoHlp"
        Me.ShoHlp.Text = "Help"
        '
        'DrawTextOutline
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(340, 130)
        Me.Controls.Add(Me.PrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DrawTextOutline"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "ToolPac Text Outline"
        Me.BtnLyo.ResumeLayout(False)
        Me.PrmLyo.ResumeLayout(False)
        Me.PrmLyo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PrmLyo As TableLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents TxtStr As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents FntNam As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtHgt As TextBox
    Friend WithEvents BtnLyo As TableLayoutPanel
    Public WithEvents Accept As Button
    Public WithEvents Cancel As Button
    Public WithEvents ShoHlp As Button
End Class
