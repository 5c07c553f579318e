''' <summary>
''' ENG1: This class is an inheritor of the KhmerScript class
''' KHM1: ថ្នាក់នេះទទួលមរតកពីថ្នាក់ KhmerScript
''' </summary>
Public Class Consonant
    Inherits KhmerScript

    ''' <summary>
    ''' ENG1: This function is the Constructor of the class
    ''' KHM1: អនុគមន៍នេះជាអ្នកបង្កើត (Constructor) របស់ថ្នាក់
    ''' </summary>
    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    ''' <summary>
    ''' ENG1: This function is used to render the consonant in the core buffer
    ''' KHM1: អនុគមន៍នេះត្រូវបានប្រើដើម្បីដាក់ព្យញ្ជនៈចូលក្នុងបណ្តុំស្នូល
    ''' </summary>
    Public Overrides Function render(ByRef coreBuffer As KhmerScript(), ByRef vowelBuffer As KhmerScript(), ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph As Boolean(,)) As Long

        ' A currentState of -1 means no cluster is open. Both checks below are then skipped, and
        ' the consonant is always taken, overwriting whatever the CONSONANT slot held.
        Try
            'ENG: Check whether the current state is terminator before adding this consonant
            'KHM: ពិនិត្យមើលថាតើស្ថានភាពបច្ចុប្បន្នជាចំណុចបញ្ចប់ឬទេ មុនពេលបន្ថែមព្យញ្ជនៈនេះ
            If currentState <> -1 Then
                ' Returning the unchanged index leaves this character unconsumed. Neither buffer
                ' nor currentState is changed on this path.
                If isTerminator(terminatorGraph, currentState) = True Then

                    '                                       ENG: The current state is terminator so return the same index
                    '                                       KHM: ស្ថានភាពបច្ចុប្បន្នជាចំណុចបញ្ចប់ ដូច្នេះត្រឡប់សន្ទស្សន៍ដដែល
                    Return index
                End If
                ' Only one base consonant fits per cluster, so a second one is left unconsumed
                ' even when the graph allows the transition to C.
                If (coreBuffer(ConversionCoreBufferInfo.CONSONANT) IsNot Nothing) Then

                    '                                                                        ENG: The consonant code is already in the core buffer so return the same index
                    '                                                                        KHM: ព្យញ្ជនៈមាននៅក្នុងបណ្តុំស្នូលរួចហើយ ដូច្នេះត្រឡប់សន្ទស្សន៍ដដែល
                    Return index
                End If
            End If

            '                                                                                        ENG: Put the consonant code into the core buffer
            '                                                                                        KHM: ដាក់ព្យញ្ជនៈនេះចូលក្នុងបណ្តុំស្នូល
            coreBuffer(ConversionCoreBufferInfo.CONSONANT) = Me

            '                                                                                        ENG: Set the current state to C
            '                                                                                        KHM: កំណត់ស្ថានភាពបច្ចុប្បន្នទៅ C
            currentState = TerminatorGraphInfo.C

            '                                                                                        ENG: Return the next index
            '                                                                                        KHM: ត្រឡប់សន្ទស្សន៍បន្ទាប់
            Return index + 1

        Catch ex As Exception

            '                                                                                        ENG: The whole rendering process is failed so throw the exception
            '                                                                                        KHM: ដំណើរការទាំងមូលបានបរាជ័យ ដូច្នេះបោះកំហុស
            Throw New Exception(ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' ENG1: This function is used to combine the core of the Consonant in the core buffer (C + CB)
    ''' KHM1: អនុគមន៍នេះត្រូវបានប្រើដើម្បីផ្សំស្នូលនៃព្យញ្ជនៈក្នុងបណ្តុំស្នូល (C + CB)
    ''' </summary>
    Public Function combineCore(ByVal coreBuffer As KhmerScript()) As String

        ' The base character is taken from Me; coreBuffer(CONSONANT) is never read here.
        Dim result As String = ""
        Dim includedTerminatorCount As Integer = 0

        ' The result is built in fixed order: the base consonant, then COEUNG with the first
        ' subscript, then COEUNG with the second subscript, then the shifter last. For example, KA
        ' (6016) with RO (6042) in SUB_SCRIPT1 and no shifter gives ChrW(6016) & ChrW(COEUNG) &
        ' ChrW(6042). Each subscript slot is checked on its own, so a filled SUB_SCRIPT2 with an
        ' empty SUB_SCRIPT1 still yields one COEUNG pair.
        Try

            '                                                                        ENG: Append the core code of the consonant in the core buffer
            '                                                                        KHM: បន្ថែមលេខកូដរបស់ព្យញ្ជនៈនេះ
            result = ChrW(Me.khmerUnicode)

            '                                                                        ENG: Check whether the first sub-Script is available in the core buffer
            '                                                                        KHM: ពិនិត្យមើលថាតើជើងអក្សរទី 1 មាននៅក្នុងបណ្តុំស្នូលឬទេ
            If (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) IsNot Nothing) Then

                '                                                                                ENG: The subscript is available (1) so append the coeung and the first sub-Script
                '                                                                                KHM: ជើងអក្សរទី 1 មាន ដូច្នេះបន្ថែមសញ្ញាជើង និងជើងអក្សរទី 1
                result += ChrW(VariousSignSet.COEUNG) & ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)

            End If

            '                                                                        ENG: Check whether the second sub-Script is available in the core buffer
            '                                                                        KHM: ពិនិត្យមើលថាតើជើងអក្សរទី 2 មាននៅក្នុងបណ្តុំស្នូលឬទេ
            If (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) IsNot Nothing) Then

                '                                                                                ENG: The subscript is available (2) so append the coeung and the second sub-Script
                '                                                                                KHM: ជើងអក្សរទី 2 មាន ដូច្នេះបន្ថែមសញ្ញាជើង និងជើងអក្សរទី 2
                result += ChrW(VariousSignSet.COEUNG) & ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)

            End If

            '                                                                        ENG: Check whether the Consonant shifter is available in the core buffer
            '                                                                        KHM: ពិនិត្យមើលថាតើសញ្ញាប្តូរព្យញ្ជនៈមាននៅក្នុងបណ្តុំស្នូលឬទេ
            If (coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) IsNot Nothing) Then

                '                                                                                ENG: The Consonant shifter is available so append the Consonant shifter core code
                '                                                                                KHM: សញ្ញាប្តូរព្យញ្ជនៈមាន ដូច្នេះបន្ថែមលេខកូដរបស់វា
                result = result & ChrW(coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER).khmerUnicode)

            End If

            '                                                                        ENG: Return the combined core
            '                                                                        KHM: ត្រឡប់ស្នូលដែលបានផ្សំ
            Return result

        Catch ex As Exception

            '                                                                        ENG: The combining process has failed so throw an exception
            '                                                                        KHM: ដំណើរការផ្សំបានបរាជ័យ ដូច្នេះបោះកំហុស
            Throw New Exception(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' ENG1: This function is used to identify the shifter applied to the Consonant
    ''' ENG2: This particular function will be inherited to the Consonant's Inheritors
    ''' KHM1: អនុគមន៍នេះត្រូវបានប្រើដើម្បីកំណត់សញ្ញាប្តូរដែលអនុវត្តចំពោះព្យញ្ជនៈ
    ''' KHM2: ថ្នាក់ដែលទទួលមរតកពីព្យញ្ជនៈនឹងទទួលអនុគមន៍នេះ
    ''' </summary>
    Public Overridable Function getShifter() As Integer
        ' Plain consonants carry no shifter, and 0 matches neither value in ConsonantShifterSet.
        Return 0
    End Function

    ''' <summary>
    ''' ENG1: This function is used to identify the suitable non-joiner in the zero sign when the consonant shifter is applied
    ''' ENG2: This particular function will be inherited to the Consonant's Inheritors
    ''' KHM1: អនុគមន៍នេះត្រូវបានប្រើដើម្បីកំណត់តួអក្សរមិនភ្ជាប់ដែលសមរម្យ នៅពេលដែលសញ្ញាប្តូរព្យញ្ជនៈត្រូវបានអនុវត្ត
    ''' KHM2: ថ្នាក់ដែលទទួលមរតកពីព្យញ្ជនៈនឹងទទួលអនុគមន៍នេះ
    ''' </summary>
    Public Overridable Function getZeroNonJoiner(ByVal vowelBuffer As KhmerScript(), ByVal shifter As KhmerScript) As String
        ' A base consonant never needs a zero-width non-joiner. The Muusikatoan and Triisap
        ' subclasses override this.
        Return ""
    End Function

    ''' <summary>
    ''' The graph is read as terminatorGraph(fromState, toState), and a True cell means a consonant
    ''' may follow currentState. This returns False only for a True cell in the C column. A
    ''' currentState outside the graph's first dimension throws instead of counting as a terminator.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph As Boolean(,), ByVal currentState As Integer) As Boolean
        Try
            If terminatorGraph(currentState, TerminatorGraphInfo.C) = True Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' The rethrown Exception keeps only the message, so callers see neither the original
            ' exception type nor its stack trace.
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
