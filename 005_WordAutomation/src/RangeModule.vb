' Rewrites worksheet text set in fonts that ShapeModule.IsKhmerFont accepts. Each such stretch of
' text goes through getConvertedString, and the result is written back in place with a new font
' name, size and formatting. ConvertRange visits each non-empty cell and walks its characters. At
' a matching character it asks SLength how far the run goes, converts that run, and hands the
' result to writeToCells, which then calls getFormatCells. GenerateFontName maps a source font
' name to one of two target names, and SLength uses it to decide where a run ends. The module
' field arrconverted carries the latest result from ConvertRange into getFormatCells, so both must
' work on the same run in that order.
Option Explicit On
#Region "CellsModule References"
Imports Excel
Imports ZenbeLio
Imports ZenbeLio.FontModule
Imports ZenbeLio.CharModule
Imports ZenbeLio.ShapeModule
Imports WordAutomation.FileModule

#End Region

Module RangeModule

#Region "CellsModule Variables"
    ''' <summary>
    ''' Latest getConvertedString result: item 0 is the new text, item 1 the font name, item 2 the
    ''' size. getFormatCells reads the length of item 0 from here rather than from its own
    ''' parameter.
    ''' </summary>
    Dim arrconverted() As String
    ''' <summary>
    ''' 1-based character position in the cell ConvertRange is working on, passed by reference into
    ''' writeToCells. SLength declares its own local i and does not touch this one.
    ''' </summary>
    Dim i As Integer
#End Region
#Region "ConvertRange"
    ''' <summary>
    ''' Walks every found cell of the sheet, converts its matching runs and moves Form1.progBar one
    ''' step per cell. It returns the number of cells counted. Any exception is swallowed, so the
    ''' function value then stays at its default of 0 and the progress bar may be only partly
    ''' advanced.
    ''' </summary>
    Public Function ConvertRange(ByRef sheet As Worksheet) As Integer
        Dim sAscW As String
        Dim cellCount As Integer
        Dim runLength As Integer
        
        Try
            Dim curCell As Range
            ' The pattern "*" with xlWhole matches any cell whose value is non-empty, and the
            ' search runs column by column over the used range.
            curCell = sheet.Range(sheet.UsedRange.Address).Find("*", , XlFindLookIn.xlValues, XlLookAt.xlWhole, XlSearchOrder.xlByColumns, XlSearchDirection.xlNext, False, , True)
            If Not curCell Is Nothing Then

                Dim firstAddress As String
                ' FindNext wraps round to the first hit once every match has been seen, so this
                ' address is what ends the loop.
                firstAddress = curCell.Address
                Do
                    If Not curCell.Text Is Nothing Then

                        ' Only constant, non-numeric text is rewritten: a single space, a formula
                        ' cell or a numeric value is left alone but still counted.
                        If curCell.Text <> " " Then
                            If curCell.HasFormula = False Then

                                If Not IsNumeric(curCell.Value) Then
                                    Try

                                        ' The count is read again on each pass, because a
                                        ' rewritten run can make the text longer or shorter.
                                        i = 1
                                        Do While i <= curCell.Characters.Count
                                            ' AscW gives the UTF-16 code as an Integer, which is
                                            ' stored here as its decimal string. The next test
                                            ' therefore skips codes 1000 to 9999. For example 'A'
                                            ' is 65, written "65" with length 2, so it goes on to
                                            ' the font check.
                                            sAscW = AscW(curCell.Characters(i, 1).Text)
                                            If sAscW.Length <> 4 Then
                                                ' Characters whose font is not accepted are stepped
                                                ' over one at a time and never changed.
                                                If ShapeModule.IsKhmerFont(CStr(curCell.Characters(i, 1).Font.Name)) Then
                                                    System.Windows.Forms.Application.DoEvents()

                                                    ' This is the length of the run from i that shares
                                                    ' the target font, colour, bold, italic and
                                                    ' underline. It is at least 1. It can hold several
                                                    ' sizes, so the size is read from its first character.
                                                    runLength = SLength(curCell, i)
                                                    ' The text and font name come from the whole run,
                                                    ' but the size comes only from its first character.
                                                    ' writeToCells later uses items 0 to 2 of the
                                                    ' returned array.
                                                    arrconverted = getConvertedString(curCell.Characters(i, runLength).Text, curCell.Characters(i, runLength).Font.Name, curCell.Characters(i, 1).Font.Size)

                                                    Try
                                                        ' A failure while writing is ignored, and i still
                                                        ' moves on by the converted length as if the write
                                                        ' had worked.
                                                        writeToCells(curCell, arrconverted, i, runLength)
                                                    Catch ex As Exception

                                                    End Try
                                                    ' Moves past the text just written. The converted
                                                    ' length can differ from runLength, so the old
                                                    ' length cannot be used. For example, a 5-character
                                                    ' run at i = 3 that becomes 4 characters gives i =
                                                    ' 6, and the loop goes on at 7.
                                                    i = i + arrconverted(0).Length - 1
                                                End If
                                            End If
                                            i = i + 1
                                        Loop
                                    Catch

                                    End Try
                                End If
                            End If
                        End If
                        ' Searches on from the current cell inside the used range. Every cell that
                        ' passes the tests above is counted once, whether or not it was changed.
                        curCell = sheet.Range(sheet.UsedRange.Address).FindNext(curCell)
                    End If
                    cellCount = cellCount + 1
                    Form1.progBar.Value = Form1.progBar.Value + 1
                Loop While Not curCell Is Nothing AndAlso curCell.Address <> firstAddress
                arrconverted = Nothing
            End If
            ' Tops the progress bar up for used-range cells the search never visited. For example,
            ' a 10-cell used range with 4 non-empty cells gives diff = 6: the bar moves 6 more
            ' steps and 10 is returned. If nothing was found, the whole count is added at once.
            Dim diff As Integer = sheet.UsedRange.Count - cellCount
            If diff > 0 Then

                cellCount = sheet.UsedRange.Count
                Form1.progBar.Value = Form1.progBar.Value + diff

            End If
            curCell = Nothing
            ConvertRange = cellCount
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Replaces the run at i with the converted text, then sets its font and formatting over the
    ''' new length. i and length are not changed here even though they are passed by reference.
    ''' </summary>
    Private Sub writeToCells(ByRef r As Range, ByRef arr() As String, Optional ByRef i As Integer = 0, Optional ByRef length As Integer = 1)
        Try
            System.Windows.Forms.Application.DoEvents()
            ' Setting Text on a span of length characters replaces it with arr(0), whatever its
            ' length, so everything after it in the cell shifts.
            r.Characters(i, length).Text = arr(0)
            If arr(0) <> "" Then
                ' The font name and size are applied over the new text's length, not the old run
                ' length. Item 2 is a string and is converted to the Size value on assignment.
                r.Characters(i, arr(0).Length).Font.Name = arr(1)
                r.Characters(i, arr(0).Length).Font.Size = arr(2)
                
                getFormatCells(r, arr, i, length)
            End If
        Catch ex As Exception
            ' Rethrown as a plain Exception that carries only the message; ConvertRange discards
            ' it.
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Reads colour index, bold, italic and single underline from the newly written span and writes
    ''' the same values back onto it. The span length comes from the module field arrconverted,
    ''' which matches arr only because ConvertRange passes arrconverted in.
    ''' </summary>
    Private Sub getFormatCells(ByRef r As Range, ByRef arr() As String, Optional ByVal i As Integer = 0, Optional ByVal length As Integer = 1)
        Try
            ' Read before any property below is written, so the colour index written back is the
            ' one the span had after writeToCells set its text and font.
            Dim ci As Integer = CInt(r.Characters(i, arrconverted(0).Length).Font.ColorIndex)

            ' Each of these tests reads a property and, when it is set, writes the same value
            ' again on the same span. A value that is not True is left as it is.
            If r.Characters(i, arrconverted(0).Length).Font.Bold = True Then
                r.Characters(i, arrconverted(0).Length).Font.Bold = True
            End If

            If r.Characters(i, arrconverted(0).Length).Font.Italic = True Then
                r.Characters(i, arrconverted(0).Length).Font.Italic = True
            End If

            ' Other underline styles are not written back.
            If r.Characters(i, arrconverted(0).Length).Font.Underline = XlUnderlineStyle.xlUnderlineStyleSingle Then
                r.Characters(i, arrconverted(0).Length).Font.Underline = True
            End If

            ' Colour index values of zero or below are not written back.
            If ci > 0 Then
                r.Characters(i, arrconverted(0).Length).Font.ColorIndex = ci
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
#End Region

