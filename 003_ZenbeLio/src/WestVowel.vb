''' <summary>
''' Holds a west dependent vowel while a cluster is rendered and builds the combined vowel text it
''' forms with the other buffered vowels. render fills the WEST_VOWEL slot and returns index + 1
''' when no state is set yet, or when terminatorGraph allows a move to WV and the slot is empty.
''' Otherwise it returns index so the character is not consumed. combineWith reads the filled buffer
''' and requires the WEST_VOWEL slot to be set.
''' </summary>
Public Class WestVowel
    Inherits DependentVowel

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, _
     ByRef vowelBuffer() As KhmerScript, _
     ByRef output As String, ByRef currentState As Integer, _
     ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Dim i As Long = 0

        Try
            ' State -1 means nothing has been placed yet, so the vowel is taken without checking
            ' the graph.
            If currentState = -1 Then

                vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) = Me
                currentState = TerminatorGraphInfo.WV
                i = index + 1

            ElseIf isTerminator(terminatorGraph, currentState) Then

                i = index

            ElseIf vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) _
             Is Nothing Then

                vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) = Me
                i = index + 1
                currentState = TerminatorGraphInfo.WV

            Else

                i = index

            End If

            Return i

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only SRAK_E combines, and SRAK_E itself never appears in the result. With SRAK_II on top,
    ''' the result is SRAK_OE followed by any east and south vowel, and the SRAK_II is absorbed.
    ''' With an east vowel, SRAK_AA becomes SRAK_OO while SRAK_YA, SRAK_IE and SRAK_AU stay, and
    ''' then south and north are appended. Any other case returns an empty string. Example: SRAK_E
    ''' with only SRAK_AA gives the single character SRAK_OO.
    ''' </summary>
    Function combineWith(ByRef vowelBuffer() As KhmerScript) As String
        Dim code As Integer
        Dim combined As String = ""

        Try

            If vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL).khmerUnicode _
             <> DependentVowelSignSet.SRAK_E Then
                combined = ""

            ElseIf _
             (vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) IsNot Nothing) _
             AndAlso _
             vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) _
             .khmerUnicode _
             = DependentVowelSignSet.SRAK_II Then

                combined = _
                 ChrW(DependentVowelSignSet.SRAK_OE)

                If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) _
                 Is Nothing = False Then combined += ChrW( _
                 vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) _
                 .khmerUnicode)

                If vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) _
                 Is Nothing = False Then combined += ChrW( _
                 vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) _
                 .khmerUnicode)

            Else

                If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) _
                 Is Nothing = False Then
                    code = vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) _
                     .khmerUnicode

                    If code = DependentVowelSignSet.SRAK_YA Then

                        combined = ChrW(DependentVowelSignSet.SRAK_YA)

                    ElseIf code = DependentVowelSignSet.SRAK_IE Then

                        combined = ChrW(DependentVowelSignSet.SRAK_IE)

                    ElseIf code = DependentVowelSignSet.SRAK_AA Then

                        combined = ChrW(DependentVowelSignSet.SRAK_OO)

                    ElseIf code = DependentVowelSignSet.SRAK_AU Then

                        combined = ChrW(DependentVowelSignSet.SRAK_AU)

                    Else

                        Return ""

                    End If

                    If vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) _
                     Is Nothing = False Then combined += ChrW( _
                     vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) _
                     .khmerUnicode)

                    If vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) _
                     Is Nothing = False Then combined += ChrW( _
                     vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) _
                     .khmerUnicode)

                Else
                    combined = ""
                End If

            End If

            Return combined

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' True when the graph has no edge from the current state into WV.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, _
     ByVal currentState As Integer) As Boolean
        Try
            If terminatorGraph(currentState, TerminatorGraphInfo.WV) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
