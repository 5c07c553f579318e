''' <summary>
''' Provides the functionality to convert
''' the unicode characters to CSS3 equivalent
''' based on Apsara font encoding scheme
''' @Code sample:
'''  Dim t As ApsaraEngine = New ApsaraEngine("kc.kc")
'''  Dim khmerScriptsArray As Collection
'''  khmerScriptsArray = t.toCSS(khmerCharacters)
''' </summary>
''' <remarks></remarks>
Public Class ApsaraEngine

    ''' <summary>
    ''' Private scope variable
    ''' Object of Engine Class, it provides 
    ''' necessary parts for the conversion
    ''' </summary>
    ''' <remarks></remarks>
    Private eng As Engine

    ''' <summary>
    ''' This constructor takes a parameter which is
    ''' the name of the file that contains the 
    ''' equivalent between unicode characters and CSS3
    ''' Based on Apsara font encoding scheme 
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal filename As String)
        ' A failure here reaches the caller as a plain Exception that carries only the original
        ' message. The original exception type and stack trace are lost. Every method in this
        ' class wraps errors the same way.
        Try
            eng = New Engine(filename)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Given a string of khmerCharacters, it returns
    ''' a collection of KhmerScripts
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function toCSS(ByVal str As String) As Collection
        Dim KhmerCssScripts As New Collection
        Dim i As Long = 0
        Dim khmerUniChar As UnicodeWithType
        Dim checkedUniChar As UnicodeWithType
        Dim khmerScript As KhmerScript

        Try
            ' Every branch must move i forward by at least one. A path that left i unchanged would
            ' loop forever. An empty string yields an empty collection, and a Nothing string fails
            ' on Length and is rethrown as a plain Exception.
            While i < str.Length
                khmerUniChar = eng.getUnicode(str(i))

                'Check for special script
                If (khmerUniChar.code > SpecialScriptSet.LOW_BOUND) Then
                    writeSpecialScript(khmerUniChar, str, i, KhmerCssScripts)
                    i += 1
                Else
                    'Check for independent script
                    If khmerUniChar.type = KhmerScriptSet.INDEPENDENT_SCRIPT Then
                        catchIndependentScriptCase(khmerUniChar, KhmerCssScripts, str, i)
                    Else
                        'Check for special cases 
                        checkedUniChar = catchSpecialCases(khmerUniChar, str, i)
                        ' getKhmerScript returns Nothing for an unmapped type, and that Nothing is
                        ' still added to the collection. Consumers must therefore allow null
                        ' items.
                        khmerScript = getKhmerScript(checkedUniChar)
                        KhmerCssScripts.Add(khmerScript)
                    End If
                End If
            End While
            Return KhmerCssScripts
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
       
    End Function

    ''' <summary>
    ''' It writes all special script elemetns such as
    ''' numerics and TOAN
    ''' </summary>
    ''' <param name="khmerUni">A UnicodeWithType with a code of a special script</param>
    ''' <param name="str">The source string of unicode khmer characters</param>
    ''' <param name="i">specifies the position of pointer in the input string</param>
    ''' <param name="khmerArray">A collection of Khmer scripts being converted</param>
    ''' <remarks></remarks>
    Private Sub writeSpecialScript(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long, ByRef khmerArray As Collection)
        Dim nextUni As UnicodeWithType
        Try
            Select Case khmerUni.code
                ' One glyph expands into two pieces, vowel before sign. Nothing after it is
                ' consumed, so only toCSS advances i.
                Case SpecialScriptSet.SRAK_I_TOANDAKHIAT
                    'Botom 2 special scripts
                    khmerArray.Add(New NorthVowel(DependentVowelSignSet.SRAK_I))
                    khmerArray.Add(New VariousSign(VariousSignSet.TOANDAKHIAT))
                Case SpecialScriptSet.BA_AA
                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    ' The legacy glyph holds BA and the vowel together, so a shifter typed after
                    ' it is placed between them, which is the order the layout expects. i += 1
                    ' skips the shifter, and toCSS then adds 1 for the glyph itself. Example:
                    ' BA_AA at 3 followed by TRIISAP leaves i at 5.
                    If (i + 1 <= str.Length - 1) Then
                        nextUni = eng.getUnicode(str(i + 1))
                        If (nextUni.code = ConsonantShifterSet.MUUSIKATOAN OrElse nextUni.code = ConsonantShifterSet.TRIISAP) Then
                            khmerArray.Add(New ConsonantShifter(nextUni.code))
                            i += 1
                        End If
                    End If
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AA))

                Case SpecialScriptSet.BA_AU
                    khmerArray.Add(New ConsonantMuusikatoan(ConsonantSet.BA))
                    ' Same reordering as BA_AA, with SRAK_AU as the vowel.
                    If (i + 1 <= str.Length - 1) Then
                        nextUni = eng.getUnicode(str(i + 1))
                        If (nextUni.code = ConsonantShifterSet.MUUSIKATOAN OrElse nextUni.code = ConsonantShifterSet.TRIISAP) Then
                            khmerArray.Add(New ConsonantShifter(nextUni.code))
                            i += 1
                        End If
                    End If
                    khmerArray.Add(New EastVowel(DependentVowelSignSet.SRAK_AU))

                ' Other special codes, such as numerals, pass through as a single SpecialScript.
                Case Else
                    khmerArray.Add(New SpecialScript(khmerUni.code))
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' It writes independent vowel scripts such as:
    ''' e, oe, au...
    ''' </summary>
    ''' <param name="khmerUni">A Unicode character with code and type</param>
    ''' <param name="khmerArray">A collection of Khmer scripts being converted</param>
    ''' <param name="str">The source string of unicode khmer characters</param>
    ''' <param name="i">specifies the position of pointer in the input string</param>
    ''' <remarks></remarks>
    Private Sub catchIndependentScriptCase(ByVal khmerUni As UnicodeWithType, ByRef khmerArray As Collection, ByVal str As String, ByRef i As Long)
        Dim khmerScript As KhmerScript
        Dim checkedUniChar As UnicodeWithType
        Dim prevUni As UnicodeWithType

        Try
            ' YUUKALEAPINTU is written as CAMNU_PII_KUUK when it starts the text or follows a
            ' space or tab. Anywhere else it goes through the normal special-case handling. The
            ' previous character counts as a space when it maps to code 32 or is a literal space
            ' or tab.
            If khmerUni.code = VariousSignSet.YUUKALEAPINTU Then
                If i - 1 >= 0 Then
                    prevUni = eng.getUnicode(str(i - 1))
                    If prevUni.code = 32 OrElse _
                       str(i - 1) = " "c OrElse _
                       str(i - 1) = ControlChars.Tab Then
                        khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                        i += 1
                    Else
                        checkedUniChar = catchSpecialCases(khmerUni, str, i)
                        khmerScript = getKhmerScript(checkedUniChar)
                        khmerArray.Add(khmerScript)
                    End If
                ElseIf i = 0 Then
                    khmerArray.Add(New VariousSign(VariousSignSet.CAMNU_PII_KUUK))
                    i += 1
                Else
                    checkedUniChar = catchSpecialCases(khmerUni, str, i)
                    khmerScript = getKhmerScript(checkedUniChar)
                    khmerArray.Add(khmerScript)
                End If
            Else
                checkedUniChar = catchSpecialCases(khmerUni, str, i)
                khmerScript = getKhmerScript(checkedUniChar)
                khmerArray.Add(khmerScript)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A unicode character can be an independent script character
    ''' or consonant character, which requires further check.
    ''' It is called a special case which refers to the font encoding
    ''' situation 
    ''' </summary>
    ''' <param name="khmerUni">A unicode character with a code and a type</param>
    ''' <param name="str">The source string of unicode khmer characters</param>
    ''' <param name="i">specifies the position of pointer in the input string</param>
    ''' <returns>Unicode Character with either code and type: code</returns>
    ''' <remarks></remarks>
    Private Function catchSpecialCases(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Try
            ' Only QU, BA and PO look ahead. Any other code consumes exactly one character.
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
    ''' Based on a unicode character's code and Type
    ''' this method will return the corresponding 
    ''' object of KhmerScript
    ''' </summary>
    ''' <param name="kCode">A unicode character with type and code</param>
    ''' <returns>It returns a KhmerScript which must be child of KhmerScript</returns>
    ''' <remarks></remarks>
    Private Function getKhmerScript(ByVal kCode As UnicodeWithType) As KhmerScript
        Try
            ' Dispatch is on type, not code. The same code, such as NYO, becomes a Consonant, a
            ' subscript or a ConsonantMuusikatoan depending on the type attached to it.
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
                ' An unmapped type returns Nothing instead of throwing.
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' It handles a special case in which a unicode character requires
    ''' checking the following or the preceded character to get new form
    ''' like NYO and SRAK_AA by checking with PO
    ''' </summary>
    ''' <param name="khmerUni">A unicode character with a type and a code</param>
    ''' <param name="str">The original unicode khmer string</param>
    ''' <param name="i">specifies the position of pointer in the input string</param>
    ''' <returns>New unicode character with a new type and a new code</returns>
    ''' <remarks></remarks>
    Private Function catchSpecialCaseWithPO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextKhmer As UnicodeWithType
        Dim temp As UnicodeWithType
        Dim j As Long
        Try
            ' str(i + 1) is read only when a next character exists, so a PO at the end is returned
            ' as is. PO with a south subscript THO becomes QAI, and PO with a south subscript NYO
            ' becomes LY. In both cases the two characters are consumed together.
            If i < str.Length - 1 Then
                nextKhmer = eng.getUnicode(str(i + 1))
                If nextKhmer.code = ConsonantSet.THO AndAlso _
                   nextKhmer.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    i += 2
                    Return New UnicodeWithType(IndependentVowelSet.QAI, KhmerScriptSet.INDEPENDENT_SCRIPT)
                ElseIf nextKhmer.code = ConsonantSet.NYO AndAlso _
                   nextKhmer.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
                    i += 2
                    Return New UnicodeWithType(IndependentVowelSet.LY, KhmerScriptSet.INDEPENDENT_SCRIPT)
                ElseIf nextKhmer.code = DependentVowelSignSet.SRAK_AA Then
                    ' j starts on the SRAK_AA. If no NYO form is found, j stays there and the PO
                    ' comes back alone, so the SRAK_AA is emitted on the next pass. Example: a PO
                    ' at 4 and a SRAK_AA at 5 as the last character give i = 5, and the output is
                    ' PO then SRAK_AA.
                    j = i + 1 'Avoid passing i as a reference parameter
                    temp = catchSpecialCaseNYO(khmerUni, str, j)
                    i = j 'Assigning the newly returned value to i 
                    Return temp 'returning the correct Unincode character
                End If
            End If
            i += 1
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' It is the most special cases in handling the characters 
    ''' converted from Apsara font encoding scheme. 
    ''' NYO unicode character requires checking with its following
    ''' character in order to get its equivalent of CSS3
    ''' </summary>
    ''' <param name="khmerUni">A unicode character with a type and a code</param>
    ''' <param name="str">The original unicode khmer string</param>
    ''' <param name="i">specifies the position of pointer in the input string</param>
    ''' <returns>New unicode character with a new type and a new code</returns>
    ''' <remarks></remarks>
    Private Function catchSpecialCaseNYO(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextUni As UnicodeWithType
        Dim temp As UnicodeWithType
        Dim j As Long

        Try
            If i < str.Length - 1 Then
                nextUni = eng.getUnicode(str(i + 1))
                If nextUni.type = KhmerScriptSet.WEST_SUBSCRIPT OrElse _
                nextUni.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then

                    ' i points at the SRAK_AA here, and the result is NYO either way. Only a
                    ' subscript NYO entered as the literal character "J" is consumed with the pair
                    ' (i += 2). Any other subscript stays in the input and is emitted on the next
                    ' pass.
                    If nextUni.code = ConsonantSet.NYO Then
                        'JA is in Apsara font tkw
                        If str(i + 1) = "J"c Then
                            i += 2
                        Else
                            i += 1
                        End If
                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                    Else
                        i += 1
                        Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                    End If
                ElseIf nextUni.type = KhmerScriptSet.EAST_VOWEL OrElse _
                       nextUni.type = KhmerScriptSet.SOUTH_VOWEL OrElse _
                       nextUni.type = KhmerScriptSet.NORTH_VOWEL AndAlso nextUni.code <> VariousSignSet.NIKAHIT Then
                    ' The vowel is not consumed. i moves only past the SRAK_AA, so the vowel is
                    ' emitted after the NYO.
                    i += 1
                    Return New UnicodeWithType(ConsonantSet.NYO, KhmerScriptSet.CONSONANT_MUUSIKATOAN)
                ElseIf nextUni.code = VariousSignSet.NIKAHIT Then
                    ' A NIKAHIT follows the SRAK_AA, so look past it with a copy of the pointer
                    ' placed on the NIKAHIT. j starts at i + 1 and only grows; i ends one before where
                    ' the inner call stopped, but never past the NIKAHIT, which is read next even
                    ' when the inner call consumed a "J" after it. If nothing matched past the
                    ' NIKAHIT, i stays on the SRAK_AA. Example: PO at 0, SRAK_AA at 1, NIKAHIT at
                    ' 2, north vowel at 3. The inner call stops at 3 and i becomes 2, so PO and
                    ' SRAK_AA become one NYO, followed by the NIKAHIT and then the vowel.
                    j = i + 1
                    temp = catchSpecialCaseNYO(khmerUni, str, j)
                    If i <= j Then
                        i = Math.Min(j - 1, i + 1)
                    Else
                        i = j
                    End If
                    Return temp
                End If
                
            End If
            ' Reached when nothing matches or when the SRAK_AA is the last character. i is left
            ' unchanged, and catchSpecialCaseWithPO relies on that to re-read the SRAK_AA.
            Return khmerUni
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' It handles a special case in which a unicode character requires
    ''' checking the following or the preceded character to get new form
    ''' like RYO in Apsara font enconding scheme
    ''' </summary>
    ''' <param name="khmerUni">A unicode character with a type and a code</param>
    ''' <param name="str">The original unicode khmer string</param>
    ''' <param name="i">specifies the position of pointer in the input string</param>
    ''' <returns>New unicode character with a new type and a new code</returns>
    ''' <remarks></remarks>
    Private Function catchSpecialCaseWithBA(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextUniChar As UnicodeWithType
        Try
            ' BA followed by a south subscript NYO becomes RY and consumes both characters. A BA
            ' at the end of the text, or followed by anything else, stays BA.
            If i < str.Length - 1 Then
                nextUniChar = eng.getUnicode(str(i + 1))
                If nextUniChar.code = ConsonantSet.NYO AndAlso _
                   nextUniChar.type = KhmerScriptSet.SOUTH_SUBSCRIPT Then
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

    ''' <summary>
    ''' It handles a special case in which a unicode character requires
    ''' checking the following or the preceded character to get new form
    ''' like VA (QUK) in Apsara font enconding scheme
    ''' </summary>
    ''' <param name="khmerUni">A unicode character with a type and a code</param>
    ''' <param name="str">The original unicode khmer string</param>
    ''' <param name="i">specifies the position of pointer in the input string</param>
    ''' <returns>New unicode character with a new type and a new code</returns>
    ''' <remarks></remarks>
    Private Function catchSpecialCaseWithQU(ByVal khmerUni As UnicodeWithType, ByVal str As String, ByRef i As Long) As UnicodeWithType
        Dim nextUniChar As UnicodeWithType
        Try
            ' TRIISAP is matched by code alone, whatever its type. QU followed by TRIISAP becomes
            ' QUK and consumes both characters.
            If i < str.Length - 1 Then
                nextUniChar = eng.getUnicode(str(i + 1))
                If nextUniChar.code = ConsonantShifterSet.TRIISAP Then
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
