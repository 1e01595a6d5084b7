Namespace BZPData
    Partial Public Class ProjektData

        ''' <summary>
        ''' The last phase (latest start) of a project or repair among the phases loaded for the overview; Nothing when it has none.
        ''' </summary>
        Public Shared Function GetDataBauphaseLast(pstrPrjNr As String, pbolReparatur As Boolean) As Bauphase
            Return AppSettings.ProjektÜbersichtBauphasen.Where(Function(bp) bp.PrjNr = pstrPrjNr AndAlso bp.Reparatur = pbolReparatur).OrderBy(Function(bp) bp.Beginn).LastOrDefault()
        End Function

    End Class
End Namespace
