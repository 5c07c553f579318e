' Turns a string into a Collection of KhmerScript objects by walking it with a Long index and
' asking the Engine for each character's code and type. toCSS sends each character to
' writeSpecialScript, catchIndependentScriptCase or catchSpecialCases. These helpers take the
' index ByRef and may move it forward to consume following characters that merge with the current
' one, or back when a lookahead does not match. toCSS adds 1 after each helper, so a helper must
' leave i on the last character it consumed. The Engine built in the constructor is the only
' shared state, and every method rethrows failures as a plain Exception carrying only the message.
Option Strict On

Public Class KhekEngine
    ''' <summary>
    ''' Created once in the constructor and used for every character lookup afterwards.
    ''' </summary>
    Private eng As Engine

    Public Sub New(ByVal filename As String)
        Try
            ' A failure while loading from filename surfaces as a plain Exception with the same
            ' message; the inner exception and its stack trace are not kept.
            Me.eng = New Engine(filename)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The result follows input order, and an empty string gives an empty Collection. Example: if
    ''' char 0 is BA and char 1 is a NYO typed SOUTH_SUBSCRIPT, catchBA6036 moves i to 1 and returns
    ''' RY. The loop then adds 1, so the next character read is char 2.
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection
        Try
            Dim i As Long = 0
            Dim khmerCodeArray As New Collection
            Dim khmerScript As KhmerScript

            ' i is a Long but is converted with CInt for indexing; this holds because it stays
            ' below str.Length, which is an Integer.
            While i < str.Length
                Dim khmerUni As UnicodeWithType = eng.getUnicode(str(CInt(i)))
                ' Codes above LOW_BOUND are composite special codes. ILLEGAL_NYO is excluded here
                ' so it reaches catchSpecialCases through the Else branch.
                If khmerUni.code > SpecialScriptSet.LOW_BOUND And khmerUni.code <> SpecialScriptSet.ILLEGAL_NYO Then
                    Me.writeSpecialScript(khmerUni, str, i, khmerCodeArray)
                ElseIf khmerUni.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then
                    Me.catchIndependentScriptCase(khmerUni, khmerCodeArray, str, i)
                Else
                    ' May merge the next character into the returned code and advance i past it.
                    Dim uni_withtype As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                    ' getKhmerScript returns Nothing for types it does not list, and that Nothing
                    ' is added to the collection as is.
                    khmerScript = getKhmerScript(uni_withtype)
                    khmerCodeArray.Add(khmerScript)
                End If
                ' Steps past the last character this iteration consumed.
                i += 1
            End While

            Return khmerCodeArray
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Expands one composite special code into several KhmerScript objects, added in the order each
    ''' Case lists them. Codes with no listed expansion stay a single SpecialScript.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Try
            ' the case of special script that has no Khek coding
            Select Case khmerUni.code

                ' One input character becomes a NorthVowel SRAK_I followed by a VariousSign
                ' TOANDAKHIAT.
                Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                    khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))

                Case SpecialScriptSet.BA_AA
                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    ' A following MUUSIKATOAN or TRIISAP is placed between BA and the vowel, and
                    ' it is consumed by advancing i so toCSS does not emit it a second time.
                    ' Example: BA_AA at 4 with TRIISAP at 5 yields BA, the shifter and SRAK_AA,
                    ' with i left at 5 and the loop resuming at 6.
                    If (i + 1 <= str.Length - 1) Then
                        Dim sign_uni_withtype As UnicodeWithType = eng.getUnicode(str(CInt(i + 1)))
                        If sign_uni_withtype.code = ConsonantShifterSet.MUUSIKATOAN OrElse sign_uni_withtype.code = ConsonantShifterSet.TRIISAP Then
                            khmerArray.Add(New ConsonantShifter(sign_uni_withtype.code))
                            i += 1
                        End If
                    End If
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))

                ' Same handling as BA_AA, ending with SRAK_AU instead of SRAK_AA.
                Case SpecialScriptSet.BA_AU
                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    If (i + 1 <= str.Length - 1) Then
                        Dim sign_uni_withtype As UnicodeWithType = eng.getUnicode(str(CInt(i + 1)))
                        If sign_uni_withtype.code = ConsonantShifterSet.MUUSIKATOAN OrElse sign_uni_withtype.code = ConsonantShifterSet.TRIISAP Then
                            khmerArray.Add(New ConsonantShifter(sign_uni_withtype.code))
                            i += 1
                        End If
                    End If
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AU))

                ' Split into an EastVowel SRAK_AA and a NorthVowel that carries the NIKAHIT code.
                Case SpecialScriptSet.SRAK_AM
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
                    khmerArray.Add(New NorthVowel(VariousSignSet.NIKAHIT))

                ' REAHMUK follows SRAK_AA as an IndependentScript.
                Case SpecialScriptSet.SRAK_AA_REAHMUK
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))
                    khmerArray.Add(New IndependentScript(VariousSignSet.REAHMUK))

                Case Else
                    khmerArray.Add(New SpecialScript(khmerUni.code))
            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' i is passed by reference, so characters merged by catchSpecialCases in this method (QU and
    ''' TRIISAP into QUK) are skipped by the caller.
    ''' </summary>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, _
                                           ByVal str As String, ByRef i As Long)
        Try
            ' YUUKALEAPINTU becomes CAMNU_PII_KUUK at the start of the string, or after a
            ' character whose code is 32, a space or a tab. Otherwise it is handled like any other
            ' character.
            If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then

                If (i - 1) >= 0 Then
                    Dim uni_withtype As UnicodeWithType = eng.getUnicode(str(CInt(i - 1)))
                    If uni_withtype.code = 32 OrElse str(CInt(i - 1)) = " "c OrElse str(CInt(i - 1)) = ControlChars.Tab Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    Else
                        Dim uni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                        Dim khmerScript As KhmerScript = getKhmerScript(uni)
                        khmerArray.Add(khmerScript)
                    End If
                Else
                    If i = 0 Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    Else
                        Dim uni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                        Dim khmerScript As KhmerScript = getKhmerScript(uni)
                        khmerArray.Add(khmerScript)
                    End If
                End If

            Else
                ' Other independent scripts go through the same lookahead as ordinary characters.
                Dim uni As UnicodeWithType = catchSpecialCases(khmerUni, str, i)
                Dim khmerScript As KhmerScript = getKhmerScript(uni)
                khmerArray.Add(khmerScript)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Routes four codes to lookahead helpers and returns any other code unchanged, with i
    ''' untouched. Each helper either returns a merged code with i on the last character it
    ''' consumed, or returns the original code with i restored.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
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

    ' Handling illegal case of NYO
    Private Function catchIllegalNYO1(ByVal khmerUni As UnicodeWithType, _
                                     ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If i < str.Length - 1 Then
                i += 1
                Dim uni As UnicodeWithType = eng.getUnicode(str(CInt(i)))

                If Not (uni.code = ConsonantSet.NYO And uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                    i -= 1
                End If
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            Else
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' ILLEGAL_NYO always becomes a NYO with type CONSONANT_MUUSIKATOAN; what varies is whether the
    ''' next character is consumed. Example: ILLEGAL_NYO at 2 with a subscript NYO at 3 returns NYO
    ''' with i at 3, so the loop resumes at 4.
    ''' </summary>
    Private Function catchIllegalNYO(ByVal khmerUni As UnicodeWithType, _
                                 ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If i < str.Length - 1 Then
                i += 1
                Dim uni As UnicodeWithType = eng.getUnicode(str(CInt(i)))
                ' The raw character is checked before its type. Such a character is never consumed
                ' here, even if getUnicode reports it as a subscript NYO.
                If str(CInt(i)) = ChrW(239) Then
                    i -= 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                ElseIf Not (uni.code = ConsonantSet.NYO And uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT) Then
                    i -= 1
                End If
                ' Both the restored path and the consumed path end on this return.
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            Else
                Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' QU followed by TRIISAP merges into QUK and consumes the shifter. Any other next character
    ''' restores i and keeps QU.
    ''' </summary>
    Private Function catchQU6055(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If i < str.Length - 1 Then
                i += 1

                Dim uni As UnicodeWithType = eng.getUnicode(str(CInt(i)))
                If uni.code = ConsonantShifterSet.TRIISAP Then
                    Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)
                Else
                    i -= 1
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
    ''' BA followed by a NYO typed SOUTH_SUBSCRIPT merges into RY. Any other next character,
    ''' including NYO of another type, restores i.
    ''' </summary>
    Private Function catchBA6036(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If i < str.Length - 1 Then
                i += 1
                Dim uni As UnicodeWithType = eng.getUnicode(str(CInt(i)))

                Select Case uni.code
                    Case ConsonantSet.NYO
                        If uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If

                    Case Else
                        i -= 1
                        Return khmerUni

                End Select
            Else
                Return khmerUni
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PO followed by a subscript NYO gives LY, and PO followed by a subscript THO gives QAI. PO
    ''' followed by SRAK_AA looks up to two characters further to decide whether to produce a NYO
    ''' consonant instead of PO.
    ''' </summary>
    Private Function catchPO6038(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If i < str.Length - 1 Then
                i += 1
                Dim uni As UnicodeWithType = eng.getUnicode(str(CInt(i)))

                Select Case uni.code
                    Case ConsonantSet.NYO
                        If uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If

                    Case ConsonantSet.THO
                        If uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                            Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                        Else
                            i -= 1
                            Return khmerUni
                        End If

                    ' Up to three characters past PO may be read here. Every exit moves i back to
                    ' the last consumed character, or to PO itself when nothing merges.
                    Case DependentVowelSignSet.SRAK_AA
                        If i < str.Length - 1 Then
                            i += 1

                            Dim vs_uni As UnicodeWithType = eng.getUnicode(str(CInt(i)))
                            Select Case vs_uni.code

                                ' For PO, SRAK_AA, NIKAHIT, X: if X is a subscript or vowel type,
                                ' NYO is returned and PO plus SRAK_AA are consumed. Example: PO at
                                ' 0 leaves i at 3 after reading X, minus 2 gives 1, and the loop
                                ' resumes at 2 on NIKAHIT. Otherwise i goes back 3 to PO, and PO
                                ' is returned alone.
                                Case VariousSignSet.NIKAHIT
                                    If i < str.Length - 1 Then
                                        i += 1
                                        Dim following_uni As UnicodeWithType = eng.getUnicode(str(CInt(i)))
                                        If following_uni.type = KhmerScriptSet.EAST_SUBSCRIPT OrElse following_uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT OrElse following_uni.type = KhmerScriptSet.EAST_VOWEL OrElse following_uni.type = KhmerScriptSet.SOUTH_VOWEL OrElse following_uni.type = KhmerScriptSet.NORTH_VOWEL Then
                                            i -= 2
                                            Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                        Else
                                            i -= 3
                                            Return khmerUni
                                        End If
                                    Else
                                        ' NIKAHIT is the last character, so i drops from PO+2 back
                                        ' to PO.
                                        i -= 2
                                        Return khmerUni
                                    End If
                                Case Else
                                    ' A subscript or vowel right after SRAK_AA yields NYO.
                                    ' Normally i steps back onto SRAK_AA, so the third character
                                    ' is processed next. A NYO there stays consumed unless its raw
                                    ' character matches the ChrW(239) check. Example: PO 0,
                                    ' SRAK_AA 1, NYO 2 leaves i at 2, and the loop resumes at 3.
                                    If vs_uni.type = KhmerScriptSet.EAST_SUBSCRIPT OrElse vs_uni.type = KhmerScriptSet.SOUTH_SUBSCRIPT OrElse vs_uni.type = KhmerScriptSet.EAST_VOWEL OrElse vs_uni.type = KhmerScriptSet.SOUTH_VOWEL OrElse vs_uni.type = KhmerScriptSet.NORTH_VOWEL Then
                                        If vs_uni.code = ConsonantSet.NYO Then
                                            If str(CInt(i)) = ChrW(239) Then
                                                i -= 1
                                            End If
                                        Else
                                            i -= 1
                                        End If
                                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                                    Else
                                        ' The third character is not a subscript or vowel, so i
                                        ' returns to PO.
                                        i -= 2
                                        Return khmerUni
                                    End If

                            End Select

                        Else
                            ' SRAK_AA is the last character, so i returns to PO.
                            i -= 1
                            Return khmerUni
                        End If

                    Case Else
                        i -= 1
                        Return khmerUni

                End Select
            Else
                Return khmerUni
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Picks the KhmerScript subclass matching the type and passes the code to its constructor.
    ''' SPECIAL_SCRIPT and INDEPENDENT_SCRIPT pass through unchanged.
    ''' </summary>
    Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
        Dim script As KhmerScript

        Try
            Select Case kCode.type
                Case KhmerScriptSet.CONSONANT
                    script = New Consonant(kCode.code)

                Case KhmerScriptSet.SPECIAL_SCRIPT
                    script = New SpecialScript(kCode.code)

                Case KhmerScriptSet.INDEPENDENT_SCRIPT
                    script = New IndependentScript(kCode.code)

                Case KhmerScriptSet.CONSONANT_SHIFTER
                    script = New ConsonantShifter(kCode.code)

                Case KhmerScriptSet.WEST_SUBSCRIPT
                    script = New WestSubScript(kCode.code)

                Case KhmerScriptSet.EAST_SUBSCRIPT
                    script = New EastSubscript(kCode.code)

                Case KhmerScriptSet.SOUTH_SUBSCRIPT
                    script = New SouthSubscript(kCode.code)

                Case KhmerScriptSet.WEST_VOWEL
                    script = New WestVowel(kCode.code)

                Case KhmerScriptSet.EAST_VOWEL
                    script = New EastVowel(kCode.code)

                Case KhmerScriptSet.SOUTH_VOWEL
                    script = New SouthVowel(kCode.code)

                Case KhmerScriptSet.NORTH_VOWEL
                    script = New NorthVowel(kCode.code)

                Case KhmerScriptSet.VARIOUS_SIGN
                    script = New VariousSign(kCode.code)

                Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                    script = New ConsonantMuusikatoan(kCode.code)

                Case KhmerScriptSet.CONSONANT_TRIISAP
                    script = New ConsonantTriisap(kCode.code)

                Case Else
                    ' Callers add this Nothing to their collection without checking it.
                    script = Nothing

            End Select

            Return script

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
