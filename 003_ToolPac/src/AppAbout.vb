' Shows an about-and-licensing form that fills its labels from assembly metadata and from a
' SupExtRegister instance, and lets the user activate or deactivate a licence. Load initialises
' the register object and then reads its status, serial, user and email into the form. The
' activate button reads these fields back, checks them, calls Activate or Deactivate, and then
' refreshes the captions and status from the same object.
Imports System.ComponentModel
Imports System.IO

Public NotInheritable Class AppAbout

    ''' <summary>
    ''' Shared by Load and the activate handler, so both see one licence state.
    ''' </summary>
    Private regObject As New SupExtRegister

    Private Sub Accept_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim file As String
        Dim version As FileVersionInfo

        ' Both initialisers run before any status, serial or validity read below.
        regObject.InitToolpacProductInfo()
        regObject.Init()

        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppUseBlu)

        If GenStrings.IsValid(My.Application.Info.Title) Then
            Dim applicationTitle As String = My.Application.Info.Title
        Else
            Dim applicationTitle As String = Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        PrdNam.Text = My.Application.Info.ProductName
        file = System.Reflection.Assembly.GetExecutingAssembly.Location()
        version = FileVersionInfo.GetVersionInfo(file)
        ' The version comes from the file version of the running assembly's file on disk.
        FilVer.Text = String.Format("Version {0}", version.FileVersion.ToString)
        Dim fi As New FileInfo(file)
        ' Shows the assembly file's last write time, formatted for the current culture.
        DllDat.Text = fi.LastWriteTime.ToString

        CpyWrt.Text = My.Application.Info.Copyright
        ComNam.Text = My.Application.Info.CompanyName
        PrdDes.Text = My.Application.Info.Description

        AppSta.Text = regObject.Status()
        AppSerial.Text = regObject.SerialNumber
        UserName.Text = regObject.UserName
        Email.Text = regObject.Email
        If regObject.IsValid Then
            ActivateButton.Text = "Deactivate"
        Else
            ActivateButton.Text = "Activate"
        End If
        ' The trial caption is shown only while a trial is still unexpired; otherwise the button
        ' just closes.
        If regObject.IsTrial And Not regObject.IsExpired Then
            ContinueButton.Text = "Continue Trial"
        Else
            ContinueButton.Text = "Close"

        End If
    End Sub

    Private Sub UpdRun_Click(sender As Object, e As EventArgs)
        Using process As New Process()
            process.StartInfo.UseShellExecute = False
            process.StartInfo.RedirectStandardOutput = True
            process.StartInfo.CreateNoWindow = True
            ' Starts Update.exe from the application folder with no window and redirected output.
            process.StartInfo.FileName = My.Application.Info.DirectoryPath & "\Update.exe"
            process.Start()
        End Using
    End Sub

    ''' <summary>
    ''' Toggles the licence: if it is not valid, it validates the typed fields and activates; if it
    ''' is valid, it deactivates.
    ''' </summary>
    Private Sub ActivateButton_Click_1(sender As Object, e As EventArgs) Handles ActivateButton.Click
        If Not regObject.IsValid() Then

            regObject.SerialNumber = AppSerial.Text
            regObject.UserName = UserName.Text
            regObject.Email = Email.Text

            If Len(regObject.UserName) = 0 Then
                MessageBox.Show("Empty User Name")
                Return
            End If

            ' The email check only looks for the characters "." and "@", so "a@b" is rejected but
            ' "@." passes.
            If (Len(regObject.Email) = 0 Or (InStr(regObject.Email, ".") = 0) Or (InStr(regObject.Email, "@") = 0)) Then
                MessageBox.Show("Incorrect Email Address")
                Return
            End If

            ' The serial is checked last, after the name and email checks pass.
            If Not regObject.IsToolpac() Then
                MessageBox.Show("Invalid Serial Number")
                Return
            End If

            If regObject.Activate() Then
                MessageBox.Show("Activation completed")
            Else
                MessageBox.Show("Activation failed!")
            End If
        Else
            If regObject.Deactivate() Then
                MessageBox.Show("Deactivation completed")
            Else
                MessageBox.Show("Deactivation failed!")
            End If
        End If
        ' Repeats the Load captions so the buttons match the state after activation or
        ' deactivation.
        If regObject.IsValid Then
            ActivateButton.Text = "Deactivate"
        Else
            ActivateButton.Text = "Activate"
        End If
        If regObject.IsTrial And Not regObject.IsExpired Then
            ContinueButton.Text = "Continue Trial"
        Else
            ContinueButton.Text = "Close"

        End If
        AppSta.Text = regObject.Status()
    End Sub

    Private Sub ContinueButton_Click_1(sender As Object, e As EventArgs) Handles ContinueButton.Click
        Me.Close()

    End Sub

    Private Sub FrmLyo_Paint(sender As Object, e As PaintEventArgs) Handles FrmLyo.Paint

    End Sub


End Class
