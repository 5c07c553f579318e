''' <summary>The class contains set of Khmer various sign unicode.</summary>
Public Class SignSet

    ''' <summary>
    ''' Same value as IndependentVowelSet.QIH.
    ''' </summary>
    Public Shared AVAKRAHASANYA As Integer = 6108

End Class
