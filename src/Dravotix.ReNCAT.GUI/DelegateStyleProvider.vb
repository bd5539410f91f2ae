''' <summary>
''' Wraps a delegate as an IStyleProvider, so ProvideStyle returns whatever the constructor's
''' delegate returns for the key.
''' </summary>
Public Class DelegateStyleProvider
	Implements IStyleProvider
	Private _styleDelegate As Func(Of Object, DisplayStyle)


	Public Sub New(style_delegate As Func(Of Object, DisplayStyle))
		_styleDelegate = style_delegate
	End Sub

	Public Function ProvideStyle(rkey As Object) As DisplayStyle Implements IStyleProvider.ProvideStyle
		Return _styleDelegate(rkey)
	End Function
End Class
