' Office stand-in: Excel, as 005_WordAutomation (the Excel converter) names it (namespace Excel).
' Excel itself can't be had here; this is a plain replacement written from that converter's calls.
' A workbook is a plain XML file:
'   <workbook><sheet protect="password">
'     <cell address="A1"><run font="Limon S1" size="20">kar</run></cell>
'     <cell address="B1" value="42"/>  <cell address="B2" formula="=B1*2" value="84"/>
'     <shape name="TextBox 1"><run ...>text</run></shape>
'     <shape name="WordArt 2"><effect font="Limon R1" bold="1" italic="1">text</effect></shape>
'     <chart><title><run/></title><axistitle axis="category|value"><run/></axistitle>
'       <series><point><label><run/></label></point><point/></series><shape .../></chart>
'   </sheet></workbook>
' Open reads it; Save, SaveAs and SaveCopyAs write it. A formula keeps the value last stored with it.
Imports System.Runtime.InteropServices
Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports StandIn

Namespace Excel

    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum

    Public Enum XlFindLookIn
        xlValues = 1
    End Enum

    Public Enum XlLookAt
        xlWhole = 1
    End Enum

    Public Enum XlSearchOrder
        xlByColumns = 2
    End Enum

    Public Enum XlSearchDirection
        xlNext = 1
    End Enum

    Public Enum XlUnderlineStyle
        xlUnderlineStyleNone = -4142
        xlUnderlineStyleSingle = 2
    End Enum

    Public Enum XlAxisType
        xlCategory = 1
        xlValue = 2
    End Enum

    ''' <summary>The application: its open workbooks, the active one, and its display switches.</summary>
    Public Class Application
        Inherits HostApplication

        Private ReadOnly books As New Workbooks(Me)
        Friend Active As Workbook
        ''' <summary>
        ''' These three only store what they are given and change nothing else here; Excel started
        ''' through automation begins with Visible False, while this one starts True.
        ''' </summary>
        Public Property Visible As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayAlerts As Boolean = True

        Public ReadOnly Property Workbooks() As Workbooks
            Get
                Return books
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook() As Workbook
            Get
                Return Active
            End Get
        End Property

        ''' <summary>A range of the active workbook's active sheet.</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object) As Range
            Get
                Return CType(Active.ActiveSheet, Worksheet).Range(Cell1)
            End Get
        End Property

        Public Overrides Sub OpenRunning(ByVal fileName As String)
            books.Open(fileName)
        End Sub
    End Class

    <ProgId("Excel.Application")>
    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Inherits OneBased(Of Workbook)

        Private ReadOnly app As Application

        Friend Sub New(ByVal app As Application)
            Me.app = app
        End Sub

        ''' <summary>Reads the file and makes it active; a workbook already open under that path is answered as it is.</summary>
        Public Function Open(ByVal Filename As String) As Workbook
            Dim full As String = IO.Path.GetFullPath(Filename)
            Dim book As Workbook = List.Find(Function(b) b.FullName = full)
            If book Is Nothing Then
                book = New Workbook(app, full)
                List.Add(book)
            End If
            app.Active = book
            Return book
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly app As Application
        Private ReadOnly root As XElement
        Private path As String
        Private ReadOnly texts As New Dictionary(Of XElement, FormattedText)
        Private ReadOnly sheets As New Sheets
        Friend Active As Worksheet

        Friend Sub New(ByVal app As Application, ByVal fileName As String)
            Me.app = app
            path = fileName
            root = DocumentFile.Load(fileName)
            For Each s As XElement In root.Elements("sheet")
                sheets.List.Add(New Worksheet(Me, s))
            Next
            If sheets.List.Count > 0 Then Active = sheets.List(0)
        End Sub

        ''' <summary>The characters held by an element's runs: one live text per element, written back on save.</summary>
        Friend Function Holds(ByVal owner As XElement) As FormattedText
            If Not texts.ContainsKey(owner) Then texts(owner) = FormattedText.Read(owner)
            Return texts(owner)
        End Function

        Public ReadOnly Property Name() As String
            Get
                Return IO.Path.GetFileName(path)
            End Get
        End Property

        Public ReadOnly Property FullName() As String
            Get
                Return path
            End Get
        End Property

        Public ReadOnly Property ActiveSheet() As Object
            Get
                Return Active
            End Get
        End Property

        Public ReadOnly Property Worksheets() As Sheets
            Get
                Return sheets
            End Get
        End Property

        ''' <summary>Writes the workbook under the new name, which it then carries.</summary>
        Public Sub SaveAs(ByVal Filename As Object, Optional ByVal AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange)
            ' Writes the same XML whatever the extension and ignores AccessMode. It overwrites an
            ' existing file silently even while DisplayAlerts is True, where Excel would ask
            ' first.
            path = IO.Path.GetFullPath(CStr(Filename))
            Save()
        End Sub

        ''' <summary>Writes a copy; the workbook keeps its own name.</summary>
        Public Sub SaveCopyAs(ByVal Filename As Object)
            Write(IO.Path.GetFullPath(CStr(Filename)))
        End Sub

        Public Sub Save()
            Write(path)
        End Sub

        Public Sub Close()
            ' Closes without saving and without asking, even after changes with DisplayAlerts
            ' True, where Excel would offer to save.
            app.Workbooks.List.Remove(Me)
            If app.Active Is Me Then app.Active = app.Workbooks.List.LastOrDefault()
        End Sub

        Private Sub Write(ByVal fileName As String)
            For Each pair As KeyValuePair(Of XElement, FormattedText) In texts
                pair.Key.Nodes().Where(Function(n) TypeOf n Is XText OrElse (TypeOf n Is XElement AndAlso CType(n, XElement).Name = "run")).Remove()
                pair.Value.Write(pair.Key)
            Next
            DocumentFile.Store(root, fileName)
        End Sub
    End Class

    ''' <summary>A workbook's sheets; Item answers late-bound (Object), as Excel does.</summary>
    Public Class Sheets
        Inherits OneBased(Of Worksheet)

        Default Public Shadows ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                ' Only a number is accepted. A sheet name, which Excel also takes here, fails in
                ' CInt.
                Return List(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Private ReadOnly element As XElement
        Friend ReadOnly Cells As New List(Of Cell)
        Private ReadOnly shapeList As Shapes
        Private ReadOnly charts As New ChartObjects
        ' The settings of the last Find, which FindNext repeats.
        Friend FindPattern As String
        Friend FindByColumns, FindMatchCase As Boolean

        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            Me.Book = book
            Me.element = element
            For Each c As XElement In element.Elements("cell")
                Cells.Add(New Cell(book, c))
            Next
            shapeList = New Shapes(book, element)
            For Each c As XElement In element.Elements("chart")
                charts.List.Add(New ChartObject(book, c))
            Next
        End Sub

        ''' <summary>Lifts the sheet's protection; a sheet protected with a password needs it.</summary>
        Public Sub Unprotect(Optional ByVal Password As Object = Nothing)
            Dim kept As XAttribute = element.Attribute("protect")
            If kept IsNot Nothing AndAlso kept.Value <> "" AndAlso kept.Value <> CStr(Password) Then
                Throw New COMException("The password you supplied is not correct.")
            End If
            element.SetAttributeValue("protect", Nothing)
        End Sub

        Public Sub Activate()
            Book.Active = Me
        End Sub

        ''' <summary>The rectangle from the first to the last column and row holding a cell (A1 on an empty sheet).</summary>
        Public ReadOnly Property UsedRange() As Range
            Get
                If Cells.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, Cells.Min(Function(c) c.Column), Cells.Min(Function(c) c.Row), Cells.Max(Function(c) c.Column), Cells.Max(Function(c) c.Row))
            End Get
        End Property

        ''' <summary>A range by address: "B2", "$A$1:$C$5".</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object) As Range
            Get
                ' Only letter-and-digit corners such as B2 are parsed. Whole columns or rows like
                ' "A:A" and defined names, which Excel accepts, fail here.
                Dim corners() As String = CStr(Cell1).Split(":"c)
                Dim c1, r1, c2, r2 As Integer
                Cell.Parse(corners(0), c1, r1)
                Cell.Parse(corners(corners.Length - 1), c2, r2)
                Return New Range(Me, c1, r1, c2, r2)
            End Get
        End Property

        Public ReadOnly Property Shapes() As Shapes
            Get
                Return shapeList
            End Get
        End Property

        Public ReadOnly Property ChartObjects() As ChartObjects
            Get
                Return charts
            End Get
        End Property
    End Class

    ''' <summary>One &lt;cell&gt;: its runs of text, or a value, or a formula with its last value.</summary>
    Friend Class Cell
        Friend ReadOnly Column, Row As Integer
        Friend ReadOnly Element As XElement
        Friend ReadOnly Content As FormattedText

        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            Me.Element = element
            Parse(element.Attribute("address").Value, Column, Row)
            Content = book.Holds(element)
        End Sub

        ''' <summary>Column and row of an address such as "$AB$12".</summary>
        Friend Shared Sub Parse(ByVal address As String, ByRef column As Integer, ByRef row As Integer)
            address = address.Replace("$", "").ToUpperInvariant()
            Dim k As Integer = 0
            column = 0
            While Char.IsLetter(address(k))
                column = column * 26 + AscW(address(k)) - AscW("A"c) + 1
                k += 1
            End While
            row = Integer.Parse(address.Substring(k))
        End Sub

        Friend Shared Function Address(ByVal column As Integer, ByVal row As Integer) As String
            Dim letters As String = ""
            While column > 0
                letters = ChrW(AscW("A"c) + (column - 1) Mod 26) & letters
                column = (column - 1) \ 26
            End While
            Return "$" & letters & "$" & row
        End Function

        ''' <summary>What the cell shows: its stored value, else its text.</summary>
        Friend ReadOnly Property Shown() As String
            Get
                If Element.Attribute("value") IsNot Nothing Then Return Element.Attribute("value").Value
                Return Content.Text
            End Get
        End Property

        Friend ReadOnly Property Value() As Object
            Get
                Dim number As Double
                If Element.Attribute("value") Is Nothing Then Return If(Content.Chars.Count = 0, Nothing, Content.Text)
                If Double.TryParse(Element.Attribute("value").Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, number) Then Return number
                Return Element.Attribute("value").Value
            End Get
        End Property
    End Class

    ''' <summary>A rectangle of a sheet; Text, Value, HasFormula and Characters answer for its first cell.</summary>
    Public Class Range
        Private ReadOnly sheet As Worksheet
        Private ReadOnly c1, r1, c2, r2 As Integer

        Friend Sub New(ByVal sheet As Worksheet, ByVal c1 As Integer, ByVal r1 As Integer, ByVal c2 As Integer, ByVal r2 As Integer)
            Me.sheet = sheet
            Me.c1 = c1 : Me.r1 = r1 : Me.c2 = c2 : Me.r2 = r2
        End Sub

        Private ReadOnly Property First() As Cell
            Get
                Return sheet.Cells.Find(Function(c) c.Column = c1 AndAlso c.Row = r1)
            End Get
        End Property

        Public ReadOnly Property Address() As String
            Get
                If c1 = c2 AndAlso r1 = r2 Then Return Cell.Address(c1, r1)
                Return Cell.Address(c1, r1) & ":" & Cell.Address(c2, r2)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return (c2 - c1 + 1) * (r2 - r1 + 1)
            End Get
        End Property

        ''' <summary>
        ''' Excel shows a number as formatted and gives Null when the texts of a multi-cell range
        ''' differ; here the result is the first cell's stored value or text.
        ''' </summary>
        Public ReadOnly Property Text() As Object
            Get
                Return If(First Is Nothing, "", First.Shown)
            End Get
        End Property

        ''' <summary>
        ''' For a range of several cells Excel answers a two-dimensional array of values; this gives
        ''' the first cell's value alone.
        ''' </summary>
        Public ReadOnly Property Value() As Object
            Get
                Return If(First Is Nothing, Nothing, First.Value)
            End Get
        End Property

        Public ReadOnly Property HasFormula() As Object
            Get
                Return First IsNot Nothing AndAlso First.Element.Attribute("formula") IsNot Nothing
            End Get
        End Property

        Public Function Characters(Optional ByVal Start As Object = Nothing, Optional ByVal Length As Object = Nothing) As Characters
            Return New Characters(If(First Is Nothing, New FormattedText, First.Content), Start, Length)
        End Function

        ''' <summary>
        ''' The first cell after After (else after the range's first cell) whose shown value matches
        ''' What ("*" and "?" as wildcards), in column or row order, wrapping round; Nothing when none.
        ''' </summary>
        Public Function Find(ByVal What As Object, Optional ByVal After As Object = Nothing, Optional ByVal LookIn As Object = Nothing, Optional ByVal LookAt As Object = Nothing, Optional ByVal SearchOrder As Object = Nothing, Optional ByVal SearchDirection As Object = Nothing, Optional ByVal MatchCase As Object = Nothing, Optional ByVal MatchByte As Object = Nothing, Optional ByVal SearchFormat As Object = Nothing) As Range
            ' LookIn, SearchDirection, MatchByte and SearchFormat are ignored, so the search
            ' always runs forward over shown values. A LookAt or SearchOrder left out falls back
            ' to a part match by rows, where Excel would reuse the setting of its last Find.
            sheet.FindPattern = If(LookAt IsNot Nothing AndAlso CInt(LookAt) = XlLookAt.xlWhole, CStr(What), "*" & CStr(What) & "*")
            sheet.FindByColumns = SearchOrder IsNot Nothing AndAlso CInt(SearchOrder) = XlSearchOrder.xlByColumns
            sheet.FindMatchCase = MatchCase IsNot Nothing AndAlso CBool(MatchCase)
            Return FindNext(After)
        End Function

        ''' <summary>Goes on from After with the settings of the sheet's last Find.</summary>
        Public Function FindNext(Optional ByVal After As Object = Nothing) As Range
            Dim fromColumn As Integer = c1, fromRow As Integer = r1
            If After IsNot Nothing Then Cell.Parse(CType(After, Range).Address.Split(":"c)(0), fromColumn, fromRow)
            Dim from As Long = Place(fromColumn, fromRow)
            Dim hits As List(Of Cell) = sheet.Cells.Where(Function(c) c.Column >= c1 AndAlso c.Column <= c2 AndAlso c.Row >= r1 AndAlso c.Row <= r2 AndAlso Matches(c.Shown)).OrderBy(Function(c) Place(c.Column, c.Row)).ToList()
            If hits.Count = 0 Then Return Nothing
            Dim hit As Cell = hits.Find(Function(c) Place(c.Column, c.Row) > from)
            If hit Is Nothing Then hit = hits(0)
            Return New Range(sheet, hit.Column, hit.Row, hit.Column, hit.Row)
        End Function

        Private Function Place(ByVal column As Integer, ByVal row As Integer) As Long
            If sheet.FindByColumns Then Return CLng(column) << 24 Or row
            Return CLng(row) << 24 Or column
        End Function

        Private Function Matches(ByVal shown As String) As Boolean
            If shown = "" Then Return False
            ' VB's Like also treats # and square brackets as patterns and has no ~ escape as
            ' Excel's Find does, so such characters in What match differently here.
            If sheet.FindMatchCase Then Return shown Like sheet.FindPattern
            Return shown.ToUpperInvariant() Like sheet.FindPattern.ToUpperInvariant()
        End Function

        Public Sub Activate()
            sheet.Activate()
        End Sub
    End Class

    ''' <summary>A live view of characters (1-based Start, Length to the end when left out).</summary>
    Public Class Characters
        Private ReadOnly span As TextSpan

        Friend Sub New(ByVal content As FormattedText, ByVal Start As Object, ByVal Length As Object)
            span = content.Span(If(Start Is Nothing, 1, CInt(Start)), If(Length Is Nothing, Integer.MaxValue, CInt(Length)))
        End Sub

        Public Property Text() As String
            Get
                Return span.Text
            End Get
            Set(ByVal value As String)
                span.Text = value
            End Set
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return span.Length
            End Get
        End Property

        Public ReadOnly Property Font() As Font
            Get
                Return New Font(span)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The font of some characters. A property read over characters that differ in it answers
    ''' DBNull, as Excel does; setting one sets it on every character.
    ''' </summary>
    Public Class Font
        Private Const xlColorIndexAutomatic As Integer = -4105
        ' The palette ColorIndex counts in (1 black, 2 white, 3 red, 4 green, 5 blue, 6 yellow, 7 magenta, 8 cyan).
        Private Shared ReadOnly palette() As Integer = {&H0, &HFFFFFF, &HFF, &HFF00, &HFF0000, &HFFFF, &HFF00FF, &HFFFF00}
        Private ReadOnly span As TextSpan

        Friend Sub New(ByVal span As TextSpan)
            Me.span = span
        End Sub

        Private Function Answer(Of T)(ByVal selector As Func(Of CharFormat, T)) As Object
            Dim value As T
            If span.Uniform(selector, value) Then Return value
            Return DBNull.Value
        End Function

        Public Property Name() As Object
            Get
                Return Answer(Function(f) f.Name)
            End Get
            Set(ByVal value As Object)
                span.SetEach(Sub(f) f.Name = CStr(value))
            End Set
        End Property

        Public Property Size() As Object
            Get
                Return Answer(Function(f) f.Size)
            End Get
            Set(ByVal value As Object)
                span.SetEach(Sub(f) f.Size = CSng(value))
            End Set
        End Property

        Public Property Bold() As Object
            Get
                Return Answer(Function(f) f.Bold)
            End Get
            Set(ByVal value As Object)
                span.SetEach(Sub(f) f.Bold = CBool(value))
            End Set
        End Property

        Public Property Italic() As Object
            Get
                Return Answer(Function(f) f.Italic)
            End Get
            Set(ByVal value As Object)
                span.SetEach(Sub(f) f.Italic = CBool(value))
            End Set
        End Property

        ''' <summary>xlUnderlineStyleSingle or xlUnderlineStyleNone; set with True/False or a style.</summary>
        Public Property Underline() As Object
            Get
                Return Answer(Function(f) CInt(If(f.Underline, XlUnderlineStyle.xlUnderlineStyleSingle, XlUnderlineStyle.xlUnderlineStyleNone)))
            End Get
            Set(ByVal value As Object)
                ' True converts to -1 and so underlines. Every style other than none, a double
                ' underline included, becomes a single underline here, unlike Excel.
                Dim style As Integer = CInt(value)
                span.SetEach(Sub(f) f.Underline = style <> 0 AndAlso style <> XlUnderlineStyle.xlUnderlineStyleNone)
            End Set
        End Property

        ''' <summary>
        ''' Read-only here, while Excel's Font.Color can also be set.
        ''' </summary>
        Public ReadOnly Property Color() As Object
            Get
                Return Answer(Function(f) f.Color)
            End Get
        End Property

        ''' <summary>The palette entry nearest the colour; automatic for the default colour 0.</summary>
        Public Property ColorIndex() As Object
            Get
                Return Answer(Function(f) If(f.Color = 0, xlColorIndexAutomatic, Nearest(f.Color)))
            End Get
            Set(ByVal value As Object)
                Dim index As Integer = CInt(value)
                ' Only the first eight of Excel's 56 palette entries exist, so an index above 8
                ' throws. Zero and negative values are ignored, where Excel turns
                ' xlColorIndexAutomatic into the automatic colour.
                If index > 0 Then span.SetEach(Sub(f) f.Color = palette(index - 1))
            End Set
        End Property

        Private Shared Function Nearest(ByVal color As Integer) As Integer
            Dim best As Integer = 0, bestDistance As Integer = Integer.MaxValue
            For k As Integer = 0 To palette.Length - 1
                Dim distance As Integer = 0
                For shift As Integer = 0 To 16 Step 8
                    distance += Math.Abs(((color >> shift) And &HFF) - ((palette(k) >> shift) And &HFF))
                Next
                If distance < bestDistance Then best = k : bestDistance = distance
            Next
            Return best + 1
        End Function
    End Class

    Public Class Shapes
        Inherits OneBased(Of Shape)

        Friend Sub New(ByVal book As Workbook, ByVal owner As XElement)
            For Each s As XElement In owner.Elements("shape")
                List.Add(New Shape(book, s))
            Next
        End Sub
    End Class

    ''' <summary>A shape: a text frame of runs, or WordArt (an &lt;effect&gt; with one font).</summary>
    Public Class Shape
        Private ReadOnly element As XElement
        Private ReadOnly frame As TextFrame

        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            Me.element = element
            frame = New TextFrame(book.Holds(element))
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return element.Attribute("name").Value
            End Get
        End Property

        Public ReadOnly Property TextFrame() As TextFrame
            Get
                Return frame
            End Get
        End Property

        Public ReadOnly Property TextEffect() As TextEffectFormat
            Get
                If element.Element("effect") Is Nothing Then Throw New COMException("This shape is not WordArt.")
                Return New TextEffectFormat(element.Element("effect"))
            End Get
        End Property
    End Class

    Public Class TextFrame
        Private ReadOnly content As FormattedText

        Friend Sub New(ByVal content As FormattedText)
            Me.content = content
        End Sub

        Public Function Characters(Optional ByVal Start As Object = Nothing, Optional ByVal Length As Object = Nothing) As Characters
            Return New Characters(content, Start, Length)
        End Function
    End Class

    ''' <summary>WordArt: one text in one font, kept on the &lt;effect&gt; element itself.</summary>
    Public Class TextEffectFormat
        Private ReadOnly element As XElement

        Friend Sub New(ByVal element As XElement)
            Me.element = element
        End Sub

        Public Property Text() As String
            Get
                Return element.Value
            End Get
            Set(ByVal value As String)
                element.Value = value
            End Set
        End Property

        Public Property FontName() As String
            Get
                Return CStr(element.Attribute("font"))
            End Get
            Set(ByVal value As String)
                element.SetAttributeValue("font", value)
            End Set
        End Property

        Public Property FontBold() As MsoTriState
            Get
                Return Flag("bold")
            End Get
            Set(ByVal value As MsoTriState)
                SetFlag("bold", value)
            End Set
        End Property

        Public Property FontItalic() As MsoTriState
            Get
                Return Flag("italic")
            End Get
            Set(ByVal value As MsoTriState)
                SetFlag("italic", value)
            End Set
        End Property

        Private Function Flag(ByVal name As String) As MsoTriState
            Return If(element.Attribute(name) Is Nothing, MsoTriState.msoFalse, MsoTriState.msoTrue)
        End Function

        Private Sub SetFlag(ByVal name As String, ByVal value As MsoTriState)
            element.SetAttributeValue(name, If(value = MsoTriState.msoFalse, Nothing, "1"))
        End Sub
    End Class

    Public Class ChartObjects
        Inherits OneBased(Of ChartObject)
    End Class

    Public Class ChartObject
        Private ReadOnly content As Chart

        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            content = New Chart(book, element)
        End Sub

        Public ReadOnly Property Chart() As Chart
            Get
                Return content
            End Get
        End Property
    End Class

    ''' <summary>A chart: its title, axis titles, series with their points' labels, and its own shapes.</summary>
    Public Class Chart
        Private ReadOnly book As Workbook
        Private ReadOnly element As XElement
        Private ReadOnly shapeList As Shapes

        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            Me.book = book
            Me.element = element
            shapeList = New Shapes(book, element)
        End Sub

        Public ReadOnly Property ChartTitle() As ChartTitle
            Get
                If element.Element("title") Is Nothing Then Throw New COMException("The chart has no title.")
                Return New ChartTitle(book, element.Element("title"))
            End Get
        End Property

        Public Function Axes(ByVal Type As Object) As Axis
            Return New Axis(book, element, If(CInt(Type) = XlAxisType.xlCategory, "category", "value"))
        End Function

        Public ReadOnly Property SeriesCollection() As SeriesCollection
            Get
                Return New SeriesCollection(book, element)
            End Get
        End Property

        Public ReadOnly Property Shapes() As Shapes
            Get
                Return shapeList
            End Get
        End Property
    End Class

    Public Class Axis
        Private ReadOnly book As Workbook
        Private ReadOnly chart As XElement
        Private ReadOnly kind As String

        Friend Sub New(ByVal book As Workbook, ByVal chart As XElement, ByVal kind As String)
            Me.book = book
            Me.chart = chart
            Me.kind = kind
        End Sub

        Public ReadOnly Property AxisTitle() As AxisTitle
            Get
                Dim title As XElement = chart.Elements("axistitle").FirstOrDefault(Function(e) CStr(e.Attribute("axis")) = kind)
                If title Is Nothing Then Throw New COMException("The axis has no title.")
                Return New AxisTitle(book, title)
            End Get
        End Property
    End Class

    Public Class SeriesCollection
        Inherits OneBased(Of Series)

        Friend Sub New(ByVal book As Workbook, ByVal chart As XElement)
            For Each s As XElement In chart.Elements("series")
                List.Add(New Series(book, s))
            Next
        End Sub
    End Class

    Public Class Series
        Private ReadOnly pointList As New Points

        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            For Each p As XElement In element.Elements("point")
                pointList.List.Add(New Point(book, p))
            Next
        End Sub

        Public ReadOnly Property Points() As Points
            Get
                Return pointList
            End Get
        End Property
    End Class

    Public Class Points
        Inherits OneBased(Of Point)
    End Class

    Public Class Point
        Private ReadOnly book As Workbook
        Private ReadOnly element As XElement

        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            Me.book = book
            Me.element = element
        End Sub

        Public ReadOnly Property DataLabel() As DataLabel
            Get
                If element.Element("label") Is Nothing Then Throw New COMException("The point has no data label.")
                Return New DataLabel(book, element.Element("label"))
            End Get
        End Property
    End Class

    ''' <summary>A chart's text (title, axis title, data label): runs of characters with their fonts.</summary>
    Public MustInherit Class ChartText
        Private ReadOnly content As FormattedText

        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            content = book.Holds(element)
        End Sub

        Public Property Text() As String
            Get
                Return Characters().Text
            End Get
            Set(ByVal value As String)
                Characters().Text = value
            End Set
        End Property

        Public Function Characters(Optional ByVal Start As Object = Nothing, Optional ByVal Length As Object = Nothing) As Characters
            Return New Characters(content, Start, Length)
        End Function

        Public ReadOnly Property Font() As Font
            Get
                Return Characters().Font
            End Get
        End Property
    End Class

    Public Class ChartTitle
        Inherits ChartText
        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            MyBase.New(book, element)
        End Sub
    End Class

    Public Class AxisTitle
        Inherits ChartText
        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            MyBase.New(book, element)
        End Sub
    End Class

    Public Class DataLabel
        Inherits ChartText
        Friend Sub New(ByVal book As Workbook, ByVal element As XElement)
            MyBase.New(book, element)
        End Sub
    End Class
End Namespace
