Imports System.IO
Imports Xunit

Public Class IniTests
    ''' <summary>
    ''' Each test gets a file with a new GUID name in the temp folder, so no two tests share a file,
    ''' and the file does not exist until something writes it.
    ''' </summary>
    Private Shared Function TempIni() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
    End Function

    <Fact>
    Public Sub SetValueCreatesTheFileAndGetValueReadsItBack()
        Dim file As String = TempIni()
        Assert.True(INI.SetValue(file, "Main", "Name", "Telri"))
        Assert.True(INI.SetIntValue(file, "Main", "Count", 5))
        Assert.True(INI.SetValue(file, "Other", "Key", "v"))
        Assert.Equal("Telri", INI.GetValue(file, "Main", "Name"))
        Assert.Equal(5, INI.GetIntValue(file, "Main", "Count"))
        ' A missing key read with no default comes back as the string "False", not as Nothing or
        ' an empty string.
        Assert.Equal("False", INI.GetValue(file, "Main", "Missing"))
        ' For a section that is not in the file, the default passed in is returned as it is.
        Assert.Equal(7, INI.GetIntValue(file, "Nowhere", "Count", 7))
        ' Sections and keys are listed in the order they were first written: Main before Other,
        ' Name before Count.
        Assert.Equal({"Main", "Other"}, INI.GetAllSections(file))
        Assert.Equal({"Name", "Count"}, INI.GetAllKeys(file, "Main"))
    End Sub

    <Fact>
    Public Sub SetIntValueCreatesAMissingFile()
        Dim file As String = TempIni()
        Assert.True(INI.SetIntValue(file, "Main", "Count", 12))
        Assert.Equal(12, INI.GetIntValue(file, "Main", "Count"))
    End Sub

    <Fact>
    Public Sub AnUnloadableFileGivesOneEmptyName()
        Dim file As String = TempIni()
        ' A file that does not exist lists as an array holding one empty string, not as an empty
        ' array.
        Assert.Equal({""}, INI.GetAllSections(file))
        Assert.Equal({""}, INI.GetAllKeys(file, "Main"))
    End Sub

    <Fact>
    Public Sub IniFileRoundTripsAKeyContainingEquals()
        Dim first As New IniFile
        first.SetValue("A", "a=b", "c")
        first.SetValue("A", "plain", "d")
        Dim text As String = first.ToString()
        ' A key containing "=" is written inside quotes, which lets FromString read it back as one
        ' key with the value after it.
        Assert.Contains("""a=b""=c", text)
        Dim second As New IniFile
        Assert.True(second.FromString(text))
        Assert.Equal("c", second.GetValue("A", "a=b"))
        Assert.Equal("d", second.GetValue("A", "plain"))
    End Sub

    <Fact>
    Public Sub FromStringSkipsCommentsAndAcceptsEveryLineEnd()
        Dim file As New IniFile
        ' The text mixes CR, LF and CRLF line ends. The ";k=1" line is a comment, so section A
        ' holds only j. "m=x" is not a number, so GetIntValue falls back to its default 9.
        Assert.True(file.FromString("[A]" & vbCr & ";k=1" & vbLf & "j=2" & vbCrLf & "[B]" & vbLf & "m=x"))
        Assert.Equal("none", file.GetValue("A", ";k", "none"))
        Assert.Equal({"j"}, file.GetAllKeys("A"))
        Assert.Equal(2, file.GetIntValue("A", "j"))
        Assert.Equal(9, file.GetIntValue("B", "m", 9))
    End Sub

    <Fact>
    Public Sub FromStringFailsOnAnOpenHeaderOrAKeyBeforeAnySection()
        ' An unclosed section header, or a key that comes before any header, makes FromString
        ' return False.
        Assert.False(New IniFile().FromString("[A"))
        Assert.False(New IniFile().FromString("k=v" & vbCrLf & "[A]"))
    End Sub

    <Fact>
    Public Sub SetValueLeavesAFileItCannotReadWhole()
        Dim file As String = TempIni()
        ' A key before the first section makes Load fail, so SetValue returns False and leaves the
        ' file's text exactly as it was.
        System.IO.File.WriteAllText(file, "k=v" & vbCrLf & "[A]" & vbCrLf & "x=1")
        Assert.False(New IniFile().Load(file))
        Assert.False(INI.SetValue(file, "A", "y", "2"))
        Assert.Equal("k=v" & vbCrLf & "[A]" & vbCrLf & "x=1", System.IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub ASectionWithNoKeysIsListedAndSaved()
        Dim file As String = TempIni()
        System.IO.File.WriteAllText(file, "[Empty]" & vbCrLf & "[A]" & vbCrLf & "x=1")
        ' A section with no keys lists as one empty name. Saving keeps that section, followed by a
        ' blank line before the next header.
        Assert.Equal({""}, INI.GetAllKeys(file, "Empty"))
        Assert.True(INI.SetValue(file, "A", "y", "2"))
        Assert.Equal("[Empty]" & vbCrLf & vbCrLf & "[A]" & vbCrLf & "x=1" & vbCrLf & "y=2", System.IO.File.ReadAllText(file))
    End Sub
End Class
