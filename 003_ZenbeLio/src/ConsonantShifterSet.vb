''' <summary>
''' ENG1: This class holds the list of Khmer consonant shifters in a constant number
''' KHM1: ថ្នាក់នេះរក្សាបញ្ជីនៃសញ្ញាប្តូរព្យញ្ជនៈខ្មែរជាលេខថេរ
''' </summary>
Public Class ConsonantShifterSet
    ''' <summary>
    ''' These are Unicode code points &amp;H17C9 and &amp;H17CA in the Khmer block.
    ''' </summary>
    Public Shared MUUSIKATOAN As Integer = 6089
    Public Shared TRIISAP As Integer = 6090
End Class
