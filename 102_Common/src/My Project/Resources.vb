' My.Resources of the OneNote add-in RenneTia (the part came without its resx): the ribbon XML and the ribbon images,
' embedded from Resources\ (the images are blank placeholders).
Namespace My.Resources

    Friend Module Resources

        Private Function GetStream(pstrName As String) As IO.Stream
            Return GetType(Resources).Assembly.GetManifestResourceStream(pstrName)
        End Function

        Friend ReadOnly Property CustomUI() As String
            Get
                Using reader As New IO.StreamReader(GetStream("CustomUI.xml"))
                    Return reader.ReadToEnd()
                End Using
            End Get
        End Property

        Friend ReadOnly Property cad_32() As Drawing.Bitmap
            Get
                Return New Drawing.Bitmap(GetStream("cad_32.png"))
            End Get
        End Property

        Friend ReadOnly Property CalvarioLogo() As Drawing.Bitmap
            Get
                Return New Drawing.Bitmap(GetStream("CalvarioLogo.png"))
            End Get
        End Property

        Friend ReadOnly Property save() As Drawing.Bitmap
            Get
                Return New Drawing.Bitmap(GetStream("save.png"))
            End Get
        End Property

        Friend ReadOnly Property Text_Large() As Drawing.Icon
            Get
                Return New Drawing.Icon(GetStream("Text_Large.ico"))
            End Get
        End Property

    End Module

End Namespace