#Region "GenerateFontName"
    ''' <summary>
    ''' Maps a font name to "Khmer Mool1" or "Khmer Chrieng1" using its first three characters.
    ''' Names with an unlisted prefix come back unchanged. A listed prefix with no matching sub-case
    ''' drops out of the Select and returns Nothing.
    ''' </summary>
    Public Function GenerateFontName(ByVal parFontName As String) As String
        System.Windows.Forms.Application.DoEvents()
        Dim str As String
        Dim styleCode As String
        Try
            ' Names shorter than three characters make Substring throw; the exception is rethrown
            ' below.
            str = parFontName.Substring(0, 3)

            Select Case str
                Case "Lim"
                    ' This is the seventh character, so a "Lim" name shorter than seven characters
                    ' throws. R or F gives Mool1, S gives Chrieng1, and any other letter returns
                    ' Nothing.
                    styleCode = parFontName.Substring(6, 1)
                    If styleCode = "R" Or styleCode = "F" Then
                        Return "Khmer Mool1"
                    ElseIf styleCode = "S" Then
                        Return "Khmer Chrieng1"
                    End If
                Case "ABC"
                    ' This is characters five to eight, so an "ABC" name needs at least eight
                    ' characters.
                    styleCode = parFontName.Substring(4, 4)
                    If styleCode = "FANC" Or styleCode = "HEAD" Then
                        Return "Khmer Mool1"
                    ElseIf styleCode = "TEXT" Then
                        Return "Khmer Chrieng1"
                    End If
                Case "Khe"

                    ' "Khe" names are matched only by their full text; any other "Khe" name
                    ' returns Nothing.
                    If parFontName = "Khek Huysavy" Or parFontName = "Khek Mool" Or parFontName = "Khek Wat Sangker" Then
                        Return "Khmer Mool1"
                    ElseIf parFontName = "Khek Anlongvill" Or parFontName = "Khek Battambang" Or parFontName = "Khek Riel" Or parFontName = "Khek Sambot" Or parFontName = "Khek Samreth" Or parFontName = "Khek Sangker" Or parFontName = "Khek Sattawat" Or parFontName = "Khek Sovannak" Or parFontName = "Khek Vannserey" Then
                        Return "Khmer Chrieng1"
                    End If
                Case "FK1", "Bha", "APS", "NOR", "VOR"
                    Return "Khmer Chrieng1"
                Case "FK2", "Shi"
                    Return "Khmer Mool1"
                ' Includes names already in a target font, since "Khm" is not listed, so those map
                ' to themselves.
                Case Else
                    Return parFontName
            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region

#Region "GenerateSize"
    ''' <summary>
    ''' Scales a size by the font's first three characters and never returns less than 8 for a
    ''' listed prefix. Any other prefix, including "Khe", keeps its size.
    ''' </summary>
    Public Function GenerateSize(ByVal parFontName As String, ByVal parSize As Double) As Double
        System.Windows.Forms.Application.DoEvents()
        Try
            Dim str As String
            Dim newSize As Double
            str = parFontName.Substring(0, 3)
            Select Case str
                Case "Lim"
                    ' For example 20 gives 10, while 14 gives 7 and is raised to 8.
                    newSize = parSize * 0.5
                    If newSize < 8 Then
                        Return 8
                    Else
                        Return newSize
                    End If
                Case "ABC", "Bha", "Shi"
                    ' For example 30 gives 18, while 12 gives 7.2 and is raised to 8.
                    newSize = parSize * 0.6
                    If newSize < 8 Then
                        Return 8
                    Else
                        Return newSize
                    End If
                Case "FK1", "FK2", "APS", "NOR", "VOR"
                    newSize = parSize * 0.5
                    If newSize < 8 Then
                        Return 8
                    Else
                        Return newSize
                    End If
                Case Else
                    Return parSize
            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
#End Region
#Region "SLength"
    ''' <summary>
    ''' Returns how many characters, starting at parIndexFrom, form one run. It is at least 1, and
    ''' the run never goes past the end of the text. parText is late-bound, and is used here as a
    ''' cell Range from ConvertRange. A run ends at the first character whose mapped font name,
    ''' colour, bold, italic or underline differs from the start, or whose own name no longer begins
    ''' with the start font's prefix. Size is not compared.
    ''' </summary>
    Public Function SLength(ByVal parText As Object, ByVal parIndexFrom As Integer) As Integer
        Dim charColor As Integer
        ' Items 0 to 2 hold the start character's bold, italic and underline; the rest are not
        ' used.
        Dim charStyle(5) As Microsoft.Office.Core.MsoTriState
        Dim runFontName As String
        Dim currentFontName As String
        Dim returnValue As Integer
        Dim nextCharacters As Characters
        Dim i As Integer

        Try
            charColor = CInt(parText.Characters(parIndexFrom, 1).Font.Color)
            charStyle(0) = CInt(parText.Characters(parIndexFrom, 1).Font.Bold)
            charStyle(1) = CInt(parText.Characters(parIndexFrom, 1).Font.Italic)
            charStyle(2) = CInt(parText.Characters(parIndexFrom, 1).Font.Underline)

            i = parIndexFrom

            ' A start on the last character is a run of one, and no font lookup is made.
            If i = parText.Characters.Count Then
                Return 1
            End If

            nextCharacters = parText.Characters(i, 1)
            ' A start font outside the ten listed prefixes skips every branch and falls to the
            ' end, where the rest of the text is returned as one run.
            Select Case nextCharacters.Font.Name.Substring(0, 3)
                Case "Lim"
                    Try

                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count


                            System.Windows.Forms.Application.DoEvents()

                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                ' The value is the count of matching characters before i. For
                                ' example, starting at 3 with the first mismatch at 7 gives 7 - 3
                                ' = 4.
                                Return i - parIndexFrom
                            Else
                                ' The colour compared is Font.Color, while getFormatCells writes
                                ' back ColorIndex.
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    ' This raw-name check is needed because different families
                                    ' share a target name. FK2 and Shi names both map to Khmer
                                    ' Mool1, so without it a run could continue from one family
                                    ' into the other. A name shorter than the prefix makes
                                    ' Substring throw, which is rethrown.
                                    If nextCharacters.Font.Name.Substring(0, 5) <> "Limon" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If

                            i = i + 1
                        Loop
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

                Case "ABC"
                    Try
                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count
                            System.Windows.Forms.Application.DoEvents()

                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                Return i - parIndexFrom
                            Else
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    ' Only the three-character family prefix is required here, so
                                    ' every "ABC" name that maps to the same target stays in one
                                    ' run.
                                    If nextCharacters.Font.Name.Substring(0, 3) <> "ABC" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If

                            i = i + 1
                        Loop

                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

                Case "Khe"
                    Try

                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count


                            System.Windows.Forms.Application.DoEvents()
                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                Return i - parIndexFrom
                            Else
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    ' A "Khe" run continues only while names begin with "Khek" and
                                    ' map to the same target. For example, two Khek fonts that
                                    ' both give Khmer Chrieng1 stay in one run when their
                                    ' formatting matches.
                                    If nextCharacters.Font.Name.Substring(0, 4) <> "Khek" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If


                            i = i + 1
                        Loop

                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

                Case "FK1"
                    Try

                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count

                            System.Windows.Forms.Application.DoEvents()

                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                Return i - parIndexFrom
                            Else
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    ' FK1 and FK2 each check their own exact prefix, so they never
                                    ' join, even though FK1 shares Khmer Chrieng1 with Bha, APS,
                                    ' NOR and VOR.
                                    If nextCharacters.Font.Name.Substring(0, 3) <> "FK1" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If

                            i = i + 1
                        Loop

                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

                Case "FK2"
                    Try

                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count

                            System.Windows.Forms.Application.DoEvents()

                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                Return i - parIndexFrom
                            Else
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    If nextCharacters.Font.Name.Substring(0, 3) <> "FK2" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If

                            i = i + 1
                        Loop

                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

                Case "Bha"
                    Try

                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count

                            System.Windows.Forms.Application.DoEvents()

                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                Return i - parIndexFrom
                            Else
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    ' Bha, Shi, APS, VOR and NOR check a four-character prefix,
                                    ' one letter longer than the Select key.
                                    If nextCharacters.Font.Name.Substring(0, 4) <> "Bhat" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If

                            i = i + 1
                        Loop

                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

                Case "Shi"
                    Try

                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count


                            System.Windows.Forms.Application.DoEvents()

                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                Return i - parIndexFrom
                            Else
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    If nextCharacters.Font.Name.Substring(0, 4) <> "Shie" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If

                            i = i + 1
                        Loop

                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

                Case "APS"
                    Try

                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count

                            System.Windows.Forms.Application.DoEvents()

                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                Return i - parIndexFrom
                            Else
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    If nextCharacters.Font.Name.Substring(0, 4) <> "APSA" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If

                            i = i + 1
                        Loop

                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

                Case "VOR"
                    Try

                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count

                            System.Windows.Forms.Application.DoEvents()

                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                Return i - parIndexFrom
                            Else
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    ' VOR and NOR both map to Khmer Chrieng1. The "VORL" and
                                    ' "NORL" checks keep their runs apart.
                                    If nextCharacters.Font.Name.Substring(0, 4) <> "VORL" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If

                            i = i + 1
                        Loop

                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

                Case "NOR"
                    Try

                        runFontName = GenerateFontName(nextCharacters.Font.Name)
                        i = i + 1
                        Do While i <= parText.Characters.Count

                            System.Windows.Forms.Application.DoEvents()

                            nextCharacters = parText.Characters(i, 1)
                            currentFontName = GenerateFontName(nextCharacters.Font.Name)

                            If currentFontName <> runFontName Then
                                Return i - parIndexFrom
                            Else
                                If charColor <> nextCharacters.Font.Color Or charStyle(0) <> nextCharacters.Font.Bold Or charStyle(1) <> nextCharacters.Font.Italic Or charStyle(2) <> nextCharacters.Font.Underline Then
                                    Return i - parIndexFrom
                                Else
                                    If nextCharacters.Font.Name.Substring(0, 4) <> "NORL" Then
                                        Return i - parIndexFrom
                                    End If
                                End If
                            End If

                            i = i + 1
                        Loop
                    Catch ex As Exception
                        Throw New Exception(ex.Message)
                    End Try

            End Select

            ' Reached when the loop ran off the end without a mismatch, or when no branch matched.
            ' For example, a 10-character text from position 3 gives 10 - 3 + 1 = 8.
            returnValue = parText.Characters.Count - parIndexFrom + 1

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return returnValue
    End Function
#End Region
End Module
