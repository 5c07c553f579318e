''' <summary>The class is a group of special script unicode (12288-12319).</summary>
Public Class SpecialScriptSet

    ''' <summary>12288 - mathematics special sign (for consonant muusikatoan unicode only)</summary>
    Public Shared LOW_BOUND As Integer = 12288
    ''' <summary>
    ''' Codes from 12288 lie outside the Khmer block; only KHA_NYO_AM, GIVE and ILLEGAL_LYY
    ''' produce output in SpecialScript. These are Shared fields, not constants, so assigning
    ''' one changes every comparison against it.
    ''' </summary>
    Public Shared KHA_NYO_AM As Integer = 12288
    Public Shared SRAK_I_TOANDAKHIAT As Integer = 12289
    Public Shared GIVE As Integer = 12290
    Public Shared BA_AU As Integer = 12291
    Public Shared BA_AA As Integer = 12292
    Public Shared SRAK_AM As Integer = 12293
    Public Shared SRAK_AA_REAHMUK As Integer = 12294
    Public Shared ILLEGAL_LYY As Integer = 12295
    Public Shared ILLEGAL_NYO As Integer = 12296

    ''' <summary>12305 - consonant muusikatoan</summary>
    Public Shared MO_MUSIKATOAN As Integer = 12305
    Public Shared NGO_MUSIKATOAN As Integer = 12306
    Public Shared NYO_MUSIKATOAN As Integer = 12307
    Public Shared YO_MUSIKATOAN As Integer = 12308
    Public Shared RO_MUSIKATOAN As Integer = 12309
    Public Shared BA_MUSIKATOAN As Integer = 12310
    Public Shared SRAK_OM As Integer = 12311
    Public Shared BA_MUSIKATOAN_AU As Integer = 12312
    Public Shared RO_KER As Integer = 12313

End Class
