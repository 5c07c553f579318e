' Rewrites text set in legacy font families, as chosen by ifKhmerfont, across a PowerPoint
' presentation, replacing each run's text, font name and size. Convert walks every slide, the
' slide master and each notes page, and hands shapes to ConvertInShape, directly or through
' ConvertRecus for groups. ConvertInShape scans text character by character, measures a run with
' SLength, translates it with ConvertToUnicode.toUnicode, and restyles it with generatesize and
' generateFontName. myPresent and ConvertToUnicode must be set before Convert runs,
' strFSNonUnicode is reused for every translation, and terminator is polled after each DoEvents
' call to stop the work early.
Imports ZenbeLio
Imports PowerPoint

Module Component
    Public Browse_Status As Boolean
    ''' <summary>
    ''' Written by generatesize with the full font name of the first character it sizes, and read
    ''' only inside generatesize in this module.
    ''' </summary>
    Public sizedFontName As String

	''' <summary>
	''' Must be assigned before Convert runs; it is declared without New, so ConvertInShape calls
	''' toUnicode on whatever instance is placed here.
	''' </summary>
	Public ConvertToUnicode As ConversionController
    ''' <summary>
    ''' Receives each result of toUnicode; ConvertInShape reads its sentence right after the call to
    ''' replace the run's text.
    ''' </summary>
    Public strFSUnicode As FormatString
    ''' <summary>
    ''' One shared input object whose sentence and fontName are overwritten before every toUnicode
    ''' call, so only one conversion can use it at a time.
    ''' </summary>
    Public strFSNonUnicode As New FormatString("", "")

    Public hasActivePresentation, hasActiveApplication As Boolean
    Public myPresent As PowerPoint.Presentation
    ''' <summary>
    ''' myPresent is the presentation Convert walks and myApp is the application searched by
    ''' GetIndexOf and ExistsPresentation; each must be set before those members run, and
    ''' terminator, declared next, is checked throughout to stop early.
    ''' </summary>
    Public myApp As PowerPoint.Application
    'To get the presentation'
    'To terminate the process'
    Public terminator As Boolean = False


    'check for the same name'
    Public Function GetIndexOf(ByVal pPreName As String) As Integer
        ' Presentations is 1-based, so 0 serves as the not-found result; the match is an exact
        ' FullName comparison, so the caller must pass the full path.
        For i As Integer = 1 To myApp.Presentations.Count
            If myApp.Presentations.Item(i).FullName = pPreName Then
                Return i
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Same exact FullName test as GetIndexOf, reporting only whether a match exists.
    ''' </summary>
    Public Function ExistsPresentation(ByVal pPreName As String) As Boolean
        For i As Integer = 1 To myApp.Presentations.Count
            If myApp.Presentations.Item(i).FullName = pPreName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Converts all of myPresent and drives pForm.PBar in units out of 1000, one share per slide. A
    ''' return through terminator leaves the bar, the text boxes and the button as they are, with no
    ''' message.
    ''' </summary>
    Public Sub Convert(ByRef pForm As Automation) ' / Converting Sub'
        If terminator Then Return
        Dim sh As PowerPoint.Shape
        Dim progressStep As Double = 0
        Dim b As Double

        progressStep = progressStep + myPresent.Slides.Count
        ' Divides 1000 evenly by the slide count: 4 slides give 250 per slide. With no slides the
        ' Double division yields Infinity without error, the loop never runs and the bar is set
        ' straight to 1000.
        progressStep = 1000 / progressStep

        Try


            For i As Integer = 1 To myPresent.Slides.Count
                For n As Integer = 1 To myPresent.Slides.Item(i).Shapes.Count   ' / Go through nodes'
                    sh = myPresent.Slides.Item(i).Shapes.Item(n)
                    ' Groups are flattened recursively; every other slide shape goes straight to
                    ' ConvertInShape, which decides by type what to do.
                    If sh.Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                        ConvertRecus(sh.GroupItems)
                    Else
                        ConvertInShape(sh)
                    End If
                    ' Keeps the form responsive and lets a change to terminator take effect before
                    ' the next shape.
                    System.Windows.Forms.Application.DoEvents()

                    If terminator Then
                        Return
                    End If
                Next
                ' The master is walked inside the per-slide loop, so its shapes are visited once
                ' per slide; on later passes its converted text already carries a mapped font
                ' name, which ifKhmerfont rejects, so it is left as is.
                For n As Integer = 1 To myPresent.SlideMaster.Shapes.Count   ' / Go through nodes'
                    sh = myPresent.SlideMaster.Shapes.Item(n)

                    ' Type 7 shapes are skipped; the rest pass only with a text frame, a table,
                    ' type 15, or a diagram node.
                    If sh.Type <> 7 Then
                        If sh.HasTextFrame = Microsoft.Office.Core.MsoTriState.msoTrue Then
                            ConvertInShape(sh)
                        ElseIf sh.HasTable = Microsoft.Office.Core.MsoTriState.msoTrue Then
                            ConvertInShape(sh)
                        ElseIf sh.Type = 15 Then
                            ConvertInShape(sh)
                        Else
                            ' Any exception from HasDiagramNode is swallowed, so such a shape is
                            ' simply not converted.
                            Try
                                If sh.HasDiagramNode = Microsoft.Office.Core.MsoTriState.msoTrue Then
                                    ConvertInShape(sh)
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                    System.Windows.Forms.Application.DoEvents()

                    If terminator Then
                        Return
                    End If
                Next

                ' Notes page shapes get the same filter as the slide master.
                For n As Integer = 1 To myPresent.Slides.Item(i).NotesPage.Shapes.Count
                    sh = myPresent.Slides.Item(i).NotesPage.Shapes.Item(n)
                    If sh.Type <> 7 Then
                        If sh.HasTextFrame = Microsoft.Office.Core.MsoTriState.msoTrue Then
                            ConvertInShape(sh)
                        ElseIf sh.HasTable = Microsoft.Office.Core.MsoTriState.msoTrue Then
                            ConvertInShape(sh)
                        ElseIf sh.Type = 15 Then
                            ConvertInShape(sh)
                        Else
                            Try
                                If sh.HasDiagramNode = Microsoft.Office.Core.MsoTriState.msoTrue Then
                                    ConvertInShape(sh)
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                    System.Windows.Forms.Application.DoEvents()

                    If terminator Then
                        Return
                    End If
                Next

                ' / To update progress bar'
                b = b + progressStep
                ' b / 1 is just b. With 3 slides the step is 333.33, so the bar reads 333, 667 and
                ' 1000 after each slide.
                pForm.PBar.Value = Math.Round(b / 1)
                System.Windows.Forms.Application.DoEvents()

                If terminator Then Return
            Next

            ' Set explicitly so rounding cannot leave the bar short of full on completion.
            pForm.PBar.Value = 1000
            MsgBox("The process has been successfully completed.", MsgBoxStyle.Information, "Khmer Unicode Converter")
            pForm.txtBrowse.Text = ""
            pForm.txtSaveAs.Text = ""
        Catch ex As Exception
            ' Any exception escaping the walk is reported with its source; the path boxes are
            ' cleared and the button caption reset, which the success path does not do.
            MsgBox(ex.Message & vbNewLine & "Exception Source: " & ex.Source, MsgBoxStyle.Critical, "Khmer Unicode Converter")
            pForm.txtBrowse.Text = ""
            pForm.txtSaveAs.Text = ""
            pForm.btnConvert.Text = "To Unicode"
        End Try
    End Sub

    ''' <summary>
    ''' Returns how many characters from pIndexFrom form one run to convert together. The run ends
    ''' before a carriage return or tab, or before the first character whose mapped font name,
    ''' family prefix, colour, bold, italic, underline, superscript or subscript differs from the
    ''' first. Example: in a 10-character range, starting at 3 with the first difference at 7
    ''' returns 4. Returns 0 once terminator is set.
    ''' </summary>
    Public Function SLength(ByVal pTextRange As PowerPoint.TextRange, ByVal pIndexFrom As Integer) As Integer
        If terminator Then Exit Function
        ' A carriage return or tab at the start is a run of one character, so the caller steps
        ' past it alone.
        If (pTextRange.Characters(pIndexFrom, 1).Text = vbCr Or pTextRange.Characters(pIndexFrom, 1).Text = vbTab) Then Return 1 'cariage return'
        Dim _to As Integer
        Dim _pFontName, _toFontName As String, _pFontColor As Integer
        Dim _pFontStyles(5) As Microsoft.Office.Core.MsoTriState

        _pFontName = pTextRange.Characters(pIndexFrom, 1).Font.Name
        _pFontColor = pTextRange.Characters(pIndexFrom, 1).Font.Color.RGB
        _pFontStyles(0) = pTextRange.Characters(pIndexFrom, 1).Font.Bold
        _pFontStyles(1) = pTextRange.Characters(pIndexFrom, 1).Font.Italic
        _pFontStyles(2) = pTextRange.Characters(pIndexFrom, 1).Font.Underline
        _pFontStyles(3) = pTextRange.Characters(pIndexFrom, 1).Font.Superscript
        _pFontStyles(4) = pTextRange.Characters(pIndexFrom, 1).Font.Subscript
        _to = pIndexFrom

        ' The last character is a run of one, the same 1 the final Return would give.
        If pIndexFrom = pTextRange.Length Then Return 1 ' To avoid confusion'

        ' The family is chosen by the first four characters; Left returns a shorter name whole, so
        ' the 3-character names FK1 and FK2 match their cases. A first font outside every case
        ' takes the whole rest of the range.
        Select Case Left(_pFontName, 4)
            Case "Limo"     ' / for sequencing font of Limon OLD series'
                _toFontName = generateFontName(pTextRange.Characters(_to, 1).Font.Name)
                For _to = pIndexFrom + 1 To pTextRange.Length
                    With pTextRange.Characters(_to, 1)
                        If .Text = vbCr Or .Text = vbTab Then Return _to - pIndexFrom ' cariage return'
                        If generateFontName(.Font.Name) <> _toFontName Then Return _to - pIndexFrom
                        ' Besides matching the mapped name, each character in a Limo run must have
                        ' a name starting with Limon.
                        If Left(.Font.Name, 5) <> "Limon" Then Return _to - pIndexFrom
                        If .Font.Color.RGB <> _pFontColor Or .Font.Bold <> _pFontStyles(0) Or .Font.Italic <> _pFontStyles(1) Or .Font.Underline <> _pFontStyles(2) Or .Font.Superscript <> _pFontStyles(3) Or .Font.Subscript <> _pFontStyles(4) Then Return _to - pIndexFrom
                    End With
                    System.Windows.Forms.Application.DoEvents()
                    If terminator Then Exit Function
                Next

            Case "ABC-", "ABCH", "ABCF", "ABCT"  ' / for sequencing font of ABC series'
                _toFontName = generateFontName(pTextRange.Characters(_to, 1).Font.Name)
                For _to = pIndexFrom + 1 To pTextRange.Length
                    With pTextRange.Characters(_to, 1)
                        If .Text = vbCr Or .Text = vbTab Then Return _to - pIndexFrom ' cariage return'
                        If generateFontName(.Font.Name) <> _toFontName Then Return _to - pIndexFrom
                        ' Each character in an ABC run must have a name starting with ABC as well
                        ' as the same mapped name.
                        If Left(.Font.Name, 3) <> "ABC" Then Return _to - pIndexFrom
                        If .Font.Color.RGB <> _pFontColor Or .Font.Bold <> _pFontStyles(0) Or .Font.Italic <> _pFontStyles(1) Or .Font.Underline <> _pFontStyles(2) Or .Font.Superscript <> _pFontStyles(3) Or .Font.Subscript <> _pFontStyles(4) Then Return _to - pIndexFrom
                    End With
                    System.Windows.Forms.Application.DoEvents()
                    If terminator Then Exit Function
                Next
            Case "Khek", "FK1", "FK2", "APSA", "NORL", "Bhat", "Shie", "VORL"
                ' / for sequencing font of Khek, FK, APSARA, NORLEAK, Battambang, Siemreap and VORLEAK series'
                _toFontName = generateFontName(pTextRange.Characters(_to, 1).Font.Name)
                For _to = pIndexFrom + 1 To pTextRange.Length
                    With pTextRange.Characters(_to, 1)
                        If .Text = vbCr Or .Text = vbTab Then Return _to - pIndexFrom ' cariage return'
                        If generateFontName(.Font.Name) <> _toFontName Then Return _to - pIndexFrom
                        ' In this group the next character must share the first character's
                        ' four-character prefix.
                        If Left(.Font.Name, 4) <> Left(_pFontName, 4) Then Return _to - pIndexFrom
                        If .Font.Color.RGB <> _pFontColor Or .Font.Bold <> _pFontStyles(0) Or .Font.Italic <> _pFontStyles(1) Or .Font.Underline <> _pFontStyles(2) Or .Font.Superscript <> _pFontStyles(3) Or .Font.Subscript <> _pFontStyles(4) Then Return _to - pIndexFrom
                    End With
                    System.Windows.Forms.Application.DoEvents()
                    If terminator Then Exit Function
                Next
        End Select
        ' Reached when nothing broke the run: from 3 in a 10-character range, 10 - 3 + 1 = 8
        ' characters, through the end.
        Return pTextRange.Length - pIndexFrom + 1 '+ 1 because pindexfrom start at 1
    End Function

    ''' <summary>
    ''' Maps a legacy font name to Khmer Mool1 or Khmer Chrieng1; other names come back unchanged. A
    ''' Limo, ABC- or Khek name that matches no inner case returns Khmer Chrieng1; a call made after
    ''' stopping returns Nothing.
    ''' </summary>
    Public Function generateFontName(ByVal pfontname As String) As String
        Dim ShortString As String
        System.Windows.Forms.Application.DoEvents()
        If terminator Then Exit Function
        If pfontname = "FK1" Then Return "Khmer Chrieng1"
        If pfontname = "FK2" Then Return "Khmer Mool1"
        ' Substring throws for a name shorter than four characters; only FK1 and FK2 are handled
        ' before it.
        ShortString = pfontname.Substring(0, 4)

        If ShortString = "Limo" Then
            ' Chooses by the seventh character of the name: F or R give one target, S the other.
            Select Case pfontname.Substring(6, 1)
                Case "F", "R"
                    Return "Khmer Mool1"
                Case "S"
                    Return "Khmer Chrieng1"
            End Select
        ElseIf ShortString = "ABC-" Then
            ' Compares the four characters that follow the ABC- prefix.
            Select Case pfontname.Substring(4, 4)
                Case "FANC", "HEAD"
                    Return "Khmer Mool1"
                Case "TEXT"
                    Return "Khmer Chrieng1"
            End Select
        ElseIf ShortString = "Khek" Then
            ' Khek names are matched whole, so only the listed spellings are chosen here; any
            ' other Khek name falls to the final return.
            Select Case pfontname
                Case "Khek Huysavy", "Khek Mool", "Khek Wat Sangker" : Return "Khmer Mool1"
                Case "Khek Anlongvill", "Khek Battambang", "Khek Riel", "Khek Sambot", "Khek Samreth", "Khek Sangker", "Khek Sattawat", "Khek Sovannak", "Khek Vannserey" : Return "Khmer Chrieng1"
            End Select
        ElseIf ShortString = "ABCT" Then
            Return "Khmer Chrieng1"
        ElseIf ShortString = "ABCH" Or ShortString = "ABCF" Then
            Return "Khmer Mool1"
        ElseIf ShortString = "APSA" Or ShortString = "NORL" Or ShortString = "Bhat" Then
            Return "Khmer Chrieng1"
        ElseIf ShortString = "Shie" Or ShortString = "VORL" Then
            Return "Khmer Mool1"
        Else
            ' Names outside every family come back unchanged, so SLength can compare mapped names
            ' for any font.
            Return pfontname
        End If
        Return "Khmer Chrieng1"
    End Function

    ''' <summary>
    ''' Walks a group depth-first, recursing into nested groups and passing every other member to
    ''' ConvertInShape; the loop does not test terminator, but each ConvertInShape call returns at
    ''' once when it is set.
    ''' </summary>
    Public Sub ConvertRecus(ByRef pGroupItem As PowerPoint.GroupShapes)   ' / their shape run'
        If terminator Then Return
        For i As Integer = 1 To pGroupItem.Count
            If pGroupItem.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                ConvertRecus(pGroupItem.Item(i).GroupItems)
            Else
                ConvertInShape(pGroupItem.Item(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scales the size of the first character of ptextrange for the standard font: 0.5 for Limo and
    ''' the APSA group, 0.6 for FK and ABC. Example: 24 pt Limon text becomes 12 pt, 20 pt ABC text
    ''' becomes 12 pt. Also stores that font name in sizedFontName.
    ''' </summary>
    Public Function generatesize(ByVal ptextrange As PowerPoint.TextRange) As Single
        ' Returns 0 when stopped, since Exit Function leaves the Single at its default.
        If terminator Then Exit Function
        Dim fontid As String, fontsize As Single
        ' Only the first character is sampled; ConvertInShape passes the one-character range that
        ' starts the run.
        fontid = Left(ptextrange.Characters(1, 1).Font.Name, 4)
        fontsize = ptextrange.Characters(1, 1).Font.Size
        sizedFontName = ptextrange.Characters(1, 1).Font.Name

        If sizedFontName = "FK1" Or sizedFontName = "FK2" Then
            Return fontsize * 0.6
        ElseIf fontid = "Limo" Then
            Return fontsize * 0.5
        ElseIf fontid = "ABC-" Or fontid = "ABCH" Or fontid = "ABCF" Or fontid = "ABCT" Then
            Return fontsize * 0.6
        ElseIf fontid = "APSA" Or fontid = "NORL" Or fontid = "Bhat" Or fontid = "Shie" Or fontid = "VORL" Then
            Return fontsize * 0.5
        Else
            Return fontsize
        End If
    End Function

    ''' <summary>
    ''' Converts every legacy-font run in one shape, chosen by kind: type 15 text effects in one
    ''' piece, then text frames, table cells, or diagram node text, each scanned by the same loop.
    ''' Errors inside the diagram branch are swallowed; any other error shows a message and End
    ''' stops the whole program unless terminator is set.
    ''' </summary>
    Public Sub ConvertInShape(ByRef pshape As PowerPoint.Shape)

        If terminator Then Return
        Dim i, n, a, b As Integer
        Dim _charrange As PowerPoint.TextRange
        Dim _converted As Boolean = False
        Dim range As PowerPoint.TextRange
        Dim runLength As Integer
        Try
            If pshape.Type = 7 Then Return
            If pshape.Type = 15 Then   ' / Go through Face Tab' This is art of text'
                'for art text'
                If ifKhmerfont(pshape.TextEffect.FontName) Then
                    ' The effect text is translated in one piece under its single font name and
                    ' gets the mapped font, with no resizing.
                    strFSNonUnicode.sentence = pshape.TextEffect.Text
                    strFSNonUnicode.fontName = pshape.TextEffect.FontName
                    strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                    pshape.TextEffect.Text() = strFSUnicode.sentence
                    pshape.TextEffect.FontName = generateFontName(strFSNonUnicode.fontName)
                End If
            ElseIf pshape.HasTextFrame Then   ' / Go through Face Tab'
                ' / to go through all character'
                a = 1
                ' b holds the current text length and is reread after each replacement, because
                ' the new text can be longer or shorter than the old.
                b = pshape.TextFrame.TextRange.Length
                While a <= b
                    _charrange = pshape.TextFrame.TextRange.Characters(a, 1)
                    If ifKhmerfont(_charrange.Font.Name) Then
                        _converted = True
                        ' The run starts at a, the character just tested; SLength reports how far
                        ' the same styling reaches.
                        runLength = SLength(pshape.TextFrame.TextRange, a)
                        range = pshape.TextFrame.TextRange.Characters(a, runLength)
                        ' ConvertStrToUni'
                        strFSNonUnicode.sentence = range.Text
                        strFSNonUnicode.fontName = _charrange.Font.Name
                        strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                        ' got final result'
                        range.Font.Size = generatesize(_charrange)
                        range.Font.Name = generateFontName(strFSNonUnicode.fontName)
                        range.Text = strFSUnicode.sentence
                        ' Moves a so that, after the increment below, the next test lands on the
                        ' last character of the new text. Example: a = 5 and a 3-character result
                        ' give 5 + 3 - 2 + 1 = 7, the last of positions 5 to 7, which now carries
                        ' a mapped font and is passed over.
                        a = a + strFSUnicode.sentence.Length - 2
                        b = pshape.TextFrame.TextRange.Length
                    End If
                    a = a + 1
                    System.Windows.Forms.Application.DoEvents()
                    If terminator Then Return
                End While

                ' To set space with in for diagram'
                If _converted Then
                    ' Line spacing 1.5 is applied to the whole text frame once any run in it was
                    ' converted.
                    pshape.TextFrame.TextRange.ParagraphFormat.SpaceWithin = 1.5
                End If
            ElseIf pshape.HasTable Then
                ' Each cell is scanned with the same loop as a text frame; _converted is reset
                ' after each cell, so spacing changes only in cells that had a conversion.
                For i = 1 To pshape.Table.Rows.Count
                    For n = 1 To pshape.Table.Columns.Count
                        ' / to go through all character'
                        a = 1
                        b = pshape.Table.Cell(i, n).Shape.TextFrame.TextRange.Length
                        While a <= b
                            _charrange = pshape.Table.Cell(i, n).Shape.TextFrame.TextRange.Characters(a, 1)
                            If ifKhmerfont(_charrange.Font.Name) Then
                                _converted = True
                                runLength = SLength(pshape.Table.Cell(i, n).Shape.TextFrame.TextRange, a)
                                range = pshape.Table.Cell(i, n).Shape.TextFrame.TextRange.Characters(a, runLength)
                                strFSNonUnicode.sentence = range.Text
                                strFSNonUnicode.fontName = _charrange.Font.Name
                                strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                                range.Font.Size = generatesize(_charrange)
                                range.Font.Name = generateFontName(strFSNonUnicode.fontName)
                                range.Text = strFSUnicode.sentence
                                a = a + strFSUnicode.sentence.Length - 2
                                b = pshape.Table.Cell(i, n).Shape.TextFrame.TextRange.Length
                            End If

                            a = a + 1

                            System.Windows.Forms.Application.DoEvents()

                            If terminator Then Return
                        End While
                        ' / To set space with in for diagram'
                        If _converted Then
                            pshape.Table.Cell(i, n).Shape.TextFrame.TextRange.ParagraphFormat.SpaceWithin = 1.5
                            _converted = False
                        End If
                    Next 'next collumn'
                Next
            Else
                ' Errors anywhere in the diagram walk are swallowed by the empty handler, so a
                ' failing diagram ends its conversion without a message.
                Try
                    If pshape.HasDiagram Then
                        ' This is the root node with different type of diagram'
                        ' For example, Row type, Center radial and etc...'
                        If pshape.Diagram.Type = 5 Or pshape.Diagram.Type = 6 Then
                            For i = 1 To pshape.Diagram.Nodes.Count   ' / Go through Face Tab' We found that every node has the same'
                                ' / to go through all character'
                                a = 1
                                b = pshape.Diagram.Nodes.Item(i).TextShape.TextFrame.TextRange.Length
                                While a <= b
                                    _charrange = pshape.Diagram.Nodes.Item(i).TextShape.TextFrame.TextRange.Characters(a, 1)
                                    If ifKhmerfont(_charrange.Font.Name) Then
                                        _converted = True
                                        runLength = SLength(pshape.Diagram.Nodes(i).TextShape.TextFrame.TextRange, a)
                                        range = pshape.Diagram.Nodes(i).TextShape.TextFrame.TextRange.Characters(a, runLength)
                                        ' ConvertStrToUni'
                                        strFSNonUnicode.sentence = range.Text
                                        strFSNonUnicode.fontName = _charrange.Font.Name
                                        strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                                        'got final result
                                        range.Font.Size = generatesize(_charrange)
                                        range.Font.Name = generateFontName(strFSNonUnicode.fontName)
                                        range.Text = strFSUnicode.sentence
                                        a = a + strFSUnicode.sentence.Length - 2
                                        b = pshape.Diagram.Nodes.Item(i).TextShape.TextFrame.TextRange.Length
                                    End If
                                    a = a + 1
                                    System.Windows.Forms.Application.DoEvents()
                                    If terminator Then Return
                                End While
                                ' / To set space with in for diagram'
                                If _converted Then
                                    pshape.Diagram.Nodes.Item(i).TextShape.TextFrame.TextRange.ParagraphFormat.SpaceWithin = 1.5
                                    _converted = False
                                End If
                            Next
                        Else
                            For i = 1 To pshape.Diagram.Nodes.Count   ' / Go through Face Tab' We found that every node has the same'
                                ' / to go through all character'
                                a = 1
                                b = pshape.Diagram.Nodes.Item(i).Shape.TextFrame.TextRange.Length
                                While a <= b
                                    _charrange = pshape.Diagram.Nodes.Item(i).Shape.TextFrame.TextRange.Characters(a, 1)
                                    If ifKhmerfont(_charrange.Font.Name) Then
                                        _converted = True
                                        runLength = SLength(pshape.Diagram.Nodes.Item(i).Shape.TextFrame.TextRange, a)
                                        range = pshape.Diagram.Nodes.Item(i).Shape.TextFrame.TextRange.Characters(a, runLength)
                                        ' ConvertStrToUni'
                                        strFSNonUnicode.sentence = range.Text
                                        strFSNonUnicode.fontName = _charrange.Font.Name
                                        strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)
                                        'got final result
                                        range.Font.Size = generatesize(_charrange)
                                        range.Font.Name = generateFontName(strFSNonUnicode.fontName)
                                        range.Text = strFSUnicode.sentence
                                        a = a + strFSUnicode.sentence.Length - 2
                                        b = pshape.Diagram.Nodes.Item(i).Shape.TextFrame.TextRange.Length
                                    End If
                                    a = a + 1
                                    System.Windows.Forms.Application.DoEvents()
                                    If terminator Then Return
                                End While
                                ' / To set space with in for diagram'
                                If _converted Then
                                    pshape.Diagram.Nodes.Item(i).Shape.TextFrame.TextRange.ParagraphFormat.SpaceWithin = 1.5
                                    _converted = False
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
         Catch ex As Exception
            ' If terminator is set the error is dropped silently; otherwise the message is shown
            ' and End ends the whole program, not only this conversion.
            If terminator Then Exit Sub
            MsgBox("Active presentation is closed or corupted," & vbNewLine & "Please try again.", MsgBoxStyle.Critical, "Power Point Khmer Standardization")
            End
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether ConvertInShape converts a font: FK1 and FK2 by full name, eight
    ''' four-character prefixes, or three seven-character prefixes. Returns False when terminator is
    ''' set.
    ''' </summary>
    Function ifKhmerfont(ByVal strfontname As String) As Boolean
        If terminator Then Exit Function
        Dim ShortString As String
        Dim isLegacyFont As Boolean = False
        Try
            ' Exit Try jumps past the prefix checks straight to the final return.
            If strfontname = "FK1" Or strfontname = "FK2" Then isLegacyFont = True : Exit Try
            ShortString = strfontname.Substring(0, 4)
            If ShortString = "Limo" Or ShortString = "ABC-" Or ShortString = "Khek" Or ShortString = "APSA" Or ShortString = "Bhat" Or ShortString = "Shie" Or ShortString = "VORL" Or ShortString = "NORL" Then
                isLegacyFont = True
            Else
                ' A five-character name that passes no four-character test makes Substring(0, 7)
                ' throw, so the handler returns False; any name shorter than four characters lands
                ' there too.
                ShortString = strfontname.Substring(0, 7)
                ' ABCT, ABCH and ABCF names qualify only when they continue TEXT, HEAD or FANC,
                ' while the ABC- prefix is enough on its own.
                If ShortString = "ABCTEXT" Or ShortString = "ABCHEAD" Or ShortString = "ABCFANC" Then
                    isLegacyFont = True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        Return isLegacyFont
    End Function


    
End Module
