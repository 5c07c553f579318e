Imports Microsoft.Office.Interop
Imports Microsoft.Office
Imports System.Reflection
Imports System.Text.RegularExpressions


Partial Public Module Component

    Public Function CheckInInlines(ByVal jumpString As String) As Boolean
        Dim myPattern As String
        myPattern = "\\pict\\picbmp\\picw\\pich"
        Return Regex.IsMatch(jumpString, myPattern)
    End Function

End Module
