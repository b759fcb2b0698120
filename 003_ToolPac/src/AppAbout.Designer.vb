<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AppAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AppAbout))
        Me.LogPic = New System.Windows.Forms.PictureBox()
        Me.PrdDes = New System.Windows.Forms.Label()
        Me.FrmLyo = New System.Windows.Forms.TableLayoutPanel()
        Me.PrdNam = New System.Windows.Forms.Label()
        Me.FilVer = New System.Windows.Forms.Label()
        Me.DllDat = New System.Windows.Forms.Label()
        Me.CpyWrt = New System.Windows.Forms.Label()
        Me.ComNam = New System.Windows.Forms.Label()
        Me.UserNameLab = New System.Windows.Forms.Label()
        Me.UserName = New System.Windows.Forms.TextBox()
        Me.EmailLab = New System.Windows.Forms.Label()
        Me.Email = New System.Windows.Forms.TextBox()
        Me.AppSerialLab = New System.Windows.Forms.Label()
        Me.AppSerial = New System.Windows.Forms.TextBox()
        Me.ActivateButton = New System.Windows.Forms.Button()
        Me.ContinueButton = New System.Windows.Forms.Button()
        Me.AppSta = New System.Windows.Forms.Label()
        CType(Me.LogPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrmLyo.SuspendLayout()
        Me.SuspendLayout()
        '
        'LogPic
        '
        Me.LogPic.BackColor = System.Drawing.Color.White
        Me.LogPic.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LogPic.Image = CType(resources.GetObject("LogPic.Image"), System.Drawing.Image)
        Me.LogPic.Location = New System.Drawing.Point(3, 3)
        Me.LogPic.Name = "LogPic"
        Me.FrmLyo.SetRowSpan(Me.LogPic, 10)
        Me.LogPic.Size = New System.Drawing.Size(127, 94)
        Me.LogPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LogPic.TabIndex = 5
        Me.LogPic.TabStop = False
        '
        'PrdDes
        '
        Me.PrdDes.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PrdDes.AutoSize = True
        Me.PrdDes.Location = New System.Drawing.Point(306, 158)
        Me.PrdDes.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.PrdDes.Name = "PrdDes"
        Me.PrdDes.Size = New System.Drawing.Size(109, 25)
        Me.PrdDes.TabIndex = 7
        Me.PrdDes.Text = "Description"
        Me.PrdDes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmLyo
        '
        Me.FrmLyo.AutoSize = True
        Me.FrmLyo.ColumnCount = 3
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.FrmLyo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FrmLyo.Controls.Add(Me.LogPic, 0, 0)
        Me.FrmLyo.Controls.Add(Me.PrdNam, 2, 0)
        Me.FrmLyo.Controls.Add(Me.FilVer, 2, 1)
        Me.FrmLyo.Controls.Add(Me.DllDat, 2, 2)
        Me.FrmLyo.Controls.Add(Me.CpyWrt, 2, 3)
        Me.FrmLyo.Controls.Add(Me.ComNam, 2, 4)
        Me.FrmLyo.Controls.Add(Me.PrdDes, 2, 5)
        Me.FrmLyo.Controls.Add(Me.UserNameLab, 1, 6)
        Me.FrmLyo.Controls.Add(Me.UserName, 2, 6)
        Me.FrmLyo.Controls.Add(Me.EmailLab, 1, 7)
        Me.FrmLyo.Controls.Add(Me.Email, 2, 7)
        Me.FrmLyo.Controls.Add(Me.AppSerialLab, 1, 8)
        Me.FrmLyo.Controls.Add(Me.AppSerial, 2, 8)
        Me.FrmLyo.Controls.Add(Me.ActivateButton, 1, 9)
        Me.FrmLyo.Controls.Add(Me.ContinueButton, 2, 9)
        Me.FrmLyo.Controls.Add(Me.AppSta, 2, 10)
        Me.FrmLyo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FrmLyo.Location = New System.Drawing.Point(9, 9)
        Me.FrmLyo.Name = "FrmLyo"
        Me.FrmLyo.RowCount = 10
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.FrmLyo.Size = New System.Drawing.Size(865, 375)
        Me.FrmLyo.TabIndex = 0
        '
        'PrdNam
        '
        Me.PrdNam.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PrdNam.AutoSize = True
        Me.PrdNam.Location = New System.Drawing.Point(306, 3)
        Me.PrdNam.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.PrdNam.Name = "PrdNam"
        Me.PrdNam.Size = New System.Drawing.Size(136, 25)
        Me.PrdNam.TabIndex = 0
        Me.PrdNam.Text = "Product Name"
        Me.PrdNam.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FilVer
        '
        Me.FilVer.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.FilVer.AutoSize = True
        Me.FilVer.Location = New System.Drawing.Point(306, 34)
        Me.FilVer.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.FilVer.Name = "FilVer"
        Me.FilVer.Size = New System.Drawing.Size(79, 25)
        Me.FilVer.TabIndex = 1
        Me.FilVer.Text = "Version"
        Me.FilVer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DllDat
        '
        Me.DllDat.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DllDat.AutoSize = True
        Me.DllDat.Location = New System.Drawing.Point(306, 65)
        Me.DllDat.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.DllDat.Name = "DllDat"
        Me.DllDat.Size = New System.Drawing.Size(97, 25)
        Me.DllDat.TabIndex = 6
        Me.DllDat.Text = "DateTime"
        Me.DllDat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CpyWrt
        '
        Me.CpyWrt.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.CpyWrt.AutoSize = True
        Me.CpyWrt.Location = New System.Drawing.Point(306, 96)
        Me.CpyWrt.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.CpyWrt.Name = "CpyWrt"
        Me.CpyWrt.Size = New System.Drawing.Size(96, 25)
        Me.CpyWrt.TabIndex = 2
        Me.CpyWrt.Text = "Copyright"
        Me.CpyWrt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComNam
        '
        Me.ComNam.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ComNam.AutoSize = True
        Me.ComNam.Location = New System.Drawing.Point(306, 127)
        Me.ComNam.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.ComNam.Name = "ComNam"
        Me.ComNam.Size = New System.Drawing.Size(154, 25)
        Me.ComNam.TabIndex = 3
        Me.ComNam.Text = "Company Name"
        Me.ComNam.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UserNameLab
        '
        Me.UserNameLab.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.UserNameLab.AutoSize = True
        Me.UserNameLab.Location = New System.Drawing.Point(182, 190)
        Me.UserNameLab.Margin = New System.Windows.Forms.Padding(2)
        Me.UserNameLab.Name = "UserNameLab"
        Me.UserNameLab.Size = New System.Drawing.Size(116, 25)
        Me.UserNameLab.TabIndex = 22
        Me.UserNameLab.Text = "User Name:"
        '
        'UserName
        '
        Me.UserName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.UserName.Location = New System.Drawing.Point(302, 188)
        Me.UserName.Margin = New System.Windows.Forms.Padding(2)
        Me.UserName.Name = "UserName"
        Me.UserName.Size = New System.Drawing.Size(400, 29)
        Me.UserName.TabIndex = 24
        '
        'EmailLab
        '
        Me.EmailLab.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.EmailLab.AutoSize = True
        Me.EmailLab.Location = New System.Drawing.Point(232, 223)
        Me.EmailLab.Margin = New System.Windows.Forms.Padding(2)
        Me.EmailLab.Name = "EmailLab"
        Me.EmailLab.Size = New System.Drawing.Size(66, 25)
        Me.EmailLab.TabIndex = 23
        Me.EmailLab.Text = "Email:"
        '
        'Email
        '
        Me.Email.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Email.Location = New System.Drawing.Point(302, 221)
        Me.Email.Margin = New System.Windows.Forms.Padding(2)
        Me.Email.Name = "Email"
        Me.Email.Size = New System.Drawing.Size(400, 29)
        Me.Email.TabIndex = 25
        '
        'AppSerialLab
        '
        Me.AppSerialLab.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.AppSerialLab.AutoSize = True
        Me.AppSerialLab.Location = New System.Drawing.Point(135, 256)
        Me.AppSerialLab.Margin = New System.Windows.Forms.Padding(2)
        Me.AppSerialLab.Name = "AppSerialLab"
        Me.AppSerialLab.Size = New System.Drawing.Size(163, 25)
        Me.AppSerialLab.TabIndex = 19
        Me.AppSerialLab.Text = "Application Serial"
        '
        'AppSerial
        '
        Me.AppSerial.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.AppSerial.Location = New System.Drawing.Point(302, 254)
        Me.AppSerial.Margin = New System.Windows.Forms.Padding(2)
        Me.AppSerial.Name = "AppSerial"
        Me.AppSerial.Size = New System.Drawing.Size(400, 29)
        Me.AppSerial.TabIndex = 18
        '
        'ActivateButton
        '
        Me.ActivateButton.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ActivateButton.Location = New System.Drawing.Point(303, 288)
        Me.ActivateButton.Name = "ActivateButton"
        Me.ActivateButton.Size = New System.Drawing.Size(210, 43)
        Me.ActivateButton.TabIndex = 21
        Me.ActivateButton.Text = "Activate"
        Me.ActivateButton.UseVisualStyleBackColor = True
        '
        'ContinueButton
        '
        Me.ContinueButton.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.ContinueButton.Location = New System.Drawing.Point(430, 288)
        Me.ContinueButton.Name = "ContinueButton"
        Me.ContinueButton.Size = New System.Drawing.Size(210, 43)
        Me.ContinueButton.TabIndex = 21
        Me.ContinueButton.Text = "Continue"
        Me.ContinueButton.UseVisualStyleBackColor = True
        '
        'AppSta
        '
        Me.AppSta.Location = New System.Drawing.Point(303, 334)
        Me.AppSta.AutoSize = True
        Me.AppSta.Name = "AppSta"
        Me.AppSta.Margin = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.AppSta.Size = New System.Drawing.Size(400, 29)
        Me.AppSta.TabIndex = 26
        '
        'AppAbout
        '
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(883, 393)
        Me.Controls.Add(Me.FrmLyo)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AppAbout"
        Me.Padding = New System.Windows.Forms.Padding(9)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About ToolPac"
        CType(Me.LogPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrmLyo.ResumeLayout(False)
        Me.FrmLyo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LogPic As Global.System.Windows.Forms.PictureBox
    Friend WithEvents FrmLyo As Global.System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FilVer As Global.System.Windows.Forms.Label
    Friend WithEvents CpyWrt As Global.System.Windows.Forms.Label
    Friend WithEvents ComNam As Global.System.Windows.Forms.Label
    Friend WithEvents DllDat As Global.System.Windows.Forms.Label
    Friend WithEvents PrdDes As Global.System.Windows.Forms.Label
    Friend WithEvents PrdNam As Global.System.Windows.Forms.Label
    Friend WithEvents AppSerial As Global.System.Windows.Forms.TextBox
    Friend WithEvents AppSerialLab As Global.System.Windows.Forms.Label
    Friend WithEvents AppSta As Global.System.Windows.Forms.Label
    Friend WithEvents ActivateButton As Global.System.Windows.Forms.Button
    Friend WithEvents ContinueButton As Global.System.Windows.Forms.Button
    Friend WithEvents UserNameLab As Global.System.Windows.Forms.Label
    Friend WithEvents EmailLab As Global.System.Windows.Forms.Label
    Friend WithEvents UserName As Global.System.Windows.Forms.TextBox
    Friend WithEvents Email As Global.System.Windows.Forms.TextBox
End Class
