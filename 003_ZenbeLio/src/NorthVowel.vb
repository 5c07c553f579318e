''' <summary>
''' Renders a dependent vowel that sits in the north slot. In state -1 it writes its code as a
''' character straight to output and advances by one. Otherwise it checks terminatorGraph for a move
''' from currentState to NV. If the move is not allowed, or the north slot of vowelBuffer is already
''' filled, it returns index unchanged so the vowel is not consumed. If the move is allowed and the
''' slot is free, it stores itself there, sets currentState to NV and returns index + 1.
''' </summary>
Public Class NorthVowel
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
                If vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) Is Nothing Then
                    vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) = Me
                    nextIndex = index + 1
                    currentState = TerminatorGraphInfo.NV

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
            If (terminatorGraph(currentState, TerminatorGraphInfo.NV)) Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
