Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Spells out the whole numbers in the selected annotations: each space-separated word that is a whole number becomes
''' its words (12 gives "twelve", 105 "one hundred five"), in upper case if asked; other words stay as they are.
''' </summary>
Public Class AnnNumWords
    Private ObjKey As String = "AnnNumWrd"
    ''' <summary>
    ''' The index is the value, 0 to 19.
    ''' </summary>
    Private Shared ReadOnly Ones As String() = Split("zero one two three four five six seven eight nine ten eleven twelve thirteen fourteen fifteen sixteen seventeen eighteen nineteen")
    ''' <summary>
    ''' Indexed by the tens digit. Entries 0 and 1 are placeholders, because Ones covers everything
    ''' below 20.
    ''' </summary>
    Private Shared ReadOnly Tens As String() = Split("- - twenty thirty forty fifty sixty seventy eighty ninety")
    ''' <summary>
    ''' Largest first, matching the powers 10^9, 10^6 and 10^3 that Spell tries in turn.
    ''' </summary>
    Private Shared ReadOnly Scales As String() = {"billion", "million", "thousand"}

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If SupExtEditor.DarkTheme(SupExtEditor.ActEdt) Then GenForms.SetDark(Me, AppSupport.AppUseBlu)
        UprCas.Checked = GenRegistry.RegGetValue("ToolPac", ObjKey, "UprCas", True)
    End Sub

    ''' <summary>The words of a whole number below a trillion.</summary>
    Private Shared Function Spell(ByVal NumVal As Long) As String
        If NumVal < 0 Then Return "minus " & Spell(-NumVal)
        If NumVal < 20 Then Return Ones(NumVal)
        ' 45 gives Tens(4) and "-five", that is "forty-five". 40 gives "forty" alone.
        If NumVal < 100 Then Return Tens(NumVal \ 10) & If(NumVal Mod 10 > 0, "-" & Ones(NumVal Mod 10), "")
        ' 305 gives "three hundred" followed by Spell(5), that is "three hundred five".
        If NumVal < 1000 Then Return Ones(NumVal \ 100) & " hundred" & If(NumVal Mod 100 > 0, " " & Spell(NumVal Mod 100), "")
        For ScaIdx As Integer = 0 To 2
            ' ScaIdx 0, 1 and 2 give 10^9, 10^6 and 10^3. The first one not above the number
            ' splits it into a leading part and a rest, both spelled recursively. For example,
            ' 2001500 gives "two million one thousand five hundred".
            Dim ScaVal As Long = CLng(10 ^ (9 - ScaIdx * 3))
            If NumVal >= ScaVal Then Return Spell(NumVal \ ScaVal) & " " & Scales(ScaIdx) & If(NumVal Mod ScaVal > 0, " " & Spell(NumVal Mod ScaVal), "")
        Next
        Return ""
    End Function

    Private Sub Accept_Click(sender As Object, e As EventArgs) Handles Accept.Click
        GenRegistry.RegPutValue("ToolPac", ObjKey, "UprCas", UprCas.Checked)
        Opacity = 0
        Dim EntIds As List(Of ObjectId) = AnnCmdUtils.SelectAnnotation()
        Using ThisTrx As Transaction = SupExtDatabase.ActDbs.TransactionManager.StartTransaction
            For Each EntOid As ObjectId In EntIds
                Dim WrkEnt As Entity = ThisTrx.GetObject(EntOid, OpenMode.ForWrite)
                ' Splitting on single spaces turns runs of spaces into empty words. These fail to
                ' parse and come back unchanged on the join, as do words such as "12," with
                ' punctuation.
                Dim WrdLst As String() = GetText(WrkEnt, True).Split(" "c)
                For WrdIdx As Integer = 0 To WrdLst.Length - 1
                    Dim NumVal As Long
                    ' The limit below a trillion keeps the leading billions part under 1000, which
                    ' Spell can word. Larger numbers stay as digits.
                    If Long.TryParse(WrdLst(WrdIdx), NumVal) AndAlso Math.Abs(NumVal) < 1000000000000 Then
                        WrdLst(WrdIdx) = If(UprCas.Checked, Spell(NumVal).ToUpper, Spell(NumVal))
                    End If
                Next
                SetText(WrkEnt, String.Join(" ", WrdLst))
            Next
            ThisTrx.Commit()
        End Using
        Close()
    End Sub

End Class
