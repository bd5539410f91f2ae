' Holds program-wide settings: fixed names and version numbers for the database and support files,
' plus grid style definitions and grid defaults that all forms share. The constants are compiled
' into every caller. The module's public variables can be changed at run time, and every reader
' then sees the new value. The style strings are tab-separated entries of the form
' Name{Property:Value;...}. In the input and result strings, each <TYPE> and <FSIZE> token must be
' replaced with a font name and size before the string is applied to a grid.
Option Explicit On

Public Class GlobalSettings
  ''' <summary>
  ''' Read on each access from the WinForms Application object, which takes it from the assembly's
  ''' product attribute, so unlike the constants below it is not fixed in the source.
  ''' </summary>
  Public Shared ReadOnly Property ProductKey As String
    Get
      Return Application.ProductName
    End Get
  End Property
  Public Const DbSchemaName As String = "ReNCAT"
  ''' <summary>
  ''' Together with the minor and build numbers below, this forms the database version the program
  ''' treats as current, read as major.minor.build, here 2.2.3.
  ''' </summary>
  Public Const CurrentDBMajorVersion As Int16 = 2
  Public Const CurrentDbMinorVersion As Int16 = 2
  Public Const CurrentDbBuild As Int16 = 3
  Public Const DefaultNewFileName As String = "New File"
  ''' <summary>
  ''' A relative path with a Windows separator, so it resolves against whatever folder the caller
  ''' combines it with.
  ''' </summary>
  Public Const SchemaFile As String = "ReNCAT Specific\Schema.xml"
  Public Const UserGuideFile As String = "ReNCAT 2.2 User Manual.pdf"

End Class

