' Converts a string into an ordered Collection of KhmerScript objects, using an Engine loaded from
' a file to map each character to a code and a script type. toCSS walks the string with one Int64
' cursor and passes it ByRef to the helpers. A helper may move the cursor forward to take in
' following characters, and must leave it on the last character it used, because toCSS adds one
' after each unit. Codes above the special-script bound expand directly. Independent characters
' get a spacing check, and everything else goes through the QU, BA and PO lookahead rules before
' getKhmerScript picks the concrete class.
Imports ZenbeLio.LimEngine

Public Class LimonEngine

    ''' <summary>
    ''' The mapping engine built in the constructor; every lookup in this class goes through its
    ''' getUnicode.
    ''' </summary>
    Private eng As Engine

    ''' <summary>
    ''' A failure while building the Engine surfaces as a plain Exception with the same message.
    ''' Every method below does the same, so callers never see the original exception type.
    ''' </summary>
    Public Sub New(ByVal filename As String)

        Try
            eng = New Engine(filename)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the script objects in input order. An empty string returns an empty collection
    ''' without calling the engine.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection

        Dim i As Int64

        Dim currentUnicode As UnicodeWithType, resultUnicode As UnicodeWithType

        Dim khmerScriptCollection As New Collection
        Dim script As KhmerScript

        i = 0

        Try
            Do While i < str.Length
                currentUnicode = Me.eng.getUnicode(str.Chars(i))

                ' Codes strictly above SpecialScriptSet.LOW_BOUND skip the lookahead rules and
                ' getKhmerScript altogether.
                If currentUnicode.code > SpecialScriptSet.LOW_BOUND Then
                    ' Try to identify special script.

                    Me.writeSpecialScript(currentUnicode, khmerScriptCollection)

                ElseIf currentUnicode.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then

                    Me.catchIndependentScriptCase(currentUnicode, khmerScriptCollection, str, i)

                Else
                    ' catchSpecialCases may leave i past characters it merged into resultUnicode,
                    ' and the increment below then steps beyond them.
                    resultUnicode = Me.catchSpecialCases(currentUnicode, str, i)
                    script = getKhmerScript(resultUnicode)
                    khmerScriptCollection.Add(script)

                End If

                ' This is exactly one step per unit, and every helper that moves i relies on it to
                ' reach the next unread character.
                i += 1

            Loop
            Return khmerScriptCollection

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Handles characters of the independent type. A YUUKALEAPINTU at the start of the string, or
    ''' right after a space, a tab or a character the engine maps to 32, is replaced by the
    ''' CAMNU_PII_KUUK sign. Every other case takes the same path as the general branch of toCSS.
    ''' The sign is appended to khmerArray in place.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, _
                                    ByRef khmerArray As Collection, _
                                    ByVal str As String, _
                                    ByRef i As Int64)

        Dim resultUnicode As UnicodeWithType, previousUnicode As UnicodeWithType

        Dim script As KhmerScript

        Try

            If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then
                If i - 1 >= 0 Then
                    previousUnicode = eng.getUnicode( _
                        str.Chars( _
                        CType(i - 1, Integer)))
                    ' Both the mapped code and the raw character are tested, so a blank counts
                    ' whether or not the engine maps it to 32.
                    If previousUnicode.code = 32 OrElse _
                        str.Chars(CType(i - 1, Integer)) = " "c OrElse _
                        str.Chars(CType(i - 1, Integer)) = ControlChars.Tab Then
                        khmerArray.Add( _
                            New VariousSign(VariousSignSet.CAMNU_PII_KUUK))

                    Else
                        resultUnicode = _
                            Me.catchSpecialCases(khmerUni, str, i)
                        script = getKhmerScript(resultUnicode)
                        khmerArray.Add(script)

                    End If
                Else
                    ' This branch is only reached at i = 0, so a sign in the first position is
                    ' treated as if a blank came before it.
                    If i = 0 Then
                        khmerArray.Add( _
                            New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    Else
                        resultUnicode = Me.catchSpecialCases(khmerUni, str, i)
                        script = getKhmerScript(resultUnicode)
                        khmerArray.Add(script)
                    End If

                End If

            Else
                resultUnicode = Me.catchSpecialCases(khmerUni, str, i)
                script = getKhmerScript(resultUnicode)
                khmerArray.Add(script)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' SRAK_I_TOANDAKHIAT is split into two objects, a NorthVowel for SRAK_I and then a VariousSign
    ''' for TOANDAKHIAT, in that order. Any other code stays whole as a SpecialScript, and its
    ''' render decides what text, if any, it writes.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, _
                                    ByRef khmerArray As Collection)

        Dim script As KhmerScript

        Try

            Select Case khmerUni.code

                Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                    khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))

                'General Case
                Case Else
                    khmerArray.Add(New SpecialScript(khmerUni.code))

            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the three characters that can merge with what follows to their lookahead handlers.
    ''' Each handler gets i ByRef and returns either a merged code or the original. Any other code
    ''' comes back unchanged and i is not touched.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, _
                                        ByVal str As String, _
                                        ByRef i As Int64) As UnicodeWithType

        Dim resultUnicode As UnicodeWithType

        Try

            Select Case khmerUni.code

                Case IndependentVowelSet.QU
                    resultUnicode = Me.catchQU6055(khmerUni, str, i)

                Case ConsonantSet.BA
                    resultUnicode = Me.catchBA6036(khmerUni, str, i)

                Case ConsonantSet.PO
                    resultUnicode = Me.catchPO6038(khmerUni, str, i)


                Case Else
                    resultUnicode = khmerUni

            End Select

            Return resultUnicode

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' QU followed by TRIISAP merges into the independent vowel QUK. Example: with QU at i = 3 and
    ''' TRIISAP at 4, the result is QUK with i left at 4, so toCSS resumes at 5. With anything else
    ''' at 4, i goes back to 3. When QU is the last character it is returned alone.
    ''' </summary>
    Private Function catchQU6055(ByVal khmerUni As UnicodeWithType, _
                                    ByVal str As String, _
                                    ByRef i As Int64) As UnicodeWithType

        Dim currentUnicode As UnicodeWithType, resultUnicode As UnicodeWithType

        Try
            If i < str.Length - 1 Then
                i += 1
                currentUnicode = Me.eng.getUnicode(str(i))
                If currentUnicode.code = ConsonantShifterSet.TRIISAP Then
                    resultUnicode = _
                        New UnicodeWithType(IndependentVowelSet.QUK, _
                                            KhmerScriptSet.INDEPENDENT_SCRIPT)
                Else
                    resultUnicode = khmerUni
                    i -= 1
                End If
            Else
                resultUnicode = khmerUni
            End If

            Return resultUnicode

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' BA followed by a south-subscript NYO merges into RY, and BA followed by the ILLEGAL_LYY code
    ''' merges into RYY, with i left on the second character. Any other follower, including NYO with
    ''' another type, leaves BA alone and puts i back on it.
    ''' </summary>
    Private Function catchBA6036(ByVal khmerUni As UnicodeWithType, _
                                    ByVal str As String, _
                                    ByRef i As Int64) As UnicodeWithType

        Dim currentUnicode As UnicodeWithType, resultUnicode As UnicodeWithType
        Dim code As Integer

        Try
            If i < str.Length - 1 Then
                i += 1
                currentUnicode = Me.eng.getUnicode(str(i))
                code = currentUnicode.code

                If currentUnicode.code = ConsonantSet.NYO Then
                    If currentUnicode.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                        resultUnicode = _
                            New UnicodeWithType(IndependentVowelSet.RY, _
                                                KhmerScriptSet.INDEPENDENT_SCRIPT)

                    Else
                        resultUnicode = khmerUni
                        i -= 1

                    End If
                ElseIf code = SpecialScriptSet.ILLEGAL_LYY Then
                    resultUnicode = _
                        New UnicodeWithType(IndependentVowelSet.RYY, _
                                            KhmerScriptSet.INDEPENDENT_SCRIPT)
                Else
                    resultUnicode = khmerUni
                    i -= 1
                End If
            Else
                resultUnicode = khmerUni
            End If

            Return resultUnicode

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PO followed by a NYO subscript gives LY, by ILLEGAL_LYY gives LYY, and by a THO subscript
    ''' gives QAI, each taking two characters. PO followed by SRAK_AA may instead become a NYO of
    ''' the muusikatoan type, depending on up to two more characters. Every path that does not merge
    ''' moves i back to PO.
    ''' </summary>
    Private Function catchPO6038(ByVal khmerUni As UnicodeWithType, _
                                    ByVal str As String, _
                                    ByRef i As Int64) As UnicodeWithType

        Dim currentUnicode As UnicodeWithType, resultUnicode As UnicodeWithType, nextUnicode As UnicodeWithType, followingUnicode As UnicodeWithType
        Dim code As Integer

        Try
            If i < str.Length - 1 Then
                i += 1
                currentUnicode = Me.eng.getUnicode(str(i))
                code = currentUnicode.code

                If currentUnicode.code = ConsonantSet.NYO Then
                    If currentUnicode.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                        resultUnicode = _
                            New UnicodeWithType(IndependentVowelSet.LY, _
                                            KhmerScriptSet.INDEPENDENT_SCRIPT)

                    Else
                        resultUnicode = khmerUni
                        i -= 1

                    End If
                ElseIf code = SpecialScriptSet.ILLEGAL_LYY Then
                    resultUnicode = _
                        New UnicodeWithType(IndependentVowelSet.LYY, _
                                            KhmerScriptSet.INDEPENDENT_SCRIPT)
                ElseIf code = ConsonantSet.THO Then
                    If currentUnicode.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                        resultUnicode = _
                            New UnicodeWithType(IndependentVowelSet.QAI, _
                                                    KhmerScriptSet.INDEPENDENT_SCRIPT)

                    Else
                        resultUnicode = khmerUni
                        i -= 1

                    End If

                ElseIf code = DependentVowelSignSet.SRAK_AA Then


                    ' This looks past SRAK_AA. If SRAK_AA is the last character, the Else below
                    ' returns PO with i back on it.
                    If i < str.Length - 1 Then
                        i += 1
                        nextUnicode = Me.eng.getUnicode(str(i))
                        code = nextUnicode.code

                        ' Example: with PO, SRAK_AA, NIKAHIT and a south vowel at positions 0 to
                        ' 3, i reaches 3. The match gives NYO muusikatoan, and i -= 2 leaves i at
                        ' 1, so toCSS next reads NIKAHIT at 2 and the vowel at 3.
                        If code = VariousSignSet.NIKAHIT Then

                            If i < str.Length - 1 Then
                                i += 1
                                followingUnicode = Me.eng.getUnicode(str(i))

                                If followingUnicode.type = KhmerScriptSet.EAST_SUBSCRIPT OrElse _
                                    followingUnicode.type = KhmerScriptSet.SOUTH_SUBSCRIPT OrElse _
                                    followingUnicode.type = KhmerScriptSet.EAST_VOWEL OrElse _
                                    followingUnicode.type = KhmerScriptSet.SOUTH_VOWEL OrElse _
                                    followingUnicode.type = KhmerScriptSet.NORTH_VOWEL Then
                                    ' The character after the NIKAHIT decides. On a match i steps
                                    ' back two, to SRAK_AA, so toCSS reads NIKAHIT again.
                                    resultUnicode = _
                                        New UnicodeWithType(ConsonantSet.NYO, _
                                                                KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                    i -= 2

                                Else
                                    ' The character after NIKAHIT does not qualify, so i -= 3 goes
                                    ' from PO + 3 back to PO, and PO is returned alone.
                                    resultUnicode = khmerUni
                                    i -= 3

                                End If

                            Else
                                resultUnicode = khmerUni
                                i -= 2

                            End If

                        Else

                            ' Without NIKAHIT, the character after SRAK_AA must be a subscript or
                            ' an east, south or north vowel for PO and SRAK_AA to become NYO
                            ' muusikatoan.
                            If nextUnicode.type = KhmerScriptSet.EAST_SUBSCRIPT OrElse _
                                nextUnicode.type = KhmerScriptSet.SOUTH_SUBSCRIPT OrElse _
                                nextUnicode.type = KhmerScriptSet.EAST_VOWEL OrElse _
                                nextUnicode.type = KhmerScriptSet.SOUTH_VOWEL OrElse _
                                nextUnicode.type = KhmerScriptSet.NORTH_VOWEL Then
                                ' Normally i steps back to SRAK_AA, so toCSS reads the qualifying
                                ' character again. When that character maps to NYO, i steps back
                                ' only if the raw character is ChrW(216). Otherwise i stays on it
                                ' and the NYO is taken in with the merge.
                                If nextUnicode.code = ConsonantSet.NYO Then                           ' Exception for PO6038.
                                    If str(i) = ChrW(216) Then
                                        i -= 1

                                    End If

                                Else
                                    i -= 1

                                End If

                                resultUnicode = _
                                    New UnicodeWithType(ConsonantSet.NYO, _
                                                     KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                            Else
                                resultUnicode = khmerUni
                                i -= 2

                            End If
                        End If

                    Else
                        resultUnicode = khmerUni
                        i -= 1
                    End If

                Else
                    resultUnicode = khmerUni
                    i -= 1
                End If

            Else
                resultUnicode = khmerUni
            End If

            Return resultUnicode

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Picks the KhmerScript subclass from the type byte and passes the code through unchanged. Any
    ''' type not listed yields Nothing, which both callers add to the collection as it is.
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
