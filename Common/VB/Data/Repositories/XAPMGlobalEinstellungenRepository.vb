' Stores and loads the global settings by reflection. Selected yields the property names to
' process, Update reads each value by name and saves it through EinstRepo, and Get loads each
' entry, creates the result on the first one found and converts the stored text to the property's
' type. Letzte_Firma is saved with ComputerUser as its scope, every other entry with an empty one.
Imports Common.VB.Data.Entities
Imports Common.VB.Classes

Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' Settings of WinGALLENEX for all companies, under DBName "XAPMGlobal" (same pattern as
    ''' XPlanerGlobalEinstellungenRepository): each property is one entry named after it, Letzte_Firma per computer\user.
    ''' </summary>
    Public Class XAPMGlobalEinstellungenRepository
        Inherits EinstellungenRepositoryBase(Of XAPMGlobalEinstellungen)

        ''' <summary>
        ''' Each entry must be the exact name of a public property of XAPMGlobalEinstellungen,
        ''' because GetProperty(name) resolves it. An unmatched name gives Nothing, and the
        ''' following call throws into the Catch.
        ''' </summary>
        Private Shared ReadOnly PropertyNames As String() = {
            XAPMGlobalEinstellungen.Letzte_FirmaPropertyName, XAPMGlobalEinstellungen.MainWindowFunktionsleistenBreitePropertyName,
            XAPMGlobalEinstellungen.TerminPlanerAnsichtWochenPropertyName, XAPMGlobalEinstellungen.ArbAufAlleFristMonatePropertyName,
            XAPMGlobalEinstellungen.SymboleKarteGrossPropertyName}

        Private _DA As DataAccess
        Protected Overrides ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public Overrides ReadOnly Property DBName As String
            Get
                Return "XAPMGlobal"
            End Get
        End Property

        Public Sub New(pDA As DataAccess)
            _DA = pDA
        End Sub

        Private Function Selected() As IEnumerable(Of String)
            ' Filter names that are not in PropertyNames are ignored, so the filter can only
            ' narrow the fixed list.
            Return PropertyNames.Where(Function(n) PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(n))
        End Function

        ''' <summary>The entries of the properties in PropertiesFilter (all when empty); the first failure exits.</summary>
        Public Overrides Sub Update(pEntity As XAPMGlobalEinstellungen, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                For Each strName In Selected()
                    Dim wert = GetType(XAPMGlobalEinstellungen).GetProperty(strName).GetValue(pEntity).ToString()
                    EinstRepo.EinstellungSpeichern(strName, wert, If(strName = XAPMGlobalEinstellungen.Letzte_FirmaPropertyName, ComputerUser, String.Empty), prefstrErrMsg)
                    ' Entries saved before the failing one stay saved; only the remaining ones are
                    ' skipped.
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                Next
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Nothing when no entry is stored; properties without an entry or with a value that doesn't parse keep their
        ''' defaults.
        ''' </summary>
        Public Overrides Function [Get](pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As XAPMGlobalEinstellungen
            prefstrErrMsg = ""
            Try
                ' liste starts as Nothing, and the same variable is handed to every
                ' EinstellungLaden call of this loop.
                Dim liste As List(Of Einstellung) = Nothing
                Dim result As XAPMGlobalEinstellungen = Nothing
                For Each strName In Selected()
                    Dim entityEinstellung As Einstellung = EinstRepo.EinstellungLaden(liste, strName, pintBenuzterNr, prefstrErrMsg)
                    ' One load error drops the whole result, even the properties already set.
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                    If IsNothing(entityEinstellung) Then Continue For
                    If IsNothing(result) Then result = New XAPMGlobalEinstellungen()
                    result.OriginalEinstellungen.Add(entityEinstellung)
                    Dim prop = GetType(XAPMGlobalEinstellungen).GetProperty(strName)
                    Try
                        ' Stored text is parsed with the invariant culture. "3" for an Integer
                        ' property gives 3. "abc" throws FormatException, which is swallowed, so
                        ' the default stays. A value too large for the type throws
                        ' OverflowException, which the outer Catch turns into an error message and
                        ' a result of Nothing.
                        prop.SetValue(result, Convert.ChangeType(entityEinstellung.Wert, prop.PropertyType, Globalization.CultureInfo.InvariantCulture))
                    Catch ex As FormatException
                    End Try
                Next
                Return result
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
