' Converts text in an Excel workbook's cells, shapes, WordArt and chart captions when its font
' name starts with one of a fixed set of prefixes, replacing it with the string, font name and
' size that the conversion helpers return. ConvertExcel walks the worksheets in order: it
' unprotects each one, passes it to ConvertRange, converts its matching shapes, then its charts
' through getChartdata, and advances Form1's progress bar as it goes. Text in a single font is
' replaced whole; text in mixed fonts is handled run by run, and the loop index is moved past each
' replaced run. getConvertedString fills the module-level arrConvertedstr, which writetoShape,
' GetFormatList, getFormatChart and the loops then read, so it must run before any of them. Errors
' reach callers as plain Exceptions that carry only the message, while many single writes discard
' their errors so that processing goes on.
#Region "Imports"

Imports WordAutomation.Form1
Imports WordAutomation.RangeModule
Imports System.Reflection
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports ZenbeLio

#End Region

Module ShapeModule

    ''' <summary>
    ''' Module-level shape used as the loop variable in ConvertExcel; getShapeInChart declares its
    ''' own local of the same name, so chart shapes do not overwrite it.
    ''' </summary>
    Dim xlshape As Excel.Shape

    ''' <summary>
    ''' Loop state shared across the module: i and length hold the current run in the mixed-font
    ''' loops, indexsheet drives the sheet loops and j drives the chart loop.
    ''' </summary>
    Dim i, length, indexsheet, j As Integer

    ' Variable that had String formatting property
    Public strFSUnicode As FormatString
    ''' <summary>
    ''' One instance that every convert call reuses, setting its sentence and fontName before each
    ''' conversion.
    ''' </summary>
    Public strFSNonUnicode As New FormatString("", "")
    ''' <summary>
    ''' Three slots (0 to 2) shared by every converter: converted text, new font name and new size.
    ''' Each getConvertedString call overwrites them.
    ''' </summary>
    Dim arrConvertedstr(2) As String


    ''' <summary>
    ''' Sets the progress bar's maximum as the sum over all sheets of shape count plus used-range
    ''' cell count; for example, a sheet with 3 shapes and UsedRange A1:B5 (10 cells) contributes
    ''' 13.
    ''' </summary>
    Private Function getMaxProgBar(ByRef xlapp As Excel.Application, ByRef xlbook As Excel.Workbook) As Integer
        Dim value As Integer = 0
        For indexsheet = 1 To xlbook.Worksheets.Count
            ' Uses the loop counter indexsheet at module level, so it must not run while another
            ' loop over indexsheet is still in progress.
            value = value + xlbook.Worksheets(indexsheet).shapes.count + xlbook.Worksheets(indexsheet).usedrange.count
        Next
        Return value
    End Function

    ''' <summary>
    ''' Entry point: xlbook is walked sheet by sheet, but the guard tests xlapp's active workbook,
    ''' so both should refer to the same workbook.
    ''' </summary>
    Public Sub ConvertExcel(ByRef xlapp As Excel.Application, ByRef xlbook As Excel.Workbook)

        Try
            Dim count As Integer
            Dim sprocess As String
            Dim sheetSteps, indexcolor As Integer
            Form1.progBar.Minimum = 0
            Form1.progBar.Value = 0
            ' The bar is reset and sized before any work starts, so each later increment counts
            ' against the sum from getMaxProgBar.
            Form1.progBar.Maximum = getMaxProgBar(xlapp, xlbook)
            If xlapp.ActiveWorkbook.Worksheets.Count > 0 Then
                count = xlbook.Worksheets.Count

                For indexsheet = 1 To xlbook.Worksheets.Count
                    ' Unprotect runs before any write, because writing to a protected sheet's
                    ' cells or shapes raises errors.
                    xlbook.Worksheets(indexsheet).Unprotect()

                    ' ConvertRange's return value becomes the starting step count for this sheet;
                    ' the shape loop below adds one per shape.
                    sheetSteps = ConvertRange(xlbook.Worksheets(indexsheet))

                    ' The loop runs over every shape, including those skipped by the name test, so
                    ' each shape moves the progress bar one step.
                    For Each xlshape In xlbook.Worksheets(indexsheet).shapes()
                        sprocess = xlshape.Name.ToString()
                        ' DoEvents lets the form repaint and respond while the long COM loop runs.
                        Application.DoEvents()
                        ' The shape kind comes from the first four letters of its default name,
                        ' such as "TextBox 1" or "Rectangle 2". Renamed shapes fall to Case Else
                        ' and are skipped, as are names shorter than four characters.
                        Select Case Strings.Left(sprocess, 4)
                            Case Is = "Word"

                                ' WordArt is converted entirely inside getWordArt; sprocess is
                                ' then cleared so that the text-frame logic below skips the shape.
                                getWordArt(xlshape)
                                sprocess = ""


                            Case "Text", "Rect", "Oval", "Auto", "Comm", "Butt"

                                sprocess = xlshape.TextFrame.Characters.Text
                            Case Else
                                sprocess = ""
                        End Select

                        If sprocess <> "" Then


                            ' Excel reports Null for Font.Name when the text mixes fonts, so a
                            ' non-null name means a single font for the whole text and the else
                            ' branch handles mixed runs.
                            If Not IsDBNull(xlshape.TextFrame.Characters.Font.Name) Then


                                ' Non-matching fonts leave the text unchanged.
                                If IsKhmerFont(xlshape.TextFrame.Characters.Font.Name) Then

                                    Application.DoEvents()

                                    ' The text can hold several sizes, and the new text takes the
                                    ' format of its first character, so that character's size is
                                    ' used.
                                    getConvertedString(xlshape.TextFrame.Characters.Text, xlshape.TextFrame.Characters.Font.Name, xlshape.TextFrame.Characters(1, 1).Font.Size)

                                    Try

                                        ' A failed write is discarded, so one bad shape does not
                                        ' stop the sheet.
                                        writetoShape(xlshape, arrConvertedstr, False)

                                    Catch

                                    End Try

                                End If

                            Else


                                ' Any error in this loop ends the run-by-run work for this shape
                                ' only and then moves on to the next shape.
                                Try

                                    i = 1
                                    ' The Count is read again on each pass because each
                                    ' replacement can change the text's length.
                                    Do While i <= xlshape.TextFrame.Characters.Count

                                        If IsKhmerFont(xlshape.TextFrame.Characters(i, 1).Font.Name) Then

                                            Application.DoEvents()

                                            ' SLength gives the length of the run that starts at
                                            ' i; that run is converted as one piece.
                                            length = SLength(xlshape.TextFrame, i)

                                            ' The run's colour is saved before the write, because
                                            ' the new text may not keep it.
                                            indexcolor = xlshape.TextFrame.Characters(i, length).Font.ColorIndex

                                            getConvertedString(xlshape.TextFrame.Characters(i, length).Text, xlshape.TextFrame.Characters(i, length).Font.Name, xlshape.TextFrame.Characters(i, 1).Font.Size)


                                            Try

                                                ' Replaces the old run of length characters, then
                                                ' formats the new run starting at i with the
                                                ' converted font and size.
                                                writetoShape(xlshape, arrConvertedstr, False, True, i, length)

                                            Catch

                                            End Try

                                            ' Only positive indexes are put back; Excel's
                                            ' automatic and none colour settings are negative
                                            ' constants, so those leave the new text's colour as
                                            ' it is.
                                            If indexcolor > 0 Then
                                                xlshape.TextFrame.Characters(i, arrConvertedstr(0).Length).Font.ColorIndex = indexcolor

                                            End If

                                            ' Moves i to the last character of the new run, which
                                            ' can be longer or shorter than the old one, and the
                                            ' loop goes on after it.
                                            i = i + arrConvertedstr(0).Length - 1

                                        End If


                                        i = i + 1
                                    Loop

                                Catch

                                End Try

                            End If

                        End If


                        ' Counts this shape toward the sheet's steps, which the zero check after
                        ' the loop relies on.
                        sheetSteps = sheetSteps + 1

                        Form1.progBar.Value = Form1.progBar.Value + 1

                    Next

                    ' Charts are handled after the shapes; the counter is passed by value, but
                    ' getChartdata's own loop uses the module field j.
                    getChartdata(xlbook, indexsheet)

                    If count = 0 Then

                        count = 1

                    End If

                    ' sheetSteps starts from ConvertRange's result and grows by one per shape. When both
                    ' are zero the bar still moves one step for this sheet.
                    If sheetSteps = 0 Then

                        sheetSteps = sheetSteps + 1
                        Form1.progBar.Value = Form1.progBar.Value + 1

                    End If

                Next
                ' Releases the module reference to the last COM shape once every sheet is done.
                xlshape = Nothing
                ' ReDim without Preserve swaps in a fresh three-slot array, so no converted text
                ' remains for later calls.
                ReDim arrConvertedstr(2)
            End If

        Catch ex As Exception

            ' Only the message is passed on; callers see a plain Exception, not the original type.
            Throw New Exception(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Reads bold, italic and single underline and writes True back where each is set. It covers
    ''' the whole text frame, the WordArt text effect, or the run starting at i whose length equals
    ''' that of arrConvertedstr(0).
    ''' </summary>
    Private Sub GetFormatList(ByRef objShape As Excel.Shape, ByVal hasWordArt As Boolean, Optional ByVal hasMixfont As Boolean = False, Optional ByRef i As Integer = 0)

        Try

            With objShape

                ' hasMixfont chooses between the whole shape and a single run; hasWordArt is only
                ' consulted in the whole-shape case.
                If hasMixfont = False Then

                    If hasWordArt = False Then

                        ' A True comparison is used because mixed formatting comes back as Null,
                        ' which matches no single value.
                        If .TextFrame.Characters.Font.Bold = True Then

                            .TextFrame.Characters.Font.Bold = True

                        End If

                        If .TextFrame.Characters.Font.Italic = True Then
                            .TextFrame.Characters.Font.Italic = True
                        End If

                        If .TextFrame.Characters.Font.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle Then
                            .TextFrame.Characters.Font.Underline = True
                        End If

                    Else

                        If .TextEffect.FontBold = Microsoft.Office.Core.MsoTriState.msoTrue Then

                            .TextEffect.FontBold = Microsoft.Office.Core.MsoTriState.msoTrue

                        End If

                        If .TextEffect.FontItalic = Microsoft.Office.Core.MsoTriState.msoTrue Then

                            .TextEffect.FontItalic = Microsoft.Office.Core.MsoTriState.msoTrue

                        End If

                    End If

                Else

                    ' The run length comes from the shared converted text, so this must follow the
                    ' getConvertedString call for the same run.
                    If .TextFrame.Characters(i, arrConvertedstr(0).Length).Font.Bold = True Then

                        .TextFrame.Characters(i, arrConvertedstr(0).Length).Font.Bold = True

                    End If

                    If .TextFrame.Characters(i, arrConvertedstr(0).Length).Font.Italic = True Then

                        .TextFrame.Characters(i, arrConvertedstr(0).Length).Font.Italic = True
                    End If

                    If .TextFrame.Characters(i, arrConvertedstr(0).Length).Font.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle Then

                        .TextFrame.Characters(i, arrConvertedstr(0).Length).Font.Underline = True

                    End If

                End If


            End With

        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Converts a WordArt shape whose text-effect font matches, writes it back and reapplies bold
    ''' and italic.
    ''' </summary>
    Private Sub getWordArt(ByRef objshape As Excel.Shape)

        Try

            With objshape

                If IsKhmerFont(.TextEffect.FontName) Then

                    If Not .TextEffect.Text Is Nothing Then

                        ' No size is passed, so slot 2 becomes an empty string; the WordArt branch
                        ' of writetoShape never reads it.
                        getConvertedString(.TextEffect.Text, .TextEffect.FontName)

                        writetoShape(objshape, arrConvertedstr, True)



                        ' writetoShape's WordArt branch has already called GetFormatList, so this
                        ' is a second pass over the same flags.
                        GetFormatList(objshape, True)

                    End If

                End If

            End With

        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Writes arr back to the shape. arr(0) is the text, arr(1) the font name and arr(2) the size.
    ''' i and length locate the run to replace when hasMixfont is True.
    ''' </summary>
    Private Sub writetoShape(ByRef objshape As Excel.Shape, ByRef arr() As String, ByVal hasWordArt As Boolean, Optional ByVal hasMixfont As Boolean = False, Optional ByRef i As Integer = 0, Optional ByRef length As Integer = 0)

        Try

            Application.DoEvents()

            With objshape

                ' Three cases: whole text frame, WordArt text effect, or one run inside a
                ' mixed-font frame.
                If hasMixfont = False Then

                    If hasWordArt = False Then

                        ' Text is written before the font, so the font and size settings apply to
                        ' the new characters.
                        .TextFrame.Characters.Text = arr(0)

                        ' An empty result leaves the font untouched, since there are no characters
                        ' to format.
                        If arr(0) <> "" Then

                            .TextFrame.Characters.Font.Name = arr(1)

                            .TextFrame.Characters.Font.Size = arr(2)

                            GetFormatList(objshape, False)

                        End If

                    Else

                        ' WordArt has only a name here; its size is left unchanged.
                        .TextEffect.Text = arr(0)

                        .TextEffect.FontName = arr(1)

                        GetFormatList(objshape, True)

                    End If

                Else

                    ' The old run length picks the range to replace; the new text may differ. For
                    ' example, a 4-character run at i=5 converted to 6 characters replaces
                    ' characters 5 to 8, and the font is then set on 5 to 10.
                    .TextFrame.Characters(i, length).Text = arr(0)

                    If arr(0) <> "" Then

                        ' After replacement, the run runs from i for arr(0).Length characters, so
                        ' that length is used instead of the old one.
                        .TextFrame.Characters(i, arr(0).Length).Font.Name = arr(1)

                        .TextFrame.Characters(i, arr(0).Length).Font.Size = arr(2)

                        GetFormatList(objshape, False, True, i)

                    End If

                End If

            End With

        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Converts each chart's title, both axis titles, every point's data label and any shapes drawn
    ''' inside the chart on the given sheet.
    ''' </summary>
    Private Sub getChartdata(ByRef xlbook As Excel.Workbook, ByVal indexsheet As Integer)

        Try

            Dim indexseries, indexpoint As Integer


            ' j is the module field, so nothing called inside this loop may change it.
            For j = 1 To xlbook.Worksheets(indexsheet).ChartObjects.count

                Application.DoEvents()

                ' Each title sits in its own Try, because reading a title a chart lacks raises an
                ' error; a missing part is skipped and the rest are still tried.
                Try
                    writeToExcel(xlbook.Worksheets(indexsheet).ChartObjects(j).Chart.ChartTitle)


                Catch

                End Try

                Try


                    writeToExcel(xlbook.Worksheets(indexsheet).ChartObjects(j).Chart.Axes(Excel.XlAxisType.xlCategory).AxisTitle)

                Catch

                End Try

                Try

                    writeToExcel(xlbook.Worksheets(indexsheet).ChartObjects(j).Chart.Axes(Excel.XlAxisType.xlValue).AxisTitle)

                Catch

                End Try

                ' One Try covers all series, so an error on any point's label leaves the remaining
                ' series and points of that chart unvisited.
                Try
                    If xlbook.Worksheets(indexsheet).ChartObjects(j).Chart.SeriesCollection.count > 0 Then
                        For indexseries = 1 To xlbook.Worksheets(indexsheet).ChartObjects(j).Chart.SeriesCollection.count

                            Application.DoEvents()

                            If xlbook.Worksheets(indexsheet).ChartObjects(j).Chart.SeriesCollection(indexseries).Points.count > 0 Then
                                For indexpoint = 1 To xlbook.Worksheets(indexsheet).ChartObjects(j).Chart.SeriesCollection(indexseries).Points.count

                                    writeToExcel(xlbook.Worksheets(indexsheet).ChartObjects(j).Chart.SeriesCollection(indexseries).Points(indexpoint).DataLabel)
                                Next
                            End If
                        Next
                    End If

                Catch

                End Try

                ' Shapes inside the chart are separate from the sheet's shapes and are only
                ' reached through this call.
                If xlbook.Worksheets(indexsheet).ChartObjects(j).Chart.shapes.count > 0 Then

                    getShapeInChart(xlbook.Worksheets(indexsheet).ChartObjects(j).Chart)

                End If


            Next


        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Converts the shapes inside a chart with the same name-prefix and font rules as ConvertExcel,
    ''' but without moving the progress bar and with an extra GetFormatList call after each write.
    ''' </summary>
    Private Sub getShapeInChart(ByVal objchart As Object)

        Try


            Dim sprocess As String
            Dim xlshape As Excel.Shape
            Dim indexcolor As Integer


            ' objchart is late-bound, so its shapes collection is resolved at run time.
            For Each xlshape In objchart.shapes

                sprocess = xlshape.Name.ToString()
                Application.DoEvents()
                Select Case Strings.Left(sprocess, 4)
                    Case Is = "Word"

                        getWordArt(xlshape)

                        sprocess = ""


                    Case "Text", "Rect", "Oval", "Auto", "Comm", "Butt"

                        sprocess = xlshape.TextFrame.Characters.Text
                    Case Else
                        sprocess = ""
                End Select


                If sprocess <> "" Then


                    ' As in ConvertExcel, a Null name marks mixed fonts and sends the shape to the
                    ' run-by-run loop.
                    If Not IsDBNull(xlshape.TextFrame.Characters.Font.Name) Then
                        If IsKhmerFont(xlshape.TextFrame.Characters.Font.Name) Then

                            getConvertedString(xlshape.TextFrame.Characters.Text, xlshape.TextFrame.Characters.Font.Name, xlshape.TextFrame.Characters(1, 1).Font.Size)

                            Try

                                writetoShape(xlshape, arrConvertedstr, False)

                            Catch

                            End Try

                            ' This sits outside the Try around the write, so a formatting error
                            ' here leaves the loop through the outer Catch.
                            GetFormatList(xlshape, False)


                        End If

                    Else


                        Try

                            i = 1
                            Do While i <= xlshape.TextFrame.Characters.Count

                                If IsKhmerFont(xlshape.TextFrame.Characters(i, 1).Font.Name) Then

                                    Application.DoEvents()

                                    length = SLength(xlshape.TextFrame, i)

                                    indexcolor = xlshape.TextFrame.Characters(i, length).Font.ColorIndex

                                    getConvertedString(xlshape.TextFrame.Characters(i, length).Text, xlshape.TextFrame.Characters(i, length).Font.Name, xlshape.TextFrame.Characters(i, 1).Font.Size)

                                    Try

                                        writetoShape(xlshape, arrConvertedstr, False, True, i, length)

                                    Catch

                                    End Try

                                    ' The range starting at i spans the new text's length, taken
                                    ' from arrConvertedstr(0).
                                    GetFormatList(xlshape, False, True, i)

                                    If indexcolor > 0 Then

                                        xlshape.TextFrame.Characters(i, arrConvertedstr(0).Length).Font.ColorIndex = indexcolor


                                    End If

                                    i = i + arrConvertedstr(0).Length - 1

                                End If


                                i = i + 1
                            Loop
                        Catch

                        End Try

                    End If

                End If

            Next

        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Formatting pass for chart text objects, which are late-bound. With hasMixfont it works on
    ''' the run at i whose length is the converted text's, and also puts back that run's positive
    ''' colour index.
    ''' </summary>
    Private Sub getFormatChart(ByVal objchart As Object, ByVal hasMixfont As Boolean, Optional ByRef i As Integer = 0)

        Try

            Dim indexcolor As Integer

            Application.DoEvents()

            With objchart

                If hasMixfont = False Then

                    If .Font.Bold = True Then

                        .Font.Bold = True

                    End If


                    If .Font.Italic = True Then

                        .Font.Italic = True

                    End If

                    If .Font.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle Then

                        .Font.Underline = True

                    End If

                Else

                    ' The colour is read from the already replaced run and saved before the flag
                    ' writes.
                    indexcolor = .Characters(i, arrConvertedstr(0).Length).Font.ColorIndex

                    If .Characters(i, arrConvertedstr(0).Length).Font.Bold = True Then

                        .Characters(i, arrConvertedstr(0).Length).Font.Bold = True

                    End If

                    If .Characters(i, arrConvertedstr(0).Length).Font.Italic = True Then

                        .Characters(i, arrConvertedstr(0).Length).Font.Italic = True

                    End If

                    If .Characters(i, arrConvertedstr(0).Length).Font.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleSingle Then

                        .Characters(i, arrConvertedstr(0).Length).Font.Underline = True

                    End If

                    ' Set the color of font
                    If indexcolor > 0 Then

                        .Characters(i, arrConvertedstr(0).Length).Font.ColorIndex = indexcolor

                    End If


                End If

            End With

        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

    End Sub
    ' Write the text to chartobject

    Public Sub writeToExcel(ByVal objchart As Object)
        ' Converts a chart title, axis title or data label in place: replaced whole when it has
        ' one font, or run by run when Font.Name is Null.
        Try

            Application.DoEvents()

            If Not objchart Is Nothing Then


                ' DBNull here means mixed fonts, so the else branch walks the runs.
                If Not IsDBNull(objchart.Font.name) Then


                    If IsKhmerFont(objchart.Font.Name) Then

                        Application.DoEvents()

                        getConvertedString(objchart.Text, objchart.Font.Name, objchart.Characters(1, 1).Font.Size)

                        objchart.Text = arrConvertedstr(0)

                        If arrConvertedstr(0) <> "" Then

                            objchart.Font.Name = arrConvertedstr(1)

                            objchart.Font.Size = arrConvertedstr(2)

                            getFormatChart(objchart, False)

                        End If

                    End If

                Else
                    Try

                        i = 1
                        ' Uses the module fields i and length, which are free here because this
                        ' runs outside the shape loops.
                        Do While i <= objchart.Characters.Count

                            If IsKhmerFont(objchart.Characters(i, 1).Font.Name) Then

                                Application.DoEvents()

                                length = SLength(objchart, i)


                                getConvertedString(objchart.Characters(i, length).Text, objchart.Characters(i, length).Font.Name, objchart.Characters(i, 1).Font.Size)

                                ' Replaces the old run, then formats starting at i for the new
                                ' length, as writetoShape does for shapes.
                                objchart.Characters(i, length).Text = arrConvertedstr(0)

                                If arrConvertedstr(0) <> "" Then

                                    objchart.Characters(i, arrConvertedstr(0).Length).Font.Name = arrConvertedstr(1)

                                    objchart.Characters(i, arrConvertedstr(0).Length).Font.Size = arrConvertedstr(2)

                                    getFormatChart(objchart, True, i)

                                End If

                                ' Moves i to the last new character so that i + 1 resumes after
                                ' the run; for example, i=3 with 5 new characters gives 7, then 8.
                                i = i + arrConvertedstr(0).Length - 1
                            End If


                            i = i + 1
                        Loop


                    Catch

                    End Try

                End If

            End If


        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

    End Sub
    ''' <summary>
    ''' Fills the shared array and returns that same array, so the result changes when the next call
    ''' runs.
    ''' </summary>
    Public Function getConvertedString(ByVal str As String, ByVal name As String, Optional ByVal size As Double = 0) As String()


        Try

            ' Convert to string arrays

            arrConvertedstr(0) = convert(str, name)

            arrConvertedstr(1) = GenerateFontName(name)

            ' A size of 0 means none was given, and slot 2 is left empty instead of being derived.
            If size <> 0 Then

                arrConvertedstr(2) = GenerateSize(name, size)

            Else

                arrConvertedstr(2) = ""

            End If

            ' Returns the module's array itself, so it is not a copy.
            Return arrConvertedstr

        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Puts the text and font into the shared strFSNonUnicode, passes it to
    ''' ConvertToUnicode.toUnicode and returns the sentence of the result.
    ''' </summary>
    Public Function convert(ByVal str As String, ByVal fontName As String) As String


        Try

            ' The shared instance is overwritten on each call; only one conversion can be in
            ' progress at a time.
            strFSNonUnicode.sentence = str
            strFSNonUnicode.fontName = fontName


            ' The result is also kept in the public strFSUnicode, so it stays readable after the
            ' call.
            strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)

            Return strFSUnicode.sentence

        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' True when the font name's first three characters are in the fixed list, which is
    ''' case-sensitive.
    ''' </summary>
    Function IsKhmerFont(ByVal parFontName As String) As Boolean

        Try

            ' Substring(0, 3) throws for names shorter than three characters or for Nothing; the
            ' Catch passes that on as a plain Exception.
            Select Case parFontName.Substring(0, 3)

                Case "Lim", "Khe", "ABC", "FK1", "FK2", "Bha", "Shi", "APS", "VOR", "NOR"

                    Return True

            End Select


            Return False

        Catch ex As Exception

            Throw New Exception(ex.Message)

        End Try

    End Function
End Module
