Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

''' <summary>
''' This library of helper functions assists in copying and pasting
''' tabular data from a C1FlexGrid control to the Windows clipboard.
''' </summary>
Public Class GridClipboardAdaptor

	''' <summary>
	''' Copy selected cells to the clipboard, in tab-separated value
	''' (TSV) format.
	''' </summary>
	''' <param name="fgGrid">Flexgrid object to copy</param>
	''' <remarks>
	''' The tab-separated value (TSV) format consists of a set of
	''' rows separated by newline ('\n') characters. Each row consists
	''' of a set of cells separated by tab ('\t') characters. Cells
	''' in the text exactly match the formatting in the C1FlexGrid
	''' control. If special formatting or custom data mapping is used,
	''' then the data is encoded to exactly match the grid contents.
	''' </remarks>
	Public Sub CopySelectionToClipboard(ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid)
		' Check if a cell is being edited
		If fgGrid.Editor IsNot Nothing AndAlso TypeOf fgGrid.Editor Is TextBox Then
			' Copy text to the clipboard
			Dim tb As TextBox = CType(fgGrid.Editor, TextBox)
			' Only the highlighted part of the text being edited is copied, not the whole cell, so
			' a user can copy part of a value while editing it.
			Clipboard.SetDataObject(tb.SelectedText)
		Else
			' Copy selected cells to the clipboard
			Dim rg As C1.Win.C1FlexGrid.CellRange = fgGrid.Selection
			Me.CopyCellRangeToClipboard(rg, fgGrid)
		End If
	End Sub

	''' <summary>
	''' Copy the entire grid contents to the clipboard in tab-separated
	''' value (TSV) format. 
	''' </summary>
	''' <param name="fgGrid">Flexgrid object to copy</param>
	Public Sub CopyFullGridToClipboard(ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid)

		Dim rg_all As New C1.Win.C1FlexGrid.CellRange()
		' Starts at row and column 0, so fixed header rows and columns are copied along with the
		' data.
		rg_all = fgGrid.GetCellRange(0, 0, fgGrid.Rows.Count - 1, fgGrid.Cols.Count - 1)

		' Copy all cells to the clipboard
		Me.CopyCellRangeToClipboard(rg_all, fgGrid)
	End Sub

	''' <summary>
	''' Hidden rows and columns are left out entirely. Every visible row, including the last, ends
	''' with CrLf.
	''' </summary>
	Public Overridable Sub CopyCellRangeToClipboard(range As C1.Win.C1FlexGrid.CellRange, ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid)
		' Without this trim, a hidden last column would leave a trailing tab on each row, because
		' the separator test below compares against RightCol, not the last visible column.
		Me.AdjustCopyRange(range, fgGrid)

		' Copy cells to the clipboard
		Dim sb As New StringBuilder()

		For r = range.TopRow To range.BottomRow
			If fgGrid.Rows(r).Visible Then
				For c = range.LeftCol To range.RightCol
					If fgGrid.Cols(c).Visible Then

						If Me.IsSpecial(r, c, fgGrid) Then
							Me.DoSpecialAppend(r, c, sb, fgGrid)
						Else
							Me.DoStandardAppend(r, c, sb, fgGrid)
						End If

						' Add a column separator
						If c <> range.RightCol Then
							' Merged cells that are not top-left still get their tab, so fields
							' stay aligned with the visible columns.
							sb.Append(ControlChars.Tab)
						End If
					End If
				Next c
				sb.Append(ControlChars.CrLf)
			End If
		Next r

		' Stays empty only when every row in the range is hidden, and then the clipboard keeps its
		' old contents.
		If sb.Length > 0 Then
			Clipboard.SetText(sb.ToString())
		End If
	End Sub

	''' <summary>
	''' Trim hidden rows and columns from the end of the selected cell range.
	''' </summary>
	''' <param name="range">Range to adjust</param>
	''' <param name="fgGrid">Grid that contains the selection.</param>
	Protected Overridable Sub AdjustCopyRange(ByRef range As C1.Win.C1FlexGrid.CellRange, ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid)

		' Stops at TopRow and LeftCol, so at least one row and column always remain even if all
		' are hidden. The copy loop still skips them.
		While range.BottomRow > range.TopRow AndAlso Not fgGrid.Rows(range.BottomRow).Visible
			range.r2 -= 1
		End While

		While range.RightCol > range.LeftCol AndAlso Not fgGrid.Cols(range.RightCol).Visible
			range.c2 -= 1
		End While
	End Sub


	''' <summary>
	''' Standard handling for a cell.
	''' </summary>
	''' <param name="r">Row index of the cell</param>
	''' <param name="c">Column index of the cell</param>
	''' <param name="clip_text">Output string</param>
	''' <param name="fgGrid">Grid that contains the cell</param>
	Protected Overridable Sub DoStandardAppend(r As Integer, c As Integer, clip_text As StringBuilder, ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid)
		' See if the cell is part of a merged range.
		Dim rg As C1.Win.C1FlexGrid.CellRange = fgGrid.GetMergedRange(r, c)
		' Only the top-left cell of a merged range writes the value, so a merge is copied once and
		' not repeated across its cells.
		If rg.TopRow <> r OrElse rg.LeftCol <> c Then
			Return ' Skip this cell
		End If

		If fgGrid(r, c) Is Nothing Then
			Return ' Nothing to do for this cell
		End If

		' Display text is copied so that pasting can map it back to a key, since paste matches
		' against the DataMap values.
		If fgGrid.GetCellStyleDisplay(r, c).DataMap IsNot Nothing Then
			' If a data map is in effect, then write the cell display text.
			clip_text.Append(Me.TsvEncodeString(fgGrid.GetDataDisplay(r, c)))
		ElseIf fgGrid.Cols(c).DataType Is GetType(Double) Then
			' Handle number formats specially
			If IsNumeric(fgGrid.GetData(r, c).ToString()) Then
				' The "R" format round-trips, so pasting the text back gives the same Double, for
				' example 0.1 stays "0.1" rather than a rounded display form.
				clip_text.Append(CDbl(fgGrid.GetData(r, c)).ToString("R"))
			Else
				' Non-numeric content in a Double column, such as text, is copied as text.
				clip_text.Append(Me.TsvEncodeString(fgGrid.GetData(r, c).ToString()))
			End If
		Else
			' For other data types, use the underlying data object.
			clip_text.Append(Me.TsvEncodeString(fgGrid.GetData(r, c).ToString()))
		End If
	End Sub


	''' <summary>
	''' Special handling for a cell.
	''' </summary>
	''' <param name="r">Row index of the cell</param>
	''' <param name="c">Column index of the cell</param>
	''' <param name="clip_text">Output string</param>
	''' <param name="fgGrid">Grid that contains the cell</param>
	Protected Overridable Sub DoSpecialAppend(r As Integer, c As Integer, clip_text As StringBuilder, ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid)

	End Sub

	''' <summary>
	''' Give the application a chance to provide special handling
	''' for a cell.
	''' </summary>
	''' <param name="r">Row index of the cell</param>
	''' <param name="c">Column index of the cell</param>
	''' <param name="fgGrid">Grid that contains the cell</param>
	''' <returns></returns>
	Protected Overridable Function IsSpecial(r As Integer, c As Integer, ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid) As Boolean
		' No cell is special by default, so DoSpecialAppend is only reached when a subclass
		' overrides this.
		Return False
	End Function

	''' <summary>
	''' Remove any characters from an input string that would create
	''' problems when pasting into a tab-separated format.
	''' </summary>
	''' <param name="s">String to encode</param>
	''' <returns>String that is suitable to paste into a tab-separated format.</returns>
	''' <remarks>
	''' If the input string contains a tab, newline, or quote characters, then
	''' enclose the string in quotes and escape the quotes.
	''' </remarks>
	Private Function TsvEncodeString(s As String) As String
		Return DelimeterEncodeString(s, ControlChars.Tab)
	End Function

	''' <summary>
	''' Encode an input string so it can be entered into a delimited
	''' string.
	''' </summary>
	''' <param name="s">String to encode</param>
	''' <param name="delimeter">Character to use as the token separator</param>
	''' <returns>String that is suitable to paste into a delimited format.</returns>
	''' <remarks>
	''' If the input string contains a delimiter, newline, or quote characters, then
	''' enclose the string in quotes and escape the quotes.
	''' </remarks>
	Private Function DelimeterEncodeString(s As String, delimeter As Char) As String
		Dim sb As New StringBuilder(s)

		' Replace newlines with spaces
		sb.Replace(ControlChars.Cr & ControlChars.Lf, " ")

		' The CrLf pair was already turned into a space, but a lone LF still forces quoting.
		Dim needs_quotes As Boolean = (sb.ToString().IndexOfAny(New Char() {""""c, delimeter, ControlChars.Lf}) >= 0)
		If needs_quotes Then
			' Quotes are doubled before the wrapping quotes are added, otherwise those would be
			' doubled too. For example, a"b becomes "a""b".
			sb.Replace("""", """""")
			sb.Insert(0, """"c)
			sb.Append(""""c)
		End If

		Return sb.ToString()
	End Function

	''' <summary>
	''' Paste data from the clipboard into an interactive C1FlexGrid
	''' control.
	''' </summary>
	''' <param name="fgGrid">Grid to modify</param>
	''' <returns>True if the operation is successful. False otherwise.</returns>
	Public Function PasteFromClipboard(ByRef fgGrid As C1.Win.C1FlexGrid.C1FlexGrid) As Boolean

		' Place the contents of the clipboard in a 2D grid
		Dim reader As New ClipboardReader()
		' Nothing is pasted and the grid is left unchanged.
		If reader.Empty Then
			Return False
		End If

		Dim selection_range As C1.Win.C1FlexGrid.CellRange = fgGrid.Selection
		Dim visibleRows As Integer = 0, visibleCols As Integer = 0
		For r As Integer = selection_range.TopRow To selection_range.BottomRow
			If fgGrid.Rows(r).Visible Then visibleRows += 1
		Next
		For c As Integer = selection_range.LeftCol To selection_range.RightCol
			If fgGrid.Cols(c).Visible Then visibleCols += 1
		Next
		' verticalRepeats counts repeats of the clipboard block down the rows. It is set only when
		' the visible selected rows are an exact multiple of the clipboard rows. With a 1x1
		' clipboard and a 3x4 selection, verticalRepeats = 3 and horizontalRepeats = 4, filling all 12
		' cells. Any other shape pastes the block once from the top-left.
		Dim verticalRepeats As Integer = 1
		If visibleCols = 1 OrElse visibleCols Mod reader.ColumnCount = 0 Then
			If visibleRows Mod reader.RowCount = 0 Then
				verticalRepeats = visibleRows \ reader.RowCount
			End If
		End If
		Dim horizontalRepeats As Integer = 1
		If visibleRows = 1 OrElse visibleRows Mod reader.RowCount = 0 Then
			If visibleCols Mod reader.ColumnCount = 0 Then
				horizontalRepeats = visibleCols \ reader.ColumnCount
			End If
		End If

		Dim lastSetRowIndex As Integer = selection_range.TopRow
		Dim lastSetColIndex As Integer = selection_range.LeftCol
		For i As Integer = 1 To horizontalRepeats

			' Each horizontalRepeats pass starts again at the top row, one block to the right of where
			' the previous pass ended.
			lastSetRowIndex = selection_range.TopRow
			Dim c As Integer = lastSetColIndex

			For j As Integer = 1 To verticalRepeats
				For clipboard_i As Integer = 0 To reader.RowCount - 1
					' skip invisible rows
					While lastSetRowIndex < fgGrid.Rows.Count AndAlso Not fgGrid.Rows(lastSetRowIndex).Visible
						lastSetRowIndex += 1
					End While
					If lastSetRowIndex >= fgGrid.Rows.Count Then
						' Leaves only the clipboard-row loop, so clipboard rows past the grid's
						' last row are dropped.
						Exit For
					End If
					If Not fgGrid.Rows(lastSetRowIndex).AllowEditing Then
						' A non-editable row uses up the current clipboard row. That clipboard row
						' is discarded, not moved down to the next row.
						lastSetRowIndex += 1
					Else
						' Every clipboard row starts at the same column c of this pass.
						lastSetColIndex = c
						For clipboard_j As Integer = 0 To reader.ColumnCount - 1
							' skip invisible cols
							While lastSetColIndex < fgGrid.Cols.Count AndAlso Not fgGrid.Cols(lastSetColIndex).Visible
								lastSetColIndex += 1
							End While
							If lastSetColIndex >= fgGrid.Cols.Count Then
								Exit For
							End If
							If Not fgGrid.Cols(lastSetColIndex).AllowEditing Then
								' Likewise, a non-editable column discards its clipboard column
								' instead of shifting it right.
								lastSetColIndex += 1
							Else
								Dim val As String = reader(clipboard_i, clipboard_j)
								Dim ds As C1.Win.C1FlexGrid.CellStyle = fgGrid.GetCellStyleDisplay(lastSetRowIndex, lastSetColIndex)
								If ds IsNot Nothing AndAlso ds.DataMap IsNot Nothing Then
									' Cleared first, so text that matches no DataMap value leaves
									' the cell empty. With duplicate display values, the first key
									' found wins.
									fgGrid(lastSetRowIndex, lastSetColIndex) = Nothing
									Dim iter As System.Collections.IDictionaryEnumerator = ds.DataMap.GetEnumerator()
									Do While iter.MoveNext()
										Dim data As Object = iter.Current
										If ds.DataMap(data.Key).ToString() = val Then
											fgGrid(lastSetRowIndex, lastSetColIndex) = data.Key
											Exit Do
										End If
									Loop
								Else
									fgGrid(lastSetRowIndex, lastSetColIndex) = val
								End If
								lastSetColIndex += 1
							End If
						Next
						lastSetRowIndex += 1
					End If
				Next
			Next

		Next

		' The indexes point one past the last cell written, hence the -1. The selection grows to
		' cover what was actually pasted.
		fgGrid.Select(selection_range.TopRow, selection_range.LeftCol, lastSetRowIndex - 1, lastSetColIndex - 1, False)
		Return True
	End Function

End Class

#Region " class ClipboardReader "
#End Region
