<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AnnBackMask
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.PrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.MskOn = New System.Windows.Forms.CheckBox()
        Me.UseBkg = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ScaFac = New System.Windows.Forms.NumericUpDown()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        CType(Me.ScaFac, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PrmLyo
        '
        Me.PrmLyo.AutoSize = True
        Me.PrmLyo.ColumnCount = 2
        Me.PrmLyo.Controls.Add(Me.MskOn, 0, 0)
        Me.PrmLyo.Controls.Add(Me.UseBkg, 0, 1)
        Me.PrmLyo.Controls.Add(Me.Label1, 0, 2)
        Me.PrmLyo.Controls.Add(Me.ScaFac, 1, 2)
        Me.PrmLyo.SetColumnSpan(Me.MskOn, 2)
        Me.PrmLyo.SetColumnSpan(Me.UseBkg, 2)
        Me.PrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrmLyo.Name = "PrmLyo"
        Me.PrmLyo.RowCount = 3
        '
        'MskOn
        '
        Me.MskOn.AutoSize = True
        Me.MskOn.Name = "MskOn"
        Me.MskOn.Text = "Background Mask"
        '
        'UseBkg
        '
        Me.UseBkg.AutoSize = True
        Me.UseBkg.Name = "UseBkg"
        Me.UseBkg.Text = "Use Drawing Background Color"
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Border Offset Factor"
        '
        'ScaFac
        '
        Me.ScaFac.DecimalPlaces = 2
        Me.ScaFac.Increment = New Decimal(New Integer() {25, 0, 0, 131072})
        Me.ScaFac.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.ScaFac.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ScaFac.Name = "ScaFac"
        Me.ScaFac.Value = New Decimal(New Integer() {15, 0, 0, 65536})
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
        'AnnBackMask
        '
        Me.AcceptButton = Me.Accept
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(300, 130)
        Me.Controls.Add(Me.PrmLyo)
        Me.Controls.Add(Me.BtnLyo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AnnBackMask"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ToolPac Background Mask"
        CType(Me.ScaFac, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents PrmLyo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MskOn As System.Windows.Forms.CheckBox
    Friend WithEvents UseBkg As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ScaFac As System.Windows.Forms.NumericUpDown
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