Public Module GlobalVariables
  ''' <summary>
  ''' Navigation grid style with fixed font names and sizes. Unlike the two strings below, it has no
  ''' placeholder tokens and can be applied as it is.
  ''' </summary>
  Public Const GRID_DEFAULT_STYLE_NAV As String = "Normal{Font:Microsoft Sans Serif, 8.25pt;BackColor:Window;Border:Flat,0,Control,Both;}" & ChrW(9) & "Fixed{BackColor:Control;ForeColor:ControlText;Border:Flat,1,ControlDark,Both;BackgroundImageLayout:Hide;}" & ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & ChrW(9) & "Focus{BackColor:Highlight;ForeColor:ActiveCaptionText;}" & ChrW(9) & " Search{BackColor:Highlight;ForeColor:HighlightText;}" & ChrW(9) & "Frozen{}" & ChrW(9) & "EmptyArea{BackColor:Window;Border:None,1,Black,Both;}" & ChrW(9) & "GrandTotal{BackColor:Black;ForeColor:White;}" & ChrW(9) & "Subtotal0{Font:Microsoft Sans Serif, 8.5pt, style=Bold;BackColor:Window;ForeColor:Highlight;}" & ChrW(9) & "Subtotal1{Font:Microsoft Sans Serif, 8.5pt;BackColor:Window;ForeColor:RoyalBlue;}" & ChrW(9) & "Subtotal2{BackColor:ControlDarkDark;ForeColor:White;}" & ChrW(9) & "Subtotal3{BackColor:ControlDarkDark;ForeColor:White;}" & ChrW(9) & "Subtotal4{BackColor:ControlDarkDark;ForeColor:White;}" & ChrW(9) & "Subtotal5{BackColor:ControlDarkDark;ForeColor:White;}" & ChrW(9)
  ''' <summary>
  ''' Input grid style. Every &lt;FSIZE&gt; token must be replaced, and so must &lt;TYPE&gt; in the
  ''' Normal entry, while the Editor entry keeps a fixed font family.
  ''' </summary>
  Public Const GRID_DEFAULT_STYLE_INPUT As String = "Normal{Font:<TYPE>, <FSIZE>pt;Margins:0, 0, 0, 0;}" & ChrW(9) & "Alternate{BackColor:250,250,253;}" & ChrW(9) & "Fixed{BackColor:Control;ForeColor:ControlText;TextAlign:CenterCenter;WordWrap:True;Border:Flat,1,ControlDark,Both;BackgroundImageLayout:TileStretch;}" & ChrW(9) & "Editor{Font:Microsoft Sans Serif, <FSIZE>pt, style=Bold;BackColor:Azure;ForeColor:RoyalBlue;}" & ChrW(9) & "Search{BackColor:Highlight;ForeColor:HighlightText;}" & ChrW(9) & "Frozen{}" & ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & ChrW(9) & "SelectedRowHeader{BackColor:255,213,141;Border:Flat,1,242,149,54,Both;}" & ChrW(9) & "SelectedColumnHeader{BackColor:246,207,134;Border:Flat,1,242,149,54,Both;}" & ChrW(9) & "GrandTotal{BackColor:Black;ForeColor:White;}" & ChrW(9) & "Subtotal0{ForeColor:RoyalBlue;}" & ChrW(9) & "Subtotal1{ForeColor:Black;}" & ChrW(9) & "Subtotal2{ForeColor:SeaGreen;}" & ChrW(9) & "Subtotal3{ForeColor:SaddleBrown;}" & ChrW(9) & "Subtotal4{ForeColor:ControlDarkDark;}" & ChrW(9) & "Subtotal5{BackColor:WhiteSmoke;}" & ChrW(9) & "ErrorCell{BackColor:Info;}" & ChrW(9) & "GrayedOut{BackColor:Control;ForeColor:ControlDark;}"
  ''' <summary>
  ''' Result grid style. The Fixed header entry embeds its background image inline, and &lt;TYPE&gt;
  ''' and &lt;FSIZE&gt; appear in the Normal, Fixed and Editor entries.
  ''' </summary>
  Public Const GRID_DEFAULT_STYLE_RESULT As String = "Normal{Font:<TYPE>, <FSIZE>pt;Margins:1, 1, 0, 0;TextAlign:GeneralCenter;}" & ChrW(9) & "Alternate{BackColor:250,250,253;}" & ChrW(9) & "Fixed{Font:<TYPE>, <FSIZE>pt, style=Bold;BackColor:GradientInactiveCaption;ForeColor:10, 100, 190;WordWrap:True;Border:Flat,1,LightSteelBlue,Both;BackgroundImage:AAEAAAD/////AQAAAAAAAAAMAgAAAFFTeXN0ZW0uRHJhd2luZywgVmVyc2lvbj0yLjAuMC4wLCBDdWx0dXJlPW5ldXRyYWwsIFB1YmxpY0tleVRva2VuPWIwM2Y1ZjdmMTFkNTBhM2EFAQAAABVTeXN0ZW0uRHJhd2luZy5CaXRtYXABAAAABERhdGEHAgIAAAAJAwAAAA8DAAAAAQEAAAKJUE5HDQoaCgAAAA1JSERSAAAADAAAAB4IAgAAAJcJaCAAAAABc1JHQgCuzhzpAAAABGdBTUEAALGPC/xhBQAAACBjSFJNAAB6JgAAgIQAAPoAAACA6AAAdTAAAOpgAAA6mAAAF3CculE8AAAAf0lEQVQ4T4XCVxaCQBREwXb/KzQjSJAc5k0APlzCrVOXa+6EboXDun8d1qM0rGdpWK/KsN61x8pqj5U1Huvz81h5G7CKNmB9u4BV9hGrGiJWPUSsZoxY7ZSwujlh9UvCGpaENa4Ja9p2rNntWIvtWKsdWJs/sFw4sCycWBZP/Ac1yNHSS3axkgAAAABJRU5ErkJgggs=;BackgroundImageLayout:TileStretch;}" & ChrW(9) & "Highlight{BackColor:Highlight;ForeColor:HighlightText;}" & ChrW(9) & "Editor{Font:<TYPE>, <FSIZE>pt, style=Bold;BackColor:Azure;ForeColor:RoyalBlue;}" & ChrW(9) & "Frozen{}" & ChrW(9) & "Search{BackColor:53, 132, 227;ForeColor:HighlightText;}" & ChrW(9) & "EmptyArea{BackColor:AppWorkspace;Border:Flat,1,ControlDarkDark,Both;}" & ChrW(9) & "SelectedRowHeader{BackColor:255,213,141;Border:Flat,1,242,149,54,Both;}" & ChrW(9) & "SelectedColumnHeader{BackColor:246,207,134;Border:Flat,1,242,149,54,Both;}" & ChrW(9) & "GrandTotal{BackColor:Black;ForeColor:White;}" & ChrW(9) & "SpacerRow{BackColor:GradientInactiveCaption;Border:Flat,1,LightSteelBlue,Horizontal;}" & ChrW(9) & "Subtotal0{ForeColor:RoyalBlue;}" & ChrW(9) & "Subtotal1{ForeColor:Black;}" & ChrW(9) & "Subtotal2{ForeColor:SeaGreen;}" & ChrW(9) & "Subtotal3{ForeColor:SaddleBrown;}" & ChrW(9) & "Subtotal4{ForeColor:Red;}" & ChrW(9) & "Subtotal5{ForeColor:ControlDarkDark;}" & ChrW(9) & "RowFilters{BackColor:239, 243, 250;ForeColor:Firebrick;Border:Fillet,1,Black,Both;}" & ChrW(9) & "Statistics{BackColor:GradientInactiveCaption;ForeColor:10, 100, 190;}" & ChrW(9) & "ErrorCell{BackColor:Info;}"
  ''' <summary>
  ''' Grid defaults shared across forms at run time; because they live at module level, a change
  ''' made by one form is seen by all of them.
  ''' </summary>
  Public gGridFontFamily As String = "Microsoft Sans Serif"
  Public gGridStyleInput As String = "Microsoft Sans Serif"
  Public gGridStyleResult As String = ""
  Public gGridRowHeight As Integer = 0
End Module
