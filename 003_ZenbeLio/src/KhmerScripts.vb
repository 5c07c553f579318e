''' <summary>
''' Byte codes that classify Khmer characters by role and placement (consonant, subscript or vowel
''' side, signs), plus an abstract base for one character holding its Unicode value. Each subclass
''' must render itself from the core and vowel buffers into the output string, update the shared
''' state, consult the terminator table and return how many cells to advance.
''' </summary>
Public Class KhmerScriptSet


    ' Script set types
    Public Shared CONSONANT As Byte = 1
    Public Shared SPECIAL_SCRIPT As Byte = 2
    Public Shared INDEPENDENT_SCRIPT As Byte = 3
    Public Shared CONSONANT_SHIFTER As Byte = 4
    Public Shared WEST_SUBSCRIPT As Byte = 5
    Public Shared EAST_SUBSCRIPT As Byte = 6
    Public Shared SOUTH_SUBSCRIPT As Byte = 7
    Public Shared WEST_VOWEL As Byte = 8
    Public Shared EAST_VOWEL As Byte = 9
    Public Shared SOUTH_VOWEL As Byte = 10
    Public Shared NORTH_VOWEL As Byte = 11
    Public Shared VARIOUS_SIGN As Byte = 12
    Public Shared CONSONANT_MUUSIKATOAN As Byte = 14
    Public Shared CONSONANT_TRIISAP As Byte = 13

End Class

Public MustInherit Class KhmerScript
    '  --------------Property----------------	
    Protected khUnicode As Integer
    ''' <summary>
    ''' The setter does no range check, and subclasses can read or change the protected field
    ''' directly.
    ''' </summary>
    Public Property khmerUnicode() As Integer
        Get
            Return khUnicode
        End Get
        Set(ByVal value As Integer)
            khUnicode = value
        End Set
    End Property


    '----------Public Method to render Khmer Script---------
    Public Sub New(ByVal code As Integer)
        khUnicode = code
    End Sub

    ' Advancement: return the number of advancement cell
    ' so we can advance the pointer
    Public MustOverride Function render(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript, _
                   ByRef output As String, ByRef currentState As Integer, _
                   ByVal index As Long, ByVal terminatorGraph(,) As Boolean) As Long

End Class
