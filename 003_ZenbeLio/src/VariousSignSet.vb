''' <summary>
''' Holds the Khmer various-sign codes as Shared Integer fields. The parser compares them with
''' UnicodeWithType.code, and the renderers turn them into text with ChrW. They are fields rather
''' than constants, so assigning one changes it for every user in the process.
''' </summary>
Public Class VariousSignSet

    Public Shared NIKAHIT As Integer = 6086
    Public Shared REAHMUK As Integer = 6087
    Public Shared YUUKALEAPINTU As Integer = 6088
    Public Shared BANTOC As Integer = 6091
    Public Shared ROBAT As Integer = 6092
    Public Shared TOANDAKHIAT As Integer = 6093
    Public Shared KAKABAT As Integer = 6094
    Public Shared AHSDA As Integer = 6095
    Public Shared SANNYA As Integer = 6096
    Public Shared VIRIAM As Integer = 6097
    Public Shared COEUNG As Integer = 6098
    Public Shared BATHAMASAT As Integer = 6099
    Public Shared KHAN As Integer = 6100
    Public Shared BARIYOOSAN As Integer = 6101
    Public Shared CAMNU_PII_KUUK As Integer = 6102
    Public Shared LEK_TOO As Integer = 6103
    Public Shared BEYYAL As Integer = 6104
    Public Shared MUAN As Integer = 6105
    Public Shared KOOMUUT As Integer = 6106

End Class
