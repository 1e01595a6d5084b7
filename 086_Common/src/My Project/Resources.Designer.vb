Namespace My.Resources
    ''' <summary>
    ''' The pictures of the setup forms (backgrounds, logos, program icons). The image files are not in the
    ''' repository: each is Nothing, and the forms show without it.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property Calvario_Hintergrundbild As Bitmap = Nothing
        Friend ReadOnly Property Codex_Hintergrundbild As Bitmap = Nothing
        Friend ReadOnly Property Codex_Logo As Bitmap = Nothing
        Friend ReadOnly Property Velvelor As Bitmap = Nothing
        Friend ReadOnly Property WinOP As Bitmap = Nothing
        Friend ReadOnly Property WinPlaner As Bitmap = Nothing
        Friend ReadOnly Property WinArchiv As Bitmap = Nothing
        Friend ReadOnly Property OneNoteAddIn As Bitmap = Nothing
        Friend ReadOnly Property WinBarcode As Bitmap = Nothing
        Friend ReadOnly Property WinGALLENEX As Bitmap = Nothing
        Friend ReadOnly Property WordAddIn As Bitmap = Nothing
        Friend ReadOnly Property WinBZP As Bitmap = Nothing
        Friend ReadOnly Property WinControl As Bitmap = Nothing
        Friend ReadOnly Property WinTelefonie As Bitmap = Nothing
        Friend ReadOnly Property WinTelefoniePlus As Bitmap = Nothing
        Friend ReadOnly Property WinCAD As Bitmap = Nothing
        Friend ReadOnly Property WinMemo As Bitmap = Nothing
    End Module
End Namespace
