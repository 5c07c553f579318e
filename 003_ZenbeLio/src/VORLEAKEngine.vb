''' <summary>
''' Turns a string into an ordered Collection of KhmerScript objects, using the Engine loaded from
''' the given file to map each character to a code and a script type. toCSS walks the string with
''' one index i, which every helper takes ByRef, and every branch moves it forward by at least one
''' because the loop has no step of its own. Codes above SpecialScriptSet.LOW_BOUND go to
''' writeSpecialScript, which splits them into several objects. Independent scripts go through
''' catchIndependentScriptCase. Everything else goes through catchSpecialCases, whose helpers look
''' one or two characters ahead to merge pairs into one replacement code before getKhmerScript picks
''' the class from the type.
''' </summary>
Public Class VORLEAKEngine

    ''' <summary>
    ''' Set once in the constructor; every mapping from a character to its code and type goes
    ''' through it.
    ''' </summary>
    Private eng As Engine

    Public Sub New(ByVal filename As String)
        ' A failure while loading surfaces as a plain Exception carrying only the original
        ' message, and every method here rewraps errors the same way, so callers never see the
        ' original exception type.
        Try
            eng = New Engine(filename)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Objects come back in reading order, and an empty string yields an empty Collection.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection
        Try
            Dim khmerArray As Collection = New Collection
            Dim i As Long = 0

            While (i < str.Length)
                Dim khmerUni As UnicodeWithType = _
                 eng.getUnicode(str.Chars(i))

                ' writeSpecialScript may itself consume one shifter that follows, so this
                ' increment only steps past the composite character.
                If khmerUni.code > SpecialScriptSet.LOW_BOUND Then

                    writeSpecialScript(khmerUni, str, i, khmerArray)
                    i = i + 1

                ElseIf khmerUni.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then

                    ' catchIndependentScriptCase reads the character to the left itself and
                    ' advances i on every path.
                    Call catchIndependentScriptCase(khmerUni, _
                     khmerArray, str, i)

                Else

                    ' catchSpecialCases moves i by one, or further when it merges the following
                    ' characters; for example, QU followed by TRIISAP becomes QUK and i moves by
                    ' two.
                    khmerUni = catchSpecialCases(khmerUni, str, i)
                    Dim khmerScript As KhmerScript = getKhmerScript(khmerUni)
                    khmerArray.Add(khmerScript)

                End If

            End While

            Return khmerArray
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For BA_AA and BA_AU, a MUUSIKATOAN or TRIISAP on the next character is placed between the
    ''' consonant and the vowel and consumed here. Together with the step in toCSS, i then moves by
    ''' two in total.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, _
     ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Try
            Select Case khmerUni.code

                Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                    khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))

                Case SpecialScriptSet.BA_AA

                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    ' The look-ahead runs only when a next character exists; at the end of the
                    ' string the consonant and vowel are written without a shifter.
                    If ((i + 1) <= str.Length - 1) Then

                        Dim nextUni As UnicodeWithType = _
                         eng.getUnicode(str.Chars(i + 1))
                        If nextUni.code = ConsonantShifterSet.MUUSIKATOAN _
                         Or nextUni.code = ConsonantShifterSet.TRIISAP Then
                            khmerArray.Add(New ConsonantShifter(nextUni.code))
                            i = i + 1
                        End If

                    End If
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))

                Case SpecialScriptSet.BA_AU

                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    If ((i + 1) <= str.Length - 1) Then

                        Dim nextUni As UnicodeWithType = _
                         eng.getUnicode(str.Chars(i + 1))
                        If nextUni.code = ConsonantShifterSet.MUUSIKATOAN _
                         Or nextUni.code = ConsonantShifterSet.TRIISAP Then
                            khmerArray.Add(New ConsonantShifter(nextUni.code))
                            i = i + 1
                        End If

                    End If
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AU))

                Case Else
                    ' Any other code above LOW_BOUND is kept whole as one SpecialScript.
                    khmerArray.Add(New SpecialScript(khmerUni.code))

            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every branch advances i, either directly by one for the CAMNU_PII_KUUK replacement or
    ''' through catchSpecialCases.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, _
     ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Try
            'if yukaleapintu follows a space or a tab, or starts the text
            '---> camnu_pii_kuuk

            If (khmerUni.code = VariousSignSet.YUUKALEAPINTU) Then
                If (i - 1) >= 0 Then
                    Dim left As UnicodeWithType = eng.getUnicode(str.Chars(i - 1))

                    ' Both the mapped code and the raw character are tested, so a space counts
                    ' whether or not the Engine maps it to its ASCII value.
                    Dim leftIsSpace As Boolean = _
                     left.code = Asc(" ") Or _
                     str.Chars(i - 1) = " " Or _
                     str.Chars(i - 1) = vbTab

                    If leftIsSpace Then

                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                        i += 1

                    Else

                        Dim khmerScript As KhmerScript = getKhmerScript(catchSpecialCases(khmerUni, str, i))
                        khmerArray.Add(khmerScript)

                    End If
                Else
                    If (i = 0) Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                        i += 1
                    Else

                        Dim khmerScript As KhmerScript = getKhmerScript(catchSpecialCases(khmerUni, str, i))
                        khmerArray.Add(khmerScript)

                    End If

                End If

            Else

                Dim khmerScript As KhmerScript = getKhmerScript(catchSpecialCases(khmerUni, str, i))
                khmerArray.Add(khmerScript)

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' QU, BA and PO are the only codes that can start a merged pair. Each helper returns the code
    ''' to emit and moves i past everything it absorbed, while other codes pass through unchanged
    ''' with i moved by one.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, _
     ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            Select Case khmerUni.code

                Case IndependentVowelSet.QU
                    Return catchSpecialCaseWithQU(khmerUni, str, i)

                Case ConsonantSet.BA
                    Return catchSpecialCaseWithBA(khmerUni, str, i)

                Case ConsonantSet.PO
                    Return catchSpecialCaseWithPO(khmerUni, str, i)

                Case Else
                    i = i + 1
                    Return khmerUni

            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The class is chosen by type alone, and the code is passed through. A type not listed yields
    ''' Nothing, which both callers add to the collection as it is.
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
                Case KhmerScriptSet.CONSONANT_TRIISAP
                    Return New ConsonantTriisap(kCode.code)
                Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                    Return New ConsonantMuusikatoan(kCode.code)
                Case Else
                    Return Nothing
            End Select


        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PO followed by a THO or NYO south subscript becomes QAI or LY and consumes both characters.
    ''' PO followed by SRAK_AA hands the SRAK_AA position to catchSpecialCaseNYO. Example: PO at i,
    ''' SRAK_AA at i+1 and a south vowel at i+2 give NYO as muusikatoan, with i landing on the vowel
    ''' so it is read next.
    ''' </summary>
    Private Function catchSpecialCaseWithPO(ByVal khmerUni As UnicodeWithType, _
     ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If (i < str.Length - 1) Then

                Dim nextUni As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                If (nextUni.code = ConsonantSet.THO) _
                 And (nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then

                    i = i + 2
                    Return New UnicodeWithType(IndependentVowelSet.QAI, _
                     KhmerScriptSet.INDEPENDENT_SCRIPT)
                ElseIf (nextUni.code = ConsonantSet.NYO) _
                 And (nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then

                    i = i + 2
                    Return New UnicodeWithType(IndependentVowelSet.LY, _
                     KhmerScriptSet.INDEPENDENT_SCRIPT)
                ElseIf (nextUni.code = DependentVowelSignSet.SRAK_AA) Then

                    ' When the nested check does not match, it leaves k on the SRAK_AA. PO is then
                    ' returned, and the SRAK_AA is read next as its own vowel.
                    Dim k As Long = i + 1

                    Dim category As UnicodeWithType = _
                     catchSpecialCaseNYO(khmerUni, str, k)
                    i = k
                    Return category

                End If

            End If

            'Automatic consonants, normal case which is
            'Consonant Only, i = i + 1
            i = i + 1
            Return khmerUni

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Called with i on the SRAK_AA after PO, it decides from the following character whether the
    ''' pair becomes NYO as muusikatoan. On no match it returns khmerUni and leaves i untouched,
    ''' which the caller reads as failure.
    ''' </summary>
    Private Function catchSpecialCaseNYO(ByVal khmerUni As UnicodeWithType, _
     ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If (i < str.Length - 1) Then

                Dim nextUni As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                ' After a subscript, i ends on the subscript so that it is still read next, unless
                ' it is a NYO subscript written as "J", which is skipped.
                If (nextUni.type = KhmerScriptSet.WEST_SUBSCRIPT _
                 Or nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then

                    If nextUni.code = ConsonantSet.NYO Then

                        If str.Chars(i + 1) = "J"c Then
                            i = i + 2
                        Else
                            i = i + 1
                        End If
                        Return New UnicodeWithType(ConsonantSet.NYO, _
                         KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                    Else
                        i = i + 1
                        Return New UnicodeWithType(ConsonantSet.NYO, _
                         KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                    End If


                ElseIf (nextUni.type = KhmerScriptSet.EAST_VOWEL _
                 Or nextUni.type = KhmerScriptSet.SOUTH_VOWEL _
                 Or nextUni.type = KhmerScriptSet.NORTH_VOWEL And nextUni.code <> VariousSignSet.NIKAHIT) Then

                    i = i + 1
                    Return New UnicodeWithType(ConsonantSet.NYO, _
                     KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                ElseIf nextUni.code = VariousSignSet.NIKAHIT Then

                    Dim k As Long = i + 1
                    Dim category As UnicodeWithType = _
                     catchSpecialCaseNYO(khmerUni, str, k)

                    ' i ends one before the nested result, but never past the nikahit, which is
                    ' read next even when a "J" after it was consumed. For SRAK_AA, nikahit, then
                    ' a vowel, that is the nikahit position, so the nikahit follows the merged
                    ' NYO. When the nested check fails, k is still the nikahit position and i lands
                    ' back on SRAK_AA, so nothing is merged.
                    If (i <= k) Then
                        ' Example: with i = 5 on SRAK_AA, a nested match without "J" returns k =
                        ' 7, so i becomes Math.Min(6, 6) = 6, which is the NIKAHIT.
                        i = Math.Min(k - 1, i + 1)
                    Else
                        i = k
                    End If
                    Return category

                End If

            End If
            Return khmerUni

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' BA followed by a NYO south subscript merges into RY and consumes both characters. Otherwise,
    ''' including when BA is the last character, BA is returned and i moves by one.
    ''' </summary>
    Private Function catchSpecialCaseWithBA(ByVal khmerUni As UnicodeWithType, _
     ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If (i < str.Length - 1) Then

                Dim nextUni As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                If (nextUni.code = ConsonantSet.NYO) _
                 And (nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then

                    i = i + 2
                    Return New UnicodeWithType(IndependentVowelSet.RY, _
                     KhmerScriptSet.INDEPENDENT_SCRIPT)

                End If

            End If

            i = i + 1
            Return khmerUni

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' QU followed by TRIISAP merges into QUK and consumes both characters; otherwise QU stands
    ''' alone. The Length - 1 guard keeps the look-ahead inside the string.
    ''' </summary>
    Private Function catchSpecialCaseWithQU(ByVal khmerUni As UnicodeWithType, _
     ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try

            If (i < str.Length - 1) Then

                Dim nextUni As UnicodeWithType = eng.getUnicode(str.Chars(i + 1))
                If (nextUni.code = ConsonantShifterSet.TRIISAP) Then

                    i = i + 2
                    Return New UnicodeWithType(IndependentVowelSet.QUK, _
                     KhmerScriptSet.INDEPENDENT_SCRIPT)

                End If

            End If

            i = i + 1
            Return khmerUni

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
