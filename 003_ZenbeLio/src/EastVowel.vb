''' <summary>
''' Renders an east-side dependent vowel while building a Khmer syllable, returning the next input
''' index, where an unchanged index means the vowel was not consumed. With state -1 it writes its
''' character straight to output. Otherwise it stores itself in the east-vowel slot of the vowel
''' buffer and moves the state to EV, but only if the terminator graph allows that transition and
''' the slot is still empty.
''' </summary>
Public Class EastVowel
    Inherits DependentVowel

    Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, _
                                     ByRef vowelBuffer() As KhmerScript, _
                                     ByRef output As String, _
                                     ByRef currentState As Integer, _
                                     ByVal index As Long, _
                                     ByVal terminatorGraph(,) As Boolean) As Long

        Dim newIndex As Long = 0

        Try
            ' State -1 means no cluster is being built, so nothing is buffered.
            If (currentState = -1) Then
                output += ChrW(Me.khmerUnicode)
                newIndex = index + 1
            Else
                If (Me.isTerminator(terminatorGraph, currentState)) Then
                    ' The graph forbids EV after the current state, so the index is left
                    ' unchanged.
                    newIndex = index
                Else
                    'Check for an East Vowel violation.
                    If (vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing) Then
                        vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) = Me
                        newIndex = index + 1
                        currentState = TerminatorGraphInfo.EV
                    Else
                        ' A second east vowel in one cluster is not consumed.
                        newIndex = index
                    End If
                End If
            End If

            Return newIndex

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, _
                                  ByVal currentState As Integer) As Boolean

        Try
            ' The row is the current state and the column is EV; true marks an allowed transition,
            ' so it is not a terminator.
            If (terminatorGraph(currentState, TerminatorGraphInfo.EV)) Then Return False
            Return True

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


End Class
