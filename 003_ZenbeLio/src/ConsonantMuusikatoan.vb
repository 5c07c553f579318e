''' <summary>
''' ENG1: This class is an inheritor of the Consonant class (Factor class) which belongs to KhmerScript class
''' KHM1: ថ្នាក់នេះទទួលមរតកពីថ្នាក់ព្យញ្ជនៈ (Factor class) ដែលជារបស់ KhmerScript
''' </summary>
Public Class ConsonantMuusikatoan
    Inherits Consonant

    ''' <summary>
    ''' ENG1: This function is the Constructor of the class
    ''' KHM1: អនុគមន៍នេះជាអ្នកបង្កើត (Constructor) របស់ថ្នាក់
    ''' </summary>
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub


    ''' <summary>
    ''' ENG1: This overriding function is used to identify the shifter applied to the Consonant
    ''' KHM1: អនុគមន៍នេះត្រូវបានប្រើដើម្បីកំណត់សញ្ញាប្តូរដែលអនុវត្តចំពោះព្យញ្ជនៈ
    ''' </summary>
    Public Overrides Function getShifter() As Integer
        ' The shifter code 6089 (&H17C9) is returned whatever the buffers hold.
        Return ConsonantShifterSet.MUUSIKATOAN
    End Function

    ''' <summary>
    ''' ENG1: This overriding function is used to identify the suitable non-joiner in the zero sign when the consonant shifter is applied
    ''' KHM1: អនុគមន៍នេះត្រូវបានប្រើដើម្បីកំណត់តួអក្សរមិនភ្ជាប់ដែលសមរម្យ នៅពេលដែលសញ្ញាប្តូរព្យញ្ជនៈត្រូវបានអនុវត្ត
    ''' </summary>
    Public Overrides Function getZeroNonJoiner(ByVal vowelBuffer As KhmerScript(), ByVal shifter As KhmerScript) As String
        ' ZWNJ (U+200C) is returned only when the shifter is MUUSIKATOAN and the north vowel slot
        ' is filled. Even then, the north vowel must either not be NIKAHIT, or be NIKAHIT with
        ' SRAK_AA in the east slot. NIKAHIT with no east vowel, or with any other east vowel,
        ' yields an empty string.
        Try

            '                                                ENG: Check whether the shifter is available, whether it is the Muusikatoan and whether a north vowel is available in the vowel buffer
            '                                                KHM: ពិនិត្យមើលថាតើមានសញ្ញាប្តូរ ថាតើវាជាមូសិកទន្ត និងថាតើមានស្រៈលើនៅក្នុងបណ្តុំស្រៈឬទេ
            If shifter IsNot Nothing Then
                ' The shifter's own code is compared, so a Triisap shifter on this consonant gives
                ' no ZWNJ.
                If shifter.khmerUnicode = (ConsonantShifterSet.MUUSIKATOAN) Then
                    ' vowelBuffer is read only after the shifter matches, so a Nothing vowelBuffer
                    ' surfaces as an Exception only on that path.
                    If vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) IsNot Nothing Then
                        ' A north vowel other than NIKAHIT skips this block and also reaches the
                        ' ZWNJ return.
                        If vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL).khmerUnicode = VariousSignSet.NIKAHIT Then
                            If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then
                                If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode <> DependentVowelSignSet.SRAK_AA Then

                                    '                     ENG: The Nikahit is not combined with the Sra Aa so there is no need for the ZWNJ
                                    '                     KHM: និគ្គហិតមិនផ្សំជាមួយស្រៈអា ដូច្នេះមិនចាំបាច់មាន ZWNJ
                                    Return ""

                                End If
                            Else

                                '                                     ENG: The Nikahit is not combined with the Sra Aa so there is no need for the ZWNJ
                                '                                     KHM: និគ្គហិតមិនផ្សំជាមួយស្រៈអា ដូច្នេះមិនចាំបាច់មាន ZWNJ
                                Return ""

                            End If
                        End If

                        '                                        ENG: Return the ZWNJ character
                        '                                        KHM: ត្រឡប់តួអក្សរ ZWNJ
                        Return ChrW(&H200C)

                    Else

                        '                                        ENG: There is no north vowel in the vowel buffer so there is no need for the ZWNJ
                        '                                        KHM: គ្មានស្រៈលើនៅក្នុងបណ្តុំស្រៈទេ ដូច្នេះមិនចាំបាច់មាន ZWNJ
                        Return ""

                    End If

                Else

                    '                            ENG: The shifter is not Muusikatoan
                    '                            KHM: សញ្ញាប្តូរមិនមែនជាមូសិកទន្តទេ
                    Return ""

                End If

            Else

                '                ENG: The shifter does not exist so there is no need for the ZWNJ
                '                KHM: គ្មានសញ្ញាប្តូរទេ ដូច្នេះមិនចាំបាច់មាន ZWNJ
                Return ""

            End If

        Catch ex As Exception

            '                ENG: The process of identifying the non-joiner is failed so throw an exception
            '                KHM: ដំណើរការកំណត់តួអក្សរមិនភ្ជាប់បានបរាជ័យ ដូច្នេះបោះកំហុស
            Throw New Exception(ex.Message)

        End Try
    End Function

End Class
