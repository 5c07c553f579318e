' Office stand-in: the shared Office library's enumerations (Microsoft.Office.Core) that the
' converters name.
Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
        msoCTrue = 1
        msoTriStateMixed = -2
    End Enum

    Public Enum MsoShapeType
        msoGroup = 6
    End Enum
End Namespace
