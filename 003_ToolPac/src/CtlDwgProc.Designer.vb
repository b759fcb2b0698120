<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CtlDwgProc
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
        Me.PrcBar = New System.Windows.Forms.ToolStrip()
        Me.PrcAdd = New System.Windows.Forms.ToolStripButton()
        Me.PrcDel = New System.Windows.Forms.ToolStripButton()
        Me.PrcClr = New System.Windows.Forms.ToolStripButton()
        Me.PrcLst = New System.Windows.Forms.DataGridView()
        Me.DwgFil = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OldSiz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NewSiz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PrcMsg = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PrcBar.SuspendLayout()
        CType(Me.PrcLst, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PrcBar
        '
        Me.PrcBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.PrcBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrcAdd, Me.PrcDel, Me.PrcClr})
        Me.PrcBar.Name = "PrcBar"
        '
        'PrcAdd
        '
        Me.PrcAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PrcAdd.Name = "PrcAdd"
        Me.PrcAdd.Text = "Add"
        Me.PrcAdd.ToolTipText = "Add drawing files"
        '
        'PrcDel
        '
        Me.PrcDel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PrcDel.Name = "PrcDel"
        Me.PrcDel.Text = "Remove"
        Me.PrcDel.ToolTipText = "Remove the selected files"
        '
        'PrcClr
        '
        Me.PrcClr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PrcClr.Name = "PrcClr"
        Me.PrcClr.Text = "Clear"
        Me.PrcClr.ToolTipText = "Remove all files"
        '
        'PrcLst
        '
        Me.PrcLst.AllowUserToAddRows = False
        Me.PrcLst.AllowUserToDeleteRows = False
        Me.PrcLst.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DwgFil, Me.OldSiz, Me.NewSiz, Me.PrcMsg})
        Me.PrcLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrcLst.Name = "PrcLst"
        Me.PrcLst.ReadOnly = True
        Me.PrcLst.RowHeadersVisible = False
        Me.PrcLst.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PrcLst.TabIndex = 1
        '
        'DwgFil
        '
        Me.DwgFil.HeaderText = "Drawing"
        Me.DwgFil.Name = "DwgFil"
        Me.DwgFil.Width = 250
        '
        'OldSiz
        '
        Me.OldSiz.HeaderText = "Old Size"
        Me.OldSiz.Name = "OldSiz"
        Me.OldSiz.Width = 60
        '
        'NewSiz
        '
        Me.NewSiz.HeaderText = "New Size"
        Me.NewSiz.Name = "NewSiz"
        Me.NewSiz.Width = 60
        '
        'PrcMsg
        '
        Me.PrcMsg.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.PrcMsg.HeaderText = "Status"
        Me.PrcMsg.Name = "PrcMsg"
        '
        'CtlDwgProc
        '
        Me.Controls.Add(Me.PrcLst)
        Me.Controls.Add(Me.PrcBar)
        Me.Name = "CtlDwgProc"
        Me.Size = New System.Drawing.Size(497, 206)
        Me.PrcBar.ResumeLayout(False)
        Me.PrcBar.PerformLayout()
        CType(Me.PrcLst, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PrcBar As ToolStrip
    Friend WithEvents PrcAdd As ToolStripButton
    Friend WithEvents PrcDel As ToolStripButton
    Friend WithEvents PrcClr As ToolStripButton
    Public WithEvents PrcLst As DataGridView
    Friend WithEvents DwgFil As DataGridViewTextBoxColumn
    Friend WithEvents OldSiz As DataGridViewTextBoxColumn
    Friend WithEvents NewSiz As DataGridViewTextBoxColumn
    Friend WithEvents PrcMsg As DataGridViewTextBoxColumn
End Class
