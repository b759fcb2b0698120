<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImgEditor
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.EdtBar = New System.Windows.Forms.ToolStrip()
        Me.ImgBox = New System.Windows.Forms.PictureBox()
        Me.BtnLyo = New System.Windows.Forms.FlowLayoutPanel()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Accept = New System.Windows.Forms.Button()
        Me.EdtBar.SuspendLayout()
        Me.BtnLyo.SuspendLayout()
        Me.SuspendLayout()
        'EdtBar
        Me.EdtBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        For Each BarItm As String() In {({"EdtLft", "Turn Left"}), ({"EdtRgt", "Turn Right"}), ({"EdtHor", "Mirror"}), ({"EdtVer", "Flip"}), ({"EdtGry", "Grey"}), ({"EdtNeg", "Negative"})}
            Me.EdtBar.Items.Add(New System.Windows.Forms.ToolStripButton(BarItm(1)) With {.Name = BarItm(0), .DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text})
        Next
        Me.EdtBar.Name = "EdtBar"
        'ImgBox
        Me.ImgBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ImgBox.Name = "ImgBox"
        Me.ImgBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        'BtnLyo
        Me.BtnLyo.AutoSize = True
        Me.BtnLyo.Controls.Add(Me.Cancel)
        Me.BtnLyo.Controls.Add(Me.Accept)
        Me.BtnLyo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnLyo.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.BtnLyo.Name = "BtnLyo"
        'Cancel
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Text = "Cancel"
        'Accept
        Me.Accept.Name = "Accept"
        Me.Accept.Text = "Save"
        'ImgEditor
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(400, 360)
        Me.Controls.Add(Me.ImgBox)
        Me.Controls.Add(Me.BtnLyo)
        Me.Controls.Add(Me.EdtBar)
        Me.Name = "ImgEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Image Editor"
        Me.EdtBar.ResumeLayout(False)
        Me.EdtBar.PerformLayout()
        Me.BtnLyo.ResumeLayout(False)
        Me.BtnLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents EdtBar As System.Windows.Forms.ToolStrip
    Friend WithEvents ImgBox As System.Windows.Forms.PictureBox
    Friend WithEvents BtnLyo As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents Accept As System.Windows.Forms.Button
End Class
