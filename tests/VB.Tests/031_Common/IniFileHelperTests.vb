' Exercises IniFileHelper on files in a temporary folder that each test instance creates and
' Dispose deletes, since xUnit builds a new class instance for every test. The tests cover writing
' and overwriting keys, reading regardless of case, defaults for a missing key, section or file,
' listing the sections and entries of a hand-written file, clearing one section, and a section
' that repeats a key.
Imports System.IO
Imports Common.VB.Classes
Imports Xunit

''' <summary>
''' Common.VB.Classes.IniFileHelper as its callers use it (calsavex.ini [Version] SQLServer/SQLUser, Konfig*.ini
''' sections). Under Mono it goes through the kernel32 stand-in copied beside Common.VB (stubs/kernel32).
''' </summary>
Public Class IniFileHelperTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID keeps each instance's folder apart from the others.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "ini-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_Dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_Dir, True)
    End Sub

    <Fact>
    Public Sub WriteThenRead_CreatesFileAndKeys_FindsThemIgnoringCase_MissingOnesGiveTheDefault()
        Dim strIni As String = Path.Combine(_Dir, "calsavex.ini")

        Assert.True(IniFileHelper.WriteToIni("Version", "SQLServer", "127.0.0.1,1433", strIni))
        Assert.True(IniFileHelper.WriteToIni("Version", "SQLUser", "sa", strIni))
        ' Writing SQLServer a second time replaces the first value instead of adding another key.
        Assert.True(IniFileHelper.WriteToIni("Version", "SQLServer", "srv\inst", strIni))

        ' Section and key are given in a different case from the one written and still match.
        Assert.Equal("srv\inst", IniFileHelper.ReadFromIni("VERSION", "sqlserver", "", strIni))
        Assert.Equal("sa", IniFileHelper.ReadFromIni("Version", "SQLUser", "", strIni))
        ' missing key and missing section: Main's empty default selects the Jet database
        Assert.Equal("", IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", strIni))
        Assert.Equal("dflt", IniFileHelper.ReadFromIni("Pfade", "SQLServer", "dflt", strIni))
    End Sub

    <Fact>
    Public Sub MissingFile_GivesTheDefault_AnEmptySection_AndNoSectionNames()
        Dim strIni As String = Path.Combine(_Dir, "fehlt.ini")

        ' Reading from a missing file gives the default without creating the file, as the final
        ' File.Exists check shows.
        Assert.Equal("dflt", IniFileHelper.ReadFromIni("Version", "SQLServer", "dflt", strIni))
        Assert.Empty(IniFileHelper.ReadSection("Version", strIni))
        Assert.Empty(IniFileHelper.ReadSectionNames(strIni))
        Assert.False(File.Exists(strIni))
    End Sub

    <Fact>
    Public Sub SectionsOfAHandWrittenFile_AreListed_WithTheirEntries_AndClearSectionEmptiesOne()
        Dim strIni As String = Path.Combine(_Dir, "Konfig1.ini")
        ' The file has a comment line, spaces around "=", a quoted value and a blank line between
        ' sections, as a hand-written file may.
        File.WriteAllText(strIni, "; Konfiguration" & vbCrLf &
                                  "[Version]" & vbCrLf & "SQLServer = 127.0.0.1,1433" & vbCrLf & "SQLUser=""sa""" & vbCrLf & vbCrLf &
                                  "[Export]" & vbCrLf & "Pfad=C:\Export" & vbCrLf)

        Assert.Equal({"Version", "Export"}, IniFileHelper.ReadSectionNames(strIni))
        ' The section also matches regardless of case; the value comes back trimmed, and the
        ' comment and blank lines add no entries, hence the count of 2.
        Dim dicVersion = IniFileHelper.ReadSection("version", strIni)
        Assert.Equal("127.0.0.1,1433", dicVersion("SQLServer"))
        Assert.Equal(2, dicVersion.Count)
        ' quotes around a value are dropped when one key is read
        Assert.Equal("sa", IniFileHelper.ReadFromIni("Version", "SQLUser", "", strIni))

        ' ClearSection empties Version only; Export keeps its entry.
        Assert.True(IniFileHelper.ClearSection("Version", strIni))
        Assert.Empty(IniFileHelper.ReadSection("Version", strIni))
        Assert.Equal("C:\Export", IniFileHelper.ReadFromIni("Export", "Pfad", "", strIni))
    End Sub

    <Fact>
    Public Sub ASectionWithARepeatedKey_IsReadWhole_TheFirstValueCounts()
        Dim strIni As String = Path.Combine(_Dir, "Konfig2.ini")
        ' Key 1 appears twice, and ReadSection keeps one entry per key with its first value, so
        ' the count is 2, not 3.
        File.WriteAllText(strIni, "[Einheiten]" & vbCrLf & "1=m2" & vbCrLf & "2=Stk" & vbCrLf & "1=m3" & vbCrLf)

        Dim dicEinheiten = IniFileHelper.ReadSection("Einheiten", strIni)
        Assert.Equal(2, dicEinheiten.Count)
        Assert.Equal("m2", dicEinheiten("1"))
        Assert.Equal("Stk", dicEinheiten("2"))
    End Sub

End Class
