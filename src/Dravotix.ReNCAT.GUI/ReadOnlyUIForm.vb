''' <summary>
''' Base for forms that display data but must not change it. SetStateToReadOnly clears each add,
''' cut, delete, duplicate, fill and paste flag on an OperationTargetState, and each matching
''' operation throws NotSupportedException if it is invoked anyway. Subclasses build their operation
''' state with SetStateToReadOnly so those commands appear disabled; the throwing overrides catch
''' callers that skip the state check.
''' </summary>
<System.ComponentModel.TypeDescriptionProvider(GetType(AbstractTypeDescriptionProvider(Of ReadOnlyUIForm, System.Windows.Forms.Form)))>
Public MustInherit Class ReadOnlyUIForm
    Inherits UIForm

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Only the listed flags are cleared; any other flag on the state, such as one for copying,
    ''' keeps whatever value it already had.
    ''' </summary>
    Protected Shared Sub SetStateToReadOnly(state As OperationTargetState)
        state.CanAddEntity = False
        state.CanAddMultipleEntities = False
        state.CanCut = False
        state.CanDelete = False
        state.CanDeleteEntity = False
        state.CanDuplicate = False
        state.CanFillDown = False
        state.CanFillLeft = False
        state.CanFillRight = False
        state.CanFillUp = False
        state.CanPaste = False
        state.CanPasteAsNew = False
    End Sub

    ''' <summary>
    ''' Each edit operation fails the same way, so a command that ignores the state flags surfaces
    ''' as an exception.
    ''' </summary>
    Public Overrides Sub AddEntity()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub AddMultipleEntities()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub Cut()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub Delete()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub DeleteEntity()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub Duplicate()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub FillDown()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub FillLeft()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub FillRight()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub FillUp()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub PasteAsNew()
        Throw New NotSupportedException("This window is read-only")
    End Sub

    Public Overrides Sub Paste()
        Throw New NotSupportedException("This window is read-only")
    End Sub


End Class
