Imports Microsoft.VisualBasic.FileIO

Imports System.io
Imports Dravotix.ReNcat


'** class frmMainMDI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMainMDI
    Inherits System.Windows.Forms.Form

    ' **************************************************************
    ' public variable declaration  

    ' private variable declaration

    'used to map a task toolbar button back to the form
    ''' <summary>
    ''' This starts as FormWindowState.Normal, the enum's zero value, until a state is stored.
    ''' </summary>
    Private meMDIWindowState As FormWindowState
    ' used for MDI parent/child shake


    'used to track version number

    ''' <summary>
    ''' A FileStream holds its operating-system handle, and whatever sharing mode it was opened
    ''' with, until it is closed or disposed. Dropping or replacing this reference without disposing
    ''' it leaves the handle open until finalization.
    ''' </summary>
    Private moFileLock As System.IO.FileStream

    ''' <summary>
    ''' Components placed in this container are disposed when the container is disposed. It stays
    ''' Nothing until something creates it, so code touching it must allow for that.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

End Class
'*** end of file frmMainMDI.vb **************************************************************************************
