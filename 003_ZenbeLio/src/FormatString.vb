''' <summary>
''' Holds a sentence together with the name of the font it is written in. The constructor sets both
''' values; the parameterless form sets both to empty strings.
''' </summary>
Public Class FormatString
    'The sentence variable contains the sentence to be formated
    Private _sentence As String
    Private _fontName As String

    'The constructor method
    Public Sub New(ByVal sentence_ As String, ByVal fontName_ As String)
        _sentence = sentence_
        _fontName = fontName_
    End Sub
    Public Sub New()
        _sentence = ""
        _fontName = ""
    End Sub

    ''' <summary>
    ''' Copies the whole sentence into an array on each call and returns one character. An index
    ''' outside the sentence throws IndexOutOfRangeException.
    ''' </summary>
    Public Function getCharacter(ByVal index As Integer) As Char
        Dim tempCharArray() As Char
        tempCharArray = _sentence.ToCharArray
        Return tempCharArray(index)
    End Function

    Public Property sentence() As String
        Get
            Return _sentence
        End Get
        Set(ByVal Value As String)
            _sentence = Value
        End Set
    End Property
    Public Property fontName() As String
        Get
            Return _fontName
        End Get
        Set(ByVal Value As String)
            _fontName = Value
        End Set
    End Property
End Class
