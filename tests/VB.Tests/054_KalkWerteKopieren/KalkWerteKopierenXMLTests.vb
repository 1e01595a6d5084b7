' Builds a program's own copy rows by reflection and checks the XML that the program's shared
' CreateXMLText makes from them. Load reads the program's exe from its Debug net48 output. Zeile
' fills a VonNachListenKlasse with lists of the program's ProjektPositionViewModel built from
' plain positions. CreateXMLText puts the rows into a typed List, invokes the program's method and
' parses the returned string. The test sets the copy flags late-bound on the rows between these
' steps.
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Common.VB.Data.Entities
Imports Xunit

''' <summary>
''' The XML that 054 (KalkWerteKopieren) and 015 (DrohnenAufmass) hand to Velvelor, from the programs' own
''' Classes.KalkWerteKopierenXML. Both programs define the same type names, so each is loaded from its build output.
''' </summary>
Public Module ProgramAssemblies
    Public Function Load(pstrPart As String, pstrExe As String) As Assembly
        ' The path is fixed to the Debug net48 output below the repository root, so LoadFrom fails
        ' unless the program was built there.
        Return Assembly.LoadFrom(Path.Combine([Shared].SqlServerStandIn.RepoRoot, pstrPart, "src", "bin", "Debug", "net48", pstrExe))
    End Function

    ''' <summary>A VonNachListenKlasse of the program with the given source and target positions.</summary>
    Public Function Zeile(pAsm As Assembly, pVon As ProjektPosition(), pNach As ProjektPosition()) As Object
        Dim tVm As Type = pAsm.GetType("ViewModels.ProjektPositionViewModel")
        ' The list is created at run time as a List of the program's own view model type. IList
        ' lets the code add items without naming that type at compile time.
        Dim tListe As Type = GetType(List(Of )).MakeGenericType(tVm)
        Dim Liste = Function(pos As ProjektPosition()) As Object
                        Dim l As IList = CType(Activator.CreateInstance(tListe), IList)
                        ' Each view model is made through a constructor that takes one
                        ' ProjektPosition.
                        For Each p In pos : l.Add(Activator.CreateInstance(tVm, p)) : Next
                        Return l
                    End Function
        Dim z As Object = Activator.CreateInstance(pAsm.GetType("Classes.VonNachListenKlasse"))
        ' These are late-bound property sets, resolved at run time on the program's type.
        z.PrjPosVonListe = Liste(pVon)
        z.PrjPosNachListe = Liste(pNach)
        Return z
    End Function

    Public Function CreateXMLText(pAsm As Assembly, ParamArray pZeilen As Object()) As XDocument
        Dim tZeile As Type = pAsm.GetType("Classes.VonNachListenKlasse")
        Dim l As IList = CType(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(tZeile)), IList)
        For Each z In pZeilen : l.Add(z) : Next
        ' CreateXMLText is shared, so Invoke gets Nothing as its target. Parse throws if the
        ' returned text is not well-formed XML.
        Dim strXML As String = CStr(pAsm.GetType("Classes.KalkWerteKopierenXML").GetMethod("CreateXMLText").Invoke(Nothing, {l}))
        Return XDocument.Parse(strXML)
    End Function

    Public Function Pos(pstrPrjNr As String, pintLfdNr As Integer) As ProjektPosition
        ' Only PrjNr and LfdNr are set, because those are the values the XML carries for source
        ' and target positions.
        Return New ProjektPosition With {.PrjNr = pstrPrjNr, .LfdNr = pintLfdNr}
    End Function
End Module

Public Class KalkWerteKopierenXMLTests

    <Fact>
    Public Sub CopySteps_AreWrittenInOrder_WithSourceAndTargetPositions()
        Dim asm As Assembly = ProgramAssemblies.Load("054_Common", "KalkWerteKopieren.exe")
        ' z1 copies labour and material from position 2002/1 to 1001/1 and 1001/2. z2 copies
        ' third-party costs from 2002/4 to 1001/7.
        Dim z1 As Object = Zeile(asm, {Pos("2002", 1)}, {Pos("1001", 1), Pos("1001", 2)})
        z1.KopiereLohn = True
        z1.KopiereMaterial = True
        Dim z2 As Object = Zeile(asm, {Pos("2002", 4)}, {Pos("1001", 7)})
        z2.KopiereFremd = True

        Dim doc As XDocument = CreateXMLText(asm, z1, z2)

        Dim projekte = doc.Root.Elements("Projekt").ToList()
        Assert.Equal("KalkWerteKopieren", doc.Root.Name.LocalName)
        Assert.Equal(2, projekte.Count)
        ' The flags are written as "true" or "false", and z1's unset KopiereFremd comes out as
        ' "false". The source is given by PrjNrVon and LfdNrVon, and the target project by one
        ' PrjNrNach.
        Assert.Equal({"true", "true", "false", "2002", "1", "1001"},
                     {"Material", "Lohn", "Fremd", "PrjNrVon", "LfdNrVon", "PrjNrNach"}.Select(Function(n) projekte(0).Element(n).Value))
        ' Each target position becomes its own LfdNr child of LfdNrNach.
        Assert.Equal({"1", "2"}, projekte(0).Element("LfdNrNach").Elements("LfdNr").Select(Function(e) e.Value))
        Assert.Equal("true", projekte(1).Element("Fremd").Value)
        Assert.Equal({"7"}, projekte(1).Element("LfdNrNach").Elements("LfdNr").Select(Function(e) e.Value))
    End Sub

End Class
