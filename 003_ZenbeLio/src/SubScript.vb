''' <summary>
''' Base for subscripts. Its render body is empty, so it returns 0 unless a subclass overrides
''' it.
''' </summary>
Public MustInherit Class SubScript
    Inherits KhmerScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    ''' <param name="coreBuffer">It must be an array of core type of this method.</param>
    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long

    End Function

End Class
