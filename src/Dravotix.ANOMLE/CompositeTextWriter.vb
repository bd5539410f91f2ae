''' <summary>
''' a TextWriter that dumps to multiple children
''' </summary>
Public Class CompositeTextWriter
	Inherits System.IO.TextWriter
	''' <summary>
	''' Every write is forwarded to the children in the order they were added. The list starts
	''' empty, so output is discarded until Add is called.
	''' </summary>
	Private mChildren As New List(Of System.IO.TextWriter)

	Public Sub Add(ByVal child As System.IO.TextWriter)
		mChildren.Add(child)
	End Sub

	Public Overrides ReadOnly Property Encoding As System.Text.Encoding
		Get
			' This is reported no matter what encodings the children use; each child still encodes
			' the text it receives in its own way.
			Return System.Text.Encoding.UTF8
		End Get
	End Property

	Public Overrides Sub Write(ByVal value As Char)
		For Each child As System.IO.TextWriter In mChildren
			child.Write(value)
		Next
	End Sub
	''' <summary>
	''' Only these writes are forwarded directly. Overloads that are not overridden here fall back
	''' to the base TextWriter implementation.
	''' </summary>
	Overrides Sub Write(ByVal value As String)
		For Each child As System.IO.TextWriter In mChildren
			child.Write(value)
		Next
	End Sub
	Overrides Sub WriteLine(ByVal value As String)
		For Each child As System.IO.TextWriter In mChildren
			child.WriteLine(value)
		Next
	End Sub
	Public Overrides Sub Flush()
		For Each child As System.IO.TextWriter In mChildren
			child.Flush()
		Next
	End Sub
	''' <summary>
	''' Disposing the composite also disposes every child. A writer that other code keeps using
	''' should therefore not be added as a child.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			For Each child As System.IO.TextWriter In mChildren
				child.Dispose()
			Next
		End If
		MyBase.Dispose(disposing)
	End Sub
End Class
