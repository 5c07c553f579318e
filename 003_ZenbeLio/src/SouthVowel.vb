''' <summary>
''' Renders a dependent vowel placed below the base. State -1 means direct output, so the code is
''' appended as a character and the index moves on by one. In other states, a row of terminatorGraph
''' that forbids SV after currentState ends the match and leaves index unchanged. So does an
''' occupied SOUTH_VOWEL slot in vowelBuffer. Otherwise the vowel claims that slot, switches
''' currentState to SV and returns index + 1.
''' </summary>
Public Class SouthVowel
    Inherits DependentVowel

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    ''' <param name="vowelBuffer">It must be an array of dependent vowel type of this method.</param>
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long

        Dim nextIndex As Long = 0

        Try

            If currentState = -1 Then
                output &= ChrW(MyBase.khmerUnicode)

                nextIndex = index + 1

            ElseIf Me.isTerminator(terminatorGraph, currentState) Then
                nextIndex = index

            Else
                If vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) Is Nothing Then
                    vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) = Me
                    nextIndex = index + 1
                    currentState = TerminatorGraphInfo.SV
                Else
                    nextIndex = index
                End If


            End If

            Return nextIndex
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean

        Try
            If terminatorGraph(currentState, TerminatorGraphInfo.SV) Then
                Return False

            End If

            Return True

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
