Imports System.IO
Imports System.Xml.Linq
Imports Xunit
Imports WordAutomation

Public Class ExcelConversionTests
    Implements IDisposable

    Private Shared ReadOnly ka As String = ChrW(&H1780) & ChrW(&H17B6)
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "ExcelConversion." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ' Writes a stand-in workbook holding one sheet and opens it in a new stand-in Excel.
    Private Function Open(ByVal sheet As String, ByRef app As Excel.Application) As Excel.Workbook
        Dim file As String = Path.Combine(folder, "book.xls")
        IO.File.WriteAllText(file, "<workbook><sheet>" & sheet & "</sheet></workbook>")
        app = New Excel.ApplicationClass()
        Return app.Workbooks.Open(file)
    End Function

    ' The runs of an element as "font size: text" joined by " | ".
    Private Shared Function Runs(ByVal owner As XElement) As String
        Return String.Join(" | ", owner.Elements("run").Select(Function(r) r.@font & " " & r.@size & ": " & r.Value))
    End Function

    <Fact>
    Public Sub ConvertsCellsShapesWordArtAndChartTitleIntoTheCopy()
        Dim app As Excel.Application = Nothing
        Dim book As Excel.Workbook = Open(
            "<cell address=""A1""><run font=""Limon S1"" size=""20"">ka</run></cell>" &
            "<cell address=""A2""><run font=""Limon S1"" size=""20"" bold=""1"">K</run><run font=""ABC-TEXT-05"" size=""20"">ka</run></cell>" &
            "<cell address=""B1"" value=""42""/><cell address=""B2"" formula=""=B1*2"" value=""84""/>" &
            "<shape name=""TextBox 1""><run font=""Limon S1"" size=""18"">K</run></shape>" &
            "<shape name=""WordArt 2""><effect font=""Limon R1"" bold=""1"">eKa</effect></shape>" &
            "<chart><title><run font=""Limon S1"" size=""24"">ka</run></title></chart>", app)
        Form1.ConvertToUnicode = New ZenbeLio.ConversionController()
        ShapeModule.ConvertExcel(app, book)
        Dim copy As String = book.FullName.Replace(".xls", "(Unicode).xls")
        book.SaveAs(copy)

        Dim sheet As XElement = XElement.Load(copy).Element("sheet")
        Dim cells = sheet.Elements("cell").ToDictionary(Function(c) c.@address)
        Assert.Equal("Khmer Chrieng1 10: " & ka, Runs(cells("A1")))
        Assert.Equal("Khmer Chrieng1 10: " & ChrW(&H1782) & " | Khmer Chrieng1 12: " & ka, Runs(cells("A2")))
        Assert.Equal("1", cells("A2").Element("run").@bold)
        Assert.Equal("42", cells("B1").@value)
        Assert.Equal("=B1*2", cells("B2").@formula)
        Assert.Equal("84", cells("B2").@value)
        Dim shapes = sheet.Elements("shape").ToList()
        Assert.Equal("Khmer Chrieng1 9: " & ChrW(&H1782), Runs(shapes(0)))
        Assert.Equal(ChrW(&H1782) & ChrW(&H17C4), shapes(1).Element("effect").Value)
        Assert.Equal("Khmer Mool1", shapes(1).Element("effect").@font)
        Assert.Equal("1", shapes(1).Element("effect").@bold)
        Assert.Equal("Khmer Chrieng1 12: " & ka, Runs(sheet.Element("chart").Element("title")))
    End Sub

    ' Converts a workbook whose sheet holds xml and answers the runs of the element holding the first run.
    Private Function Converted(ByVal xml As String) As String
        Dim app As Excel.Application = Nothing
        Dim book As Excel.Workbook = Open(xml, app)
        Form1.ConvertToUnicode = New ZenbeLio.ConversionController()
        ShapeModule.ConvertExcel(app, book)
        book.Save()
        Return Runs(XElement.Load(book.FullName).Descendants("run").First().Parent)
    End Function

    ' Each case converts two workbooks in one session, and the second must convert as the first.
    <Theory>
    <InlineData("<cell address=""A1"">{0}</cell>")>
    <InlineData("<shape name=""TextBox 1"">{0}</shape>")>
    <InlineData("<chart><title>{0}</title></chart>")>
    <InlineData("<chart><shape name=""TextBox 1"">{0}</shape></chart>")>
    Public Sub ConvertsEveryRunOfCellsShapesAndChartTexts(ByVal holder As String)
        ' &#xCB; becomes five characters, so the run after it lies beyond the old length.
        Assert.Equal("Khmer Chrieng1 10: " & ChrW(&H1781) & ChrW(&H17D2) & ChrW(&H1789) & ChrW(&H17BB) & ChrW(&H17C6) & " | Arial 10: A | Khmer Chrieng1 10: " & ChrW(&H1780),
                     Converted(String.Format(holder, "<run font=""Limon S1"" size=""20"">&#xCB;</run><run font=""Arial"" size=""10"">A</run><run font=""Limon S1"" size=""20"">k</run>")))
        ' One legacy font in two sizes: the text takes the first one's.
        Assert.Equal("Khmer Chrieng1 10: " & ka, Converted(String.Format(holder, "<run font=""Limon S1"" size=""20"">k</run><run font=""Limon S1"" size=""24"">a</run>")))
    End Sub

    ' Presses To Unicode on a form that found no running Excel, answering each box; returns the last message shown.
    Private Function Press(ByVal source As String, ByVal copy As String) As String
        Dim form As New Form1()
        form.txtBrowse.Text = source
        form.txtSaveAs.Text = copy
        Return Answering(Sub() GetType(Form1).GetMethod("btnConvert_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {Nothing, EventArgs.Empty}))
    End Function

    <Fact>
    Public Sub AFailedConversionIsReportedAndLeavesTheSourceAsItWas()
        Dim source As String = Path.Combine(folder, "book.xls"), copy As String = Path.Combine(folder, "book(Unicode).xls")
        Dim xml As String = "<workbook><sheet protect=""{0}""><cell address=""A1""><run font=""Limon S1"" size=""20"">ka</run></cell></sheet></workbook>"
        Form1.ConvertToUnicode = New ZenbeLio.ConversionController()
        File.WriteAllText(source, String.Format(xml, "secret"))
        Assert.Equal("The password you supplied is not correct.", Press(source, copy))
        ' The copy is there now (overwriting it is agreed to) and another program holds it open, not to be read.
        File.WriteAllText(source, String.Format(xml, ""))
        Using New FileStream(copy, FileMode.Open, FileAccess.Read, FileShare.Write)
            Assert.StartsWith("Sharing violation", Press(source, copy))
        End Using
        Assert.Equal(String.Format(xml, ""), File.ReadAllText(source))
    End Sub

    <Fact>
    Public Sub GenerateSizeHalvesOrScalesButNeverBelowEight()
        Assert.Equal(10.0, RangeModule.GenerateSize("Limon S1", 20))
        Assert.Equal(8.0, RangeModule.GenerateSize("Limon S1", 12))
        Assert.Equal(8.0, RangeModule.GenerateSize("ABC-TEXT-05", 10))
        Assert.Equal(6.0, RangeModule.GenerateSize("Khek Sangker", 6))
    End Sub

    <Fact>
    Public Sub SLengthEndsARunAtAFontOrStyleChange()
        Dim app As Excel.Application = Nothing
        Dim book As Excel.Workbook = Open(
            "<cell address=""A1""><run font=""Limon S1"">ka</run><run font=""Limon S1"" bold=""1"">K</run>" &
            "<run font=""ABC-TEXT-05"" bold=""1"">ka</run><run font=""Limon R1"">k</run></cell>", app)
        Dim cell As Excel.Range = CType(book.ActiveSheet, Excel.Worksheet).Range("A1")
        Assert.Equal(2, RangeModule.SLength(cell, 1)) ' bold starts
        Assert.Equal(1, RangeModule.SLength(cell, 3)) ' Limon gives way to ABC, same new font
        Assert.Equal(2, RangeModule.SLength(cell, 4)) ' new font changes (Khmer Chrieng1 to Khmer Mool1)
    End Sub

    <Fact>
    Public Sub IsKhmerFontGoesByTheNamePrefix()
        Assert.True(ShapeModule.IsKhmerFont("Limon S1"))
        Assert.True(ShapeModule.IsKhmerFont("Khek Sangker"))
        Assert.True(ShapeModule.IsKhmerFont("ABC-TEXT-05"))
        Assert.False(ShapeModule.IsKhmerFont("Khmer OS"))
        Assert.False(ShapeModule.IsKhmerFont("Arial"))
    End Sub
End Class
