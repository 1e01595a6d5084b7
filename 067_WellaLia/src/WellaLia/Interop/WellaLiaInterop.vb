' Gives COM clients access to the WellaLia article and price lookups. Each call creates a WellaLia
' object, converts interop inputs to service types with the shared Mapper, calls the service, and
' maps the results back to interop types. Errors do not reach COM as exceptions: each method
' writes the message into the ByRef error string, logs it, and returns an empty object.
Imports System.Runtime.InteropServices
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Interfaces
Imports WellaLia
Imports WellaLia.Classes
Imports WellaLia.Interop.Classes
Imports WellaLia.Interop.Lists
Imports WellaLia.Interop.Mapping
Imports Mapper = WellaLia.Interop.Mapping.Mapper

Namespace WellaLia.Interop

    <ComClass(WellaLiaInterop.ClassId, WellaLiaInterop.InterfaceId, WellaLiaInterop.EventsId)> _
    Public Class WellaLiaInterop

        Public Const ClassId As String = "0382b217-2fc4-48ad-b231-b51eae59fc37"
        Public Const EventsId As String = "328550b8-ca54-4f7f-9360-202f5b4389d5"
#Disable Warning BC42304 ' XML document tag 'interfaceId' is not declared in the XML comments for the type.
        Public Const InterfaceId As String = "8b01d38a-a55f-4f64-9782-71a6754604fc"
#Enable Warning BC42304 ' XML document tag 'interfaceId' is not declared in the XML comments for the type.

        ''' <summary>
        ''' prefstrErrMsg is passed ByRef to the service, so it may also carry a message that the
        ''' service itself reports without throwing.
        ''' </summary>
        Public Function GetArtikel(pstrKundennr As String, pstrBenutzer As String, pstrPasswort As String, pstrArtikelNr As String, ByRef prefstrErrMsg As String) As Classes.Artikel
            Try
                Dim oWellaLia As New WellaLia()
                Dim oArtikelClass As New Global.WellaLia.Classes.Artikel()
                Dim oArtikelInterop As Global.WellaLia.Interop.Classes.Artikel
                oArtikelClass = oWellaLia.GetArtikel(pstrKundennr, pstrBenutzer, pstrPasswort, pstrArtikelNr, prefstrErrMsg)
                oArtikelInterop = Mapper.Instance.Map(Of Global.WellaLia.Interop.Classes.Artikel)(oArtikelClass)
                Return oArtikelInterop

            Catch ex As Exception
                ' On failure the caller receives an empty Artikel, so it has to check
                ' prefstrErrMsg to tell a failure from a real result.
                prefstrErrMsg = ex.Message
                Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
                Return New Classes.Artikel()
            End Try

        End Function

        Public Function GetArtikelPreis(pstrKundennr As String, pstrBenutzer As String, pstrPasswort As String, poArtikelMenge As Global.WellaLia.Interop.Lists.ArtikelMengeList, ByRef prefstrErrMsg As String) As Global.WellaLia.Interop.Lists.ArtikelPreisList
            Try
                Dim oWellaLia As New WellaLia()
                Dim oArtikelMenge As New List(Of Global.WellaLia.Interop.Classes.ArtikelMenge)
                Dim oArtikelMengeList As List(Of Global.WellaLia.Classes.ArtikelMenge)
                Dim oArtikelPreisList As List(Of Global.WellaLia.Classes.ArtikelPreis)

                ' The COM list is copied into a generic List because AutoMapper maps List to List
                ' through the registered element maps. An empty input list skips the loop, because
                ' 0 To -1 runs no iterations, and a Nothing input throws here and ends in the
                ' Catch block.
                For intIndex As Integer = 0 To poArtikelMenge.Count - 1
                    oArtikelMenge.Add(poArtikelMenge.Item(intIndex))
                Next

                ' For example, three interop quantities produce three service ArtikelMenge objects
                ' in the same order.
                oArtikelMengeList = Mapper.Instance.Map(Of List(Of Global.WellaLia.Classes.ArtikelMenge))(oArtikelMenge)

                oArtikelPreisList = oWellaLia.GetArtikelPreis(pstrKundennr, pstrBenutzer, pstrPasswort, oArtikelMengeList, prefstrErrMsg)
                Dim oArtikelPreisListInterop As List(Of Global.WellaLia.Interop.Classes.ArtikelPreis)
                oArtikelPreisListInterop = Mapper.Instance.Map(Of List(Of Global.WellaLia.Interop.Classes.ArtikelPreis))(oArtikelPreisList)

                ' Results go into an ArtikelPreisList because that is the list type COM clients
                ' can read, and ForEach adds the items in their mapped order.
                Dim oArtikelPreisListSTA As New Global.WellaLia.Interop.Lists.ArtikelPreisList()
                oArtikelPreisListInterop.ForEach(AddressOf oArtikelPreisListSTA.Add)

                Return oArtikelPreisListSTA

            Catch ex As Exception
                prefstrErrMsg = ex.Message
                Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
                ' On failure an empty list with Count 0 is returned, and the reason is in
                ' prefstrErrMsg.
                Return New Global.WellaLia.Interop.Lists.ArtikelPreisList()
            End Try
        End Function

    End Class

End Namespace
