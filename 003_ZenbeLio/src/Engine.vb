''' <summary>
''' Loads a text mapping from legacy font character codes to a Unicode code and script type, then
''' answers lookups against it. The constructor calls checkHeader first, which scans the file for
''' the author marker line. Only after that does it reopen the file and fill the shared dictionary
''' that both getUnicode overloads read. Codes below 32 bypass the dictionary.
''' </summary>
Public Class Engine

    Protected dico As FontDictionary

    Const asteriskCode As Integer = 42
    Const independentType As Byte = 3

    Public Sub New(ByVal fileName As String)
        Dim file As IO.StreamReader = Nothing
        Try
            dico = New FontDictionary
            ' The file is read twice: once by checkHeader, which closes its own reader, and again
            ' here to parse the data. A file without the marker line is rejected before any entry
            ' is added.
            If checkHeader(fileName) Then
                file = IO.File.OpenText(fileName)
                Dim Line As String = ""
                Dim fontCode As Integer = 0
                Dim unicodeValue As Integer = 0
                Dim eType As Byte = 0
                Dim uniTypePair As UnicodeWithType
                While Not Line Is Nothing
                    Line = file.ReadLine
                    ' ReadLine returns Nothing at end of file, and VB's Trim gives "" for it, so the
                    ' last read, like a blank line, takes Continue While and the loop then ends.
                    If Trim(Line) = "" OrElse Line.Substring(0, 1) = "#" Then
                        Continue While
                    Else
                        Line = Trim(Line)
                        ' Each trimmed data line is read by fixed columns: four hex digits of font
                        ' code, one separator, four hex digits of Unicode, one separator, one hex
                        ' type digit. For example "00A5 17A7 3" stores key 165 with (&H17A7, 3). A
                        ' shorter line, or non-hex text, makes Substring or CInt throw.
                        fontCode = CInt("&H" & Line.Substring(0, 4))
                        unicodeValue = CInt("&H" & Line.Substring(5, 4))
                        eType = CByte("&H" & Line.Substring(10, 1))
                        uniTypePair = New UnicodeWithType(unicodeValue, eType)
                        dico.Add(fontCode, uniTypePair)
                    End If
                End While

            Else
                Throw New Exception("NOT TALRITEC FILE : The file < " + fileName + "> might have been changed. Please check again!!!")
            End If

        Catch ex As Exception
            ' Every failure, including the header rejection, is rethrown as a plain Exception
            ' carrying only the original message.
            Throw New Exception(ex.Message)
        Finally
            If file IsNot Nothing Then file.Close()
        End Try
    End Sub
    Public Function getUnicode(ByVal index As Integer) As UnicodeWithType
        Try
            ' For example, a code of 9 comes back as (9, 3), and a code of 200 with no entry comes
            ' back as (42, 3), the asterisk.
            If (index >= 32) Then 'Khmer character index
                If dico.Contains(index) Then
                    Return dico(index)
                Else
                    'Not in the dictionary
                    Return New UnicodeWithType(asteriskCode, independentType)
                End If
            Else
                'normal character index
                Return New UnicodeWithType(index, independentType)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The engines read the text a character at a time; the character's code is looked up.
    ''' </summary>
    Public Function getUnicode(ByVal character As Char) As UnicodeWithType
        ' AscW gives the UTF-16 code of the character, so this is the integer lookup applied to
        ' that code.
        Return getUnicode(AscW(character))
    End Function

    Public Function checkHeader(ByVal fileName As String) As Boolean
        Dim Line As String = ""
        Try

            Dim file As IO.StreamReader = IO.File.OpenText(fileName)

            While Not Line Is Nothing
                Line = file.ReadLine
                ' The loop stops on the first line whose trimmed text equals the marker, or when
                ' ReadLine returns Nothing at end of file. Line therefore keeps whichever of these
                ' ended the scan.
                If Line <> vbNullString AndAlso Line <> "" AndAlso Line.Trim = "# Author : PAN Localization Cambodia" Then
                    Exit While
                End If
            End While
            file.Close()

            If Line <> vbNullString AndAlso Line <> "" AndAlso Line.Trim = "# Author : PAN Localization Cambodia" Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
