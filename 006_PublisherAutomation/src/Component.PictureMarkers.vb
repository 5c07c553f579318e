Imports Microsoft.Office.Interop
Imports Microsoft.Office
Imports System.Reflection
Imports System.Text.RegularExpressions


Partial Public Module Component

    Public Function CheckInInlines(ByVal rtfText As String) As Boolean
        Dim myPattern As String
        ' Doubling each backslash makes the regex match literal backslashes, so only these four
        ' RTF control words written back to back match.
        myPattern = "\\pict\\picbmp\\picw\\pich"
        Return Regex.IsMatch(rtfText, myPattern)
    End Function

End Module
