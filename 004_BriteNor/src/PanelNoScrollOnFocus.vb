''' <summary>
''' A Panel that keeps its scroll position when one of its children takes the focus.
''' </summary>
Public Class PanelNoScrollOnFocus
    Inherits Panel

    Protected Overrides Function ScrollToControl(activeControl As Control) As Point
        Return DisplayRectangle.Location
    End Function

End Class
