''' <summary>
''' Type tags carried in UnicodeWithType.type; getKhmerScript maps each tag to one element
''' class.
''' </summary>
Public Enum KhmerScriptSet

    CONSONANT = 0
    SPECIAL_SCRIPT = 1
    INDEPENDENT_SCRIPT = 2
    CONSONANT_SHIFTER = 3
    WEST_SUBSCRIPT = 4
    EAST_SUBSCRIPT = 5
    SOUTH_SUBSCRIPT = 6
    WEST_VOWEL = 7
    EAST_VOWEL = 8
    SOUTH_VOWEL = 9
    NORTH_VOWEL = 10
    VARIOUS_SIGN = 11
    CONSONANT_MUUSIKATOAN = 12
    CONSONANT_TRIISAP = 13

End Enum
