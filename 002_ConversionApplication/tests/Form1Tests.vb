Imports Xunit
Imports ConversionApplication

Public Class Form1Tests
    Public Sub New()
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    ' Types the legacy text after the combo texts given, presses "To Unicode" and returns the
    ' Unicode box.
    Private Function Convert(ByVal typed As String, ByVal ParamArray comboTexts() As String) As String
        Dim f As New Form1()
        f.Show()
        For Each comboText As String In comboTexts
            f.ComboBox1.Text = comboText
        Next
        f.NonUnicodeTextArea.Text = typed
        f.ConvertBtn.PerformClick()
        Convert = f.unicodeTextArea.Text
        f.Close()
    End Function

    <Fact>
    Public Sub ConvertsTypedAbcText()
        ' ABC "man kar": MO AA NO, a space, KA AA RO.
        Assert.Equal(ChrW(&H1798) & ChrW(&H17B6) & ChrW(&H1793) & " " & ChrW(&H1780) & ChrW(&H17B6) & ChrW(&H179A),
                     Convert("man kar", "ABC Family"))
    End Sub

    <Fact>
    Public Sub UnmatchedComboTextKeepsPreviousFamily()
        ' "ABC Zero" matches no entry: the zero-space family stays, and the space becomes U+200B.
        Assert.Equal(ChrW(&H1798) & ChrW(&H17B6) & ChrW(&H1793) & ChrW(&H200B) & ChrW(&H1780) & ChrW(&H17B6) & ChrW(&H179A),
                     Convert("man kar", "ABC Zero SPACE", "ABC Zero"))
    End Sub
End Class
