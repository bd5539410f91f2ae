''' <summary> Button looks; the value is the row of OutlookPanel's colour table </summary>
Friend Enum ButtonState
    Passive
    Hovering
    Selected
    SelectedHovering
End Enum

''' <summary> Drawing style of OutlookPanel </summary>
Friend Enum Renderer
    Outlook2003
    Outlook2007
End Enum
