''' <summary>
''' Holds shared colours and grid style settings, and builds the gradient bitmaps used as grid
''' header backgrounds. Initialize fills the four GridStyle header images by calling
''' MakeGradientBitmap. Until it runs, those fields are Nothing, so it must be called before any
''' grid reads them.
''' </summary>
Public Class Style
  Public Class FormColors
    ''' <summary>
    ''' Left unset here, so it stays Color.Empty until some code assigns it.
    ''' </summary>
    Public Shared Background As Drawing.Color
  End Class

  Public Class HeaderColors
    Public Shared NormalBack1 As Color = SystemColors.GradientInactiveCaption
    Public Shared NormalBack2 As Color = SystemColors.InactiveCaption
    Public Shared NormalBorder As Color = SystemColors.InactiveBorder
    Public Shared NormalFore As Color = SystemColors.InactiveCaptionText

    Public Shared FocusBack1 As Color = SystemColors.GradientActiveCaption
    Public Shared FocusBack2 As Color = SystemColors.ActiveCaption
    Public Shared FocusBorderColor As Color = SystemColors.ActiveBorder
    Public Shared FocusForeColor As Color = SystemColors.ActiveCaptionText

    Public Shared FocusHCBack1 As Color = Color.FromArgb(&HE8, &H7F, &H8)
    Public Shared FocusHCBack2 As Color = Color.FromArgb(&HF7, &HDA, &H7C)
    Public Shared FocusHCBorder As Color = ProfessionalColors.MenuBorder
    Public Shared FocusHCFore As Color = Color.Black

  End Class
    
  ''' <summary>
  ''' Draws a 10 by 20 image with a vertical gradient, ColorBegin at the top and ColorEnd at the
  ''' bottom. The brush and graphics are disposed here, but the returned bitmap belongs to the
  ''' caller.
  ''' </summary>
  Shared Function MakeGradientBitmap(ColorBegin As Color, ColorEnd As Color) As Bitmap
    Dim image As Bitmap = New Bitmap(10, 20)
    Dim gb As Brush
    Dim g As Graphics
    Dim rect As Rectangle = Rectangle.Empty
    rect.Size = image.Size

    g = Graphics.FromImage(image)

    gb = New Drawing2D.LinearGradientBrush(rect, ColorBegin, ColorEnd, Drawing2D.LinearGradientMode.Vertical)

    g.FillRectangle(gb, rect)
    gb.Dispose()
    g.Dispose()

    Return image
  End Function

  Shared Sub Initialize()
    ' The navigation and result headers share the same toolbar gradient, while the focus header
    ' uses explicit RGB colours.
    GridStyle.NavigationHeaderImage = MakeGradientBitmap(ProfessionalColors.ToolStripGradientBegin, ProfessionalColors.ToolStripGradientEnd)
    GridStyle.InputHeaderImage = MakeGradientBitmap(SystemColors.ControlLightLight, SystemColors.Control)
    GridStyle.ResultHeaderImage = MakeGradientBitmap(ProfessionalColors.ToolStripGradientBegin, ProfessionalColors.ToolStripGradientEnd)
    GridStyle.FocusHeaderImage = MakeGradientBitmap(Color.FromArgb(249, 217, 159), Color.FromArgb(241, 193, 95))
  End Sub

  Public Class GridStyle
    Public Shared NavigationStyleString As String = ""
    Public Shared NavigationFontFamily As String = "Microsoft Sans Serif"
    Public Shared NavigationFontSize As Single = 8.25!
    Public Shared NavigationHeaderImage As Bitmap
    Public Shared InputStyleString As String = ""
    Public Shared InputFontFamily As String = "Microsoft Sans Serif"
    Public Shared InputFontSize As Single = 8.25!
    Public Shared InputHeaderImage As Bitmap
    Public Shared ResultStyleString As String = ""
    Public Shared ResultFontFamily As String = "Microsoft Sans Serif"
    Public Shared ResultFontSize As Single = 8.25!
    Public Shared ResultHeaderImage As Bitmap
    Public Shared FocusHeaderImage As Bitmap
  End Class
End Class
