' Declares, for one partial part of the main MDI form, private WithEvents fields holding tool
' strip menu items and tool strip buttons. Because each field is WithEvents, any method of the
' class whose Handles clause names one of them is attached to that object's events. Assigning a
' new object to a field moves those handlers from the old object to the new one.
Imports Microsoft.VisualBasic
Imports System.IO.StringReader
Imports Dravotix.Models
Imports Dravotix.Models.Analysis
Imports Dravotix.Models.Analysis.MonteCarlo
Imports Dravotix.ExceptionServices
Imports Dravotix.GUI.Charts
Imports Dravotix.ReNCAT
Imports Dravotix.ReNCAT.JEGA
Imports Dravotix.ReNCAT.Exceptions
Imports Dravotix.ReNCAT.ANOMLE
Imports C1.Win.C1Command
Imports ChartFX.WinForms
Imports ChartFX.WinForms.Adornments

Partial Public Class frmMainMDI
    Inherits System.Windows.Forms.Form

#Region "Variables "


    ''' <summary>
    ''' Each field starts as Nothing. Its Handles-bound handlers fire only after an instance is
    ''' assigned. Setting a field back to Nothing detaches them.
    ''' </summary>
    Private WithEvents tsWindowPrevious As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsEditDelete As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsProjectRun As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsProjectSingleStep As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsProjectPause As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsbWindowsPrevious As System.Windows.Forms.ToolStripButton
    Private WithEvents tsProjectClearResults As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsEditFind As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsEditFindNext As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsFileClose As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These three fields carry the tsb prefix but are typed ToolStripMenuItem, not
    ''' ToolStripButton. Handlers bound to them receive menu item senders, and they sit beside the
    ''' ts-prefixed tsViewBoth, tsViewChartOnly and tsViewGridOnly of the same type.
    ''' </summary>
    Private WithEvents tsbViewBoth As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsbViewGridOnly As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsbViewChartOnly As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' From here the types mix again. tsbViewStackChart and tsbViewLegend are ToolStripButton,
    ''' while tsViewBoth, tsViewChartOnly and tsViewGridOnly are ToolStripMenuItem.
    ''' </summary>
    Private WithEvents tsbViewStackChart As System.Windows.Forms.ToolStripButton
    Private WithEvents tsViewBoth As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsViewChartOnly As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsViewGridOnly As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsbViewLegend As System.Windows.Forms.ToolStripButton
    Private WithEvents tsFillDown As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsFillUp As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsProjectRunDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsFillRight As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents tsFillLeft As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripButton and a ToolStripMenuItem are declared for warm run, as for run, pause and
    ''' single step. Each is a separate object, so a handler reacts to both only if its Handles
    ''' clause lists both.
    ''' </summary>
    Private WithEvents tsbProjectWarmRun As System.Windows.Forms.ToolStripButton
    Private WithEvents tsProjectWarmRun As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The fields from here to the end are all ToolStripButton, so code casting a sender from any
    ''' of them must cast to that type.
    ''' </summary>
    Private WithEvents tsbFileOpen As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbFileSave As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbFilePrint As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbEditCut As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbEditCopy As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbEditPaste As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbHelp As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbWindowsNext As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbFilter As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbFilterSelection As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbEditDeleteRow As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbEditUndo As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbEditRedo As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbProjectRun As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbProjectPause As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbProjectSingleStep As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbFileClose As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbViewChart3D As System.Windows.Forms.ToolStripButton
    Private WithEvents tsbFileNew As System.Windows.Forms.ToolStripButton

#End Region

End Class
