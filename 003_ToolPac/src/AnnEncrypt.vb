Imports System.Security.Cryptography
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' Encrypts the text of the selected annotation with the user's password (AES, key from the password and a random
''' salt, kept as Base64 text), or decrypts text encrypted so. Text a wrong password cannot open is left as it is.
''' </summary>
Public Class AnnEncrypt
    Private ObjKey As String = "AnnEncTxt"

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        ' Both options are set from the one stored flag, so exactly one is on. The default of
        ' False means Encrypt is chosen on first use.
        DecOpt.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "DecOpt", False)
        EncOpt.Checked = Not DecOpt.Checked
    End Sub

    ' Salt (16 bytes) and vector (16 bytes) lead the cipher text.
    Private Function Crypt(ByVal TxtStr As String, ByVal Encrypt As Boolean) As String
        ' Encrypting works on the UTF-8 bytes of the text. Decrypting expects Base64, so text that
        ' is not Base64 raises a FormatException here, which Accept_Click catches and leaves
        ' uncounted.
        Dim InpByt As Byte() = If(Encrypt, System.Text.Encoding.UTF8.GetBytes(TxtStr), Convert.FromBase64String(TxtStr))
        ' When encrypting, a fresh 16-byte random salt is taken from a new derive object. When
        ' decrypting, the salt is the first 16 bytes that an earlier encryption put in front.
        Dim SltByt As Byte() = If(Encrypt, New Rfc2898DeriveBytes(PasTxt.Text, 16, 10000).Salt, InpByt.Take(16).ToArray)
        ' The same password, salt and 10000 iterations give the same key on both sides;
        ' GetBytes(32) makes it a 256-bit AES key.
        Using AesAlg As Aes = Aes.Create(), KeyGen As New Rfc2898DeriveBytes(PasTxt.Text, SltByt, 10000)
            AesAlg.Key = KeyGen.GetBytes(32)
            If Encrypt Then
                Dim OutByt As Byte() = AesAlg.CreateEncryptor().TransformFinalBlock(InpByt, 0, InpByt.Length)
                ' Output layout is salt (16), then the IV from Aes.Create (16), then cipher text.
                ' For example, a 5-byte text pads to one 16-byte block: 48 bytes, or 64 Base64
                ' characters.
                Return Convert.ToBase64String(SltByt.Concat(AesAlg.IV).Concat(OutByt).ToArray)
            End If
            ' Bytes 16 to 31 give the IV back, and the cipher starts at byte 32. With a wrong
            ' password, the padding check usually fails with a CryptographicException.
            AesAlg.IV = InpByt.Skip(16).Take(16).ToArray
            Return System.Text.Encoding.UTF8.GetString(AesAlg.CreateDecryptor().TransformFinalBlock(InpByt, 32, InpByt.Length - 32))
        End Using
    End Function

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        ' Without a password the form closes and nothing is selected or changed.
        If PasTxt.Text = "" Then SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> Password Missing !!!") : Close() : Exit Sub
        GenRegistry.RegPutValue("ToolPac", ObjKey, "DecOpt", DecOpt.Checked)
        SupExtEditor.FormHide(SupExtEditor.ActEdt, Me, False)
        Dim SelRes As PromptSelectionResult = SupExtEditor.ActEdt.GetSelection(New SelectionFilter({New TypedValue(DxfCode.Start, "TEXT,MTEXT,MULTILEADER")}))
        If SelRes.Status = PromptStatus.OK Then
            Dim ChgCnt As Integer = 0
            Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
                For Each EntOid As ObjectId In SelRes.Value.GetObjectIds
                    Dim WrkEnt As Entity = ThisTrx.GetObject(EntOid, OpenMode.ForWrite)
                    Try
                        ' Each object goes through Crypt in the chosen direction. An object that
                        ' throws is skipped and not counted, while the others still change in the
                        ' one commit.
                        SupExtEntity.SetText(WrkEnt, Crypt(SupExtEntity.GetText(WrkEnt, True), EncOpt.Checked))
                        ChgCnt += 1
                    Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is CryptographicException
                    End Try
                Next
                ThisTrx.Commit()
            End Using
            ' Reports changed against selected, for example "3 of 5" when two texts could not be
            ' opened with the password.
            SupExtEditor.EchoString(SupExtEditor.ActEdt, "DS> " & ChgCnt & " of " & SelRes.Value.GetObjectIds.Length & " Object(s) " & If(EncOpt.Checked, "Encrypted", "Decrypted"))
        End If
        Close()
    End Sub

End Class
