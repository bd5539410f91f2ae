' Extension helpers for DBEngine tables and rows that skip deleted rows, write a single column
' value through UpdateRow, and run a non-query command with retries.
Imports System.Runtime.CompilerServices
Imports DBEngine

Module DbUtilities

  <Extension()>
  Public Function ActiveRows(table As DBTable) As IEnumerable(Of DBRow)

    Return table.Rows.Where(Function(r) Not r.RowState = eRowState.Deleted)

  End Function

  <Extension()>
  Public Sub Update(row As DBRow, columnName As String, newValue As Object)
    Dim vals As New DBColumnValues()
    ' Resolves the column name to its index, then does the same single-value update as the index
    ' overload.
    vals.Add(row.Table.Columns(columnName).Index, newValue)
    row.UpdateRow(vals)
  End Sub

  <Extension()>
  Public Sub Update(row As DBRow, columnIndex As Integer, newValue As Object)
    Dim vals As New DBColumnValues()
    vals.Add(columnIndex, newValue)
    row.UpdateRow(vals)
  End Sub

  Public Sub WriteData(cmd As System.Data.Common.DbCommand, commandText As String)
    Dim i As Integer = 0
    cmd.CommandText = commandText
    ' Makes at most five attempts: the fifth failure rethrows its exception, and Exit Do ends the
    ' loop after the first success.
    Do While i < 5
      Try
        cmd.ExecuteNonQuery()
      Catch ex As Exception
        i += 1
        If i >= 5 Then Throw ex
        Continue Do
      End Try
      Exit Do
    Loop
  End Sub

End Module
