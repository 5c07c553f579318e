Imports Microsoft.Office.Interop
Imports Microsoft.Office
Imports System.Reflection
Imports System.Text.RegularExpressions


Public Module Component

    Public ConvertToUnicode As ZenbeLio.ConversionController
    Public myPublisher As Publisher.Application
    Public myDocument As Publisher.Document
    Public Browse_Status As Boolean
    Public hasActiveApplication As Boolean
    Public hasActiveDocument As Boolean
    Public Terminate As Boolean

    Public Sub Convert(ByRef m As Automation)
        Dim txtToConvert, cString, TwosString, ConvertedString As String
        Dim noOfStory As Integer
        Dim noOfLink As Integer
        Dim NoOfShape As Integer
        Dim i, j As Integer

        Dim index As Integer = GetIndexOf(m.txtBrowse.Text.ToString())

        myDocument = myPublisher.Documents.Item(index)
        noOfStory = myDocument.Stories.Count


        For i = 1 To noOfStory
            ' Progress runs 12, 14, 16 and so on, one step per story, against a Maximum of 1000.
            ' It stays in range for up to 495 stories.
            m.PBar.Value = 10 + (i * 2)

            ' Terminate is read only here, so a stop request takes effect at the next story
            ' boundary. Words already rewritten stay rewritten.
            If Terminate Then Exit Sub

            NoOfShape = myDocument.Stories.Item(i).Shapes.Count

            For k As Integer = 1 To NoOfShape
                noOfLink = myDocument.Stories.Item(i).Shapes.Item(k).TextFrame2.TextRange.Words.Count

                For j = 1 To noOfLink
                    txtToConvert = myDocument.Stories.Item(i).Shapes.Item(k).TextFrame2.TextRange.Words.Item(j).Text()
                    If txtToConvert.Length > 4 Then

                        ' Only the first four characters go through the converter, and the rest is
                        ' appended unchanged. For a six-character word "abcdef", the result is
                        ' convert("abcd") + "ef".
                        cString = txtToConvert.Substring(0, 4).ToString()
                        TwosString = txtToConvert.Substring(4, txtToConvert.Length - 4).ToString()

                        ConvertedString = ConvertToUnicode.convert(cString).ToString() + TwosString

                        myDocument.Stories.Item(i).Shapes.Item(k).TextFrame2.TextRange.Words.Item(j).Text = ConvertedString
                    Else
                        ' Words of four characters or fewer are converted whole.
                        ConvertedString = ConvertToUnicode.convert(txtToConvert)
                        myDocument.Stories.Item(i).Shapes.Item(k).TextFrame2.TextRange.Words.Item(j).Text = ConvertedString
                    End If

                Next
            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the open document whose FullName exactly equals path, or 0
    ''' when none does.
    ''' </summary>
    Public Function GetIndexOf(ByVal path As String) As Integer
        Dim i, count As Integer

        count = myPublisher.Documents.Count()

        For i = 1 To count
            If myPublisher.Documents.Item(i).FullName.ToString() = path Then GetIndexOf = i : Exit Function
        Next
    End Function

    ''' <summary>
    ''' Returns True when an open document's FullName exactly equals path, otherwise False.
    ''' </summary>
    Public Function ExistsDocument(ByVal path As String) As Boolean
        Dim i As Integer
        Dim count As Integer

        count = myPublisher.Documents.Count()

        For i = 1 To count
            If myPublisher.Documents.Item(i).FullName.ToString() = path Then ExistsDocument = True : Exit Function
        Next
    End Function

    Public Function CheckInInlines(ByVal jumpString As String) As Boolean
        Dim myPattern As String
        myPattern = "\pict\picbmp\picw\pich"
        Return Regex.IsMatch(jumpString, myPattern)
    End Function

End Module
