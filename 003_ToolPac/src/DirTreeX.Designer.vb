<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DirTreeX
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.TreVue = New System.Windows.Forms.TreeView()
        Me.ImgDrk = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLgt = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'TreVue
        '
        Me.TreVue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreVue.HideSelection = False
        Me.TreVue.ImageList = Me.ImgDrk
        Me.TreVue.Location = New System.Drawing.Point(0, 0)
        Me.TreVue.Name = "TreVue"
        Me.TreVue.Size = New System.Drawing.Size(193, 196)
        Me.TreVue.TabIndex = 0
        '
        'ImgDrk
        '
        Me.ImgDrk.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgDrk.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgDrk.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImgLgt
        '
        Me.ImgLgt.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgLgt.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgLgt.TransparentColor = System.Drawing.Color.Transparent
        '
        'DirTreeX
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TreVue)
        Me.Name = "DirTreeX"
        Me.Size = New System.Drawing.Size(193, 196)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents TreVue As System.Windows.Forms.TreeView
    Friend WithEvents ImgDrk As System.Windows.Forms.ImageList
    Public WithEvents ImgLgt As System.Windows.Forms.ImageList
End Class
