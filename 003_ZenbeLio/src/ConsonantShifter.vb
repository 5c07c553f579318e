''' <summary>
''' ENG1: This class is an inheritor of the KhmerScript class
''' KHM1: ថ្នាក់នេះទទួលមរតកពីថ្នាក់ KhmerScript
''' </summary>
Public Class ConsonantShifter
    Inherits KhmerScript

    ''' <summary>
    ''' ENG1: This function is the Constructor of the class
    ''' KHM1: អនុគមន៍នេះជាអ្នកបង្កើត (Constructor) របស់ថ្នាក់
    ''' </summary>
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    ''' <summary>
    ''' ENG1: This function is used to render the consonant shifter in the core buffer
    ''' KHM1: អនុគមន៍នេះត្រូវបានប្រើដើម្បីដាក់សញ្ញាប្តូរព្យញ្ជនៈចូលក្នុងបណ្តុំស្នូល
    ''' </summary>
    Public Overrides Function render(ByRef coreBuffer As KhmerScript(), ByRef vowelBuffer As KhmerScript(), ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph As Boolean(,)) As Long
        ' With currentState = -1, the shifter skips the core buffer and the graph check and goes
        ' straight to output. currentState stays -1, so a following shifter is appended the same
        ' way.
        Try

            '                                                                ENG: Check whether there is no current state
            '                                                                KHM: ពិនិត្យមើលថាតើគ្មានស្ថានភាពបច្ចុប្បន្នឬទេ
            If currentState = -1 Then

                '                                            ENG: There is no current state so directly record the consonant shifter into the output

                '                                            ENG: Append the core code of the Consonant Shifter (this) into the output
                '                                            KHM: គ្មានស្ថានភាពបច្ចុប្បន្នទេ ដូច្នេះបន្ថែមលេខកូដរបស់សញ្ញាប្តូរព្យញ្ជនៈនេះទៅក្នុងលទ្ធផលដោយផ្ទាល់
                output = output & ChrW(Me.khmerUnicode)

                '                                            ENG: Return the next index
                '                                            KHM: ត្រឡប់សន្ទស្សន៍បន្ទាប់
                Return index + 1

            Else

                '                                                                        ENG: If the current state is terminator, return the same index
                '                                                                        KHM: ប្រសិនបើស្ថានភាពបច្ចុប្បន្នជាចំណុចបញ្ចប់ ត្រឡប់សន្ទស្សន៍ដដែល
                If isTerminator(terminatorGraph, currentState) Then
                    Return index

                End If

                '                                                                    ENG: If the Consonant Shifter is already in the core buffer, return the same index
                '                                                                    KHM: ប្រសិនបើសញ្ញាប្តូរព្យញ្ជនៈមាននៅក្នុងបណ្តុំស្នូលរួចហើយ ត្រឡប់សន្ទស្សន៍ដដែល
                If coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) IsNot Nothing Then
                    ' Only one shifter fits per cluster, so a second one is left unconsumed even
                    ' when the graph allows the CS transition.
                    Return index

                End If

                '                                                    ENG: The Consonant Shifter is not found in the core buffer so put the Consonant Shifter (this) into the core buffer and return the next index
                '                                                    KHM: សញ្ញាប្តូរព្យញ្ជនៈមិនមាននៅក្នុងបណ្តុំស្នូលទេ ដូច្នេះដាក់វាចូលក្នុងបណ្តុំស្នូល ហើយត្រឡប់សន្ទស្សន៍បន្ទាប់
                coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) = Me
                ' currentState is not advanced to CS here, unlike Consonant.render, which sets C.
                ' The next character is checked from the state held before this shifter.
                Return index + 1
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' A True cell at terminatorGraph(currentState, CS) means a shifter may follow the current
    ''' state, and every other cell counts as a terminator. A state outside the graph's rows throws.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph As Boolean(,), ByVal currentState As Integer) As Boolean
        Try
            If terminatorGraph(currentState, TerminatorGraphInfo.CS) = True Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try

    End Function
End Class
