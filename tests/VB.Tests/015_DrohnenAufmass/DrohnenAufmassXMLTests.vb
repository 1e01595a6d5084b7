' Checks the Projekt element that CreateXMLText builds for one survey row: the project number, the
' running numbers of its target positions, and just the quantity element that the shared settings'
' Menge value selects when the document is built.
Imports System.Reflection
Imports System.Xml.Linq
Imports Xunit

''' <summary>The &lt;DrohnenAufmass&gt; XML of 015 for assigned survey values: the quantity the Menge setting names.</summary>
Public Class DrohnenAufmassXMLTests

    <Fact>
    Public Sub Assignment_WritesTheQuantityOfTheMengeSetting_AndTheTargetPositions()
        Dim asm As Assembly = ProgramAssemblies.Load("015_Classes", "DrohnenAufmass.exe")
        Dim einstellungen As Object = asm.GetType("Classes.AppSettings").GetProperty("Instance").GetValue(Nothing)
        Dim z As Object = Zeile(asm, {}, {Pos("1001", 3), Pos("1001", 4)})
        z.SollMenge = 12.5
        z.IstMenge = 11.0

        ' The settings instance is shared, so the same row z gives a SollMenge element under
        ' "SOLL" and an IstMenge element under "IST".
        einstellungen.Menge = "SOLL"
        Dim soll As XElement = CreateXMLText(asm, z).Root.Element("Projekt")
        einstellungen.Menge = "IST"
        Dim ist As XElement = CreateXMLText(asm, z).Root.Element("Projekt")

        Assert.Equal("1001", soll.Element("PrjNr").Value)
        Assert.Equal({"3", "4"}, soll.Element("LfdNrList").Elements("LfdNr").Select(Function(e) e.Value))
        Assert.NotNull(soll.Element("SollMenge"))
        Assert.Null(soll.Element("IstMenge"))
        Assert.NotNull(ist.Element("IstMenge"))
        Assert.Null(ist.Element("SollMenge"))
    End Sub

End Class
