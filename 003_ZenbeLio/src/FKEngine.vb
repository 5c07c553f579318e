''' <summary>
''' Converts a string written in a legacy font into an ordered Collection of KhmerScript objects. It
''' does this through an Engine built from a mapping file. toCSS walks the string one character at a
''' time and maps each character to a (code, type) pair. Codes above the special-script bound are
''' expanded by writeSpecialScript. All other codes pass through catchSpecialCases, whose helpers
''' may look ahead and merge following characters; getKhmerScript then turns the pair into an object
''' by its type. The helpers share the index i by reference and must leave it on the last character
''' they consumed, because toCSS advances it by one after each step.
''' </summary>
Public Class FKEngine

    Dim eng As Engine

    Public Sub New(ByVal filename As String)
        Try
            eng = New Engine(filename)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns one entry per emitted script element, so the count can differ from str.Length:
    ''' two-part special codes add two entries, merged sequences add one, and ILLEGAL_LYY adds none.
    ''' An empty string returns an empty Collection.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection
        Dim kArray As New Collection
        Dim kCodePair As UnicodeWithType
        Dim checkedCodePair As UnicodeWithType
        Dim kScript As KhmerScript
        Dim i As Long = 0

        Try
            While i < str.Length
                kCodePair = eng.getUnicode(AscW(str.Chars(i)))

                ' ILLEGAL_NYO is excluded here even though it is above the bound. This lets it
                ' reach catchSpecialCases, where catchIllegalNYO may merge it with a following
                ' subscript.
                If (kCodePair.code > SpecialScriptSet.LOW_BOUND And kCodePair.code <> SpecialScriptSet.ILLEGAL_NYO) Then
                    writeSpecialScript(kCodePair, str, i, kArray)
                Else
                    If kCodePair.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then
                        catchIndependentScriptCase(kCodePair, kArray, str, i)
                    Else
                        ' catchSpecialCases may move i forward past characters it merged into the
                        ' returned pair.
                        checkedCodePair = catchSpecialCases(kCodePair, str, i)
                        kScript = getKhmerScript(checkedCodePair)
                        ' For a type that getKhmerScript does not list, it returns Nothing, and
                        ' that result is added as it is.
                        kArray.Add(kScript)
                    End If
                End If
                ' After a helper that consumed extra characters, i is on the last of them, so this
                ' step moves to the first character not yet handled.
                i = i + 1

            End While
            Return kArray
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    'check all the strange cases of words here
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Try
            ' Each listed composite code adds two elements in a fixed order, for example a
            ' consonant followed by its MUUSIKATOAN shifter. Any other code above the bound
            ' becomes one SpecialScript.
            Select Case (khmerUni.code)

                Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                    khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))

                Case SpecialScriptSet.SRAK_AM
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
                    khmerArray.Add(New NorthVowel(VariousSignSet.NIKAHIT))

                Case SpecialScriptSet.MO_MUSIKATOAN
                    khmerArray.Add(New Consonant(ConsonantSet.MO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))

                Case SpecialScriptSet.NGO_MUSIKATOAN
                    khmerArray.Add(New Consonant(ConsonantSet.NGO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))

                Case SpecialScriptSet.NYO_MUSIKATOAN
                    khmerArray.Add(New Consonant(ConsonantSet.NYO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))

                Case SpecialScriptSet.YO_MUSIKATOAN
                    khmerArray.Add(New Consonant(ConsonantSet.YO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))

                Case SpecialScriptSet.RO_MUSIKATOAN
                    khmerArray.Add(New Consonant(ConsonantSet.RO))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))

                Case SpecialScriptSet.BA_MUSIKATOAN
                    khmerArray.Add(New Consonant(ConsonantSet.BA))
                    khmerArray.Add(New ConsonantShifter(ConsonantShifterSet.MUUSIKATOAN))

                Case SpecialScriptSet.SRAK_OM
                    khmerArray.Add(New SouthVowel(DependentVowelSignSet.SRAK_U))
                    khmerArray.Add(New NorthVowel(VariousSignSet.NIKAHIT))

                ' Visual Basic cases do not fall through, so ILLEGAL_LYY, like ILLEGAL_NYO below,
                ' adds nothing to the output.
                Case SpecialScriptSet.ILLEGAL_LYY

                Case SpecialScriptSet.ILLEGAL_NYO
                    Exit Select

                Case Else
                    khmerArray.Add(New SpecialScript(khmerUni.code))
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Dim checkedCodePair As UnicodeWithType
        Dim kScript As KhmerScript
        Dim uni As UnicodeWithType


        Try
            ' YUUKALEAPINTU becomes CAMNU_PII_KUUK when the previous character is a literal space
            ' or tab, or maps to code 32. At index 0, or after any other character, it gets the
            ' normal handling.
            If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then
                If (i - 1 >= 0) Then
                    uni = eng.getUnicode(AscW(str.Chars(i - 1)))
                    If uni.code = 32 OrElse str.Chars(i - 1) = " "c OrElse str.Chars(i - 1) = ControlChars.Tab Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    Else
                        checkedCodePair = catchSpecialCases(khmerUni, str, i)
                        kScript = getKhmerScript(checkedCodePair)
                        khmerArray.Add(kScript)
                    End If
                Else
                    checkedCodePair = catchSpecialCases(khmerUni, str, i)
                    kScript = getKhmerScript(checkedCodePair)
                    khmerArray.Add(kScript)
                End If
            Else
                checkedCodePair = catchSpecialCases(khmerUni, str, i)
                kScript = getKhmerScript(checkedCodePair)
                khmerArray.Add(kScript)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    'This method read one character at a time and add the writing rules here
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            ' Only QU, BA, PO and ILLEGAL_NYO can start a merged sequence. Every other pair is
            ' returned unchanged, and i does not move.
            Select Case khmerUni.code
                Case IndependentVowelSet.QU
                    Return catchQU6055(khmerUni, str, i)

                Case ConsonantSet.BA
                    Return catchBA6036(khmerUni, str, i)

                Case ConsonantSet.PO
                    Return catchPO6038(khmerUni, str, i)

                Case SpecialScriptSet.ILLEGAL_NYO
                    Return catchIllegalNYO(khmerUni, str, i)

                Case Else
                    Return khmerUni
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


#Region " IllegalCharacter of NYO(SPECIAL SCRIPT) "
    ''' <summary>
    ''' Always returns NYO with the CONSONANT_MUUSIKATOAN type. The only open question is whether
    ''' the next character is consumed as well.
    ''' </summary>
    Private Function catchIllegalNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim khPair As UnicodeWithType

        Try
            If i < str.Length - 1 Then
                i = i + 1
                khPair = eng.getUnicode(AscW(str.Chars(i)))
                ' Character 239 is compared as a raw character, not by its mapped code. It is
                ' never consumed: i steps back even if it maps to a subscript NYO.
                If str.Chars(i) = ChrW(239) Then
                    i = i - 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                Else
                    ' The next character is consumed only when it maps to NYO with the
                    ' SOUTH_SUBSCRIPT type; otherwise i returns to the ILLEGAL_NYO position.
                    If Not ((khPair.code = ConsonantSet.NYO) And (khPair.type = KhmerScriptSet.SOUTH_SUBSCRIPT)) Then
                        i = i - 1
                    End If
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                End If
            Else
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
#End Region

#Region " West Vowel "
    ''' <summary>
    ''' QU followed by a character mapping to TRIISAP merges into the single independent vowel QUK,
    ''' consuming both characters. Otherwise i is restored and QU stands alone.
    ''' </summary>
    Private Function catchQU6055(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim khPair As UnicodeWithType

        Try
            If i < str.Length - 1 Then
                i = i + 1
                khPair = eng.getUnicode(AscW(str.Chars(i)))

                If khPair.code = ConsonantShifterSet.TRIISAP Then
                    Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)
                Else
                    i = i - 1
                    Return khmerUni
                End If
            Else
                Return khmerUni
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function
#End Region

#Region " island Character method "
    ''' <summary>
    ''' BA followed by a subscript NYO merges into the independent vowel RY, consuming both
    ''' characters. For any other following character, or at the end of the string, BA is returned
    ''' and i is unchanged.
    ''' </summary>
    Private Function catchBA6036(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim khPair As UnicodeWithType
        Dim code As Integer

        Try
            If i < str.Length - 1 Then
                i = i + 1
                khPair = eng.getUnicode(AscW(str.Chars(i)))
                code = khPair.code

                If code = ConsonantSet.NYO Then
                    If khPair.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                        Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                    Else
                        i = i - 1
                        Return khmerUni
                    End If
                Else
                    i = i - 1
                    Return khmerUni
                End If
            Else
                Return khmerUni
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PO can merge with the next character into LY (subscript NYO), LYY (ILLEGAL_LYY, of any type)
    ''' or QAI (subscript THO). PO followed by SRAK_AA may instead become NYO with MUUSIKATOAN,
    ''' depending on what follows. Every path that does not merge restores i to the PO position.
    ''' </summary>
    Private Function catchPO6038(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim khPair As UnicodeWithType
        Dim code As Integer
        Dim khPairSrakAA As UnicodeWithType
        Dim khPairNikahit As UnicodeWithType
        Dim codeNikahit As Integer

        Try

            If i < str.Length - 1 Then
                i = i + 1
                khPair = eng.getUnicode(AscW(str.Chars(i)))
                code = khPair.code

                If code = ConsonantSet.NYO Then
                    If khPair.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                        Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                    Else
                        i = i - 1
                        Return khmerUni
                    End If
                ElseIf code = SpecialScriptSet.ILLEGAL_LYY Then
                    Return New UnicodeWithType(IndependentVowelSet.LYY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                ElseIf code = ConsonantSet.THO Then
                    If khPair.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                        Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                    Else
                        i = i - 1
                        Return khmerUni
                    End If
                ElseIf code = DependentVowelSignSet.SRAK_AA Then
                    If i < str.Length - 1 Then
                        i = i + 1
                        khPairSrakAA = eng.getUnicode(AscW(str.Chars(i)))
                        codeNikahit = khPairSrakAA.code
                        If codeNikahit = VariousSignSet.NIKAHIT Then
                            If i < str.Length - 1 Then
                                i = i + 1
                                khPairNikahit = eng.getUnicode(AscW(str.Chars(i)))
                                If (khPairNikahit.type = KhmerScriptSet.EAST_SUBSCRIPT) OrElse _
                                (khPairNikahit.type = KhmerScriptSet.SOUTH_SUBSCRIPT) OrElse _
                                (khPairNikahit.type = KhmerScriptSet.EAST_VOWEL) OrElse _
                                (khPairNikahit.type = KhmerScriptSet.SOUTH_VOWEL) OrElse _
                                (khPairNikahit.type = KhmerScriptSet.NORTH_VOWEL) Then
                                    ' Trace with PO at position p: SRAK_AA is at p+1, NIKAHIT at
                                    ' p+2 and the tested character at p+3. Subtracting 2 leaves i
                                    ' at p+1, so PO and SRAK_AA are consumed as one NYO.
                                    ' Processing resumes at NIKAHIT.
                                    i = i - 2
                                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                Else
                                    ' From p+3 back to p: nothing after PO is consumed, and PO is
                                    ' returned as it is.
                                    i = i - 3
                                    Return khmerUni
                                End If

                            Else
                                i = i - 2
                                Return khmerUni
                            End If
                        Else
                            ' Here the character at p+2 is not NIKAHIT. If its type is a subscript
                            ' or a vowel, PO with SRAK_AA becomes NYO with MUUSIKATOAN, and i
                            ' normally returns to p+1. When that character maps to NYO and is not
                            ' raw character 162, i stays at p+2, so it is consumed too.
                            If (khPairSrakAA.type = KhmerScriptSet.EAST_SUBSCRIPT) OrElse _
                             (khPairSrakAA.type = KhmerScriptSet.SOUTH_SUBSCRIPT) OrElse _
                             (khPairSrakAA.type = KhmerScriptSet.EAST_VOWEL) OrElse _
                             (khPairSrakAA.type = KhmerScriptSet.SOUTH_VOWEL) OrElse _
                             (khPairSrakAA.type = KhmerScriptSet.NORTH_VOWEL) Then
                                If khPairSrakAA.code = ConsonantSet.NYO Then
                                    If str.Chars(i) = ChrW(162) Then
                                        i = i - 1
                                    End If
                                Else
                                    i = i - 1
                                End If
                                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                            Else
                                ' The character at p+2 is neither NIKAHIT nor a subscript or
                                ' vowel, so i returns to p and PO stands alone.
                                i = i - 2
                                Return khmerUni
                            End If
                        End If
                    Else
                        i = i - 1
                        Return khmerUni
                    End If
                Else
                    i = i - 1
                    Return khmerUni
                End If


            Else
                Return khmerUni
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Builds the element class matching the pair's type and passes the code through unchanged. A
    ''' pair merged by the helpers, such as RY with INDEPENDENT_SCRIPT, becomes an
    ''' IndependentScript.
    ''' </summary>
    Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
        Try
            Select Case kCode.type

                Case KhmerScriptSet.CONSONANT
                    Return New Consonant(kCode.code)

                Case KhmerScriptSet.SPECIAL_SCRIPT
                    Return New SpecialScript(kCode.code)

                Case KhmerScriptSet.INDEPENDENT_SCRIPT
                    Return New IndependentScript(kCode.code)

                Case KhmerScriptSet.CONSONANT_SHIFTER
                    Return New ConsonantShifter(kCode.code)

                Case KhmerScriptSet.WEST_SUBSCRIPT
                    Return New WestSubScript(kCode.code)

                Case KhmerScriptSet.EAST_SUBSCRIPT
                    Return New EastSubscript(kCode.code)

                Case KhmerScriptSet.SOUTH_SUBSCRIPT
                    Return New SouthSubscript(kCode.code)

                Case KhmerScriptSet.WEST_VOWEL
                    Return New WestVowel(kCode.code)

                Case KhmerScriptSet.EAST_VOWEL
                    Return New EastVowel(kCode.code)

                Case KhmerScriptSet.SOUTH_VOWEL
                    Return New SouthVowel(kCode.code)

                Case KhmerScriptSet.NORTH_VOWEL
                    Return New NorthVowel(kCode.code)

                Case KhmerScriptSet.VARIOUS_SIGN
                    Return New VariousSign(kCode.code)

                Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                    Return New ConsonantMuusikatoan(kCode.code)

                Case KhmerScriptSet.CONSONANT_TRIISAP
                    Return New ConsonantTriisap(kCode.code)

                Case Else
                    Return Nothing
            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
