Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports PowerPointAutomation

Public Class ComponentTests
    Private folder As String = Path.Combine(Path.GetTempPath(), "PowerPointAutomation004." & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' ka is KA + AA (U+1780 U+17B6) and ko is KO + OO (U+1782 U+17C4), the converted forms of
    ''' legacy "ka" and "eKa".
    ''' </summary>
    Private ReadOnly ka As String = ChrW(&H1780) & ChrW(&H17B6)
    Private ReadOnly ko As String = ChrW(&H1782) & ChrW(&H17C4)

    Public Sub New()
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Directory.CreateDirectory(folder)
    End Sub

    ' Writes a presentation with the slide shapes given and opens it in a stand-in PowerPoint.
    Private Function Open(ByVal name As String, ByVal shapes As String) As PowerPoint.Presentation
        Dim file As String = Path.Combine(folder, name)
        ' Each presentation is one root element holding a master and a single slide made of the
        ' given shapes.
        IO.File.WriteAllText(file, "<presentation><master/><slide>" & shapes & "</slide></presentation>")
        Return New PowerPoint.ApplicationClass().Presentations.Open(file)
    End Function

    <Fact>
    Public Sub ConvertsEveryLegacyRunIntoTheUnicodeCopy()
        Dim source As String = Path.Combine(folder, "deck.ppt")
        Dim copy As String = Path.Combine(folder, "deck(Unicode).ppt")
        ' Convert(f) takes no presentation, so the deck reaches it through myPresent. Shape types
        ' follow MsoShapeType: 17 text box, 19 table, 6 group (nested twice here), 1 autoshape, 15
        ' WordArt, 14 placeholder in the notes.
        myPresent = Open("deck.ppt",
            "<shape type='17'><text><run font='Limon S1' size='24'>eKa</run><run font='ABC-HEAD-02' size='20'>ka</run></text></shape>" &
            "<shape type='19'><row><cell><text><run font='Limon S1' size='18'>ka</run></text></cell></row></shape>" &
            "<shape type='6'><shape type='6'><shape type='1'><text><run font='FK2' size='30'>ka</run></text></shape></shape></shape>" &
            "<shape type='15' font='Limon F1'>eKa</shape>" &
            "<notes><shape type='14'><text><run font='Khek Riel' size='12'>ka</run></text></shape></notes>")
        ' The source text is kept to prove afterwards that converting the copy left the source
        ' untouched.
        Dim before As String = IO.File.ReadAllText(source)
        ConvertToUnicode = New ZenbeLio.ConversionController
        Dim f As New Automation()
        ' As "To Unicode" does: the copy is saved first, converted, then saved again.
        myPresent.SaveAs(copy)
        Answering(Sub() Convert(f))
        myPresent.Save()
        f.Dispose()
        Dim runs = XElement.Load(copy).Descendants("run").Select(Function(r) r.@font & " " & r.@size & " " & r.Value)
        ' Runs appear in document order. Limon sizes halve (24 to 12, 18 to 9), the ABC and FK
        ' sizes drop to three fifths (20 to 12, 30 to 18), and the Khek run keeps 12. S1 and Riel
        ' become Khmer Chrieng1, while HEAD and FK2 become Khmer Mool1.
        Assert.Equal({"Khmer Chrieng1 12 " & ko, "Khmer Mool1 12 " & ka, "Khmer Chrieng1 9 " & ka, "Khmer Mool1 18 " & ka, "Khmer Chrieng1 12 " & ka}, runs)
        ' Single throws unless exactly one WordArt shape exists; its font is an attribute of the
        ' shape itself, not of a run.
        Dim wordArt As XElement = XElement.Load(copy).Descendants("shape").Single(Function(s) s.@type = "15")
        Assert.Equal("Khmer Mool1 " & ko, wordArt.@font & " " & wordArt.Value)
        Assert.Equal(before, IO.File.ReadAllText(source))
    End Sub

    ''' <summary>
    ''' SLength counts the characters from the start index while the format holds. A change of font,
    ''' colour or bold, or a paragraph break, stops it after "ka" (2). Limon S1 followed by Limon S2
    ''' does not stop it, so all three characters count.
    ''' </summary>
    <Theory>
    <InlineData("<run font='Limon S1'>ka</run><run font='Limon F1'>K</run>", 2)>
    <InlineData("<run font='Limon S1'>ka</run><run font='Limon S1' color='255'>K</run>", 2)>
    <InlineData("<run font='ABC-TEXT-05'>ka</run><run font='ABC-TEXT-05' bold='1'>K</run>", 2)>
    <InlineData("<run font='Khek Riel'>ka&#xD;K</run>", 2)>
    <InlineData("<run font='Limon S1'>ka</run><run font='Limon S2'>K</run>", 3)>
    <InlineData("<run font='FK1'>ka</run><run font='Arial'>K</run>", 2)>
    Public Sub SLengthEndsARunWhereItsFormatOrParagraphEnds(ByVal runs As String, ByVal expected As Integer)
        ' COM collections are 1-based, so Slides(1).Shapes(1) is the only shape on the only slide.
        Dim text As PowerPoint.TextRange = Open("runs.ppt", "<shape><text>" & runs & "</text></shape>").Slides(1).Shapes(1).TextFrame.TextRange
        Assert.Equal(expected, SLength(text, 1))
    End Sub

    <Fact>
    Public Sub GenerateFontNameMapsLegacyNamesToTheStandardFonts()
        For Each name As String In {"Limon S1", "ABC-TEXT-05", "Khek Sovannak", "Khek Angkor", "FK1"}
            Assert.Equal("Khmer Chrieng1", generateFontName(name))
        Next
        For Each name As String In {"Limon F2", "Limon R1", "ABC-FANC-01", "Khek Mool", "FK2"}
            Assert.Equal("Khmer Mool1", generateFontName(name))
        Next
    End Sub

    <Fact>
    Public Sub IfKhmerfontRefusesShortAndNonLegacyNames()
        ' A bare "FK" and names that are already Unicode are refused, while a prefix without the
        ' hyphen, as in "ABCTEXT1", still counts as legacy.
        Assert.False(ifKhmerfont("FK"))
        Assert.False(ifKhmerfont("Arial"))
        Assert.False(ifKhmerfont("Khmer Mool1"))
        Assert.True(ifKhmerfont("ABCTEXT1"))
    End Sub

    ' Shows the window, answering what its load says, and fills the paths as Browse does.
    Private Function Window(ByVal source As String, ByVal target As String) As Automation
        ' Assigning to the function name sets the return value. The flags are set after Show so
        ' that they override whatever the load decided.
        Window = New Automation()
        Answering(AddressOf Window.Show)
        hasActiveApplication = True
        hasActivePresentation = True
        Window.txtBrowse.Text = source
        Window.txtSaveAs.Text = target
    End Function

    ' Without a running PowerPoint the window stays open for Browse, and a Convert refused for want
    ' of a browsed file or of a target leaves it open to pick one.
    <Theory>
    <InlineData(False, "deck(Unicode).ppt")>
    <InlineData(True, "")>
    Public Sub RefusedConvertLeavesTheWindowOpen(ByVal browsed As Boolean, ByVal target As String)
        Dim f As Automation = Window(Path.Combine(folder, "deck.ppt"), target)
        ' With False no PowerPoint counts as running; the (True, "") case instead lacks a target
        ' path.
        hasActiveApplication = browsed
        Answering(AddressOf f.btnConvert.PerformClick)
        Assert.True(f.Visible)
        ' The caption still reads "To &Unicode" (the & marks the U mnemonic), so no conversion
        ' started.
        Assert.Equal("To &Unicode", f.btnConvert.Text)
        f.Dispose()
    End Sub

    ' A copy that can't be written is reported, for the running PowerPoint's presentation and for a
    ' browsed file alike.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub ConvertReportsACopyThatCannotBeWritten(ByVal running As Boolean)
        Dim deck As String = Path.Combine(folder, "deck.ppt")
        IO.File.WriteAllText(deck, "<presentation><master/><slide/></presentation>")
        ' Environment variables are process-wide, so the Finally clears this one even when an
        ' assert fails.
        If running Then Environment.SetEnvironmentVariable("OFFICE_DOCUMENT", deck)
        Try
            ' The "missing" subfolder is never created, so writing the copy there fails and the
            ' message names that path.
            Dim f As Automation = Window(deck, Path.Combine(folder, "missing", "deck(Unicode).ppt"))
            Assert.Contains("missing", Answering(AddressOf f.btnConvert.PerformClick))
            f.Dispose()
        Finally
            Environment.SetEnvironmentVariable("OFFICE_DOCUMENT", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub StoppingSavesAndClosesThePresentation()
        Dim app As New PowerPoint.ApplicationClass
        myApp = app
        ' The deck is reopened through app, so app.Presentations is the collection the Stop press
        ' has to empty.
        myPresent = app.Presentations.Open(Open("stop.ppt", "").FullName)
        Dim f As Automation = Window(myPresent.FullName, "")
        ' The caption a running conversion shows; pressing it stops and closes the window.
        f.btnConvert.Text = "&Stop Process"
        Answering(AddressOf f.btnConvert.PerformClick)
        ' terminator is shared state; it is set back to False so it does not carry into other
        ' tests.
        terminator = False
        ' A count of zero shows the stop closed the presentation.
        Assert.Equal(0, app.Presentations.Count)
    End Sub
End Class
