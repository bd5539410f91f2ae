' Collects the user-facing texts shown in dialogs about opening and saving files, running, editing
' and results. Texts that contain {0} are templates for String.Format with the value each message
' names; the others are shown as they are. All of them are shared, writable fields, so reassigning
' one changes the text for every later caller.
Option Explicit On

Public Class Message
  ''' <summary>
  ''' Starts with two line breaks, so it reads as a paragraph appended after a specific error text
  ''' rather than as a message on its own.
  ''' </summary>
  Public Shared InitDBEngineError As String = vbNewLine & vbNewLine & "If this error continues, please reinstall the software and try again." & vbNewLine & "If the error still persists, please contact the software development team."
  ''' <summary>
  ''' {0} is the file name, shown in single quotes; the next two messages use the same convention.
  ''' </summary>
  Public Shared FileOpenNotFound As String = "'{0}' could not be found." & vbNewLine & "Please check the spelling of the file name and verify that the location is correct" & vbNewLine & vbNewLine & "If you are trying to open the file from your most recently used files on the File menu," & vbNewLine & "make sure that the file has not been renamed, moved, or deleted"
  Public Shared FileOlderVersion As String = "'{0}' is a project file from an older version of SoSAT." & vbNewLine & vbNewLine & "Do you want to convert the file to the new format now?"
  Public Shared FileReadOnly As String = "'{0}' is set to read-only." & vbNewLine & vbNewLine & "You will only be able to save changes to a new file."
  Public Shared FileDirty As String = "The current file has been changed." & vbNewLine & "Do you want to save the changes you have made?"
  Public Shared FileSaveReadOnly As String = "The current file is set to read-only and cannot be saved." & vbNewLine & "Do you want to save it as a new file?"
  Public Shared FileSaveAsReadOnly As String = "The current file is set to read-only and cannot be saved."
  ''' <summary>
  ''' {0} is the error count. The one-error variant below lets a single error read in the singular.
  ''' </summary>
  Public Shared VerifyFileSaveWithMultipleErrors As String = "There were {0} errors found while saving the file." & vbNewLine & "Do you want to save the file anyway?"
  Public Shared VerifyFileSaveWithOneError As String = "There was 1 error found while saving the file." & vbNewLine & "Do you want to save the file anyway?"
  Public Shared FileUpdateReadonly As String = "The selected file is set to read-only and cannot be saved." & vbNewLine & "Do you want to select a different name?"
  Public Shared FileClearResult As String = "All previous results will be permanently removed." & vbNewLine & "Are you sure you want to clear the results?"
  Public Shared RunMustSaveFirst As String = "The new file must be saved before running." & vbNewLine & "Do you want to save it now?"
  Public Shared RunPreviousResults As String = "The current file contains previously run results." & vbNewLine & "Are you sure you want to clear the results and run the optimization?"
  Public Shared RunTrialsExceedHundred As String = "The number of trials exceed 100." & vbNewLine & "Are you sure you want to run this many trials?"
  Public Shared RunStopWarning As String = "Interrupting the current optimization phase." & vbNewLine & "Would you like to continue to the next phase?"
  Public Shared RunFullQuitWarning As String = "Are you sure you want to quit the optimization? Results will not be saved."
  ''' <summary>
  ''' {0} is the number of places that use the row. The text ends with a question, so it suits a
  ''' yes/no dialog.
  ''' </summary>
  Public Shared EditDeleteInUse As String = "The selected row cannot be deleted " & vbNewLine & "because it is being used in {0} other location(s)." & vbNewLine & vbNewLine & "Show the location(s) where it is being used?"
  ''' <summary>
  ''' {0} counts only the additional dependent rows, not the selected row itself.
  ''' </summary>
  Public Shared ConfirmDeleteDependentData As String = "Deleting this row will also delete {0} additional rows of related data." & vbNewLine & "Delete selected row?"
  ''' <summary>
  ''' Application.ProductName is read once, when the class's shared fields are first initialized,
  ''' not each time the message is shown.
  ''' </summary>
  Public Shared NoExitWhileRunning As String = "Optimization is currently running." & vbNewLine & "You must cancel the optimization before closing " & Application.ProductName & "."
  Public Shared RowWarningTitleInUse As String = "The row you are trying to delete is being used by:"
  Public Shared ResultNoResultFound As String = "There are no result(s) found." & vbNewLine & "Please run the project then try again."
  ''' <summary>
  ''' {0} appears twice, and String.Format fills both with the same argument.
  ''' </summary>
  Public Shared ResultNoParameterSelected As String = "No <{0}> were selected." & vbNewLine & "Please select one or more <{0}>."
  Public Shared ChangeHistoryClearWarning As String = "Clearing the changes history will remove all edit history events." & vbNewLine & "You will not be able to reverse this." & vbNewLine & vbNewLine & "Do you want clear the history now?"
  Public Shared ChangeHistoryExportError As String = "Error exporting to Excel file: {0}" & vbNewLine & "Please ensure that the file is not being use by other process."
  Public Shared WarnEditWithResults As String = "Input may not be changed when results are present." & vbNewLine & "Would you like to permanently clear the results and enable editing now?"
End Class
