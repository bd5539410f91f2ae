' Module-wide helpers that show dialogs over TopLevelForm, which callers must set first.
' WarnNoEditWithResults asks a user outside super user mode whether to continue. If they confirm,
' it clears stored results through the model set by DataModel. GetMultiEntityAddCount shows the
' add-multiple dialog and returns the count entered.
Imports System.Windows.Forms

Namespace UI
    Public Module Utilities
		Public Property TopLevelForm As Form
		Public WriteOnly Property DataModel As DbModel
			Set
				_model = value
			End Set
		End Property
		Private _model As DbModel

        Public Function WarnNoEditWithResults() As Boolean
            ' With no form to own the prompt, the edit is refused.
            If TopLevelForm Is Nothing Then Return False
            ' In super user mode there is no prompt, and results are kept.
            If Not ApplicationState.IsInSuperUserMode Then
                Dim warning_base As String = Message.WarnEditWithResults
                Dim do_continue As Boolean = System.Windows.Forms.DialogResult.Yes = System.Windows.Forms.MessageBox.Show(TopLevelForm, warning_base, System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation)
                If do_continue Then
                ' remove results from DB
                 _model.ClearResults()
                Return True
                Else
                  Return False
                End if
            Else
         Return True
        End if
        End Function

		''' <summary>
		''' Open the "add multiple [entity names]" dialog and return the number of entities to add
		''' </summary>
		Public Function GetMultiEntityAddCount(entity_name_plural As String) As Integer
			Using dlg As New frmAddMultiple(entity_name_plural)
				dlg.ShowDialog(TopLevelForm)
				' The count is read before Using disposes the dialog.
				Return dlg.NumberToAdd
			End Using
		End Function
	End Module
End Namespace
