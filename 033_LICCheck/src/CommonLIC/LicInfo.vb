' Holds the license content and converts it to and from one text line. ToTextLine writes
' pipe-separated key=value parts, with one M= part per module holding the number, count, trial
' date and text separated by semicolons. InitFromTextLine clears the object and parses such a line
' back. Dates are written as yyyy-MM-dd in the invariant culture, and an absent date is written as
' an empty field. The Copy methods produce a copy whose module list and ModulLicense objects are
' new rather than shared with the source.
Imports Common.VB.Classes

Namespace Global.CommonLIC.Classes

    ''' <summary>Datenbank der Velvelor-Installation, für die die Lizenz gilt.</summary>
    Public Enum EnumDBProvider
        Undefined = 0
        ''' <summary>
        ''' ToTextLine writes the member name, so DB=SQL or DB=JET, and InitFromTextLine parses that
        ''' name back.
        ''' </summary>
        SQL = 1
        JET = 2
    End Enum

    ''' <summary>Lizenz eines Moduls: Anzahl Lizenzen und ggf. Ablaufdatum der Testversion.</summary>
    Public Class ModulLicense
        Public Property Modul As New Modul
        Public Property AnzahlLizenzen As Integer
        ''' <summary>
        ''' Nothing means no trial; Registration treats a module as expired from this day on.
        ''' </summary>
        Public Property TestVersionAblaufDatum As Date?
        Public Property LizenzText As String = ""

        Public Sub Copy(pSource As ModulLicense)
            ' Copies into this object's own Modul instead of taking over the source's reference.
            Modul.Copy(pSource.Modul)
            AnzahlLizenzen = pSource.AnzahlLizenzen
            TestVersionAblaufDatum = pSource.TestVersionAblaufDatum
            LizenzText = pSource.LizenzText
        End Sub
    End Class

    ''' <summary>
    ''' Inhalt der Lizenz (Tabelle Velvelor_LIC bzw. Datei lic.register), als eine Textzeile gespeichert:
    ''' DB=SQL|Schule=0|Ermittlung=2026-12-31|M=1500;3;;Text|M=1501;999;2026-12-31;
    ''' </summary>
    Public Class LicInfo
        Public Property DBProviderEnum As EnumDBProvider = EnumDBProvider.Undefined
        Public Property IstSchulVersion As Boolean
        Public Property ErmittlungsPhaseAblaufDatum As Date?
        Public Property ModulLicenseList As New List(Of ModulLicense)

        Public Sub Clear()
            DBProviderEnum = EnumDBProvider.Undefined
            IstSchulVersion = False
            ErmittlungsPhaseAblaufDatum = Nothing
            ModulLicenseList.Clear()
        End Sub

        Public Sub Copy(pSource As LicInfo)
            DBProviderEnum = pSource.DBProviderEnum
            IstSchulVersion = pSource.IstSchulVersion
            ErmittlungsPhaseAblaufDatum = pSource.ErmittlungsPhaseAblaufDatum
            ' Builds new ModulLicense objects, so later changes to the source list or to its
            ' entries do not reach this copy.
            ModulLicenseList = pSource.ModulLicenseList.Select(Function(ml)
                                                                   Dim lCopy As New ModulLicense
                                                                   lCopy.Copy(ml)
                                                                   Return lCopy
                                                               End Function).ToList()
        End Sub

        Public Function ToTextLine() As String
            Dim lstParts As New List(Of String) From {
                "DB=" & DBProviderEnum.ToString(),
                "Schule=" & If(IstSchulVersion, "1", "0"),
                "Ermittlung=" & DateToText(ErmittlungsPhaseAblaufDatum)}
            For Each ml As ModulLicense In ModulLicenseList
                ' The text has | turned into a space and ; into a comma so that it cannot split
                ' the line or the module part; "A|B;C" is written as "A B,C" and reads back in
                ' that form.
                lstParts.Add("M=" & ml.Modul.ModulNr.ToString() & ";" & ml.AnzahlLizenzen.ToString() & ";" &
                             DateToText(ml.TestVersionAblaufDatum) & ";" & ml.LizenzText.Replace("|", " ").Replace(";", ","))
            Next
            Return String.Join("|", lstParts)
        End Function

        ''' <summary>Liest den Inhalt aus einer Zeile im Format von ToTextLine.</summary>
        Public Sub InitFromTextLine(pstrLine As String)
            ' Clears first, so keys missing from the line keep their defaults and modules are
            ' never appended to earlier ones.
            Clear()
            For Each strPart As String In pstrLine.Trim().Split("|"c)
                Dim intPos As Integer = strPart.IndexOf("="c)
                ' Parts without = or with an empty key (= at position 0) are skipped; unknown keys
                ' fall through the Select unused.
                If intPos <= 0 Then Continue For
                ' Everything after the first = is the value, so a value may itself contain =.
                Dim strValue As String = strPart.Substring(intPos + 1)
                Select Case strPart.Substring(0, intPos)
                    Case "DB"
                        ' TryParse is case-sensitive here and leaves Undefined when the name does
                        ' not match.
                        [Enum].TryParse(strValue, DBProviderEnum)
                    Case "Schule"
                        ' Only the exact text "1" means true.
                        IstSchulVersion = (strValue = "1")
                    Case "Ermittlung"
                        ErmittlungsPhaseAblaufDatum = TextToDate(strValue)
                    Case "M"
                        ' Trace: "1500;3;;Text" gives ModulNr 1500, 3 licenses, no trial date and
                        ' the text "Text". The first three fields are required; a missing field or
                        ' a non-number throws and leaves only the modules read so far.
                        Dim aryFields() As String = strValue.Split(";"c)
                        Dim ml As New ModulLicense
                        ml.Modul.ModulNr = Integer.Parse(aryFields(0))
                        ml.AnzahlLizenzen = Integer.Parse(aryFields(1))
                        ml.TestVersionAblaufDatum = TextToDate(aryFields(2))
                        ' The fourth field is optional, and any fields after it are dropped.
                        ml.LizenzText = If(aryFields.Length > 3, aryFields(3), "")
                        ModulLicenseList.Add(ml)
                End Select
            Next
        End Sub

        Private Shared Function DateToText(pDate As Date?) As String
            Return If(pDate.HasValue, pDate.Value.ToString("yyyy-MM-dd"), "")
        End Function

        Private Shared Function TextToDate(pstrText As String) As Date?
            If String.IsNullOrEmpty(pstrText) Then Return Nothing
            ' Any other format throws a FormatException.
            Return Date.ParseExact(pstrText, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
