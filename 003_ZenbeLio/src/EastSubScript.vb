''' <summary>
''' Subscript that fills the second subscript slot of the core buffer and moves the syllable to
''' state ESS.
''' </summary>
Public Class EastSubScript
     Inherits SubScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    ''' <param name="coreBuffer">It must be an array of core type</param>
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef voewlBuffer As KhmerScript(), ByRef output As String, ByRef currentState As Integer, ByVal index As Int64, ByVal terminatorGraph(,) As Boolean) As Int64

        Dim nextIndex As Int64 = 0

        Try

            ' With no open syllable the subscript is written at once, COEUNG first, then its
            ' own code.
            If currentState = -1 Then
                output &= ChrW(VariousSignSet.COEUNG) & ChrW(MyBase.khmerUnicode)
                Return index + 1
            ElseIf Me.isTerminator(terminatorGraph, currentState) Then
                Return index
            ElseIf coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) Is Nothing Then
                coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) = Me
                currentState = TerminatorGraphInfo.ESS
                Return index + 1

            End If

            Return index

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' True when the graph forbids ESS after currentState; currentState must be a valid row,
    ''' never -1.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean

        Try
            If (terminatorGraph(currentState, TerminatorGraphInfo.ESS)) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
