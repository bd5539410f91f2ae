' Reads the clipboard's text into rows of tab-separated fields, and records the widest row as the
' column count. The constructor reads once. Calling ReadClipboard again discards the old rows and
' reads the current clipboard. The Values indexer gives cell access and returns Nothing for any
' cell past the stored rows or past a row's length.
Imports Microsoft.VisualBasic.FileIO

Public Class ClipboardReader


  Private mColCount As Integer
  Private mRows As List(Of String())

  Sub New()
    ReadClipboard()
  End Sub

  Sub ReadClipboard()
    mColCount = 0
    mRows = New List(Of String())

    Dim cb = New IO.StringReader(System.Windows.Forms.Clipboard.GetText)
    Dim curLine = cb.ReadLine
    Do Until curLine Is Nothing
      Try
        ' Each line is parsed on its own, so a quoted field cannot span lines.
        Dim strReader = New IO.StringReader(curLine)
        Dim txtReader = New TextFieldParser(strReader)
        txtReader.SetDelimiters(vbTab)
        Dim fields = txtReader.ReadFields
        ' For a blank line ReadFields returns Nothing, which is still added. So clipboard text of
        ' blank lines only gives rows but a ColumnCount of 0, and Empty then reports True.
        mRows.Add(fields)
        If fields IsNot Nothing AndAlso fields.Length > mColCount Then
          mColCount = fields.Length
        End If
      Catch ex As Exception

      End Try
      curLine = cb.ReadLine
    Loop
  End Sub

  ReadOnly Property RowCount As Integer
    Get
      Return mRows.Count
    End Get
  End Property

  ReadOnly Property ColumnCount As Integer
    Get
      Return mColCount
    End Get
  End Property

  ReadOnly Property Empty As Boolean
    Get
      Return RowCount < 1 OrElse ColumnCount < 1
    End Get
  End Property

  ''' <summary>
  ''' Because this is the default property, callers can write reader(row, col).
  ''' </summary>
  Default ReadOnly Property Values(ByVal row As Integer, ByVal col As Integer) As String
    Get
      If row >= mRows.Count Then Return Nothing
      If mRows(row) Is Nothing OrElse col >= mRows(row).Length Then Return Nothing
      Return mRows(row)(col)
    End Get
  End Property

End Class
