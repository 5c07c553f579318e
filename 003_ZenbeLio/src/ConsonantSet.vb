''' <summary>
''' ENG1: - This class holds the list of Khmer consonants in a constant number
''' ENG2: - These numbers are used in order to identify the consonant in the group
''' KHM1: - ថ្នាក់នេះរក្សាបញ្ជីនៃព្យញ្ជនៈខ្មែរជាលេខថេរ
''' KHM2: - ចំនួនទាំងនេះត្រូវបានប្រើដើម្បីកំណត់អត្តសញ្ញាណព្យញ្ជនៈក្នុងក្រុម
''' </summary>
Public Class ConsonantSet
    ''' <summary>
    ''' Consonant codes run as consecutive integers from 6016 (KA) to 6050 (QA), one per name, 35 in
    ''' all. identifyConsonantGroup compares against these shared fields.
    ''' </summary>
    Public Shared KA As Integer = 6016
    Public Shared KHA As Integer = 6017
    Public Shared KO As Integer = 6018
    Public Shared KHO As Integer = 6019
    Public Shared NGO As Integer = 6020
    Public Shared CA As Integer = 6021
    Public Shared CHA As Integer = 6022
    Public Shared CO As Integer = 6023
    Public Shared CHO As Integer = 6024
    Public Shared NYO As Integer = 6025
    Public Shared DA As Integer = 6026
    Public Shared TTHA As Integer = 6027
    Public Shared DO_ As Integer = 6028
    Public Shared TTHO As Integer = 6029
    Public Shared NNO As Integer = 6030
    Public Shared TA As Integer = 6031
    Public Shared THA As Integer = 6032
    Public Shared TO_ As Integer = 6033
    Public Shared THO As Integer = 6034
    Public Shared NO As Integer = 6035
    Public Shared BA As Integer = 6036
    Public Shared PHA As Integer = 6037
    Public Shared PO As Integer = 6038
    Public Shared PHO As Integer = 6039
    Public Shared MO As Integer = 6040
    Public Shared YO As Integer = 6041
    Public Shared RO As Integer = 6042
    Public Shared LO As Integer = 6043
    Public Shared VO_ As Integer = 6044
    Public Shared SHA As Integer = 6045
    Public Shared SSO As Integer = 6046
    Public Shared SA As Integer = 6047
    Public Shared HA As Integer = 6048
    Public Shared LA As Integer = 6049
    Public Shared QA As Integer = 6050

    ''' <summary>
    ''' ENG1: This function is used to identify the consonant group according to the number
    ''' KHM1: អនុគមន៍នេះត្រូវបានប្រើដើម្បីកំណត់អត្តសញ្ញាណក្រុមព្យញ្ជនៈតាមលេខ
    ''' </summary>
    Public Shared Function identifyConsonantGroup(ByVal uni As Integer) As Byte
        ' Zero is the default group, so any code not listed below returns 0, including values
        ' outside 6016 to 6050.
        Dim group As Byte = 0
        Try
            ' Each Case compares uni against the current value of a shared field at run time. The
            ' first match wins, and each code is listed only once.
            Select Case uni


                '                                    ENG: Triisap consonants
                '                                    KHM: ព្យញ្ជនៈត្រីសព្ទ
                Case SA
                    ' Only SA, HA and QA fall in the Triisap group. For example, uni = 6048 (HA)
                    ' returns CONSONANT_TRIISAP.
                    group = KhmerScriptSet.CONSONANT_TRIISAP
                Case HA
                    group = KhmerScriptSet.CONSONANT_TRIISAP
                Case QA
                    group = KhmerScriptSet.CONSONANT_TRIISAP

                    '                    ENG: Muusikatoan consonants
                    '                    KHM: ព្យញ្ជនៈមូសិកទន្ត
                Case NGO
                    ' Nine codes (NGO, NYO, NO, BA, MO, YO, RO, LO, VO_) fall in the Muusikatoan
                    ' group.
                    group = KhmerScriptSet.CONSONANT_MUUSIKATOAN
                Case NYO
                    group = KhmerScriptSet.CONSONANT_MUUSIKATOAN
                Case NO
                    group = KhmerScriptSet.CONSONANT_MUUSIKATOAN
                Case BA
                    group = KhmerScriptSet.CONSONANT_MUUSIKATOAN
                Case MO
                    group = KhmerScriptSet.CONSONANT_MUUSIKATOAN
                Case YO
                    group = KhmerScriptSet.CONSONANT_MUUSIKATOAN
                Case RO
                    group = KhmerScriptSet.CONSONANT_MUUSIKATOAN
                Case LO
                    group = KhmerScriptSet.CONSONANT_MUUSIKATOAN
                Case VO_
                    group = KhmerScriptSet.CONSONANT_MUUSIKATOAN
                ' The other 23 consonants land here. For example, 6016 (KA) returns 0, the same
                ' result as a non-consonant value.
                Case Else
                    group = 0
            End Select


            Return group

        Catch ex As Exception
            ' Rethrowing as a plain Exception keeps only the message, so the original exception
            ' type and stack trace are not passed on.
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
