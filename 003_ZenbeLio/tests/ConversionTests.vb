Imports Xunit

''' <summary>
''' Converts legacy text through ConversionController.toUnicode with the data\*.dat tables copied
''' next to the tests; expected Khmer Unicode is given as hex code points.
''' </summary>
Public Class ConversionTests

    Private Shared Function controller() As ConversionController
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Return New ConversionController
    End Function

    Private Shared Function convert(ByVal font As String, ByVal legacy As String) As String
        Dim result As String = ""
        For Each ch As Char In controller.toUnicode(New FormatString(legacy, font)).sentence
            result &= " " & AscW(ch).ToString("X4")
        Next
        Return result.Trim
    End Function

    ' One sentence per font-name prefix; AP is ZenbeLio's own sample "eKaH".
    <Theory>
    <InlineData("Limon S1", "xJuM sRlaj; Pasa Ex" & ChrW(&HB9) & "r.", "1781 17D2 1789 17BB 17C6 0020 179F 17D2 179A 179B 17B6 1789 17CB 0020 1797 17B6 179F 17B6 0020 1781 17D2 1798 17C2 179A 17D4")>
    <InlineData("ABC-TEXT-05", ChrW(&HCB) & ChrW(&HE2) & "neTobReTskm" & ChrW(&HB7) & "uCa", "1781 17D2 1789 17BB 17C6 1794 17B6 1793 1791 17C5 1794 17D2 179A 1791 17C1 179F 1780 1798 17D2 1796 17BB 1787 17B6")>
    <InlineData("ABC-TEXT-05A", "sYs" & ChrW(&HB0) & "I BiPBelak", "179F 17BD 179F 17D2 178F 17B8 200B 1796 17B7 1797 1796 179B 17C4 1780")>
    <InlineData("Khek Title", "ci" & ChrW(&HE6) & ChrW(&HA7) & "wmCRUk eB" & ChrW(&HE5) & "FM", "1785 17B7 1789 17D2 1785 17B9 1798 1787 17D2 179A 17BC 1780 0020 1796 17C4 17C7 1792 17C6")>
    <InlineData("FK Bokor", "e" & ChrW(&HE7) & "agbR" & ChrW(&HE4) & " k" & ChrW(&HED) & "eTo", "1798 17C9 17C4 1784 1794 17D2 179A 17B6 17C6 0020 1780 17BB 17C6 1791 17C5")>
    <InlineData("Bh Battambang", "ek" & ChrW(&HF0) & "eQ" & ChrW(&HB9) & "aH " & ChrW(&HE2) & "n", "1780 17C1 179A 17D2 178A 17B7 17CD 1788 17D2 1798 17C4 17C7 0020 1794 17B6 1793")>
    <InlineData("Sh Siemreap", "eToCYbK" & ChrW(&HB4) & "a :", "1791 17C5 1787 17BD 1794 1782 17D2 1793 17B6 0020 17D6")>
    <InlineData("APSARA", "eKaH", "1782 17C4 17C7")>
    <InlineData("VORLEAK", "Tijes[vePo" & ChrW(&HCC) & "xJuM", "1791 17B7 1789 179F 17C0 179C 1797 17C5 17B1 17D2 1799 1781 17D2 1789 17BB 17C6")>
    <InlineData("NORLEAK", "salaer[n eBaHev[n", "179F 17B6 179B 17B6 179A 17C0 1793 0020 1796 17C4 17C7 179C 17C0 1793")>
    Public Sub EachFamilyConvertsASentence(ByVal font As String, ByVal legacy As String, ByVal expected As String)
        Assert.Equal(expected, convert(font, legacy))
    End Sub

    ' Subscripts in either typing order, a south one then an east one; west vowels merging with
    ' east and north vowels; a U under an upper vowel standing for the hidden consonant shifter.
    <Theory>
    <InlineData("Limon S1", "kR", "1780 17D2 179A")>
    <InlineData("Limon S1", "sR" & ChrW(&HB0) & "I s" & ChrW(&HB0) & "RI k" & ChrW(&HB0) & ChrW(&HBA), "179F 17D2 178F 17D2 179A 17B8 0020 179F 17D2 178F 17D2 179A 17B8 0020 1780 17D2 178F 17D2 1799")>
    <InlineData("APSARA", "eKa es[v el{n eno eF" & ChrW(&HBC) & "O", "1782 17C4 0020 179F 17C0 179C 0020 179B 17BF 1793 0020 1793 17C5 0020 1792 17D2 179C 17BE")>
    <InlineData("APSARA", "mIu mauM kuM", "1798 17C9 17B8 0020 1798 17C9 17B6 17C6 0020 1780 17BB 17C6")>
    Public Sub ClustersAndVowelsAreReordered(ByVal font As String, ByVal legacy As String, ByVal expected As String)
        Assert.Equal(expected, convert(font, legacy))
    End Sub

    ' Glyphs that stand for several characters, and the engines' look-ahead merges: PO + AA + NYO
    ' tail is NYO, the raw real subscript NYO codes stay subscripts, BA/PO + tails, QU + TRIISAP.
    <Theory>
    <InlineData("ABC", "ekr" & ChrW(&HB0) & ChrW(&HE0), "1780 17C1 179A 17D2 178F 17B7 17CD")>
    <InlineData("VORLEAK", ChrW(&HE2) & """ e" & ChrW(&HE3), "1794 17C9 17B6 0020 1794 17C5")>
    <InlineData("Limon S1", "BaJ Ba" & ChrW(216) & " bJ B" & ChrW(&HE1) & " b" & ChrW(&HE1), "1789 0020 1789 17D2 1789 0020 17AB 0020 17AE 0020 17AC")>
    <InlineData("Khek", ChrW(&HE6) & "J " & ChrW(&HE6) & ChrW(239), "1789 0020 1789 17D2 1789")>
    <InlineData("FK", "Ba" & ChrW(162) & " " & ChrW(&HE6) & ChrW(239) & " B" & ChrW(&HE1), "1789 17D2 1789 0020 1789 17D2 1789 0020 17AE")>
    <InlineData("APSARA", "}' }", "17A8 0020 17A7")>
    Public Sub SpecialGlyphsExpandAndMerge(ByVal font As String, ByVal legacy As String, ByVal expected As String)
        Assert.Equal(expected, convert(font, legacy))
    End Sub

    ' PO + AA + NIKAHIT merges into NYO only when a vowel or subscript follows the NIKAHIT, which is
    ' kept when a "J" follows it; FK's SRAK_OM puts its NIKAHIT in the syllable, after a shifter.
    <Theory>
    <InlineData("ABC", "BaMk BaMJ", "1796 17B6 17C6 1780 0020 1789 17C6 17D2 1789")>
    <InlineData("APSARA", "BaMk BaMJ", "1796 17B6 17C6 1780 0020 1789 17C6 17D2 1789")>
    <InlineData("Bh Battambang", "BaMk BaMJ", "1796 17B6 17C6 1780 0020 1789 17C6 17D2 1789")>
    <InlineData("VORLEAK", "BaMk BaMJ", "1796 17B6 17C6 1780 0020 1789 17C6 17D2 1789")>
    <InlineData("Limon S1", "BaMk BaMu", "1796 17B6 17C6 1780 0020 1789 17BB 17C6")>
    <InlineData("Khek", "BaMk", "1796 17B6 17C6 1780")>
    <InlineData("FK", "BaMk k" & ChrW(&HED) & """", "1796 17B6 17C6 1780 0020 1780 17C9 17BB 17C6")>
    Public Sub NikahitAfterPOAndAADecidesTheMerge(ByVal font As String, ByVal legacy As String, ByVal expected As String)
        Assert.Equal(expected, convert(font, legacy))
    End Sub

    ' A table may hold blank lines; QU typed as an independent vowel merges with TRIISAP into QUK
    ' in the engines that step one character per pass.
    <Fact>
    Public Sub IndependentQUAndTriisapMergeIntoQUK()
        Dim path As String = IO.Path.GetTempFileName
        Try
            IO.File.WriteAllText(path, "# Author : PAN Localization Cambodia" & vbCrLf & "   " & vbCrLf & "007D 17A7 3" & vbCrLf & "0027 17CA 4" & vbCrLf)
            For Each scripts As Collection In {New LimonEngine(path).toCSS("}'"), New KhekEngine(path).toCSS("}'"), New FKEngine(path).toCSS("}'")}
                Assert.Equal(1, scripts.Count)
                Assert.Equal(&H17A8, DirectCast(scripts(1), KhmerScript).khmerUnicode)
            Next
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub TableWithoutAuthorLineIsRefused()
        Dim path As String = IO.Path.GetTempFileName
        Try
            IO.File.WriteAllText(path, "# Author : someone else" & vbCrLf & "006B 1780 1" & vbCrLf)
            Dim ex As Exception = Assert.Throws(Of Exception)(Function() New LimonEngine(path))
            Assert.StartsWith("NOT TALRITEC FILE", ex.Message)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub UnknownPrefixAndEmptySentence()
        Dim c As ConversionController = controller()
        Dim arial As New FormatString("eKaH", "Arial")
        Assert.Same(arial, c.toUnicode(arial))
        Assert.Equal("", c.toUnicode(New FormatString("", "Limon S1")).sentence)
    End Sub

End Class
