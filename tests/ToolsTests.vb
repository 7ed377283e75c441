Imports System.IO
Imports Xunit

Public Class ToolsTests
    <Fact>
    Public Sub EncryptThenDecryptGivesTheTextBack()
        ' Text encrypted with a pass phrase differs from the original and decrypts back with the
        ' same phrase. Empty cipher text decrypts to Nothing, and non-ASCII text such as "Grüße,
        ' café" survives the round trip.
        Dim secret As String = Encryption.Encrypt("pass phrase", "Hello, TelriNia")
        Assert.NotEqual("Hello, TelriNia", secret)
        Assert.Equal("Hello, TelriNia", Encryption.Decrypt("pass phrase", secret))
        Assert.Null(Encryption.Decrypt("pass phrase", ""))
        Assert.Equal("Grüße, café", Encryption.Decrypt("pass phrase", Encryption.Encrypt("pass phrase", "Grüße, café")))
    End Sub

    <Fact>
    Public Sub InvalidCharactersAreFoundAndStripped()
        ' The first character of each platform list is used, so the test holds whichever
        ' characters the platform forbids.
        Dim badName As Char = Path.GetInvalidFileNameChars()(0)
        Dim badPath As Char = Path.GetInvalidPathChars()(0)
        Assert.True(Misc_Tools.FileNameHasInvalidChars("a" & badName & "b.txt"))
        Assert.False(Misc_Tools.FileNameHasInvalidChars("ab.txt"))
        Assert.True(Misc_Tools.PathHasInvalidChars("dir" & badPath & "x"))
        Assert.False(Misc_Tools.PathHasInvalidChars("dir"))
        Assert.Equal("ab.txt", Misc_Tools.FileNameWithoutInvalidChars("a" & badName & "b.txt"))
        ' Passing True also drops the extension, so "ab.txt" becomes "ab".
        Assert.Equal("ab", Misc_Tools.FileNameWithoutInvalidChars("a" & badName & "b.txt", True))
        Assert.Equal("dirx", Misc_Tools.PathWithoutInvalidChars("dir" & badPath & "x"))
    End Sub

    <Fact>
    Public Sub ShufflesKeepTheItemsAndGiveEveryOrderAsOften()
        Dim ints As Integer() = Misc_Tools.RandomizeIntArray({1, 2, 3, 4, 5})
        Array.Sort(ints)
        Assert.Equal({1, 2, 3, 4, 5}, ints)
        ' 30000 shuffles of three items: each of the six orders about 5000 times (sd 65).
        Dim counts As New Dictionary(Of String, Integer)
        For i = 1 To 30000
            ' Each pass adds one order from RandomizeIntArray and one from RandomizeArray prefixed
            ' with "o". The two functions are counted apart, which is why 6 orders times 2 gives
            ' the 12 keys checked below.
            For Each order As String In {String.Join("", Misc_Tools.RandomizeIntArray({1, 2, 3})), "o" & String.Join("", Misc_Tools.RandomizeArray(New Object() {1, 2, 3}))}
                counts(order) = If(counts.ContainsKey(order), counts(order), 0) + 1
            Next
        Next
        Assert.Equal(12, counts.Count)
        ' 4700 to 5300 is 5000 ± 300, about 4.6 standard deviations of 65, so a fair shuffle
        ' almost never falls outside it.
        Assert.All(counts.Values, Sub(count) Assert.InRange(count, 4700, 5300))
    End Sub

    <Fact>
    Public Sub SeperatePathFromFileNameSplitsAtTheLastBackslash()
        Dim folder As String = Nothing, name As String = Nothing
        ' The split is at the last backslash, whatever the platform. The folder comes back without
        ' a trailing backslash, and empty input gives two empty strings.
        Misc_Tools.SeperatePathFromFileName("C:\data\images\nocat.png", folder, name)
        Assert.Equal("C:\data\images", folder)
        Assert.Equal("nocat.png", name)
        Misc_Tools.SeperatePathFromFileName("C:\data\nocat.png", folder, name, True)
        Assert.Equal("nocat", name)
        Misc_Tools.SeperatePathFromFileName("", folder, name)
        Assert.Equal("", folder)
        Assert.Equal("", name)
    End Sub

    <Fact>
    Public Sub BoolStringToIntTakesOnlyTrueOrFalse()
        ' "TRUE" gives -1, the integer value of True in Visual Basic, and the case of the text is
        ' ignored. Any other word than true or false throws ArgumentException.
        Assert.Equal(-1, Misc_Tools.BoolStringToInt("TRUE"))
        Assert.Equal(0, Misc_Tools.BoolStringToInt("false"))
        Assert.Throws(Of ArgumentException)(Function() Misc_Tools.BoolStringToInt("yes"))
    End Sub

    <Theory>
    <InlineData(7, "Seven")>
    <InlineData(40, "Forty")>
    <InlineData(47, "Forty seven")>
    <InlineData(112, "One hundred and twelve")>
    <InlineData(245, "Two hundred and forty five")>
    <InlineData(999, "Nine hundred and ninety nine")>
    <InlineData(-1, "N/A")>
    <InlineData(1000, "N/A")>
    Public Sub NumberToWordSpellsZeroTo999(number As Integer, words As String)
        ' Words are capitalised only at the start, and "and" follows the hundreds, so 112 gives
        ' "One hundred and twelve". -1 and 1000, just outside the range, give "N/A".
        Assert.Equal(words, NumberToWord.Convert(number))
    End Sub

    <Fact>
    Public Sub TheLogoIsABitmap()
        ' The logo resource must load as a Bitmap.
        Assert.IsType(Of System.Drawing.Bitmap)(Global.TelriNia.AddTools.My.Resources.TelriNia_Logo)
    End Sub
End Class
