' Fills an existing address from an employee by reflection copy, then sets two fields whose names
' differ between the types.
Namespace Classes
Public Class MitarbeiterAdresseMapper


    Public Shared Sub Map(pMitarbFrom As Common.VB.Data.Entities.Mitarbeiter, pAdrTo As Common.VB.Data.Entities.Adresse)

        If (pMitarbFrom Is Nothing) Then
            Throw New ArgumentNullException(NameOf(pMitarbFrom))
        End If
        If (pAdrTo Is Nothing) Then
            Throw New ArgumentNullException(NameOf(pAdrTo))
        End If

        ' Flags limit copying to public instance members declared directly on each type, excluding
        ' inherited ones.
        Common.VB.Classes.Mapper.Map(Of Common.VB.Data.Entities.Mitarbeiter, Common.VB.Data.Entities.Adresse)(pMitarbFrom, pAdrTo, Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)

        pAdrTo.KundenNr = pMitarbFrom.Nummer
        pAdrTo.Straße = pMitarbFrom.Strasse

    End Sub

End Class

End Namespace
