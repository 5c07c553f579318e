''' <summary>
''' Renders a south subscript. In state -1 it writes COEUNG followed by its own code, so the
''' subscript is output as the sign plus the base character, and it advances by one. In any other
''' state it consumes itself only when terminatorGraph allows a move from currentState to SSS and
''' the first subscript slot of coreBuffer is empty. It then fills that slot, moves the state to SSS
''' and returns index + 1. Otherwise index comes back unchanged.
''' </summary>
Public Class SouthSubscript
    Inherits SubScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    ''' <param name="coreBuffer">It must be an array of core type of this method.</param>
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long

        Dim nextIndex As Long = 0

        Try

            If currentState = -1 Then
                output &= (ChrW(VariousSignSet.COEUNG) & ChrW(MyBase.khmerUnicode))
                nextIndex = index + 1

            ElseIf Me.isTerminator(terminatorGraph, currentState) Then
                nextIndex = index

            Else
                If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) Is Nothing Then
                    coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) = Me
                    currentState = TerminatorGraphInfo.SSS
                    nextIndex = index + 1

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
            If terminatorGraph(currentState, TerminatorGraphInfo.SSS) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
