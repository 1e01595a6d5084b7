''' <summary>
''' Orientation of the menu as COM hosts set it; the same values as System.Windows.Controls.Orientation.
''' </summary>
Public Enum Orientation
    Horizontal = 0
    Vertical = 1
End Enum
