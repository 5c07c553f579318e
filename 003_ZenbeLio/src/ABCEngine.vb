''' <summary>
''' Converts a string of Latin input characters into an ordered Collection of Khmer script objects.
''' toCSS walks the string with one index and looks up each character through the Engine built from
''' the constructor's file. Codes above SpecialScriptSet.LOW_BOUND expand into several objects, and
''' independent scripts get a YUUKALEAPINTU check. Every other code passes through the QU, BA and PO
''' look-ahead handlers before getKhmerScript wraps it by its type. The index is passed ByRef, and
''' each helper moves it past the characters it consumed, so the loop relies on them to advance.
''' Every method rethrows errors as a plain Exception carrying only the original message.
''' </summary>
Public Class ABCEngine

    ''' <summary>
    ''' Character lookup used by every conversion step; it is set only in the constructor.
    ''' </summary>
    Private eng As Engine

    Public Sub New(ByVal filename As String)
        ' Any failure while building the Engine reaches the caller as a generic Exception with the
        ' same message, so no instance exists without a loaded Engine.
        Try
            eng = New Engine(filename)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Transform the latin script into the Khmer script
    ''' </summary>
    Public Function toCSS(ByVal str As String) As Collection
        Dim khmerArray As New Collection

        ' Shared ByRef with the helpers, which advance it by the characters they consume. An empty
        ' string skips the loop and returns an empty Collection.
        Dim i As Long = 0

        Try
            While i < str.Length

                Dim khmerUni As UnicodeWithType = eng.getUnicode(str(i))

                ' writeSpecialScript may itself step i over one following shifter character, and
                ' this increment then moves past the special character.
                If khmerUni.code > SpecialScriptSet.LOW_BOUND Then
                    writeSpecialScript(khmerUni, str, i, khmerArray)

                    i += 1

                ElseIf khmerUni.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then
                    ' The helper moves i forward itself, so there is no increment here.
                    catchIndependentScriptCase(khmerUni, khmerArray, str, i)
                Else

                    ' May replace the code with a combined one, such as QU followed by TRIISAP
                    ' becoming QUK, and moves i past every character that went into it.
                    Dim uniChecked As UnicodeWithType = catchSpecialCases(khmerUni, str, i)

                    Dim khmerScript As KhmerScript = getKhmerScript(uniChecked)

                    ' getKhmerScript yields Nothing for an unrecognised type, and that Nothing is
                    ' still added to the result.
                    khmerArray.Add(khmerScript)
                End If
            End While

            Return khmerArray
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Expands one special code into its parts in output order. For BA_AA at i=2 followed by a
    ''' MUUSIKATOAN character at 3, it adds ConsonantMuusikatoan(BA), ConsonantShifter and
    ''' EastVowel(SRAK_AA) and leaves i at 3, so toCSS resumes at 4.
    ''' </summary>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Try
            Select Case khmerUni.code
                Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    ' One input character yields two objects: the vowel, then the sign.
                    khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                    khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))

                Case SpecialScriptSet.BA_AA

                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    ' Keeps the look-ahead inside the string; at the last character no shifter is
                    ' read.
                    If i + 1 <= str.Length - 1 Then

                        Dim branch As UnicodeWithType = eng.getUnicode(str(i + 1))

                        If branch.code = ConsonantShifterSet.MUUSIKATOAN OrElse branch.code = ConsonantShifterSet.TRIISAP Then
                            ' The shifter follows the special character in the input but is placed
                            ' between the consonant and the vowel in the output.
                            khmerArray.Add(New ConsonantShifter(branch.code))

                            i += 1
                        End If
                    End If

                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))

                ' Same as BA_AA, ending with SRAK_AU instead.
                Case SpecialScriptSet.BA_AU
                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    If i + 1 <= str.Length - 1 Then

                        Dim branch As UnicodeWithType = eng.getUnicode(str(i + 1))

                        If branch.code = ConsonantShifterSet.MUUSIKATOAN OrElse branch.code = ConsonantShifterSet.TRIISAP Then
                            khmerArray.Add(New ConsonantShifter(branch.code))

                            i += 1
                        End If
                    End If

                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AU))

                Case Else
                    ' Any other special code becomes a single SpecialScript.
                    khmerArray.Add(New SpecialScript(khmerUni.code))

            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Try
            ' YUUKALEAPINTU at the start of the string or after a blank becomes CAMNU_PII_KUUK.
            ' Anywhere else it is treated like any other independent script.
            If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then
                If (i - 1) >= 0 Then

                    Dim branch As UnicodeWithType = eng.getUnicode(str(i - 1))

                    ' Tests both the looked-up code and the raw previous character, so a literal
                    ' space or tab counts even if the Engine maps it differently.
                    If branch.code = 32 OrElse str(i - 1) = " "c OrElse str(i - 1) = ChrW(9) Then

                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                        i += 1
                    Else
                        Dim uniChecked As UnicodeWithType = catchSpecialCases(khmerUni, str, i)

                        Dim khmerScript As KhmerScript = getKhmerScript(uniChecked)

                        khmerArray.Add(khmerScript)

                    End If
                Else
                    ' Reached only when there is no previous character, that is, at the start of
                    ' the string.
                    If i = 0 Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                        i += 1
                    Else
                        Dim uniChecked As UnicodeWithType = catchSpecialCases(khmerUni, str, i)

                        Dim khmerScript As KhmerScript = getKhmerScript(uniChecked)

                        khmerArray.Add(khmerScript)

                    End If
                End If
            Else

                Dim uniChecked As UnicodeWithType = catchSpecialCases(khmerUni, str, i)

                Dim khmerScript As KhmerScript = getKhmerScript(uniChecked)

                khmerArray.Add(khmerScript)

            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only QU, BA and PO look ahead. Every other code consumes exactly one character and is
    ''' returned unchanged.
    ''' </summary>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            Select Case khmerUni.code
                Case IndependentVowelSet.QU
                    Return catchSpecialCaseWithQU(khmerUni, str, i)

                Case ConsonantSet.BA
                    Return catchSpecialCaseWithBA(khmerUni, str, i)

                Case ConsonantSet.PO
                    Return catchSpecialCaseWithPO(khmerUni, str, i)

                Case Else
                    i += 1

                    Return khmerUni

            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the object class from the type and passes the code to it.
    ''' </summary>
    Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
        Try
            Dim khmerScript As KhmerScript

            Select Case kCode.type

                Case KhmerScriptSet.CONSONANT
                    khmerScript = New Consonant(kCode.code)

                Case KhmerScriptSet.SPECIAL_SCRIPT
                    khmerScript = New SpecialScript(kCode.code)

                Case KhmerScriptSet.INDEPENDENT_SCRIPT
                    khmerScript = New IndependentScript(kCode.code)

                Case KhmerScriptSet.CONSONANT_SHIFTER
                    khmerScript = New ConsonantShifter(kCode.code)

                Case KhmerScriptSet.WEST_SUBSCRIPT
                    khmerScript = New WestSubScript(kCode.code)

                Case KhmerScriptSet.EAST_SUBSCRIPT
                    khmerScript = New EastSubscript(kCode.code)

                Case KhmerScriptSet.SOUTH_SUBSCRIPT
                    khmerScript = New SouthSubscript(kCode.code)

                Case KhmerScriptSet.WEST_VOWEL
                    khmerScript = New WestVowel(kCode.code)

                Case KhmerScriptSet.EAST_VOWEL
                    khmerScript = New EastVowel(kCode.code)

                Case KhmerScriptSet.SOUTH_VOWEL
                    khmerScript = New SouthVowel(kCode.code)

                Case KhmerScriptSet.NORTH_VOWEL
                    khmerScript = New NorthVowel(kCode.code)

                Case KhmerScriptSet.VARIOUS_SIGN
                    khmerScript = New VariousSign(kCode.code)

                Case KhmerScriptSet.CONSONANT_TRIISAP
                    khmerScript = New ConsonantTriisap(kCode.code)

                Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                    khmerScript = New ConsonantMuusikatoan(kCode.code)

                Case Else
                    khmerScript = Nothing

            End Select

            Return khmerScript

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Function catchSpecialCaseWithPO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            ' Every combination needs at least one more character; otherwise PO is returned alone.
            If i < (str.Length - 1) Then

                Dim branch As UnicodeWithType = eng.getUnicode(str(i + 1))

                ' PO with a THO subscript becomes QAI, and both characters are consumed.
                If branch.code = ConsonantSet.THO AndAlso branch.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    i += 2

                    Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                ElseIf branch.code = ConsonantSet.NYO AndAlso branch.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    i += 2

                    Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)

                ElseIf branch.code = DependentVowelSignSet.SRAK_AA Then
                    ' j starts on the SRAK_AA character. For PO at 3, SRAK_AA at 4 and "J" at 5,
                    ' catchSpecialCaseNYO moves j to 6. The result is a single NYO muusikatoan,
                    ' and toCSS resumes at 6.
                    Dim j As Long = i + 1

                    Dim backUni As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)

                    ' If nothing after SRAK_AA matched, i lands on SRAK_AA, so PO is emitted and
                    ' SRAK_AA is read next.
                    i = j

                    Return backUni

                End If
            End If

            i += 1

            Return khmerUni

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Function catchSpecialCaseNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If i < (str.Length - 1) Then

                Dim branch As UnicodeWithType = eng.getUnicode((str(i + 1)))

                ' Any west or south subscript turns the pair into NYO muusikatoan.
                If branch.type = KhmerScriptSet.WEST_SUBSCRIPT OrElse branch.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then

                    If branch.code = ConsonantSet.NYO Then

                        ' A "J" is consumed along with the pair. Any other character mapping to a
                        ' NYO subscript is left at i+1 to be read next.
                        If str(i + 1) = "J"c Then
                            i += 2
                        Else
                            i += 1
                        End If
                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                    Else
                        ' A non-NYO subscript is left unconsumed, so it is converted on its own
                        ' next.
                        i += 1

                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                    End If

                ElseIf branch.type = KhmerScriptSet.EAST_VOWEL OrElse branch.type = KhmerScriptSet.SOUTH_VOWEL OrElse _
                       branch.type = KhmerScriptSet.NORTH_VOWEL AndAlso branch.code <> VariousSignSet.NIKAHIT Then

                    ' AndAlso binds tighter than OrElse, so this branch takes any east or south
                    ' vowel, but a north vowel only when it is not NIKAHIT. The vowel stays
                    ' unconsumed and is read next.
                    i += 1

                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)

                ElseIf branch.code = VariousSignSet.NIKAHIT Then

                    ' Looks past the NIKAHIT to decide the result from the character after it.
                    Dim j As Long = i + 1

                    Dim backUni As UnicodeWithType = catchSpecialCaseNYO(khmerUni, str, j)

                    ' With i=4 and NIKAHIT at 5, a vowel match at 6 makes j 6, and Math.Min(5, 5)
                    ' sets i to 5. The NIKAHIT is then read next, and a longer match also stops at
                    ' i+1.
                    If i <= j Then
                        i = Math.Min(j - 1, i + 1)
                    Else
                        i = j
                    End If

                    Return backUni
                End If
            End If

            ' No match leaves i unchanged and returns the input code unchanged.
            Return khmerUni

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Function catchSpecialCaseWithBA(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            If i < (str.Length - 1) Then

                Dim branch As UnicodeWithType = eng.getUnicode(str(i + 1))

                ' BA with a NYO subscript becomes RY, and both characters are consumed; otherwise
                ' BA consumes only itself.
                If branch.code = ConsonantSet.NYO AndAlso branch.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    i += 2

                    Return New UnicodeWithType(IndependentVowelSet.RY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                End If
            End If

            i += 1

            Return khmerUni

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Function catchSpecialCaseWithQU(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try

            If i < (str.Length - 1) Then
                Dim branch As UnicodeWithType = eng.getUnicode(str(i + 1))

                ' QU followed by TRIISAP becomes QUK, and both characters are consumed; otherwise
                ' QU consumes only itself.
                If branch.code = ConsonantShifterSet.TRIISAP Then

                    i += 2

                    Return New UnicodeWithType(IndependentVowelSet.QUK, KhmerScriptSet.INDEPENDENT_SCRIPT)
                End If
            End If

            i += 1

            Return khmerUni

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
