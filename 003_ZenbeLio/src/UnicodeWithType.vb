''' <summary>
''' Pairs a mapped character code with the script-type byte the parser branches on.
''' </summary>
Public Class UnicodeWithType

    Public code As Integer
    Public type As Byte

    Public Sub New(ByVal code As Integer, ByVal type As Byte)

        Me.code = code
        Me.type = type

    End Sub

End Class
