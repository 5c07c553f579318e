''' <summary>
''' A script element that renders as itself, with no placement rules.
''' </summary>
Public Class IndependentScript
    Inherits KhmerScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As ZenbeLio.KhmerScript, ByRef vowelBuffer() As ZenbeLio.KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long
        Try
            ' Output is written and the index advanced only in state -1. In any other state the
            ' same index is returned and output is unchanged.
            If currentState = -1 Then
                output = output & ChrW(khmerUnicode)
                Return index + 1
            Else
                Return index
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
