''' <summary>
''' Four horizontal text alignment choices: left, right, centered and justified.
''' </summary>
Public Enum Alignment
    Left
    Right
    Center
    Justify
End Enum
