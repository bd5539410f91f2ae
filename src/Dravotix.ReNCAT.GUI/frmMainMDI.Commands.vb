' Implements the main MDI window's menu, toolbar, drag-drop and navigation handlers, and the file
' lifecycle they drive. Most edit and view commands act on the active MDI child cast to UIForm and
' do nothing when no child is active. New, open and close all go through FileClose first, so a
' dirty model is offered for saving before it is replaced. The flags mbHasFile and mbNewFile,
' together with ApplicationState.RunState, record whether a model is loaded and whether it has
' ever been saved. Save, the menus and the title all read these flags.
Option Explicit On

Imports System.Reflection
Imports System.IO
Imports Dravotix.ReNCAT.SolverInterface
Imports Dravotix.MADS.ApplicationUtils.Validation
Imports System.ComponentModel.ComponentResourceManager

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports MADS.ApplicationUtils.Exports
Imports Newtonsoft.Json

Partial Public Class frmMainMDI
   Inherits System.Windows.Forms.Form

#Region " Main Window/Menu Event Handlers "
   ''' <summary>
   ''' Rebuilds the shared C1FlexGrid style strings for input and result grids, then the shared row
   ''' height. The style strings take their size and family from My.Settings. The row height takes
   ''' its size from fSize. Each style string is a tab-separated list of Name{...} entries, and its
   ''' &lt;TYPE&gt; and &lt;FSIZE&gt; placeholders are filled in below.
   ''' </summary>
   Public Sub FontSetSize(ByVal fSize As Single)

      ' An empty saved font family falls back to the global grid family, and that value is written
      ' back to the settings so later reads agree.
      If My.Settings.StyleFontType = "" Then My.Settings.StyleFontType = GlobalVariables.gGridFontFamily

      ' If someone comes back to the theme page and resets the fonts, then it resets to the defaults, not the values in this routine.
      ' These styles will default to whatever is in my.settings.   
      GlobalVariables.gGridStyleInput = "Normal{Font:<TYPE>, <FSIZE>pt;Margins:0, 0, 0, 0;}" &
                            vbTab & "Alternate{BackColor:250,250,253;}" &
                            vbTab & "Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterCenter;WordWrap:True;Border:Flat,1,ControlDark,Both;BackgroundImageLayout:TileStretch;}" &
                            vbTab & "Editor{Font:Microsoft Sans Serif, <FSIZE>pt, style=Bold;BackColor:Azure;ForeColor:RoyalBlue;}" &
                            vbTab & "Search{BackColor:Highlight;ForeColor:HighlightText;}" &
                            vbTab & "Frozen{}" &
                            vbTab & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" &
                            vbTab & "SelectedRowHeader{BackColor:255,213,141;Border:Flat,1,242,149,54,Both;}" &
                            vbTab & "SelectedColumnHeader{BackColor:246,207,134;Border:Flat,1,242,149,54,Both;}" &
                            vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" &
                            vbTab & "Subtotal0{ForeColor:RoyalBlue;}" &
                            vbTab & "Subtotal1{ForeColor:Black;}" &
                            vbTab & "Subtotal2{ForeColor:SeaGreen;}" &
                            vbTab & "Subtotal3{ForeColor:SaddleBrown;}" &
                            vbTab & "Subtotal4{ForeColor:ControlDarkDark;}" &
                            vbTab & "Subtotal5{BackColor:WhiteSmoke;}" &
                            vbTab & "ErrorCell{BackColor:Info;}" &
                            vbTab & "GrayedOut{BackColor:Control;ForeColor:ControlDark;}"
      ' CStr uses the current culture, so the size text follows the machine's number format. For
      ' example, 9.75 may come out as "9,75".
      GlobalVariables.gGridStyleInput = GlobalVariables.gGridStyleInput.Replace("<FSIZE>", CStr(My.Settings.StyleFontSize))
      GlobalVariables.gGridStyleInput = GlobalVariables.gGridStyleInput.Replace("<TYPE>", My.Settings.StyleFontType)

      ' The input Editor entry keeps a fixed font family and takes only the size. This result
      ' Editor entry takes both the family and the size.
      GlobalVariables.gGridStyleResult = "Normal{Font:<TYPE>, <FSIZE>pt;Margins:1, 1, 0, 0;TextAlign:GeneralCenter;}" &
                              vbTab & "Alternate{BackColor:250,250,253;}" &
                              vbTab & "Fixed{Font:<TYPE>, <FSIZE>pt, style=Bold;BackColor:GradientInactiveCaption;ForeColor:10, 100, 190;WordWrap:True;Border:Flat,1,LightSteelBlue,Both;BackgroundImage:AAEAAAD/////AQAAAAAAAAAMAgAAAFFTeXN0ZW0uRHJhd2luZywgVmVyc2lvbj0yLjAuMC4wLCBDdWx0dXJlPW5ldXRyYWwsIFB1YmxpY0tleVRva2VuPWIwM2Y1ZjdmMTFkNTBhM2EFAQAAABVTeXN0ZW0uRHJhd2luZy5CaXRtYXABAAAABERhdGEHAgIAAAAJAwAAAA8DAAAAAQEAAAKJUE5HDQoaCgAAAA1JSERSAAAADAAAAB4IAgAAAJcJaCAAAAABc1JHQgCuzhzpAAAABGdBTUEAALGPC/xhBQAAACBjSFJNAAB6JgAAgIQAAPoAAACA6AAAdTAAAOpgAAA6mAAAF3CculE8AAAAf0lEQVQ4T4XCVxaCQBREwXb/KzQjSJAc5k0APlzCrVOXa+6EboXDun8d1qM0rGdpWK/KsN61x8pqj5U1Huvz81h5G7CKNmB9u4BV9hGrGiJWPUSsZoxY7ZSwujlh9UvCGpaENa4Ja9p2rNntWIvtWKsdWJs/sFw4sCycWBZP/Ac1yNHSS3axkgAAAABJRU5ErkJgggs=;BackgroundImageLayout:TileStretch;}" &
                              vbTab & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" &
                              vbTab & "Editor{Font:<TYPE>, <FSIZE>pt, style=Bold;BackColor:Azure;ForeColor:RoyalBlue;}" &
                              vbTab & "Frozen{}" &
                              vbTab & "Search{BackColor:53, 132, 227;ForeColor:HighlightText;}" &
                              vbTab & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" &
                              vbTab & "SelectedRowHeader{BackColor:255,213,141;Border:Flat,1,242,149,54,Both;}" &
                              vbTab & "SelectedColumnHeader{BackColor:246,207,134;Border:Flat,1,242,149,54,Both;}" &
                              vbTab & "GrandTotal{BackColor:Black;ForeColor:White;}" &
                              vbTab & "SpacerRow{BackColor:GradientInactiveCaption;Border:Flat,1,LightSteelBlue,Horizontal;}" &
                              vbTab & "Subtotal0{ForeColor:RoyalBlue;}" &
                              vbTab & "Subtotal1{ForeColor:Black;}" &
                              vbTab & "Subtotal2{ForeColor:SeaGreen;}" &
                              vbTab & "Subtotal3{ForeColor:SaddleBrown;}" &
                              vbTab & "Subtotal4{ForeColor:Red;}" &
                              vbTab & "Subtotal5{ForeColor:ControlDarkDark;}" &
                              vbTab & "RowFilters{BackColor:239, 243, 250;ForeColor:Firebrick;Border:Fillet,1,Black,Both;}" &
                            vbTab & "Statistics{BackColor:GradientInactiveCaption;ForeColor:10, 100, 190;}" &
                                vbTab & "ErrorCell{BackColor:Info;}"
      ' Both placeholders are replaced for every occurrence, so the Normal, Fixed and Editor
      ' entries all receive the same size.
      GlobalVariables.gGridStyleResult = GlobalVariables.gGridStyleResult.Replace("<FSIZE>", CStr(My.Settings.StyleFontSize))
      GlobalVariables.gGridStyleResult = GlobalVariables.gGridStyleResult.Replace("<TYPE>", My.Settings.StyleFontType)

      ' The Graphics object is disposed by Using. It only lives long enough to measure text at the
      ' form's resolution.
      Using c As Graphics = Me.CreateGraphics
         ' Compensate for font border with 3. Fixes clipping at higher fonts
         GlobalVariables.gGridRowHeight = CInt(CType(c.MeasureString("Ty", New Font("Microsoft Sans Serif", fSize)).Height + 3, Double))
      End Using


   End Sub

   ''' <summary>
   ''' Pushes the rebuilt styles to every open child. Each MDI child must be a UIForm, because the
   ''' loop variable's type forces that cast.
   ''' </summary>
   Public Sub FontUpdateDisplay()
      For Each Form As UIForm In Me.MdiChildren
         Form.AdjustThemeStyle()
      Next

   End Sub

   Private Sub tsHelpAbout_Click(sender As Object, e As EventArgs) Handles tsHelpAbout.Click
      ' Get about box
      Dim oAbout = New frmAbout() With {
         .Owner = Me
      }

      ' Display dialog
      oAbout.ShowDialog()
   End Sub
   ''' <summary>
   ''' Opens the user guide through the shell, so the system's default handler for that file type is
   ''' used. The guide is expected next to the executing assembly.
   ''' </summary>
   Private Sub tsHelpUserGuide_Click(sender As Object, e As EventArgs) Handles tsHelpUserGuide.Click
      System.Diagnostics.Process.Start(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), GlobalSettings.UserGuideFile))
   End Sub

   ''' <summary>
   ''' Super-user mode is dropped whenever a model is replaced or closed. The pattern detector
   ''' toggles it back on.
   ''' </summary>
   Private Sub msFileNew_Click(sender As Object, e As EventArgs) _
         Handles tsFileNew.Click, tsbFileNew.Click
      ApplicationState.IsInSuperUserMode = False ' we reset the super-user status
      ' Create new file
      FileNew()
   End Sub

   Private Sub msFileOpen_Click(sender As Object, e As EventArgs) Handles tsFileOpen.Click, tsbFileOpen.Click
      ' clear the super-user status before opening a new file
      ApplicationState.IsInSuperUserMode = False

      ' The name is cleared so the dialog does not suggest the previously chosen file.
      FileOpenDlg.FileName = ""
      ' Check result of dialog box
      If (FileOpenDlg.ShowDialog(Me) = DialogResult.OK) Then
         FileOpen(FileOpenDlg.FileName)
      End If
   End Sub

   Private Sub msFileClose_Click(sender As Object, e As EventArgs) Handles tsFileClose.Click, tsbFileClose.Click
      ApplicationState.IsInSuperUserMode = False ' we reset the super-user status
      FileClose()
   End Sub

   ''' <summary>
   ''' A model created by FileNew has no path yet, so its first save must go through Save As.
   ''' </summary>
   Private Sub msFileSave_Click(sender As Object, e As EventArgs) Handles tsFileSave.Click, tsbFileSave.Click
      If mbNewFile Then
         FileSaveAs()
      Else
         FileSave()
      End If
   End Sub

   Private Sub msFileSaveAs_Click(sender As Object, e As EventArgs) Handles tsFileSaveAs.Click
      FileSaveAs()
   End Sub

   Private Sub msFileExport_Click(sender As Object, e As EventArgs) Handles tsFileExport.Click
      ExportData()
   End Sub

   ''' <summary>
   ''' A missing MRU file is handled by FileOpen, which also removes that entry from the list.
   ''' </summary>
   Private Sub MRUClick(sFilePath As String) Handles moAppSetting.MRUClick
      FileOpen(sFilePath)
   End Sub

   Private Sub msFileProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsFileProperties.Click
      ' Forward file path to file properties form
      FileProperties.DisplayFileProperties(msFilePath)
   End Sub

   Private Sub msFileExit_Click(sender As Object, e As EventArgs) Handles tsFileExit.Click
      Me.Close()
   End Sub

   Private Sub frmMainMDI_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
      ' Only the first dropped file is opened. Any other dropped files are ignored.
      Dim fPath As String = e.Data.GetData("FileDrop", False)(0)
      FileOpen(fPath)
   End Sub

   ''' <summary>
   ''' Offering Copy only for file drops makes the DragDrop handler receive file-drop data only.
   ''' </summary>
   Private Sub frmMainMDI_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
      If (e.Data.GetDataPresent(DataFormats.FileDrop)) Then
         e.Effect = DragDropEffects.Copy
      Else
         e.Effect = DragDropEffects.None
      End If
   End Sub

   Private Sub tsFilterSelection_Click(sender As Object, e As EventArgs) Handles tsbFilterSelection.Click
      ' DirectCast of Nothing yields Nothing, so the check below covers the case where no child
      ' window is active.
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.FilterSelected()
      End If
   End Sub

   Private Sub tsFilter_Click(sender As Object, e As EventArgs) Handles tsbFilter.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.RemoveFilters()
      End If
   End Sub

   Private Sub msEditAddRow_Click(sender As Object, e As EventArgs) Handles tsEditAddRow.Click, tsbEditAddRow.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.AddEntity()
      End If
   End Sub

   Private Sub msEditAddMultipleRows_Click(sender As Object, e As EventArgs) Handles tsEditAddMultipleRows.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.AddMultipleEntities()
      End If
   End Sub

   Private Sub tsEditQuickAdd_Click(sender As Object, e As EventArgs) Handles tsEditQuickAdd.Click

   End Sub

   Private Sub msEditDeleteRow_Click(sender As Object, e As EventArgs) Handles tsEditDeleteRow.Click, tsbEditDeleteRow.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.DeleteEntity()
      End If
   End Sub

   Private Sub msEditCut_Click(sender As Object, e As EventArgs) Handles tsEditCut.Click, tsbEditCut.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.Cut()
      End If
   End Sub
   Private Sub msEditCopy_Click(sender As Object, e As EventArgs) Handles tsEditCopy.Click, tsbEditCopy.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.Copy()
      End If
   End Sub
   Private Sub msEditPaste_Click(sender As Object, e As EventArgs) Handles tsEditPaste.Click, tsbEditPaste.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.Paste()
      End If
   End Sub
   Private Sub msEditInsert_Click(sender As Object, e As EventArgs) Handles tsEditInsert.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.PasteAsNew()
      End If
   End Sub
   Private Sub msEditDelete_Click(sender As Object, e As EventArgs) Handles tsEditDelete.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.Delete()
      End If
   End Sub

   Private Sub msEditSelectAll_Click(sender As Object, e As EventArgs) Handles tsEditSelectAll.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.SelectAll()
      End If
   End Sub

#Region "Drag Fill Mean"
   Private Sub msFillDown_Click(sender As Object, e As EventArgs) Handles tsFillDown.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.FillDown()
      End If
   End Sub
   Private Sub msFillUp_Click(sender As Object, e As EventArgs) Handles tsFillUp.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.FillUp()
      End If
   End Sub
   Private Sub msFillRight_Click(sender As Object, e As EventArgs) Handles tsFillRight.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.FillRight()
      End If
   End Sub
   Private Sub msFillLeft_Click(sender As Object, e As EventArgs) Handles tsFillLeft.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.FillLeft()
      End If
   End Sub
#End Region

   Private Sub msEditFind_Click(sender As Object, e As EventArgs) Handles tsEditFind.Click

   End Sub

   Private Sub msEditFindNext_Click(sender As Object, e As EventArgs) Handles tsEditFindNext.Click

   End Sub

   Private Sub msEditReplace_Click(sender As Object, e As EventArgs) Handles tsEditReplace.Click
   End Sub

   Private Sub msEditDuplicateRow_Click(sender As Object, e As EventArgs) Handles tsEditDuplicateRow.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.Duplicate()
      End If
   End Sub

   ''' <summary>
   ''' The elapsed time is measured in ticks of 100 nanoseconds and then converted to milliseconds.
   ''' For example, 25,000,000 ticks shows 2500.
   ''' </summary>
   Private Sub msEditUndo_Click(sender As Object, e As EventArgs) Handles tsEditUndo.Click, tsbEditUndo.Click
      Dim oTime = Now.Ticks

      ' Display wait cursor with update display
      Me.Cursor = Cursors.WaitCursor
      sbMain.Text = "Undoing events..."
      ' DoEvents lets the wait cursor and status text paint before the blocking undo starts.
      Application.DoEvents()

      ' suppress unnecessary refresh actions during multiple undo events
      SetGridRedrawForAllChild(False)

      'Do the Undo
      moDataSet.UndoLastChange()

      ' Redraw must be turned back on after the undo, or the child grids stay frozen. The undo
      ' runs between the off and on calls so that changes to several grids repaint only once.
      SetGridRedrawForAllChild(True)

      sbTime.Text = $"Undo time: {(Now.Ticks - oTime) / TimeSpan.TicksPerMillisecond}"
      ' Display ready cursor
      sbMain.Text = "Ready"
      ' Undo availability and child state may have changed, so the menu enablement is refreshed
      ' before the cursor is restored.
      UpdateChildMenuState()
      Me.Cursor = Cursors.Default
   End Sub

   ''' <summary>
   ''' Mirrors the undo handler step for step. Only the dataset call and the status text differ.
   ''' </summary>
   Private Sub msEditRedo_Click(sender As Object, e As EventArgs) Handles tsEditRedo.Click, tsbEditRedo.Click
      Dim oTime = Now.Ticks

      ' Display wait cursor with update display
      Me.Cursor = Cursors.WaitCursor
      sbMain.Text = "Redoing events..."
      Application.DoEvents()

      ' suppress unnecessary refresh actions during multiple redo events
      SetGridRedrawForAllChild(False)

      'Do the Redo
      moDataSet.RedoLastEvent()

      ' Redraw is restored before the menu refresh, just as in undo.
      SetGridRedrawForAllChild(True)

      sbTime.Text = $"Redo time: {(Now.Ticks - oTime) / TimeSpan.TicksPerMillisecond}"
      ' Display ready cursor
      sbMain.Text = "Ready"
      UpdateChildMenuState()
      Me.Cursor = Cursors.Default
   End Sub
   ''' <summary>
   ''' The menu item's Checked state, already toggled by the click, is the source of truth for
   ''' visibility.
   ''' </summary>
   Private Sub msToolbar_Click(sender As Object, e As EventArgs) Handles tsToolbar.Click
      ToolMain.Visible = tsToolbar.Checked
   End Sub
   Private Sub msStatusBar_Click(sender As Object, e As EventArgs) Handles tsStatusBar.Click
      StatusMain.Visible = tsStatusBar.Checked
   End Sub

   ''' <summary>
   ''' Checking the item shows the tab through ShowTab. Unchecking only hides the tab and leaves its
   ''' contents intact.
   ''' </summary>
   Private Sub msViewErrors_Click(sender As Object, e As EventArgs) Handles tsViewErrors.Click
      If tsViewErrors.Checked Then
         ShowTab(tbPageError)
      Else
         tbPageError.TabVisible = False
      End If
   End Sub

   Private Sub msViewChangeHistory_Click(sender As Object, e As EventArgs) Handles tsViewChangeHistory.Click
      If tsViewChangeHistory.Checked Then
         ShowTab(tbEditHistory)
      Else
         tbEditHistory.TabVisible = False
      End If
   End Sub

   Private Sub msViewDiagnosticResults_Click(sender As Object, e As EventArgs) Handles tsViewDiagnosticResults.Click
      If tsViewDiagnosticResults.Checked Then
         ShowTab(tbDiagnostic)
      Else
         tbDiagnostic.TabVisible = False
      End If
   End Sub

   ''' <summary>
   ''' The wait cursor and status text are shown even when no child is active. In that case only the
   ''' resize call is skipped.
   ''' </summary>
   Private Sub tsViewAutoSizeColumn_Click(sender As Object, e As EventArgs) Handles tsbViewAutoSizeColumn.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      ' Display wait cursor with update display
      Me.Cursor = Cursors.WaitCursor
      sbMain.Text = "Auto Sizing Columns..."
      Application.DoEvents()

      ' Resize columns
      If Not (oChildForm Is Nothing) Then
         oChildForm.AutoResizeColumns()
      End If

      ' Display ready cursor
      sbMain.Text = "Ready"
      Me.Cursor = Cursors.Default
   End Sub

   Private Sub msWindowsCascade_Click(sender As Object, e As EventArgs) Handles tsWindowsCascade.Click
      LayoutMdi(MdiLayout.Cascade)
   End Sub
   Private Sub msWindowsTileHorizontally_Click(sender As Object, e As EventArgs) Handles tsWindowsTileHorizontally.Click
      LayoutMdi(MdiLayout.TileHorizontal)
   End Sub
   Private Sub msWindowsTileVertically_Click(sender As Object, e As EventArgs) Handles tsWindowsTileVertically.Click
      LayoutMdi(MdiLayout.TileVertical)
   End Sub
   ''' <summary>
   ''' First finds the active child's index by scanning MdiChildren, then steps forward with
   ''' wrap-around to the next visible child. For example, with three children and the active one at
   ''' index 2, currIndex becomes 3 and 3 Mod 3 selects index 0.
   ''' </summary>
   Private Sub msWindowsNext_Click(sender As Object, e As EventArgs) Handles tsWindowsNext.Click, tsbWindowsNext.Click
      Dim oCurr As Form = Me.ActiveMdiChild
      Dim index As Integer = 0
      Dim searching As Boolean = True
      For i As Integer = 0 To MdiChildren.Length - 1
         ' When the active child is not found, index stays 0 and the search starts after the first
         ' child.
         If oCurr.Equals(MdiChildren(i)) Then
            index = i
         End If
      Next

      Dim currIndex As Integer = index
      ' Hidden children, such as those hidden by Close All, are skipped.
      While searching
         currIndex += 1
         index = currIndex Mod MdiChildren.Length
         If MdiChildren(index).Visible Then
            MdiChildren(index).Activate()
            searching = False
         End If
      End While

   End Sub
   ''' <summary>
   ''' Steps backward with wrap-around. For example, from index 0, currIndex becomes -1, which is
   ''' reset to Length-1, so with three children index 2 is activated.
   ''' </summary>
   Private Sub msWindowPrevious_Click(sender As Object, e As EventArgs) Handles tsWindowPrevious.Click, tsbWindowsPrevious.Click
      Dim oCurr As Form = Me.ActiveMdiChild
      Dim index As Integer = 0
      Dim searching As Boolean = True
      For i As Integer = 0 To MdiChildren.Length - 1
         If oCurr.Equals(MdiChildren(i)) Then
            index = i
         End If
      Next

      Dim currIndex As Integer = index
      While searching
         currIndex -= 1
         If currIndex < 0 Then
            currIndex = MdiChildren.Length - 1
         End If
         ' currIndex is already within 0 to Length-1 here, so the Mod leaves it unchanged.
         index = currIndex Mod MdiChildren.Length
         If MdiChildren(index).Visible Then
            MdiChildren(index).Activate()
            searching = False
         End If
      End While
   End Sub
   ''' <summary>
   ''' Children are hidden rather than closed, so their state survives and window navigation can
   ''' skip them. Only FileClose actually closes and removes them.
   ''' </summary>
   Private Sub msWindowsCloseAll_Click(sender As Object, e As EventArgs) Handles tsWindowsCloseAll.Click
      For Each ChildForm As Form In Me.MdiChildren
         ChildForm.Visible = False
      Next
      UpdateMainMenu(False)
   End Sub

   ''' <summary>
   ''' One handler serves both the menu and toolbar variants of the three view styles. The sender
   ''' identifies which style was picked.
   ''' </summary>
   Private Sub tsViewGridBoth_Click(sender As Object, e As EventArgs) Handles tsViewGridOnly.Click, tsViewBoth.Click, tsViewChartOnly.Click, tsbViewBoth.Click, tsbViewChartOnly.Click, tsbViewGridOnly.Click
      Dim eStyle As eResultViewStyle
      Dim oChildForm As UIForm

      ' Or evaluates both comparisons, which is harmless here because both are plain reference
      ' tests.
      If sender Is tsbViewBoth Or sender Is tsViewBoth Then
         eStyle = eResultViewStyle.BothChartAndGrid
      ElseIf sender Is tsbViewChartOnly Or sender Is tsViewChartOnly Then
         eStyle = eResultViewStyle.ChartOnly
      ElseIf sender Is tsbViewGridOnly Or sender Is tsViewGridOnly Then
         eStyle = eResultViewStyle.GridOnly
      End If

      oChildForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.ResultViewType = eStyle
      End If

      ' The menu check marks are re-derived from the child's new state rather than toggled
      ' locally.
      UpdateChildMenuState()
   End Sub

   ''' <summary>
   ''' The legend and chart handlers below all flip a child property and then resync the menus from
   ''' the child.
   ''' </summary>
   Private Sub tsViewLegend_Click(sender As Object, e As EventArgs) Handles tsbViewLegend.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.ShowLegend = Not oChildForm.ShowLegend
      End If

      UpdateChildMenuState()
   End Sub
   Private Sub tsViewChartToolbar_Click(sender As Object, e As EventArgs) Handles tsbViewChartToolbar.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.ShowChartToolbar = Not oChildForm.ShowChartToolbar
      End If

      UpdateChildMenuState()
   End Sub
   Private Sub tsViewChart3D_Click(sender As Object, e As EventArgs) Handles tsbViewChart3D.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.ShowChart3D = Not oChildForm.ShowChart3D
      End If

      UpdateChildMenuState()
   End Sub
   Private Sub tsViewChartClustered_Click(sender As Object, e As EventArgs) Handles tsbViewChartClustered.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.ShowChartClustered = Not oChildForm.ShowChartClustered
      End If

      UpdateChildMenuState()
   End Sub
   Private Sub tsViewStackChart_Click(sender As Object, e As EventArgs) Handles tsbViewStackChart.Click
      Dim oChildForm As UIForm = DirectCast(Me.ActiveMdiChild, UIForm)

      If Not (oChildForm Is Nothing) Then
         oChildForm.StackSeries = Not oChildForm.StackSeries
      End If

      UpdateChildMenuState()
   End Sub

   Private Sub tsSingleStep_Click(sender As Object, e As EventArgs) Handles tsProjectSingleStep.Click, tsbProjectSingleStep.Click
      SimulationSingleStep()
   End Sub
   Private Sub tsPause_Click(sender As Object, e As EventArgs) Handles tsProjectPause.Click, tsbProjectPause.Click
      SimulationPause()
   End Sub
   ''' <summary>
   ''' Result screens are closed when results are cleared, so no screen keeps showing stale output.
   ''' </summary>
   Private Sub HandleResultsCleared(sender As IResultsStateProvider, e As EventArgs) Handles mResultsState.ResultsCleared
      fgNavResults.CloseAllScreens()
      UpdateMainMenu(False)

   End Sub
   Private Sub HandleResultsGenerated(sender As IResultsStateProvider, e As EventArgs) Handles mResultsState.ResultsGenerated
      moDataModel.AfterResultsGenerated() ' the results are retrieved when the results menu is created, which happens immediately after this call.
      UpdateMainMenu(False)
   End Sub

   ''' <summary>
   ''' Results are cleared only on an explicit Yes. The cleared event then closes the result
   ''' screens.
   ''' </summary>
   Private Sub msClearResults_Click(sender As Object, e As EventArgs) Handles tsProjectClearResults.Click, tsbClearResults.Click
      If MessageBox.Show(Me, Message.FileClearResult, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then moDataModel.ClearResults()
   End Sub
   ''' <summary>
   ''' Runs input validation and reports only a summary message. The detailed diagnostics are not
   ''' shown by this handler.
   ''' </summary>
   Private Sub msProjectRunDiagnostic_Click(sender As Object, e As EventArgs) Handles tsProjectRunDiagnostics.Click, tsbProjectRunDiagnostics.Click
      Dim validation As ValidationLogger(Of DBEngine.DBDataSet) = ValidateInput()

      Dim sMessage = GenerateValidationSummaryMessage(validation)
      MessageBox.Show(Me, sMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
   End Sub
#End Region
#Region "Input Navigation Events"
   ''' <summary>
   ''' Both navigation menus are built from the current data model, so this must run after NewFile
   ''' or OpenFile has loaded a model.
   ''' </summary>
   Private Sub CreateNavigationMenus()
      Dim builder As New MenuBuilder(moDataModel)
      builder.BuildInputMenu(fgNavInput)
      builder.BuildOutputMenu(fgNavResults)
   End Sub

   ''' <summary>
   ''' Adopts the form as a maximized MDI child and gives it focus, then refreshes the menus for the
   ''' new active child.
   ''' </summary>
   Private Sub MakeFormActive(form As UIForm)
      Cursor = Cursors.WaitCursor
      ' The GotFocus handler is attached only when the form is first adopted. Attaching it again
      ' on every selection would fire OnMdiChildGotFocus several times.
      If form.MdiParent IsNot Me Then AddHandler form.GotFocus, AddressOf OnMdiChildGotFocus
      form.MdiParent = Me
      form.WindowState = FormWindowState.Maximized
      form.Show()
      ' Mono does not raise MdiChildActivate when an open child only gets the focus.
      form.Activate()
      ' Focus after Activate makes the child, rather than the menu, receive input while the menu
      ' state is updated.
      form.Focus()
      UpdateMainMenu(False)
      Cursor = Cursors.Default
   End Sub

   ''' <summary>
   ''' Shared by both navigation menus. Each menu's GetOrCreateForm decides whether a missing screen
   ''' is built or Nothing is returned.
   ''' </summary>
   Private Sub OnNewScreenSelected(sender As NavigationMenu, e As NavigationMenu.MenuItemEventArgs) _
      Handles fgNavResults.SelectedScreenChanged, fgNavInput.SelectedScreenChanged
      ' retrieve the screen with the given ID (creating it if it does not exist
      ' when the user selects a screen from the input menu, this builds a new screen
      ' when the user selects a screen from the results menu, this should not create a new screen
      Dim thisForm = sender.GetOrCreateForm(e.ScreenIdentifier)

      ' A Nothing form, for a screen that does not exist, is simply ignored.
      If thisForm IsNot Nothing Then
         ' make sure this new form has focus, so that the action updates properly
         MakeFormActive(thisForm)

         ' now, focus back to this menu
         sender.Focus()
      End If
   End Sub
#End Region

   ''' <summary>
   ''' Each detected key pattern flips super-user mode, so the same pattern turns it on and off.
   ''' </summary>
   Private Sub OnSuperUserKeyPatternDetected(sender As KeyPatternMonitor, c As Control) Handles superUserDetector.KeyPatternDetected
      ApplicationState.IsInSuperUserMode = Not ApplicationState.IsInSuperUserMode
   End Sub

#Region "File Operations"
   ''' <summary>
   ''' FileClose may be cancelled by the user. Its return value is not used here; the mbHasFile
   ''' flag, which FileClose clears only on success, decides whether to continue.
   ''' </summary>
   Private Sub FileNew()
      Application.DoEvents()

      ' attempt to close existing file
      FileClose()

      ' if file still open (user clicked cancel), then we cannot create a new file, since each instance supports a
      ' single open call
      If Not mbHasFile Then
         ' The new model is created before the menus are built, because CreateNavigationMenus
         ' reads moDataModel.
         moDataModel.NewFile()
         ' moDataSet is refreshed from the model, because NewFile may replace the dataset
         ' instance.
         moDataSet = moDataModel.DataSet
         CreateNavigationMenus()

         ' Show the top portion of the panel
         C1DockLeft.Show()

         msFileTitle = GlobalSettings.DefaultNewFileName
         sbFile.Text = msFileTitle
         Me.Text = msFileTitle & " - " & Application.ProductName
         mbHasFile = True
         ' mbNewFile routes the next Save through Save As and makes FileClose offer Save As.
         mbNewFile = True
         ApplicationState.RunState = ApplicationState.eRunState.Editing

         sbMain.Text = "Ready"

         UpdateMainMenu(False)
      End If
   End Sub
   ''' <summary>
   ''' Opens a model in stages: existence check, version check and optional upgrade, closing the
   ''' current model, loading, read-only warnings, and finally UI and MRU updates. Every early exit
   ''' restores the status text and cursor. Because the version stages run before FileClose, a
   ''' rejected or failed upgrade leaves the current model open.
   ''' </summary>
   Private Sub FileOpen(sFile As String)
      Dim fInfo As FileInfo
      Dim sErr As String
      Dim iPos As Integer

      Dim oTime = Now.Ticks
      ' Display wait cursor with update display
      Me.Cursor = Cursors.WaitCursor
      Application.DoEvents()

      ' Set file information
      fInfo = New IO.FileInfo(sFile)

      ' Check to see if file exists
      If Not fInfo.Exists Then
         ' Remove item from MRU list
         moAppSetting.MRURemoveItem(sFile)

         ' File does not exist
         MessageBox.Show(Me, String.Format(Message.FileOpenNotFound, sFile),
                         Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

         ' Display ready cursor
         sbMain.Text = "Ready"
         Me.Cursor = Cursors.Default

         ' Exit subroutine
         Exit Sub
      End If

      ' The file's format version is compared with the tool's version before anything is closed or
      ' loaded.
      Dim oFileStatus = New RencatFileVersionManager(sFile)
      ' open file in version tracker if file is different version from tool
      If oFileStatus.CheckFileVersion() <> FileVersionManager.eVersionStatus.Matches Then

         ' A file that cannot be processed is only reported. No prompt is offered and nothing is
         ' closed.
         If Not oFileStatus.IsValid Then
            Dim sMsg As String = oFileStatus.WarningMessage
            MessageBox.Show(Me, sMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Display ready cursor
            sbMain.Text = "Ready"
            Me.Cursor = Cursors.Default
            Return
         End If

         ' An older file needs a confirmed upgrade. Declining leaves the current model untouched.
         If oFileStatus.NeedUpdate Then
            If MessageBox.Show(Me, oFileStatus.WarningMessage, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
               ' Display ready cursor
               sbMain.Text = "Ready"
               Me.Cursor = Cursors.Default

               ' Exit subroutine
               Exit Sub
            End If

            ' Display wait cursor with update display
            Me.Cursor = Cursors.WaitCursor
            ' The upgrade reports its progress on the main status bar.
            oFileStatus.StatusBar = sbMain
            ' A failed upgrade aborts the open before the current model is closed.
            If Not FileUpdateMDBVersion(sFile, oFileStatus) Then
               ' Display ready cursor
               sbMain.Text = "Ready"
               Me.Cursor = Cursors.Default

               ' Exit subroutine
               Exit Sub
            End If
            ' Double check file
            fInfo = New IO.FileInfo(sFile)
         End If
      End If

      ' Close file
      If Not FileClose() Then
         ' Display ready cursor
         sbMain.Text = "Ready"
         Me.Cursor = Cursors.Default

         ' Exit subroutine
         Exit Sub
      End If

      ' Set file name
      msFilePath = sFile

      ' Provide visual feedback of operation
      sbMain.Text = $"Loading '{sFile}'..."
      FileShowProgressDisplay(True)

      ' Attempt to open file
      If Not moDataModel.OpenFile(sFile) Then
         MessageBox.Show(Me, moDataSet.ErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)

         ' Reset
         msFilePath = ""
         FileShowProgressDisplay(False)

         ' Display ready cursor
         sbMain.Text = "Ready"
         Me.Cursor = Cursors.Default

         ' Exit subroutine
         Exit Sub
      End If
      ' The dataset reference is taken from the model only after a successful load.
      moDataSet = moDataModel.DataSet
      ' Provide visual feedback of operation
      FileShowProgressDisplay(False)

      ' Check file properties
      If fInfo.IsReadOnly Then
         MessageBox.Show(Me, String.Format(Message.FileReadOnly, msFilePath), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
      End If

      ' Check database properties
      If moDataSet.IsReadOnly Then
         sErr = moDataSet.ErrorMessage
         ' The dataset message is shortened at " Try again" when that text appears after the first
         ' character. IndexOf returns 0 or -1 otherwise, and in those cases the message is kept
         ' whole.
         iPos = sErr.IndexOf(" Try again")
         If iPos > 0 Then
            sErr = sErr.Substring(0, iPos)
         End If
         Try
            ' Breaks a long message at the first space found at or after character 80. For
            ' example, with a space at index 85, a line break is inserted at 86. Messages shorter
            ' than 80 characters make IndexOf throw, and the Catch keeps them unchanged.
            iPos = sErr.IndexOf(" ", 80)
            sErr = sErr.Insert(iPos + 1, vbNewLine)
         Catch ex As Exception
            'pass
         End Try
         MessageBox.Show(Me, sErr, Application.ProductName,
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
      End If
      ' The menus are rebuilt only after loading succeeds, so they always reflect the new model.
      CreateNavigationMenus()

      ' Show the top portion of the panel
      C1DockLeft.Show()

      ' Set boolean flags
      mbHasFile = True
      ' A file opened from disk has a path, so later saves go to FileSave rather than Save As.
      mbNewFile = False
      ApplicationState.RunState = ApplicationState.eRunState.Editing

      ' Add to MRU list
      moAppSetting.MRUAddItem(sFile)

      ' Set form title
      msFileTitle = sFile.Substring(sFile.LastIndexOf("\") + 1)
      ' The timing starts before the existence check, so it includes prompts, any upgrade and the
      ' close of the previous model.
      sbTime.Text = "File Open time: " & ((Now.Ticks - oTime) / TimeSpan.TicksPerMillisecond).ToString
      Me.Text = msFileTitle & " - " & Application.ProductName

      ' Update all menus
      UpdateMainMenu(False)

      ' Set status bar information
      sbFile.Text = msFileTitle
      sbFile.ToolTipText = sFile

      ' Provide visual feedback of operation
      sbMain.Text = "Ready"

      ' Display ready cursor
      Me.Cursor = Cursors.Default
   End Sub
   ''' <summary>
   ''' Shows the status bar progress bar with a 0 to 100 range, or hides it. DoEvents makes it
   ''' visible before the blocking load starts.
   ''' </summary>
   Private Sub FileShowProgressDisplay(bShow As Boolean)
      If bShow Then
         ' File display
         sbProgress.Visible = True
         sbProgress.Step = 1
         sbProgress.Maximum = 100
         Application.DoEvents()
      Else
         sbProgress.Visible = False
      End If

   End Sub

   ''' <summary>
   ''' Returns False only when the user cancels the save prompt or a chosen save fails. Otherwise it
   ''' tears down all model-related UI and state and returns True. Calling it with no model loaded
   ''' returns True at once.
   ''' </summary>
   Private Function FileClose() As Boolean
      ' Check to see if file is open
      If (Not mbHasFile) And (Not mbNewFile) Then
         ' Close successful
         Return True
      End If

      ' Moving focus to the navigation grid first may make an active grid editor finish its edit
      ' before IsDirty is checked.
      fgNavInput.Focus()

      ' Check to see if file has been modified
      If moDataModel.IsDirty Then
         ' Prompt user to save file
         Select Case MessageBox.Show(Me, Message.FileDirty, Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
            Case DialogResult.Cancel
               ' Close cancelled
               FileClose = False
               Exit Function
            ' On Yes, the model is saved by Save As for a never-saved model or by Save otherwise.
            ' If that save is cancelled or fails, the close is cancelled too.
            Case DialogResult.Yes
               ' Save file
               ' Check to see if it is asking to save or save as
               If mbNewFile Then
                  If Not FileSaveAs() Then
                     ' Close cancelled
                     FileClose = False
                     Exit Function
                  End If
               Else
                  If Not FileSave() Then
                     ' Close cancelled
                     FileClose = False
                     Exit Function
                  End If
               End If
            ' No falls through and discards the changes. The model is closed without saving.
            Case Else
               ' Other buttons and do nothing
         End Select
      End If

      ' Set first child form check
      mbFirstChildMDI = True

      ' Hide all MDI forms
      For Each ChildForm As Form In Me.MdiChildren
         ' Each child is detached from the main form's tracking before it is closed. The input-row
         ' map is then cleared, so no stale child references remain.
         RemoveMDIChild(ChildForm)
         ChildForm.Close()
      Next ChildForm
      moNavInputFormRowMap.Clear()
      fgNavResults.CloseAllScreens()

      ' Reset outlook view to first item
      OutlookPanel1.SelectedIndex = MenuPanelIndex.Input

      ' Clear Input Navigation Grid
      fgNavInput.Rows.Count = 0
      ' Both navigation grids are emptied to zero rows and are rebuilt by CreateNavigationMenus on
      ' the next new or open.
      fgNavResults.Rows.Count = 0

      tbEditHistory.TabVisible = False
      tbPageError.TabVisible = False
      tbDiagnostic.TabVisible = False

      tsViewDiagnosticResults.Enabled = False

      ' Hide the Notice tabs
      C1DockingTabBottom.Hide()

      C1DockingTabBottom.AutoHiding = False

      ' The diagnostics and error grids are cut back to a single row rather than zero.
      fgDiagnostics.Rows.Count = 1
      fgError.Rows.Count = 1

      ' Close file
      moDataModel.CloseFile()

      ' Update title
      msFileTitle = ""
      msFilePath = ""

      ' Update for new file
      mbHasFile = False
      mbNewFile = False
      ' RunState NoModel, together with both flags being False, makes the next FileClose return at
      ' once.
      ApplicationState.RunState = ApplicationState.eRunState.NoModel

      ' Update form title
      Me.Text = "No File - " & Application.ProductName

      ' Update menu items
      sbMain.Text = "Ready"
      ' The spaces keep a width in these status panels instead of collapsing them.
      sbFile.Text = "            "
      sbRows.Text = "     "
      sbTime.Text = "     "
      sbFile.ToolTipText = ""

      ' Update MRU
      moAppSetting.ClearCurrrentFile()

      ' Hide the  part of the panel with the model status
      C1DockLeft.Hide()
      C1DockBottom.Hide() ' also hide the motd, because it does not look right without a file open.

      ' Update display of menu
      UpdateMainMenu(False)
      ' Both the main and child menus are refreshed once all children are gone, so the child
      ' commands reflect that no window is active.
      UpdateChildMenuState()

      ' Release resources no longer needed.
      GC.Collect()

      ' Return close successful
      Return True
   End Function

#End Region

End Class
