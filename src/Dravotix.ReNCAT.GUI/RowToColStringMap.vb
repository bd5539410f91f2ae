' Presents a table's row lookup as a non-generic dictionary from integer row key to one column's
' value, for use as a display map. The constructor picks that column and builds a RowSorter.
' Enumeration, Keys and Values each rebuild a SortedDictionary of key to string, ordered by the
' SortOrder column when the table has one and by key otherwise. Add, Remove, Clear and the Item
' setter write straight to the dictionary returned by the table's Lookups property.
Imports DBEngine

Public Class RowToColStringMap
	Implements IDictionary
	Private mLookup As IDictionary(Of Int32, DBRow)

	Private Class RowSorter
		Implements IComparer(Of Int32)
		Private mLookups As IDictionary(Of Int32, DBRow)
		Private mUseSortOrder As Boolean

		Public Sub New(ByVal table As DBTable)
			mLookups = table.Lookups
			mUseSortOrder = table.Columns.ContainsName("SortOrder")
		End Sub

		Public Function Compare(x As Integer, y As Integer) As Integer Implements IComparer(Of Integer).Compare
			If mUseSortOrder Then
				' Two rows with the same SortOrder are ordered by row key, so distinct keys
				' never compare as equal.
				Dim result As Integer = CInt(mLookups(x)("SortOrder")).CompareTo(CInt(mLookups(y)("SortOrder")))
				' SortedDictionary treats a zero comparison as a duplicate key, and Add would then
				' throw, so this tie-break is required. Example: keys 7 and 3, both with SortOrder
				' 1, put 3 before 7.
				If result = 0 Then result = x.CompareTo(y)
				Return result
			Else
				Return x.CompareTo(y)
			End If
		End Function
	End Class

	Private mRowSorter As RowSorter

	Private mColIndex As Integer

	Public Sub New(ByVal table As DBTable, ByVal main_table As DBTable)
		mLookup = table.Lookups
		mRowSorter = New RowSorter(table)
		' The display column is the Name column if there is one, else the first text column in
		' column order, else the primary key. Example: with columns ID (key), Code (text) and
		' Notes (text), Code is chosen.
		If table.Columns.ContainsName("Name") Then
			mColIndex = table.Columns("Name").Index
		Else
			mColIndex = table.PrimaryKeyIndex
			For Each col In table.Columns
				If col.DataType = DBEngine.eDBType.gText Then
					mColIndex = col.Index
					Exit For
				End If
			Next

		End If
	End Sub

	Public Property [Item](ByVal key As Object) As Object Implements System.Collections.IDictionary.Item
		Get
			' A missing key yields Nothing instead of an exception. The key is converted with
			' CInt, so it must be numeric, and the raw cell value is returned rather than its
			' string form.
			If mLookup.ContainsKey(CInt(key)) Then
				Return mLookup(CInt(key))(mColIndex)
			Else
				Return Nothing
			End If
		End Get
		Set(value As Object)
			' Unlike the getter, this does not convert the key with CInt, and the value is stored
			' as a row, not as display text.
			CType(mLookup, IDictionary)(key) = value
		End Set
	End Property

	''' <summary>
	''' Sets or gets the index of the column to use as the source of the ToString value.
	''' </summary>
	''' <value>An integer containing the column index.</value>
	Public Property ColumnIndex() As Integer
		Get
			Return mColIndex
		End Get
		Set(ByVal value As Integer)
			mColIndex = value
		End Set
	End Property

	Public Sub CopyTo(array As System.Array, index As Integer) Implements System.Collections.ICollection.CopyTo
		CType(mLookup, ICollection).CopyTo(array, index)
	End Sub

	Public ReadOnly Property Count As Integer Implements System.Collections.ICollection.Count
		Get
			Return mLookup.Count
		End Get
	End Property

	Public ReadOnly Property IsSynchronized As Boolean Implements System.Collections.ICollection.IsSynchronized
		Get
			Return CType(mLookup, ICollection).IsSynchronized
		End Get
	End Property

	Public ReadOnly Property SyncRoot As Object Implements System.Collections.ICollection.SyncRoot
		Get
			Return CType(mLookup, ICollection).SyncRoot
		End Get
	End Property

	Public Sub Add(key As Object, value As Object) Implements System.Collections.IDictionary.Add
		mLookup.Add(CInt(key), DirectCast(value, DBRow))
	End Sub

	Public Sub Clear() Implements System.Collections.IDictionary.Clear
		mLookup.Clear()
	End Sub

	Public Function Contains(key As Object) As Boolean Implements System.Collections.IDictionary.Contains
		Return mLookup.ContainsKey(CInt(key))
	End Function

	Public Function GetEnumerator() As System.Collections.IDictionaryEnumerator Implements System.Collections.IDictionary.GetEnumerator
		Return CreateSortedDictionary.GetEnumerator
	End Function

	Public ReadOnly Property IsFixedSize As Boolean Implements System.Collections.IDictionary.IsFixedSize
		Get
			Return CType(mLookup, IDictionary).IsFixedSize
		End Get
	End Property

	Public ReadOnly Property IsReadOnly As Boolean Implements System.Collections.IDictionary.IsReadOnly
		Get
			Return CType(mLookup, IDictionary).IsReadOnly
		End Get
	End Property

	Public ReadOnly Property Keys As System.Collections.ICollection Implements System.Collections.IDictionary.Keys
		Get
			Return CreateSortedDictionary().Keys
		End Get
	End Property

	Public Sub Remove(key As Object) Implements System.Collections.IDictionary.Remove
		CType(mLookup, IDictionary).Remove(key)
	End Sub

	Public ReadOnly Property Values As System.Collections.ICollection Implements System.Collections.IDictionary.Values
		Get
			Return CreateSortedDictionary.Values
		End Get
	End Property

	Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return CreateSortedDictionary.GetEnumerator
	End Function

	Private Function CreateSortedDictionary() As SortedDictionary(Of Int32, String)
		' Rebuilt on every call, so the sorted views are snapshots: later changes to the table do
		' not show in them, and each call costs a full sort.
		Dim sorted_dic As New SortedDictionary(Of Int32, String)(mRowSorter)
		For Each kvp In mLookup
			sorted_dic.Add(kvp.Key, CStr(kvp.Value(mColIndex)))
		Next

		Return sorted_dic
	End Function
End Class
