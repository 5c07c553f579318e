Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports PublisherAutomation
Imports Pub = Microsoft.Office.Interop.Publisher

''' <summary>
''' Each Open replaces Component.myPublisher, the shared application that Component's methods work
''' with.
''' </summary>
Public Class ComponentTests
    Private folder As String = Path.Combine(Path.GetTempPath(), "PublisherAutomation006." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Directory.CreateDirectory(folder)
    End Sub

    ' Writes a stand-in document holding xml and opens it in a new stand-in Publisher.
    Private Function Open(ByVal xml As String) As Pub.Document
        ' A GUID name gives each Open its own file, so documents opened in one test never
        ' overwrite each other.
        Dim file As String = Path.Combine(folder, Guid.NewGuid().ToString("N") & ".pub")
        IO.File.WriteAllText(file, "<publication>" & xml & "</publication>")
        Component.myPublisher = New Pub.ApplicationClass()
        ' The second argument False opens the document writable, which SaveAs and Save need later.
        Return Component.myPublisher.Open(file, False, -1, 1)
    End Function

    ' The text of a text box holding these runs.
    Private Function Range(ByVal runs As String) As Pub.TextRange
        ' Pages and Shapes are 1-based, so this is the first shape on the first page.
        Return Open("<page><textbox>" & runs & "</textbox></page>").Pages(1).Shapes(1).TextFrame.TextRange
    End Function

    <Fact>
    Public Sub ConvertsDocumentIntoUnicodeCopy()
        Dim form As New Automation()
        Dim limon As String = "<run font=""Limon S1"" size=""20"">eKa</run>"
        ' The Limon run appears in a master header (beside an Arial run), a text box, a text box
        ' two groups deep, a table cell and a WordArt, so each container kind must be reached.
        Component.myDocument = Open("<masterpage><header>" & limon & "<run font=""Arial""> 1</run></header></masterpage>" &
            "<page><textbox>" & limon & "</textbox><group><group><textbox>" & limon & "</textbox></group></group>" &
            "<table><row><cell>" & limon & "</cell></row></table><wordart font=""Limon S1"">eKa</wordart></page>")
        Dim copy As String = Path.Combine(folder, "copy(Unicode).pub")
        Component.ConvertToUnicode = New ZenbeLio.ConversionController()
        ' SaveAs first moves the open document onto the copy, so the Save after converting fills
        ' the copy.
        Component.myDocument.SaveAs(copy, 1, -1)
        Dim said As String = Answering(Sub() Component.Convert(form))
        Component.myDocument.Save()

        Assert.Equal("The process has been successfully completed.", said)
        Dim root As XElement = XElement.Load(copy)
        ' Legacy "eKa" converts to KO + OO (U+1782 U+17C4).
        Dim converted As String = ChrW(&H1782) & ChrW(&H17C4)
        ' The master header, the text box, the text box in the nested group and the table cell.
        Dim runs = From e In root.Descendants() Where {"header", "textbox", "cell"}.Contains(e.Name.LocalName)
                   Select r = e.Element("run") Select r.Value & "|" & r.Attribute("font").Value & "|" & r.Attribute("size").Value
        ' Only the first run of each holder is read, so the header's Arial run is not checked;
        ' size 10 is the Limon 20 halved.
        Assert.Equal(Enumerable.Repeat(converted & "|Khmer Chrieng1|10", 4), runs)
        ' The WordArt keeps its text and font on the element, not in runs, and takes Khmer
        ' Chrieng1 too.
        Assert.Equal({converted, "Khmer Chrieng1"}, {root.Element("page").Element("wordart").Value, root.Element("page").Element("wordart").Attribute("font").Value})
    End Sub

    ''' <summary>
    ''' The same font, size and colour across "kaK" count all 3; a font change, a colour change or a
    ''' carriage return stops the count at 2.
    ''' </summary>
    <Theory>
    <InlineData("<run font=""Limon S1"">ka</run><run font=""Limon F1"">K</run>", 2)>
    <InlineData("<run font=""Limon S1"">ka</run><run font=""Limon S1"" color=""255"">K</run>", 2)>
    <InlineData("<run font=""Limon S1"">ka&#xD;K</run>", 2)>
    <InlineData("<run font=""Limon S1"">kaK</run>", 3)>
    <InlineData("<run font=""FK1"">ka</run><run font=""Arial"">K</run>", 2)>
    Public Sub SLengthEndsRunAtFontColourOrCarriageReturn(ByVal runs As String, ByVal expected As Integer)
        Dim text As Pub.TextRange = Range(runs)
        Assert.Equal(expected, Component.SLength(text, 1))
        ' A carriage return that ends a run is set in Times New Roman, so no later run starts there.
        If text.Text.Contains(vbCr) Then Assert.Equal("Times New Roman", text.Characters(3, 1).Font.Name)
    End Sub

    <Theory>
    <InlineData("FK1", 12)>
    <InlineData("Limon S1", 10)>
    <InlineData("ABC-TEXT", 12)>
    <InlineData("Arial", 20)>
    Public Sub GenerateFontSizeScalesByLegacyFont(ByVal font As String, ByVal expected As Single)
        ' All four sizes start at 20: FK and ABC go to 12, Limon halves to 10, and Arial is left
        ' at 20.
        Assert.Equal(expected, Component.generateFontSize(Range("<run font=""" & font & """ size=""20"">ka</run>")))
    End Sub

    ' A legacy run after other text in a table cell is sized by its own font.
    <Fact>
    Public Sub ConvertInShapeSizesCellRunByItsFont()
        ' The cell holds an Arial "A" at position 1 and the Limon "ka" at positions 2 and 3.
        Dim table As Pub.Shape = Open("<page><table><row><cell><run font=""Arial"" size=""20"">A</run><run font=""Limon S1"" size=""20"">ka</run></cell></row></table></page>").Pages(1).Shapes(1)
        Component.ConvertToUnicode = New ZenbeLio.ConversionController()
        Component.ConvertInShape(table)
        ' Character 2 starts the legacy run; its 10 is Limon's halving of 20, not a size taken
        ' from the Arial run in front of it.
        Assert.Equal(10.0F, table.Table.Cells(-1, -1, -1, -1)(1).TextRange.Characters(2, 1).Font.Size)
    End Sub

    ' A legacy name that no list holds still gets a Unicode font.
    <Theory>
    <InlineData("Khek Bokor")>
    <InlineData("Limon X1")>
    Public Sub GenerateFontNameMapsUnlistedLegacyNames(ByVal font As String)
        ' Both names fall back to Khmer Chrieng1.
        Assert.Equal("Khmer Chrieng1", Component.generateFontName(font))
    End Sub

    <Theory>
    <InlineData("FK2", True)>
    <InlineData("Limon S1", True)>
    <InlineData("Khek Mool", True)>
    <InlineData("ABCTEXT1", True)>
    <InlineData("Arial", False)>
    <InlineData("ABC", False)>
    <InlineData(Nothing, False)>
    Public Sub IfKhmerfontKnowsLegacyFonts(ByVal font As String, ByVal expected As Boolean)
        ' Nothing gives False instead of throwing.
        Assert.Equal(expected, Component.ifKhmerfont(font))
    End Sub

    <Fact>
    Public Sub CheckInInlinesFindsPictureMarkers()
        ' The marker text holds the exact sequence; plain text has no backslashes and fails.
        Assert.Equal({True, False}, {Component.CheckInInlines("{\pict\picbmp\picw\pich 0a0b}"), Component.CheckInInlines("ka eKa")})
    End Sub

    ' A source that can't be opened, or a copy that can't be saved into a folder that is gone, is reported.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub ConvertButtonReportsFailure(ByVal running As Boolean)
        Environment.SetEnvironmentVariable("OFFICE_DOCUMENT", Open("").FullName)
        Dim form As New Automation()
        form.Show()
        ' A zero-length .pub is written as a source that cannot be opened.
        IO.File.WriteAllText(Path.Combine(folder, "empty.pub"), "")
        ' When running is True no path is browsed, so the document named in OFFICE_DOCUMENT is the
        ' one used.
        If Not running Then form.txtBrowse.Text = Path.Combine(folder, "empty.pub")
        form.txtSaveAs.Text = Path.Combine(folder, "gone", "report(Unicode).pub")
        ' Both cases must show some message, whether it comes from the failed open or from the
        ' save into the "gone" folder, which is never created.
        Assert.NotNull(Answering(AddressOf form.btnConvert.PerformClick))
    End Sub
End Class
