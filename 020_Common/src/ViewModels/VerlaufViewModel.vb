' Wraps one Tätigkeit record for display and derives its label, icon source and document category
' from it. DokuImage and DokuTyp first search the upper-cased Titel for keywords, in a fixed order
' where the first hit wins. If no keyword matches, they check the file named by DateiName and
' classify it by its extension. Each value is recomputed on every read, and the class raises no
' change notifications.
Imports WinArchivData
Imports I_Tab_ADO_Classes

Namespace ViewModels
Public Class VerlaufViewModel
    ''' <summary>
    ''' These are the only strings DokuTyp can return, so callers can compare its result against
    ''' them.
    ''' </summary>
    Public Const DokuTypAusdruck As String = "Ausdruck"
    Public Const DokuTypBesuch As String = "Besuch"
    Public Const DokuTypBild As String = "Bild"
    Public Const DokuTypBrief As String = "Brief"
    Public Const DokuTypDateisystem As String = "Dateisystem"
    Public Const DokuTypMail As String = "Mail"
    Public Const DokuTypNotiz As String = "Notiz"
    Public Const DokuTypSprachnotiz As String = "Sprachnotiz"
    Public Const DokuTypTelefonat As String = "Telefonat"
    Public Const DokuTypVerlaufUnbekannt As String = "Tätigkeit (ohne Kategorie)"

#Region "Datenfelder"
    Public ReadOnly Property Bezeichnung As String
        Get
            ' IsNullOrEmpty covers both Nothing and "", so a missing title shows the file name
            ' instead.
            If String.IsNullOrEmpty(Model.Titel) Then Return Model.DateiName
            Return Model.Titel
        End Get
    End Property


    Public ReadOnly Property DokuImage As String
        Get
            Try
                ' Any failure in this chain, such as Titel being Nothing so that ToUpper throws,
                ' is caught below and yields the empty-name image source. The keyword order
                ' differs from DokuTyp's: IMPORTIERT is checked only here.
                If Model.Titel.ToUpper.Contains("GEDRUCKT") Then Return GlobalFunctions.GetImageSource(Model.DateiName)
                If Model.Titel.ToUpper.Contains("IMPORTIERT") Then Return GlobalFunctions.GetImageSource(Model.DateiName)
                If Model.Titel.ToUpper.Contains("TELEFONAT") Then Return "/WinArchiv;component/Graphics/telephone_32.png"
                If Model.Titel.ToUpper.Contains("BESUCH") Then Return "/WinArchiv;component/Graphics/users3_32.png"
                ' SPRACHNOTIZ is tested before NOTIZEN, so a title like "Sprachnotizen" takes this
                ' branch even though it also contains NOTIZEN.
                If Model.Titel.ToUpper.Contains("SPRACHNOTIZ") Then Return GlobalFunctions.GetImageSource(Model.DateiName)
                If Model.Titel.ToUpper.Contains("NOTIZEN") Then Return "/WinArchiv;component/Graphics/notebook_edit_32.png"
                If Model.Titel.ToUpper.Contains("MAIL") Then Return GlobalFunctions.GetImageSource(Model.DateiName)
                If Model.Titel.ToUpper.Contains("BILDER") Then Return GlobalFunctions.GetImageSource(Model.DateiName)
                If Model.Titel.ToUpper.Contains("BRIEF") Then Return GlobalFunctions.GetImageSource(Model.DateiName)
                If IO.File.Exists(Model.DateiName) = True Then
                    Dim fi As IO.FileInfo = Nothing
                    fi = New IO.FileInfo(Model.DateiName)
                    ' fi.Extension keeps its leading dot, so an entry matches only if it equals
                    ' the upper-cased form, e.g. ".JPG".
                    If Array.IndexOf(GlobalSettings.ExtensionsBilder, fi.Extension.ToUpper) >= 0 Then Return GlobalFunctions.GetImageSource(Model.DateiName)
                    If Array.IndexOf(GlobalSettings.ExtensionsBriefe, fi.Extension.ToUpper) >= 0 Then Return GlobalFunctions.GetImageSource(Model.DateiName)
                End If
                ' An existing file whose extension is in neither list ends up here, as does a
                ' missing file.
                Return GlobalFunctions.GetImageSource(String.Empty)
            Catch ex As Exception
                Return GlobalFunctions.GetImageSource(String.Empty)
            End Try
        End Get
    End Property

    Public ReadOnly Property DokuTyp As String
        Get
            Try
                ' The first keyword found decides the result. For example, "Telefonat gedruckt"
                ' becomes "GEDRUCKT" first and returns Ausdruck, not Telefonat.
                If Model.Titel.ToUpper.Contains("GEDRUCKT") Then Return DokuTypAusdruck
                If Model.Titel.ToUpper.Contains("TELEFONAT") Then Return DokuTypTelefonat
                If Model.Titel.ToUpper.Contains("BESUCH") Then Return DokuTypBesuch
                If Model.Titel.ToUpper.Contains("SPRACHNOTIZ") Then Return DokuTypSprachnotiz
                If Model.Titel.ToUpper.Contains("NOTIZEN") Then Return DokuTypNotiz
                If Model.Titel.ToUpper.Contains("MAIL") Then Return DokuTypMail
                If Model.Titel.ToUpper.Contains("BILDER") Then Return DokuTypBild
                If Model.Titel.ToUpper.Contains("BRIEF") Then Return DokuTypBrief
                ' This point is reached only when no keyword matched, for example a title
                ' containing only IMPORTIERT.
                If IO.File.Exists(Model.DateiName) = True Then
                    Dim fi As IO.FileInfo = Nothing
                    fi = New IO.FileInfo(Model.DateiName)
                    If Array.IndexOf(GlobalSettings.ExtensionsBilder, fi.Extension.ToUpper) >= 0 Then Return DokuTypBild
                    If Array.IndexOf(GlobalSettings.ExtensionsBriefe, fi.Extension.ToUpper) >= 0 Then Return DokuTypBrief
                    ' The file exists but is neither a picture nor a letter by extension.
                    Return DokuTypDateisystem
                End If
                ' The file is missing, or DateiName names no file.
                Return DokuTypVerlaufUnbekannt
            Catch ex As Exception
                Return DokuTypVerlaufUnbekannt
            End Try
        End Get
    End Property

#End Region

#Region "Fields, Constants..."
    ''' <summary>
    ''' This is assigned only by the constructor and has no setter, so the wrapped record stays the
    ''' same for the object's lifetime.
    ''' </summary>
    Private _Model As Tätigkeit

    Public ReadOnly Property Model As Tätigkeit
        Get
            Return _Model
        End Get
    End Property


#End Region

#Region "Methoden"
    Public Sub New(pTätigkeit As Tätigkeit)
        _Model = pTätigkeit
    End Sub


#End Region

End Class
End Namespace
