''' <summary>
''' Sorts DataGridView rows by the numbers read from their header cell text, as an IComparer that a
''' grid sort can use.
''' </summary>
Friend Class RowHeaderComparer : Implements IComparer
  Public Function Compare(RecOne As Object, RecTwo As Object) As Integer Implements IComparer.Compare
    Dim row1 As System.Windows.Forms.DataGridViewRow = CType(RecOne, System.Windows.Forms.DataGridViewRow)
    Dim row2 As System.Windows.Forms.DataGridViewRow = CType(RecTwo, System.Windows.Forms.DataGridViewRow)

    ' A row whose header cell has no value throws here, since ToString is called on it.
    Dim num1 As Double = GenStrings.ToDouble(row1.HeaderCell.Value.ToString())
    Dim num2 As Double = GenStrings.ToDouble(row2.HeaderCell.Value.ToString())
    ' Headers converting to 2 and 10 give -1, so the row with 2 comes first.
    If num1 < num2 Then
      Return -1
    ElseIf num1 > num2 Then
      Return 1
    Else
      Return 0
    End If

  End Function
End Class
