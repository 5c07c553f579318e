''' <summary>
''' Renders a various sign. In state -1 it appends its own code as a character and advances.
''' Otherwise, when terminatorGraph allows VS after currentState and the VARIOUS_SIGN slot of
''' vowelBuffer is empty, it fills the slot and advances. Unlike the vowel and subscript classes, it
''' leaves currentState as it was. A disallowed move or an occupied slot returns index unchanged.
''' </summary>
Public Class VariousSign
    Inherits KhmerScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Int64, ByVal terminatorGraph(,) As Boolean) As Int64

        Dim nextIndex As Int64 = 0

        Try

            If currentState = -1 Then
                output &= ChrW(MyBase.khmerUnicode)
                Return index + 1

            ElseIf Me.isTerminator(terminatorGraph, currentState) Then
                Return index

            ElseIf vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) Is Nothing Then
                vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) = Me
                Return index + 1

            End If

            Return index
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    Private Function isTerminator(ByVal terminatorGraph(,) As Boolean, ByVal currentState As Integer) As Boolean

        Try
            If terminatorGraph(currentState, TerminatorGraphInfo.VS) Then
                Return False
            End If

            Return True
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
