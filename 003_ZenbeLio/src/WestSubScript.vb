''' <summary>
''' Puts a west subscript into the SUB_SCRIPT2 slot of the cluster being built. render stores it and
''' returns index + 1 when no state is set yet (-1), or when terminatorGraph allows the move from
''' the current state to WSS and the slot is still free. Otherwise it returns index unchanged, so
''' the character is not consumed here.
''' </summary>
Public Class WestSubScript
    Inherits SubScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, _
     ByRef vowelBuffer() As KhmerScript, _
     ByRef output As String, ByRef currentState As Integer, _
     ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Try

            If (currentState <> -1) Then
                If isTerminator(terminatorGraph, currentState) Then

                    Return index

                ElseIf coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) _
                 IsNot Nothing Then

                    Return index

                End If
            End If

            coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) = Me
            currentState = TerminatorGraphInfo.WSS

            Return index + 1

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This inverts the graph entry: a missing edge from the current state into WSS counts as a
    ''' terminator.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, _
     ByVal currentState As Integer) As Boolean
        Try
            If terminatorGraph(currentState, TerminatorGraphInfo.WSS) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
