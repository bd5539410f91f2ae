Imports OutlookStyle

' Run under Xvfb: the controls are shown on a real form.
Public Class OutlookStyleTests

    ''' <summary> Passes mouse input to the panel as Windows would. </summary>
    Private Class TestPanel
        Inherits OutlookPanel
        Public Sub ClickAt(x As Integer, y As Integer)
            OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
            OnMouseClick(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
    End Class

    Private Shared Function Paint(control As Control) As Bitmap
        Dim image As New Bitmap(control.Width, control.Height)
        control.DrawToBitmap(image, New Rectangle(0, 0, control.Width, control.Height))
        Return image
    End Function

    <Fact>
    Public Sub OutlookPanel_ShowsTheSelectedPageAndSwitchesOnAButtonClick()
        Using form As New Form()
            Dim panel As New TestPanel() With {.Size = New Size(200, 300)}
            Dim inputPage As New NavPage() With {.Caption = "Input"}
            Dim resultsPage As New NavPage() With {.Caption = "Results"}
            panel.NavPages.Add(inputPage)
            panel.NavPages.Add(resultsPage)
            ' Set once the pages are there: the count is capped at the number of pages.
            panel.VisibleButton = 2
            form.Controls.Add(panel)
            form.Show()
            panel.SelectedIndex = 0
            Dim changes As New List(Of String)
            AddHandler panel.OnSelectedIndexChange, Sub(newIndex, oldIndex) changes.Add(newIndex & "<-" & oldIndex)
            Assert.True(inputPage.Visible)
            Assert.False(resultsPage.Visible)
            Assert.Same(resultsPage, panel(1))

            ' Two large buttons of 28 end at the bottom (300): Results spans y 244 to 272.
            panel.ClickAt(50, 258)
            ' A click off every button keeps the page but still reports.
            panel.ClickAt(50, 100)

            Assert.Equal({"1<-0", "1<-1"}, changes)
            Assert.Equal(1, panel.SelectedIndex)
            Assert.True(resultsPage.Visible)
            Assert.False(inputPage.Visible)
            Assert.NotNull(inputPage.Image)
        End Using
    End Sub

    <Fact>
    Public Sub HeaderAndInfoBar_PaintBordersOnTheChosenSides()
        Using form As New Form()
            Dim header As New Header() With {.Size = New Size(100, 30), .BorderColor = Color.Black, .BorderLeft = False}
            Dim bar As New InfoBar() With {.Size = New Size(100, 30), .Top = 40, .BorderColor = Color.Black}
            form.Controls.Add(header)
            form.Controls.Add(bar)
            form.Show()
            Dim black = Color.Black.ToArgb()
            Using image = Paint(header)
                Assert.Equal({black, black, black}, {image.GetPixel(50, 0).ToArgb(), image.GetPixel(50, 29).ToArgb(), image.GetPixel(99, 15).ToArgb()})
                Assert.NotEqual(black, image.GetPixel(0, 15).ToArgb())
            End Using
            Using image = Paint(bar)
                Assert.Equal({black, black}, {image.GetPixel(0, 15).ToArgb(), image.GetPixel(99, 29).ToArgb()})
                Assert.NotEqual(black, image.GetPixel(50, 15).ToArgb())
            End Using
        End Using
    End Sub
End Class
