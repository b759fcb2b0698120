<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ObjDataEdit
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DatBar = New System.Windows.Forms.ToolStrip()
        Me.DatSel = New System.Windows.Forms.ToolStripButton()
        Me.DatApp = New System.Windows.Forms.ToolStripButton()
        Me.DatDel = New System.Windows.Forms.ToolStripButton()
        Me.DatTyp = New System.Windows.Forms.ToolStripLabel()
        Me.DatGrd = New System.Windows.Forms.DataGridView()
        Me.DatBar.SuspendLayout()
        CType(Me.DatGrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DatBar
        '
        Me.DatBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.DatBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DatSel, Me.DatApp, Me.DatDel, Me.DatTyp})
        Me.DatBar.Name = "DatBar"
        '
        'DatSel
        '
        Me.DatSel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DatSel.Name = "DatSel"
        Me.DatSel.Text = "Select"
        Me.DatSel.ToolTipText = "Pick the object to edit"
        '
        'DatApp
        '
        Me.DatApp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DatApp.Name = "DatApp"
        Me.DatApp.Text = "Apply"
        Me.DatApp.ToolTipText = "Write the rows to the object"
        '
        'DatDel
        '
        Me.DatDel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DatDel.Name = "DatDel"
        Me.DatDel.Text = "Delete"
        Me.DatDel.ToolTipText = "Delete the selected rows"
        '
        'DatTyp
        '
        Me.DatTyp.Name = "DatTyp"
        '
        'DatGrd
        '
        Me.DatGrd.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DatGrd.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "XdaApp", .HeaderText = "Application"})
        Me.DatGrd.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "XdaCod", .HeaderText = "Code"})
        Me.DatGrd.Columns.Add(New System.Windows.Forms.DataGridViewTextBoxColumn With {.Name = "XdaVal", .HeaderText = "Value"})
        Me.DatGrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DatGrd.Name = "DatGrd"
        Me.DatGrd.RowHeadersWidth = 24
        Me.DatGrd.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'ObjDataEdit
        '
        Me.Controls.Add(Me.DatGrd)
        Me.Controls.Add(Me.DatBar)
        Me.Name = "ObjDataEdit"
        Me.Size = New System.Drawing.Size(275, 300)
        Me.DatBar.ResumeLayout(False)
        Me.DatBar.PerformLayout()
        CType(Me.DatGrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents DatBar As System.Windows.Forms.ToolStrip
    Friend WithEvents DatSel As System.Windows.Forms.ToolStripButton
    Friend WithEvents DatApp As System.Windows.Forms.ToolStripButton
    Friend WithEvents DatDel As System.Windows.Forms.ToolStripButton
    Friend WithEvents DatTyp As System.Windows.Forms.ToolStripLabel
    Friend WithEvents DatGrd As System.Windows.Forms.DataGridView
End Class
