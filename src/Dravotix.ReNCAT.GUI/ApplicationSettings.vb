' Saves and restores a form's window position, maximized state and a most-recently-used file list
' under HKEY_CURRENT_USER\Software\<product>\, in the "Settings" and "Recent Files" subkeys. The
' constructor calls LoadSettings at once, so the form is placed and the MRU menu is built as soon
' as the object exists. The MRU entries are menu items inserted just after a given anchor item in
' that item's parent, and the tag "MRU" marks them for Enable, for removal on rebuild, and for
' clicks. A click raises MRUClick with the full path unless that path is the current file, and
' SaveSettings writes everything back.
Imports System.Windows.Forms
Imports Microsoft.Win32

Public Class ApplicationSettings
    Dim moMRUMenuItem As ToolStripMenuItem
    Dim msProductName As String
    Dim msRegistryKeyPath As String
    ''' <summary>
    ''' Capacity of the MRU list; a lower value set through MaxItem only trims the list on the next
    ''' LoadSettings or MRUAddItem.
    ''' </summary>
    Dim miMaxMRUItem As Byte = 4
    Dim moMRU As New List(Of String)
    Dim moForm As Form
    Dim msCurrentFile As String
    Dim mbEnabled As Boolean = True
    ''' <summary>
    ''' Raised with the full path held in the clicked item's tooltip.
    ''' </summary>
    Public Event MRUClick(ByVal sFilePath As String)

    Public Property Enable() As Boolean
        Get
            Return mbEnabled
        End Get
        Set(ByVal NewValue As Boolean)
            mbEnabled = NewValue
            ' Walks every item of the parent strip, not only those after the anchor, and toggles
            ' each one tagged "MRU".
            For I As Integer = 0 To moMRUMenuItem.GetCurrentParent.Items.Count - 1
                If moMRUMenuItem.GetCurrentParent.Items(I).Tag = "MRU" Then
                    moMRUMenuItem.GetCurrentParent.Items(I).Enabled = mbEnabled
                End If
            Next
        End Set
    End Property

    Private Sub OnClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim oToolmenuitem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' String.Compare is case-sensitive here, so picking the file already marked current raises
        ' nothing; ClearCurrrentFile resets the current file so the same path fires again.
        If String.Compare(oToolmenuitem.ToolTipText, msCurrentFile) <> 0 Then
            RaiseEvent MRUClick(oToolmenuitem.ToolTipText)
        End If

    End Sub
    Public Sub New(ByVal sProductName As String, ByRef oForm As Form, ByRef oMRUMenu As ToolStripMenuItem)
        MyBase.New()
        ' A trailing backslash is trimmed so the key path does not get a double separator.
        sProductName = sProductName.TrimEnd("\"c)
        msRegistryKeyPath = "Software\" & sProductName & "\"
        moForm = oForm
        moMRUMenuItem = oMRUMenu
        LoadSettings()
    End Sub
    Public Sub LoadSettings()
        Dim oRegistryKey As RegistryKey
        Dim liWinLeft As Integer
        Dim liWinTop As Integer
        Dim liWinRight As Integer
        Dim liWinBottom As Integer
        Dim lsSettings() As String
        Dim lbMaximized As Boolean
        oRegistryKey = Registry.CurrentUser.OpenSubKey(msRegistryKeyPath & "Settings", True)
        If Not oRegistryKey Is Nothing Then
            If moForm IsNot Nothing Then
                ' A missing value gives Nothing, which converts to 0 or False, so an empty key
                ' yields a 0,0,0,0 rectangle.
                liWinLeft = CType(oRegistryKey.GetValue("WinLeft"), Integer)
                liWinTop = CType(oRegistryKey.GetValue("WinTop"), Integer)
                liWinRight = CType(oRegistryKey.GetValue("WinRight"), Integer)
                liWinBottom = CType(oRegistryKey.GetValue("WinBottom"), Integer)
                lbMaximized = CType(oRegistryKey.GetValue("WinMaximized"), Boolean)
                ' The union starts as the form's working area and grows to the smallest rectangle
                ' holding every working area, e.g. two 1920x1040 working areas side by side give
                ' 3840 x 1040.
                Dim loScreenBound As Drawing.Rectangle = Screen.GetWorkingArea(moForm)
                Dim loTotalBound As Drawing.Rectangle
                loTotalBound = loScreenBound
                For Each loScreen As Screen In Screen.AllScreens
                    loScreenBound = loScreen.WorkingArea
                    loTotalBound = Drawing.Rectangle.Union(loTotalBound, loScreenBound)
                Next

                ' Test it...
                If loTotalBound.Contains(liWinLeft, liWinTop) And loTotalBound.Contains(liWinRight, liWinBottom) Then
                    ' Width and height come from the stored edges, e.g. left 100 and right 900
                    ' give a width of 800.
                    moForm.SetBounds(liWinLeft, liWinTop, liWinRight - liWinLeft, liWinBottom - liWinTop)
                End If
                If lbMaximized Then
                    moForm.WindowState = FormWindowState.Maximized
                End If
            End If
            oRegistryKey.Close()
        End If

        If moMRUMenuItem IsNot Nothing Then
            oRegistryKey = Registry.CurrentUser.OpenSubKey(msRegistryKeyPath & "Recent Files", True)
            If Not oRegistryKey Is Nothing Then
                lsSettings = oRegistryKey.GetValueNames
                For Each lsKey As String In lsSettings
                    ' Only value names containing "File" count, matching the File0, File1, ...
                    ' names that SaveSettings writes.
                    If lsKey.Contains("File") Then
                        moMRU.Add(CType(oRegistryKey.GetValue(lsKey), String))
                    End If
                Next
                oRegistryKey.Close()
            End If
            ' Entries beyond the limit are dropped, e.g. six stored files with MaxItem 4 keep the
            ' first four.
            If moMRU.Count > miMaxMRUItem Then moMRU.RemoveRange(miMaxMRUItem, moMRU.Count - miMaxMRUItem)
            ReBuildMRUMenu()
        End If
    End Sub
    Public Sub ClearCurrrentFile()
        ' Clears the current file so that clicking its MRU entry raises MRUClick again.
        msCurrentFile = ""
    End Sub
    Public Sub MRUAddItem(ByVal sFilePath As String)
        msCurrentFile = sFilePath
        ' The path is removed first so it moves to the top instead of appearing twice. Entries
        ' beyond MaxItem are dropped from the end, e.g. with MaxItem 4 and four entries the fourth
        ' goes.
        moMRU.Remove(sFilePath)
        moMRU.Insert(0, sFilePath)
        If moMRU.Count > miMaxMRUItem Then moMRU.RemoveRange(miMaxMRUItem, moMRU.Count - miMaxMRUItem)
        ReBuildMRUMenu()
    End Sub
    Public Sub MRURemoveItem(ByVal sFilePath As String)
        If moMRU.Contains(sFilePath) Then
            moMRU.Remove(sFilePath)
            ReBuildMRUMenu()
        End If
    End Sub
    Private Sub ReBuildMRUMenu()
        Dim I As Integer
        Dim liSIndex As Integer, liEIndex As Integer
        Dim oToolMenuItem As ToolStripMenuItem
        Dim oSepa As ToolStripSeparator
        If moMRUMenuItem IsNot Nothing Then
            ' The MRU block starts right after the anchor item; the anchor itself is hidden and
            ' serves only as a position marker.
            liSIndex = moMRUMenuItem.GetCurrentParent.Items.IndexOf(moMRUMenuItem) + 1
            moMRUMenuItem.Visible = False
            liEIndex = moMRUMenuItem.GetCurrentParent.Items.Count - 1
            ' The loop runs backwards so that each RemoveAt does not shift the items that are
            ' still to be checked.
            For I = liEIndex To liSIndex Step -1
                If moMRUMenuItem.GetCurrentParent.Items(I).Tag = "MRU" Then
                    moMRUMenuItem.GetCurrentParent.Items.RemoveAt(I)
                End If
            Next
            If moMRU.Count >= 1 Then

                For I = 0 To moMRU.Count - 1
                    oToolMenuItem = New ToolStripMenuItem
                    ' The ampersand makes the number an access key, and only the part after the
                    ' last backslash is shown, e.g. "&1. report.txt" for C:\data\report.txt.
                    oToolMenuItem.Text = String.Format("&{0}. {1}", I + 1, moMRU.Item(I).Substring(moMRU.Item(I).LastIndexOf("\") + 1))
                    oToolMenuItem.ToolTipText = moMRU.Item(I)
                    oToolMenuItem.Tag = "MRU"
                    AddHandler oToolMenuItem.Click, AddressOf OnClicked
                    ' Each item goes at a rising index, so the menu keeps the list order, with the
                    ' newest file first.
                    moMRUMenuItem.GetCurrentParent.Items.Insert(liSIndex, oToolMenuItem)
                    liSIndex += 1
                Next
                ' A tagged separator is added only when another item follows and that item is not
                ' already a separator, e.g. an anchor at index 3 with two files puts them at 4 and
                ' 5 and the separator at 6.
                If liSIndex < moMRUMenuItem.GetCurrentParent.Items.Count Then
                    If Not TypeOf (moMRUMenuItem.GetCurrentParent.Items.Item(liSIndex)) Is ToolStripSeparator Then
                        oSepa = New ToolStripSeparator
                        oSepa.Tag = "MRU"
                        moMRUMenuItem.GetCurrentParent.Items.Insert(liSIndex, oSepa)
                    End If
                End If
            End If
        End If
    End Sub

    Public Property MaxItem() As Byte
        Get
            MaxItem = miMaxMRUItem
        End Get
        Set(ByVal NewValue As Byte)
            miMaxMRUItem = NewValue
        End Set
    End Property

    Public Sub SaveSettings()
        Dim oRegistryKey As RegistryKey
        Dim lbMaximized As Boolean
        Dim loList As List(Of String)
        oRegistryKey = Registry.CurrentUser.OpenSubKey(msRegistryKeyPath & "Settings", True)
        If oRegistryKey Is Nothing Then
            oRegistryKey = Registry.CurrentUser.CreateSubKey(msRegistryKeyPath & "Settings")
        End If
        If moForm IsNot Nothing Then
            lbMaximized = (moForm.WindowState = FormWindowState.Maximized)
            oRegistryKey.SetValue("WinMaximized", lbMaximized)

            ' Save the window position when it is maximized or in normal state.
            If moForm.WindowState = FormWindowState.Maximized Then
                oRegistryKey.SetValue("WinLeft", moForm.RestoreBounds.Left)
                oRegistryKey.SetValue("WinTop", moForm.RestoreBounds.Top)
                oRegistryKey.SetValue("WinRight", moForm.RestoreBounds.Right)
                oRegistryKey.SetValue("WinBottom", moForm.RestoreBounds.Bottom)
            Else
                oRegistryKey.SetValue("WinLeft", moForm.Left)
                oRegistryKey.SetValue("WinTop", moForm.Top)
                oRegistryKey.SetValue("WinRight", moForm.Right)
                oRegistryKey.SetValue("WinBottom", moForm.Bottom)
            End If
        End If
        oRegistryKey.Close()
        If moMRUMenuItem IsNot Nothing Then
            ' The key is deleted and recreated so that entries from an older, longer list do not
            ' survive; False stops an error if the key is missing.
            Registry.CurrentUser.DeleteSubKey(msRegistryKeyPath & "Recent Files", False)
            oRegistryKey = Registry.CurrentUser.CreateSubKey(msRegistryKeyPath & "Recent Files")
            loList = New List(Of String)
            For I As Integer = 0 To moMRU.Count - 1
                If Not loList.Contains(moMRU.Item(I)) Then
                    ' Names use the list index, so a skipped duplicate leaves a gap, e.g. File0
                    ' and File2.
                    oRegistryKey.SetValue("File" & I.ToString, moMRU.Item(I))
                    loList.Add(moMRU.Item(I))
                End If
            Next
            oRegistryKey.Close()
        End If
    End Sub

End Class
