' Converts text in an open Publisher document from legacy Khmer fonts to Unicode, replacing each
' run's text, font face and size. Convert goes through master-page headers and footers first, then
' through every shape on every page. Groups go to ConvertRecus, which recurses down to
' ConvertInShape. For each text body, a scan finds a character in a legacy font, and SLength
' measures the run of matching formatting that starts there. ConversionController.toUnicode
' converts the run's text, and generateFontSize and generateFontName compute the new size and face
' before the text is written back. Module fields hold the Publisher objects, the converter, a
' reused FormatString and the Terminate flag, which is polled around DoEvents so a conversion can
' be cancelled.
Imports Microsoft.Office.Interop.Publisher
Imports ZenbeLio

Partial Module Component
    ''' <summary>
    ''' Read by every lookup and conversion routine here, so it must be assigned before any of them
    ''' runs.
    ''' </summary>
    Public myPublisher As Microsoft.Office.Interop.Publisher.Application
    ''' <summary>
    ''' The document that Convert walks; its pages and master pages are read live through COM on
    ''' every access.
    ''' </summary>
    Public myDocument As Microsoft.Office.Interop.Publisher.Document

    Public hasActiveApplication As Boolean
    Public hasActiveDocument As Boolean
    Public Browse_Status As Boolean
    ''' <summary>
    ''' Declared without New: Convert and ConvertInShape call toUnicode on it, so it must be
    ''' assigned before conversion starts.
    ''' </summary>
    Public ConvertToUnicode As ConversionController
    ''' <summary>
    ''' One request object shared by every conversion; its sentence and fontName are overwritten for
    ''' each run before toUnicode is called.
    ''' </summary>
    Public strFSNonUnicode As New FormatString("", "")
    ''' <summary>
    ''' Holds only the result of the most recent toUnicode call; its sentence is written into the
    ''' document right after.
    ''' </summary>
    Public strFSUnicode As FormatString
    Private tempString As String

    ''' <summary>
    ''' When True, each conversion routine returns at its next check, and ifKhmerfont and
    ''' generateFontName return their default values.
    ''' </summary>
    Public Terminate As Boolean = False

    ''' <summary>
    ''' Returns the 1-based position of the open document whose FullName equals pDocName exactly, or
    ''' 0 when none matches; for example, the second of three open documents gives 2.
    ''' </summary>
    Public Function GetIndexOf(ByVal pDocName As String) As Integer
        Try
            For i As Integer = 1 To myPublisher.Documents.Count
                If pDocName = myPublisher.Documents.Item(i).FullName Then
                    Return i
                End If
            Next
            Return 0
        Catch ex As Exception
            ' Only the message survives; the original exception type and stack are replaced by a
            ' plain Exception.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same exact FullName scan as GetIndexOf, reporting only whether a match exists.
    ''' </summary>
    Public Function ExistsDocument(ByVal pDocName As String) As Boolean
        Try
            For i As Integer = 1 To myPublisher.Documents.Count
                If pDocName = myPublisher.Documents.Item(i).FullName Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole conversion on myDocument and reports the outcome through pForm's progress
    ''' bar, text boxes and a message box.
    ''' </summary>
    Public Sub Convert(ByRef pForm As Automation)
        If Terminate Then Exit Sub

        Dim fLength As Integer ' Font Length
        Dim fStart As Integer
        Dim fChars As Integer
        Dim progressStep As Long

        Dim objTemp As TextRange
        Dim objPage As Page
        Dim objMaster As Page
        Dim groupItems As Object
        Dim objShape As Shape

        ' With 4 pages this gives 1000 / 4 = 250; the Long assignment rounds, so 3 pages give 333.
        progressStep = 0
        progressStep += myDocument.Pages.Count
        progressStep = 1000 / progressStep

        Try
            Dim myMasterPages As MasterPages
            myMasterPages = myDocument.MasterPages

            ' A failure in one header or footer is swallowed by its own empty Catch, so the
            ' remaining master pages are still converted.
            For iMaster As Integer = 1 To myMasterPages.Count

                objMaster = myMasterPages(iMaster)
                Try
                    ' A header mixing several fonts can report no single font name, so Nothing
                    ' still triggers the per-character scan; ifKhmerfont returns False for Nothing
                    ' rather than throwing.
                    If ifKhmerfont(objMaster.Header.TextRange.Font.Name) Or IsNothing(objMaster.Header.TextRange.Font.Name) Then

                        fStart = 1
                        fLength = objMaster.Header.TextRange.Length

                        ' The scan stops before the last character, but a run found earlier can
                        ' extend to the end because SLength measures up to the text length.
                        While fStart < fLength
                            If ifKhmerfont(objMaster.Header.TextRange.Characters(fStart, 1).Font.Name) Or objMaster.Header.TextRange.Characters(fStart, 1).Text = vbCrLf Then

                                ' fChars counts characters with the same legacy font and
                                ' formatting, starting at fStart.
                                fChars = SLength(objMaster.Header.TextRange, fStart)
                                objTemp = objMaster.Header.TextRange.Characters(fStart, fChars)

                                strFSNonUnicode.sentence = objTemp.Text
                                strFSNonUnicode.fontName = objTemp.Font.Name
                                strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)

                                ' The size must be computed before the face is renamed, because
                                ' generateFontSize picks its scale factor from the current legacy
                                ' font name and would leave the size unchanged once the name is
                                ' Unicode.
                                objTemp.Font.Size = generateFontSize(objTemp)
                                objTemp.Font.SizeBi = objTemp.Font.Size
                                objTemp.Font.Name = generateFontName(objTemp.Font.Name)
                                objTemp.Text = strFSUnicode.sentence

                                ' Replacing the text changes the body length and positions, so the
                                ' scan restarts from the top. Converted runs now carry a Unicode
                                ' face that ifKhmerfont rejects, so they are not converted twice.
                                ' The increment below makes the next check start at character 2.
                                fStart = 1
                                fLength = objMaster.Header.TextRange.Length

                            End If

                            fStart += 1
                        End While
                    End If
                Catch ex As Exception
                End Try
                ' The footer goes through the same scan-and-restart loop as the header above.
                Try
                    If ifKhmerfont(objMaster.Footer.TextRange.Font.Name) Or IsNothing(objMaster.Footer.TextRange.Font.Name) Then

                        fStart = 1
                        fLength = objMaster.Footer.TextRange.Length

                        While fStart < fLength
                            If ifKhmerfont(objMaster.Footer.TextRange.Characters(fStart, 1).Font.Name) Or objMaster.Footer.TextRange.Characters(fStart, 1).Text = vbCrLf Then

                                fChars = SLength(objMaster.Footer.TextRange, fStart)
                                objTemp = objMaster.Footer.TextRange.Characters(fStart, fChars)

                                strFSNonUnicode.sentence = objTemp.Text
                                strFSNonUnicode.fontName = objTemp.Font.Name
                                strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)

                                objTemp.Font.Size = generateFontSize(objTemp)
                                objTemp.Font.SizeBi = objTemp.Font.Size
                                objTemp.Font.Name = generateFontName(objTemp.Font.Name)
                                objTemp.Text = strFSUnicode.sentence

                                fStart = 1
                                fLength = objMaster.Footer.TextRange.Length

                            End If
                            fStart += 1
                        End While
                    End If
                Catch ex As Exception
                End Try
            Next iMaster

            ' A group goes through ConvertRecus so that shapes nested at any depth are reached;
            ' any other shape goes straight to ConvertInShape.
            For i As Integer = 1 To myDocument.Pages.Count
                objPage = myDocument.Pages(i)
                For k As Long = 1 To objPage.Shapes.Count
                    If objPage.Shapes.Item(k).Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then ' Group
                        groupItems = objPage.Shapes.Item(k).GroupItems
                        ConvertRecus(groupItems)
                    Else
                        objShape = objPage.Shapes.Item(k)
                        ConvertInShape(objShape)
                    End If
                    ' Lets the form process clicks between shapes so Terminate can be set. An
                    ' early exit skips the completion message, the form reset and the restoring of
                    ' ScreenUpdating.
                    System.Windows.Forms.Application.DoEvents()
                    If Terminate Then Exit Sub
                Next k
            Next i

            ' 1000 is the same full scale used for progressStep.
            pForm.PBar.Value = 1000
            MsgBox("The process has been successfully completed.", MsgBoxStyle.Information, "Unicode Converter")

            pForm.txtBrowse.Text = ""
            pForm.txtSaveAs.Text = ""
            myPublisher.ScreenUpdating = True

        Catch ex As Exception
            ' Any error outside the per-header Try blocks ends up here. The form is reset and
            ' screen updating is restored just as on success, and the button caption is also set
            ' back.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unicode Converter")
            pForm.txtBrowse.Text = ""
            pForm.txtSaveAs.Text = ""
            pForm.btnConvert.Text = "To &Unicode"
            myPublisher.ScreenUpdating = True

        End Try

    End Sub

    ''' <summary>
    ''' Walks a GroupItems collection by 1-based index, recursing into nested groups, so every
    ''' non-group shape at any depth reaches ConvertInShape.
    ''' </summary>
    Public Sub ConvertRecus(ByRef parGroup As Object)
        Try
            If Terminate Then Exit Sub
            Dim i As Integer
            For i = 1 To parGroup.Count
                If parGroup.Item(i).Type = Microsoft.Office.Core.MsoShapeType.msoGroup Then
                    Dim groupItems As Object
                    groupItems = parGroup.Item(i).GroupItems
                    ConvertRecus(groupItems)
                Else
                    Dim objShape As Shape
                    objShape = parGroup.Item(i)
                    ConvertInShape(objShape)
                End If
            Next
        Catch ex As Exception
            ' Rewrapping keeps only the message, which Convert's Catch then shows.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Converts one shape according to its kind: WordArt text, a text frame, or every cell of a
    ''' table. Type 7 returns untouched, as does any shape with neither text nor table.
    ''' </summary>
    Public Sub ConvertInShape(ByRef parShape As Shape)
        If Terminate Then Exit Sub

        Dim fLength As Integer
        Dim fStart As Integer

        Dim fontName As String

        Dim objTemp As TextRange

        Try
            ' WordArt text is converted in a single call with no run splitting and no size change.
            ' The face is mapped from the legacy name saved in strFSNonUnicode, because
            ' TextEffect.FontName is overwritten next.
            If parShape.Type = 15 Then '== Word art
                If ifKhmerfont(parShape.TextEffect.FontName) Then

                    strFSNonUnicode.sentence = parShape.TextEffect.Text
                    strFSNonUnicode.fontName = parShape.TextEffect.FontName
                    strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)

                    parShape.TextEffect.FontName = generateFontName(strFSNonUnicode.fontName)
                    parShape.TextEffect.Text = strFSUnicode.sentence

                End If
            ElseIf parShape.Type = 7 Then '== Chart
                ' Returns without reading or changing the shape.
                Return
            ElseIf parShape.HasTextFrame Then '== Text Box
                fStart = 1
                fLength = parShape.TextFrame.TextRange.Length

                While fStart < fLength
                    If ifKhmerfont(parShape.TextFrame.TextRange.Characters(fStart, 1).Font.Name) Or parShape.TextFrame.TextRange.Characters(fStart, 1).Text = vbCrLf Then

                        ' Cleared before each run so that no position left by an earlier
                        ' conversion carries into this one.
                        ConvertToUnicode.iPos = 0
                        ' fLength briefly holds the run length here, then is set back to the whole
                        ' body length after the replacement.
                        fLength = SLength(parShape.TextFrame.TextRange, fStart)
                        objTemp = parShape.TextFrame.TextRange.Characters(fStart, fLength)

                        strFSNonUnicode.sentence = objTemp.Text
                        strFSNonUnicode.fontName = objTemp.Font.Name
                        strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)

                        objTemp.Font.Size = generateFontSize(objTemp)
                        objTemp.Font.SizeBi = objTemp.Font.Size
                        fontName = generateFontName(objTemp.Font.Name)
                        ' The mapped face is set both before and after the text is replaced, so
                        ' the new text ends up in the Unicode font however the text assignment
                        ' treats formatting.
                        objTemp.Font.Name = fontName
                        objTemp.Text = strFSUnicode.sentence
                        objTemp.Font.Name = fontName

                        ' Restart as in Convert: converted runs no longer match ifKhmerfont, so
                        ' the scan moves past them.
                        fStart = 1
                        fLength = parShape.TextFrame.TextRange.Length
                    End If
                    fStart += 1
                End While

            ElseIf parShape.HasTable Then
                Dim i As Integer
                Dim cTemp As Cell
                ' Each cell in the collection returned for these arguments gets its own find-run,
                ' convert and restart loop over its TextRange.
                For i = 1 To parShape.Table.Cells(-1, -1, -1, -1).Count
                    cTemp = parShape.Table.Cells(-1, -1, -1, -1)(i)
                    fStart = 1
                    fLength = cTemp.TextRange.Length
                    While fStart < fLength
                        If ifKhmerfont(cTemp.TextRange.Characters(fStart, 1).Font.Name) Or cTemp.TextRange.Characters(fStart, 1).Text = vbCrLf Then
                            ConvertToUnicode.iPos = 0
                            fLength = SLength(cTemp.TextRange, fStart)
                            objTemp = cTemp.TextRange.Characters(fStart, fLength)

                            strFSNonUnicode.sentence = objTemp.Text
                            strFSNonUnicode.fontName = objTemp.Font.Name
                            strFSUnicode = ConvertToUnicode.toUnicode(strFSNonUnicode)

                            objTemp.Font.Size = generateFontSize(objTemp)
                            objTemp.Font.SizeBi = objTemp.Font.Size
                            fontName = generateFontName(objTemp.Font.Name)
                            objTemp.Font.Name = fontName
                            objTemp.Text = strFSUnicode.sentence
                            objTemp.Font.Name = fontName

                            fStart = 1
                            fLength = cTemp.TextRange.Length
                        End If
                        fStart += 1
                    End While
                Next i
            End If

        Catch ex As Exception
            ' During a requested stop, failures are ignored and the shape is left as is. Otherwise
            ' the message is shown and End halts the whole program at once, without returning to
            ' Convert.
            If Not Terminate Then 'Check at convert
                MsgBox("Active document is closed or corrupted." & vbCrLf & "Please try again.", MsgBoxStyle.Critical, "Unicode Converter")
                End
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns how many characters, from parIndexFrom on, form one run: the same mapped face, the
    ''' same family prefix, and the same colour, bold, italic and underline. If every remaining
    ''' character matches, or the starting font is in no known family, it returns the rest of the
    ''' text; for example, start 4 in a 10-character body gives 7. It returns 0 when Terminate is
    ''' set.
    ''' </summary>
    Public Function SLength(ByVal parText As TextRange, ByVal parIndexFrom As Integer) As Integer
        If Terminate Then Exit Function

        Dim fFontName As String
        Dim iChars As Integer = parIndexFrom
        Dim bFont() As Microsoft.Office.Core.MsoTriState
        Dim color_ As Long

        ' A line break or tab at the start is treated as a run of its own, one character long.
        If parText.Characters(parIndexFrom, 1).Text = vbCrLf OrElse parText.Characters(parIndexFrom, 1).Text = vbTab Then
            Return 1
        End If

        ' Holds the starting character's bold, italic and underline for comparison; the fourth
        ' slot is not filled.
        ReDim bFont(3)

        With parText.Characters(parIndexFrom, 1)
            color_ = .Font.Color.RGB
            bFont(0) = .Font.Bold
            bFont(1) = .Font.Italic
            bFont(2) = .Font.Underline
        End With

        ' A start on the last character cannot extend further.
        If iChars = parText.Length Then Return 1

        With parText.Characters(iChars, 1)
            Dim tempString As String
            ' This local tempString hides the module field of the same name, so the field is not
            ' changed here.
            tempString = Left(.Font.Name, 4)

            ' In the Limo family, each following character must also begin with "Limon" and map to
            ' the same Unicode face as the start.
            If tempString = "Limo" Then '== Limon, Limont ******
                fFontName = generateFontName(.Font.Name)
                iChars += 1

                While iChars <= parText.Length
                    With parText.Characters(iChars, 1)
                        If .Text = vbCrLf OrElse .Text = vbTab Then
                            Return iChars - parIndexFrom
                        End If

                        ' A character that ends the run is not counted: the result is its index
                        ' minus the start.
                        If Not fFontName = generateFontName(.Font.Name) Then
                            Return iChars - parIndexFrom

                        ElseIf Not Left(parText.Characters(iChars, 1).Font.Name, 5) = "Limon" Then
                            Return iChars - parIndexFrom
                        End If

                        ' Any change in colour or in bold, italic or underline ends the run, even
                        ' within the same font.
                        If Not color_ = .Font.Color.RGB Or Not bFont(0) = .Font.Bold Or Not bFont(1) = .Font.Italic Or Not bFont(2) = .Font.Underline Then
                            Return iChars - parIndexFrom
                        End If

                        If .Text = vbCr OrElse .Text = vbTab Then ' Enter Key
                            ' The carriage return is left out of the run and moved to Times New
                            ' Roman, so later scans no longer see it as a legacy-font character.
                            parText.Characters(iChars, 1).Font.Name = "Times New Roman"
                            ' Starting at 3 with a CR at 7 gives 4, covering characters 3 to 6.
                            Return iChars - parIndexFrom
                        End If

                    End With
                    iChars += 1
                End While

            ElseIf tempString = "ABC-" Then '== ABCFancy, ABCHead, ABCText *******
                ' Same scan as the Limo branch, but following characters need the "ABC-" prefix.
                fFontName = generateFontName(.Font.Name)
                iChars += 1

                While iChars <= parText.Length
                    With parText.Characters(iChars, 1)
                        If .Text = vbCrLf OrElse .Text = vbTab Then
                            Return iChars - parIndexFrom
                        End If

                        If Not fFontName = generateFontName(.Font.Name) Then
                            Return iChars - parIndexFrom
                        ElseIf Not Left(.Font.Name, 4) = "ABC-" Then
                            Return iChars - parIndexFrom
                        End If

                        If Not color_ = .Font.Color.RGB Or Not bFont(0) = .Font.Bold Or Not bFont(1) = .Font.Italic Or Not bFont(2) = .Font.Underline Then
                            Return iChars - parIndexFrom
                        End If

                        If .Text = vbCr OrElse .Text = vbTab Then
                            parText.Characters(iChars, 1).Font.Name = "Times New Roman"
                            Return iChars - parIndexFrom
                        End If

                    End With
                    iChars += 1
                End While

            ElseIf ifKhmerfont(.Font.Name) Then '== Khek..., FK1, FK2, ABCText, ABCHead, ABCFanc *************
                ' Covers the FK1/FK2, Khek and ABCTEXT-style names; each following character must
                ' share the start's first four letters (FK1 and FK2 compare as three).
                fFontName = generateFontName(.Font.Name)
                iChars += 1
                While iChars <= parText.Length
                    With parText.Characters(iChars, 1)
                        If .Text = vbCrLf OrElse .Text = vbTab Then
                            Return iChars - parIndexFrom
                        End If

                        If Not fFontName = generateFontName(.Font.Name) Then
                            Return iChars - parIndexFrom
                        ElseIf Not Left(.Font.Name, 4) = tempString Then
                            Return iChars - parIndexFrom
                        End If

                        If Not color_ = .Font.Color.RGB Or Not bFont(0) = .Font.Bold Or Not bFont(1) = .Font.Italic Or Not bFont(2) = .Font.Underline Then
                            Return iChars - parIndexFrom
                        End If

                        If .Text = vbCr OrElse .Text = vbTab Then 'Enter Key
                            parText.Characters(iChars, 1).Font.Name = "Times New Roman"
                            Return iChars - parIndexFrom
                        End If
                    End With
                    iChars += 1
                End While
            End If
        End With
        ' Reached when the scan runs off the end, or when the starting font matches no branch.
        Return parText.Length - parIndexFrom + 1

    End Function

    ''' <summary>
    ''' Maps a legacy font name to one of two Unicode fonts. The prefix tests here ignore case,
    ''' while ifKhmerfont and SLength compare case-sensitively. An unlisted name in a known family
    ''' maps to Khmer Chrieng1. Returns Nothing when Terminate is set.
    ''' </summary>
    Public Function generateFontName(ByVal pfontname As String) As String
        ' Called once per run, so pumping messages here keeps the form responsive during long
        ' documents.
        System.Windows.Forms.Application.DoEvents()
        If Terminate Then Exit Function

        Dim fontNameTemp As String

        ' FK1 and FK2 must match exactly; any other name shorter than four characters makes
        ' Substring throw, and the exception goes to the caller's Try.
        If pfontname = "FK1" Then
            Return "Khmer Chrieng1"
        ElseIf pfontname = "FK2" Then
            Return "Khmer Mool1"

        Else
            fontNameTemp = pfontname.Substring(0, 4).ToUpper()
            If fontNameTemp = "LIMO" Then '== Limon, Limont
                ' The seventh character gives the style: "Limon F1" has "F" at index 6 and maps to
                ' Khmer Mool1, while "Limon S1" maps to Khmer Chrieng1. A Limo name shorter than
                ' seven characters throws.
                Dim styleCode As String = pfontname.Substring(6, 1).ToUpper()

                If styleCode = "F" OrElse styleCode = "R" Then  '== additional fonts of Limon
                    Return "Khmer Mool1"
                ElseIf styleCode = "S" Then
                    Return "Khmer Chrieng1"
                End If

            ElseIf fontNameTemp = "ABC-" Then '== ABCFancy, ABCHead, ABCText
                ' Characters 5 to 8 give the style, so "ABC-FANCY" yields "FANC" and maps to Khmer
                ' Mool1.
                Dim styleCode As String = pfontname.Substring(4, 4).ToUpper()
                If styleCode = "FANC" OrElse styleCode = "HEAD" Then
                    Return "Khmer Mool1"
                ElseIf styleCode = "TEXT" Then
                    Return "Khmer Chrieng1"
                End If

            ElseIf fontNameTemp = "KHEK" Then '== KHEK.. 
                ' Only these exact full names map here; other Khek names fall through to Khmer Chrieng1.
                Dim strNameTemp As String = pfontname.ToUpper()
                If strNameTemp = "KHEK HUYSAVY" OrElse _
                strNameTemp = "KHEK MOOL" OrElse _
                strNameTemp = "KHEK WAT SANGSER" Then
                    Return "Khmer Mool1"

                ElseIf strNameTemp = "KHEK ANLONGVILL" OrElse _
                strNameTemp = "KHEK BATTAMBANG" OrElse _
                strNameTemp = "KHEK RIEL" OrElse _
                strNameTemp = "KHEK SAMBOT" OrElse _
                strNameTemp = "KHEK SAMRETH" OrElse _
                strNameTemp = "KHEK SANGKER" OrElse _
                strNameTemp = "KHEK SATTAWAT" OrElse _
                strNameTemp = "KHEK SOVANNAK" OrElse _
                strNameTemp = "KHEK VANNSEREY" Then
                    Return "Khmer Chrieng1"

                End If

            ElseIf fontNameTemp = "ABCT" Then
                ' The ABCT, ABCH and ABCF prefixes cover the hyphenless ABCTEXT, ABCHEAD and
                ' ABCFANC names accepted by ifKhmerfont.
                Return "Khmer Chrieng1"
            ElseIf fontNameTemp = "ABCH" Or fontNameTemp = "ABCF" Then
                Return "Khmer Mool1"
            Else
                ' Fonts outside every legacy family come back unchanged, so comparisons in SLength
                ' work for them as well.
                Return pfontname
            End If
        End If
        Return "Khmer Chrieng1"

    End Function

    ''' <summary>
    ''' Scales the size of the range's first character by a factor chosen from its legacy font name,
    ''' so it must run before the face is renamed. For example, Limon at 24 pt becomes 12 and FK1 at
    ''' 20 pt becomes 12; Khek and other fonts keep their size. It returns 0 when Terminate is set.
    ''' </summary>
    Public Function generateFontSize(ByVal parText As TextRange) As Single
        If Terminate Then Exit Function

        Dim fFontName As String

        fFontName = parText.Characters(1, 1).Font.Name

        If fFontName = "FK1" OrElse fFontName = "FK2" Then
            Return parText.Characters(1, 1).Font.Size * 0.6
        Else
            Dim familyPrefix As String = Left(parText.Characters(1, 1).Font.Name, 4)
            ' These prefix tests are case-sensitive, so a name such as "LIMON" keeps its size even
            ' though generateFontName maps it.
            If familyPrefix = "Limo" Then '== Limon, Limont
                Return parText.Characters(1, 1).Font.Size * 0.5
            ElseIf familyPrefix = "ABC-" OrElse familyPrefix = "ABCH" OrElse familyPrefix = "ABCF" OrElse familyPrefix = "ABCT" Then
                Return parText.Characters(1, 1).Font.Size * 0.6
            ElseIf familyPrefix = "Khek" Then
                Return parText.Characters(1, 1).Font.Size
            Else
                Return parText.Characters(1, 1).Font.Size
            End If
        End If

    End Function

    ''' <summary>
    ''' Decides whether a font name belongs to a legacy family, case-sensitively. It is called for
    ''' every scanned character, which is why it pumps messages and checks Terminate.
    ''' </summary>
    Public Function ifKhmerfont(ByVal strfontname As String) As Boolean
        System.Windows.Forms.Application.DoEvents()
        If Terminate Then Exit Function

        Dim stemp As String
        Dim result As Boolean = False
        Try
            If strfontname = "FK1" OrElse strfontname = "FK2" Then
                result = True
            Else
                ' Names shorter than four characters, or than seven for the second test, throw
                ' here and are caught below as not Khmer; for example, "Arial" fails at
                ' Substring(0, 7).
                stemp = strfontname.Substring(0, 4)
                If (stemp = "Limo") OrElse (stemp = "ABC-") OrElse (stemp = "Khek") Then
                    result = True
                Else
                    stemp = strfontname.Substring(0, 7)
                    If (stemp = "ABCTEXT") OrElse (stemp = "ABCHEAD") OrElse (stemp = "ABCFANC") Then
                        result = True
                    End If
                End If
            End If

        Catch ex As Exception
            ' Nothing and short names both end here, which lets Convert's IsNothing test cover
            ' headers that report no font name.
            Return False
        End Try

        Return result
    End Function

End Module
