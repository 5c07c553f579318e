''' <summary>
''' Pairs the text to convert with the name of its legacy font.
''' </summary>
Public Class FormatString
    'The sentence variable contains the sentence to be formated
    Private stence As String
    Private fN As String

    'The constructor method
    Public Sub New(ByVal sentence_ As String, ByVal fontName_ As String)
        stence = sentence_
        fN = fontName_
    End Sub
    Public Sub New()
        stence = ""
        fN = ""
    End Sub

    ''' <summary>
    ''' The whole string is copied on every call. An index outside 0 to length - 1 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function getCharacter(ByVal index As Integer) As Char
        Dim tempCharArray() As Char
        tempCharArray = stence.ToCharArray
        Return tempCharArray(index)
    End Function

    Public Property sentence() As String
        Get
            Return stence
        End Get
        Set(ByVal Value As String)
            stence = Value
        End Set
    End Property
    Public Property fontName() As String
        Get
            Return fN
        End Get
        Set(ByVal Value As String)
            fN = Value
        End Set
    End Property
End Class
