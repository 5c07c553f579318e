Option Explicit On
#Region "CONVERSION"
''' <summary>
''' Holds one decoder per legacy font family plus the terminator graph that scripts consult to
''' decide whether a syllable must close.
''' </summary>
Public Class ConversionController
    Private limonEngine As LimonEngine
    Private abcEngine As ABCEngine
    Private khekEngine As KhekEngine
    Private abcZSEngine As ABCEngine
    Private fkEngine As FKEngine
    Private battSiemEngine As BattSiemEngine
    Private apsaraengine As ApsaraEngine
    Private vorleakEngine As VORLEAKEngine
    ''' <summary>
    ''' Declared (10, 10), so 11 by 11. The file fills columns 0 to 9 of as many rows as it has
    ''' data lines; column 10 and unread rows stay False, and a twelfth data row is out of
    ''' range.
    ''' </summary>
    Private terminatorGraph(10, 10) As Boolean
    Private limonF As String
    Private abcF As String
    Private khekF As String
    Private graphF As String
    Private abcZSF As String
    Private fkFile As String
    Private BattSiemFile As String
    Private apsaraFile As String
    Private vorleakFile As String
    Public iPos As Integer

    ''' <summary>
    ''' Items are rendered in order into a core buffer and a vowel buffer; each time one cannot
    ''' join, the buffered syllable is written out in Unicode order. An empty collection gives
    ''' an empty string.
    ''' </summary>
    Public Function reformKhmerSentence(ByVal khScrArray As Collection) As FormatString


        Dim coreBuffer(ConversionCoreBufferInfo.SIZE - 1) As KhmerScript
        Dim vowelBuffer(ConversionVowelBufferInfo.SIZE - 1) As KhmerScript
        Dim output As String = ""
        Dim currentState As Integer = -1
        Dim index As Long = 1
        Dim jumpTo As Long = 1
        Try
            Call resetBuffers(coreBuffer, vowelBuffer)
            ' The collection is 1-based. Any render result below 1 or past Count ends the
            ' loop. From state -1 an item must return a different index, or the same item is
            ' rendered forever.
            Do While (index <= khScrArray.Count AndAlso index >= 1)
                jumpTo = DirectCast(khScrArray(index), KhmerScript).render(coreBuffer, vowelBuffer, output, currentState, index, terminatorGraph)
                ' render returns the index to continue from. Returning its own index means the
                ' item cannot join the open syllable: the syllable is flushed, the buffers
                ' cleared, state reset to -1, and the same item is rendered again against
                ' empty buffers.
                If (jumpTo = index) Then
                    Call combineBuffers(coreBuffer, vowelBuffer, output)
                    Call resetBuffers(coreBuffer, vowelBuffer)
                    jumpTo = index
                    currentState = -1
                Else
                    index = jumpTo
                End If
            Loop
            ' Running off the end leaves the last syllable in the buffers; only an open
            ' syllable, state other than -1, is flushed here.
            If (currentState <> -1) Then
                Call combineBuffers(coreBuffer, vowelBuffer, output)
                Call resetBuffers(coreBuffer, vowelBuffer)
            End If
            ' The result is always labelled Khmer Kep, whatever the input font.
            Return New FormatString(output, "Khmer Kep")
        Catch ex As Exception
            ' Only the message is carried on; the exception type and stack trace are dropped,
            ' so callers can only catch Exception.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ' 
    '     * This method is to combine to core buffer to become a fully elligible
    '     * khmer sentence
    '     * @param coreBuffer
    '     * @param vowelBuffer
    '     * @param output
    '     - Exception : any error will be managed by the caller
    '     
    Private Sub combineBuffers(ByVal coreBuffer As KhmerScript(), _
     ByVal vowelBuffer As KhmerScript(), ByRef output As String)
        Dim implicitConsonantShifter As String = ""
        Dim vowelBloc As String = ""
        Try
            If (coreBuffer(ConversionCoreBufferInfo.CONSONANT) Is Nothing = False) Then
                ' The consonant slot must hold a Consonant or the DirectCast throws;
                ' combineCore receives the whole core buffer.
                implicitConsonantShifter = DirectCast(coreBuffer(ConversionCoreBufferInfo.CONSONANT), Consonant).combineCore(coreBuffer)
                ' This must run before combineVowelBloc, which may clear the SRAK_U slot;
                ' called afterwards, getZeroNonJoiner would see a different vowel buffer.
                implicitConsonantShifter += catchZeroNonJoiner(coreBuffer, vowelBuffer)
                vowelBloc = combineVowelBloc(coreBuffer, vowelBuffer)
                output = output + implicitConsonantShifter + vowelBloc
            Else
                Dim tempString As String = ""
                'If consonant buffer is empty and sub script is not( that usually
                'grammatically impossible but it is because of the typing ability,
                'we still need to consider this case
                If (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) Is Nothing = False) Then
                    ' Without a base consonant each subscript is written as COEUNG plus its
                    ' code, SUB_SCRIPT1 before SUB_SCRIPT2, and catchZeroNonJoiner is not
                    ' called on this path.
                    output += ChrW(VariousSignSet.COEUNG) + ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
                End If
                If (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) Is Nothing = False) Then
                    output += ChrW(VariousSignSet.COEUNG) + ChrW(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
                End If
                'In addition, we must pay attention to the consonant shifter too
                If (coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) Is Nothing = False) Then
                    output += ChrW(coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER).khmerUnicode)
                End If
                output += combineVowelBloc(coreBuffer, vowelBuffer)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    '  
    '         * For every scheduled core buffer new created, this method will be used
    '         * to be a consonat depending on the type code corresponding as mention below
    '         * @param code:: unicode of the character
    '         * @param type:: type defined in {@link KhmerScriptSet}
    '         * @return a Consonant or NULL if the type is not defined.
    '         - Exception : all error will be captured by the caller
    '         
    Private Function creatConsonant(ByVal code As Integer, ByVal type As Byte) As Consonant
        Try
            ' Type 0 and any type other than the two consonant groups give Nothing.
            If (type <> 0) Then
                If (type = KhmerScriptSet.CONSONANT_TRIISAP) Then
                    Return New ConsonantTriisap(code)
                ElseIf (type = KhmerScriptSet.CONSONANT_MUUSIKATOAN) Then
                    Return New ConsonantMuusikatoan(code)
                End If
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function


    ' 
    '         * When encouter a sub script, there might be a chance that the implicit
    '         * consonant shifter can dissapear or shifted to a consonant in the following
    '         * case: COnsonant_ShiftER can disspear coeung ro (nomaly a consonant shifter
    '         * is required after coeung ro), the rounding is of consonant "mo" shift (double
    '         * "t" type)
    '         * 
    '         * This method is to catch this possibility and return the right string
    '         * @param coreBuffer
    '         * @param vowelBuffer
    '         * @return string of nonejoiner OR shifted version like char_Shifter as mention
    '         * above
    '         - Exception : all error will be captured by the caller
    '         
    Private Function catchZeroNonJoiner(ByVal coreBuffer As KhmerScript(), ByVal vowelBuffer As KhmerScript()) As String
        ' The most deeply stacked filled slot decides: SUB_SCRIPT2, else SUB_SCRIPT1, else
        ' CONSONANT. If that slot's group is 0 the result is empty and lower slots are not
        ' tried.
        Dim substituteConsonant As Consonant = Nothing
        Dim typeOfConsonant As Byte = 0
        Try
            If (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) Is Nothing = False) Then
                typeOfConsonant = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
                If (typeOfConsonant <> 0) Then
                    ' creatConsonant builds only TRIISAP and MUUSIKATOAN and gives Nothing for
                    ' any other group, so a nonzero group here has to be one of those two.
                    substituteConsonant = creatConsonant(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode, _
                     typeOfConsonant)
                    Return substituteConsonant.getZeroNonJoiner(vowelBuffer, coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER))
                End If
                Return ""
            ElseIf (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) Is Nothing = False) Then
                typeOfConsonant = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
                If (typeOfConsonant <> 0) Then
                    substituteConsonant = creatConsonant(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode, _
                     typeOfConsonant)
                    Return substituteConsonant.getZeroNonJoiner(vowelBuffer, coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER))
                End If
                Return ""
            ElseIf (coreBuffer(ConversionCoreBufferInfo.CONSONANT) Is Nothing = False) Then
                typeOfConsonant = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode)
                If (typeOfConsonant <> 0) Then
                    substituteConsonant = creatConsonant(coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode, _
                     typeOfConsonant)
                    Return substituteConsonant.getZeroNonJoiner(vowelBuffer, coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER))
                End If
                Return ""
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    '  
    '         * Depending on the core buffer case, this method will choose a consonant out
    '         * from the coreBuffer with higher-zero case legibility
    '         * @param coreBuffer
    '         * @return a Consonant or NULL if there is no character in the core buffer
    '         * or neighter of the ten assigned consonants exists in coreBuffer
    '         - Exception : all error will be captured by the caller
    '         
    Private Function chooseConsonant(ByVal coreBuffer As KhmerScript()) As Consonant
        ' Same slot priority as catchZeroNonJoiner; a group of 0 in the chosen slot gives
        ' Nothing without trying lower slots.
        Dim typeOfConsonant As Byte = 0
        Try
            If (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) Is Nothing = False) Then
                typeOfConsonant = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
                If (typeOfConsonant <> 0) Then
                    Return creatConsonant(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode, typeOfConsonant)
                End If
                Return Nothing
            ElseIf (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) Is Nothing = False) Then
                typeOfConsonant = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
                If (typeOfConsonant <> 0) Then
                    Return creatConsonant(coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode, typeOfConsonant)
                End If
                Return Nothing
            ElseIf (coreBuffer(ConversionCoreBufferInfo.CONSONANT) Is Nothing = False) Then
                typeOfConsonant = ConsonantSet.identifyConsonantGroup(coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode)
                If (typeOfConsonant <> 0) Then
                    Return creatConsonant(coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode, typeOfConsonant)
                End If
                Return Nothing
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ' 
    '         * This method combine the vowel buffer
    '         * @param coreBuffer
    '         * @param vowelBuffer
    '         * @return shifter if defined plus vowel buffer in a correct order according
    '         * to the type of East vowel; Null string is returned if there is nothing
    '         * in the vowel buffer
    '         - Exception : any error will be captured by the caller
    '         
    Public Function combineVowelBloc(ByVal coreBuffer As KhmerScript(), ByVal vowelBuffer As KhmerScript()) As String
        Dim index As Integer = 0
        Dim vowel As String = ""
        Dim shifter As String = ""
        Dim tmpString As String = ""
        Try
            ' The shifter is worked out before any vowel text because
            ' catchImplicitConsonantShifter may clear the SRAK_U slot, and the vowel text must
            ' be built from the buffer after that change. The caller's vowelBuffer is left
            ' changed.
            shifter = catchImplicitConsonantShifter(coreBuffer, vowelBuffer)
            tmpString = shifter
            If (vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) Is Nothing = False) Then
                vowel = DirectCast(vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL), WestVowel).combineWith(vowelBuffer)
                ' An empty result from combineWith falls back to the plain slot order of
                ' vowelBuffer2output.
                If (vowel <> "") Then
                    ' A various sign goes before the combined vowel when an east vowel is
                    ' present and after it otherwise, the same rule as vowelBuffer2output.
                    If (vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) Is Nothing = False) Then
                        If (vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing = False) Then
                            vowel = ChrW(vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode) + vowel
                        Else
                            vowel += ChrW(vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode)
                        End If
                    End If
                    tmpString += vowel
                Else
                    vowel = vowelBuffer2output(vowelBuffer)
                    tmpString += vowel
                End If
            Else
                vowel = vowelBuffer2output(vowelBuffer)
                tmpString += vowel
            End If
            Return tmpString
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    '  
    '         * No west vowels, this method will link the right side of the vowel buffer
    '         * and chech the sequence rule
    '         * @param vowelBuffer
    '         * @return a correctly organised string
    '         - Exception : any error will be managed by the caller
    '         
    Private Function vowelBuffer2output(ByVal vowelBuffer As KhmerScript()) As String
        ' Slots are written west, east, south, north; the various sign then goes to the front
        ' when an east vowel exists, else to the end. With west W, east E, south U, north N
        ' and sign S this gives S W E U N; without E it gives W U N S. A west vowel is
        ' included here when combineWith returned nothing.
        Dim output As String = ""
        Try
            If (vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) Is Nothing = False) Then
                output += ChrW(vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL).khmerUnicode)
            End If
            If (vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing = False) Then
                output += ChrW(vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode)
            End If
            If (vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) Is Nothing = False) Then
                output += ChrW(vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode)
            End If
            If (vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL) Is Nothing = False) Then
                output += ChrW(vowelBuffer(ConversionVowelBufferInfo.NOTH_VOWEL).khmerUnicode)
            End If
            If (vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) Is Nothing = False) Then
                If (vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing) Then
                    output += ChrW(vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode)
                Else
                    output = ChrW(vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode) + output
                End If
            End If
            Return output
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ' 
    '         * This method is to catch the case where the NITHA or "o" or "O" where sraak
    '         * "U" follows therefore the consanan shifter should be the next Consonant to
    '         * the right
    '         * @param coreBuffer
    '         * @param vowelbuffer
    '         * @return shifeter or Null String
    '         - Exception : any error will be managed by the caller
    '          
    Private Function catchImplicitConsonantShifter(ByVal coreBuffer As KhmerScript(), ByRef vowelbuffer As KhmerScript()) As String
        ' Only a north sign with SRAK_U as south vowel changes anything. Under NIKAHIT,
        ' SRAK_AA must also be the east vowel; any other north sign needs no east vowel. The
        ' chosen consonant's shifter then stands in for SRAK_U, whose slot is cleared so it is
        ' not written again. With no consonant of a known group, SRAK_U stays. Example, no
        ' west vowel or sign: NIKAHIT, SRAK_U and SRAK_AA come out as shifter, SRAK_AA,
        ' NIKAHIT.
        Dim imlicitConsonantShifter As String = ""
        Dim support As Consonant = Nothing
        Try
            If (vowelbuffer(ConversionVowelBufferInfo.NOTH_VOWEL) Is Nothing = False) Then
                If (vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) Is Nothing = False AndAlso vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_U) Then
                    If (vowelbuffer(ConversionVowelBufferInfo.NOTH_VOWEL).khmerUnicode = VariousSignSet.NIKAHIT) Then
                        If (vowelbuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing = False AndAlso vowelbuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_AA) Then
                            'case 1: niha + sraak U + sraak AA
                            support = chooseConsonant(coreBuffer)
                            If (support Is Nothing = True) Then
                                imlicitConsonantShifter = ""
                            Else
                                imlicitConsonantShifter = ChrW(support.getShifter())
                                vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) = Nothing
                            End If
                        Else
                            'case 2: niha + sraak U + other east vowels
                            imlicitConsonantShifter = ""
                        End If
                    Else
                        'case 3: other nothern verios sign + sraak U + any east vowels
                        support = chooseConsonant(coreBuffer)
                        If (support Is Nothing = True) Then
                            imlicitConsonantShifter = ""
                        Else
                            imlicitConsonantShifter = ChrW(support.getShifter())
                            vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) = Nothing
                        End If
                    End If
                Else
                    imlicitConsonantShifter = ""
                End If
            Else
                imlicitConsonantShifter = ""
            End If
            Return imlicitConsonantShifter
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ' 
    '         * Make the buffer empty to process the next character(kc)
    '         * @param coreBuffer
    '         * @param vowelBuffer
    '         - Exception : Represent a hard core error,should stope the program without
    '         recovering process activity (practically the program can not be end up here)
    '         
    Private Sub resetBuffers(ByRef coreBuffer As KhmerScript(), ByRef vowelBuffer As KhmerScript())
        ' The loops run to SIZE - 1 of the same Info classes that sized the arrays, so the
        ' catches can only fire if those shared SIZE fields change after the arrays are made.
        Dim index As Integer = 0
        'reset core buffer
        Try
            For index = 0 To ConversionCoreBufferInfo.SIZE - 1
                coreBuffer(index) = Nothing
            Next
        Catch ex As Exception
            Throw New Exception("CORE:constant conflict error")
        End Try
        'reset vowel buffer
        index = 0
        Try
            For index = 0 To ConversionVowelBufferInfo.SIZE - 1
                vowelBuffer(index) = Nothing
            Next
        Catch ex As Exception
            Throw New Exception("Vowel:constant conflict error")
        End Try
    End Sub

    ' 
    '         * initiale the terminator graphe
    '         * @param filename
    '         * @throws Exception(ex.getMessage) in case of error
    '         
    Protected Sub initialTerminatorGraph(ByVal filename As String)
        ' Data rows are lines whose first character is not #. After Trim, characters 0, 2, 4
        ' up to 18 hold the ten columns with one separator between each, so a row shorter than
        ' 19 characters makes Substring throw. Rows fill from row 0 in file order.
        Dim line As String
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim element As Boolean
        Dim fileStream As IO.StreamReader = Nothing
        Try
            fileStream = IO.File.OpenText(filename)
            line = ""
            Do
                If checkHeader(filename) Then
                    line = fileStream.ReadLine
                    ' A # marks a comment only in the first column, since this test runs
                    ' before Trim. At end of file ReadLine gives Nothing, which Trim turns
                    ' into "", so the row branch is skipped, as for a blank line, and the loop exits.
                    If (Trim(line) <> "" AndAlso line.Substring(0, 1) <> "#") Then
                        line = Trim(line)
                        For j = 0 To 9
                            ' Each cell is one character read by CBool: 0 gives False, any
                            ' other digit True. For "1 0 1 1 0 0 0 0 0 1" columns 0, 2, 3 and
                            ' 9 are True.
                            element = CBool(line.Substring(j * 2, 1))
                            terminatorGraph(i, j) = element
                        Next
                        i += 1
                    End If
                Else
                    ' The file is rejected unless some line, trimmed, equals the author line;
                    ' that line starts with # and is never read as data.
                    Throw New Exception("NOT TALRITEC FILE : The file < " + filename + "> might have been changed. Please check again!!!")
                End If
            Loop While (line IsNot Nothing)
        Catch ex As ArgumentException
            Throw New Exception(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            If fileStream IsNot Nothing Then fileStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The author line may be on any line; scanning stops at the first match. An empty file or
    ''' one without it returns False.
    ''' </summary>
    Public Function checkHeader(ByVal fileName As String) As Boolean
        Dim line As String = ""
        Try
            Dim fileStream As IO.StreamReader = IO.File.OpenText(fileName)
            Do
                line = fileStream.ReadLine
                If line <> Nothing AndAlso line <> "" AndAlso line.Trim() = "# Author : Northwind Language Group" Then Exit Do
            Loop While line IsNot Nothing
            fileStream.Close()
            If line <> Nothing AndAlso line <> "" AndAlso line.Trim() = "# Author : Northwind Language Group" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Property limonFile() As String
        Get
            Return limonF
        End Get
        Set(ByVal Value As String)
            limonF = Value
        End Set
    End Property
    Public Property khekFile() As String
        Get
            Return khekF
        End Get
        Set(ByVal Value As String)
            khekF = Value
        End Set
    End Property
    Public Property abcFile() As String
        Get
            Return abcF
        End Get
        Set(ByVal Value As String)
            abcF = Value
        End Set
    End Property

    Public Sub New()
        Try
            ' All tables are looked up under data in the current working directory, not the
            ' executable's folder, so the directory the process starts in decides which files
            ' load.
            limonF = IO.Directory.GetCurrentDirectory + "\data\limonFile.dat"
            abcF = IO.Directory.GetCurrentDirectory + "\data\ABCFile.dat"
            khekF = IO.Directory.GetCurrentDirectory + "\data\khekFile.dat"
            graphF = IO.Directory.GetCurrentDirectory + "\data\terminatorGraph.dat"
            abcZSF = IO.Directory.GetCurrentDirectory + "\data\ABCZSFile.dat"
            fkFile = IO.Directory.GetCurrentDirectory + "\data\fkFile.dat"
            BattSiemFile = IO.Directory.GetCurrentDirectory + "\data\BattSiemFile.dat"
            apsaraFile = IO.Directory.GetCurrentDirectory + "\data\ApsaraFile.dat"
            vorleakFile = IO.Directory.GetCurrentDirectory + "\data\VORLEAKFile.dat"
            ' Engines are built from the paths as they are now; setting limonFile, khekFile or
            ' abcFile later reloads nothing. An exception from any table load or the graph
            ' read fails the constructor.
            limonEngine = New LimonEngine(limonFile)
            khekEngine = New KhekEngine(khekFile)
            abcEngine = New ABCEngine(abcFile)
            abcZSEngine = New ABCEngine(abcZSF)
            fkEngine = New FKEngine(fkFile)
            battSiemEngine = New BattSiemEngine(BattSiemFile)
            apsaraengine = New ApsaraEngine(apsaraFile)
            vorleakEngine = New VORLEAKEngine(vorleakFile)
            initialTerminatorGraph(graphF)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ' 
    '         * This is the API function to perform TALRITEC to Unicode conversion
    '         * @param inputString uses FormatString as the data type of the representation
    '         * where the fontName is the research pattern for choosing the option and sentence
    '         * part is the string that should be converted as well
    '         * @return new FormatString type propotional to the input
    '         * @throws Exception: the message of any error is passed on
    '         
    Public Function toUnicode(ByVal inputString As FormatString) As FormatString
        Try
            Dim font As String = inputString.fontName
            ' Only the first two characters choose the decoder, matched case-sensitively;
            ' "Limon S1" gives "Li". A font name shorter than two characters throws here.
            font = font.Substring(0, 2)
            Dim talritecString As Collection
            Dim s As String = inputString.sentence
            'logic of fontSelector
            Select Case font
                Case "Li"
                    talritecString = Me.limonEngine.toCSS(s)
                Case "AB"
                    'A font name ending with "A" selects the ABC zero-space table
                    If (inputString.fontName(inputString.fontName.Length - 1) = "A") Then
                        talritecString = Me.abcZSEngine.toCSS(s)
                    Else
                        talritecString = Me.abcEngine.toCSS(s)
                    End If
                Case "Kh"
                    talritecString = Me.khekEngine.toCSS(s)
                Case "FK"
                    talritecString = Me.fkEngine.toCSS(s)
                Case "Bh"
                    talritecString = Me.battSiemEngine.toCSS(s)
                ' Bh and Sh share the BattSiem table, and NO shares the Apsara table.
                Case "Sh"
                    talritecString = Me.battSiemEngine.toCSS(s)
                Case "AP"
                    talritecString = Me.apsaraengine.toCSS(s)
                Case "VO"
                    talritecString = Me.vorleakEngine.toCSS(s)
                Case "NO"
                    talritecString = Me.apsaraengine.toCSS(s)
                Case Else
                    ' An unknown prefix returns the input object itself, unconverted.
                    Return inputString
            End Select
            Return Me.reformKhmerSentence(talritecString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class

''' <summary>
''' Slot indices must be distinct and below SIZE, and SIZE must match the array lengths; these
''' are writable Shared fields, so a change at run time moves every slot.
''' </summary>
Public Class ConversionCoreBufferInfo
    Public Shared SIZE As Byte = 4
    Public Shared CONSONANT As Byte = 0
    Public Shared SUB_SCRIPT1 As Byte = 1
    Public Shared SUB_SCRIPT2 As Byte = 2
    Public Shared CONSONANT_SHIFTER As Byte = 3
End Class

''' <summary>
''' SIZE 5 covers indices 0 to 4; the vowel slots are named by position around the consonant.
''' </summary>
Public Class ConversionVowelBufferInfo
    Public Shared SIZE As Byte = 5
    Public Shared WEST_VOWEL As Byte = 0
    Public Shared EAST_VOWEL As Byte = 1
    Public Shared SOUTH_VOWEL As Byte = 2
    Public Shared NOTH_VOWEL As Byte = 3
    Public Shared VARIOUS_SIGN As Byte = 4
End Class
#End Region

#Region "KHMERSCRIPTSET"
''' <summary>
''' Values are decimal Unicode code points: 6107 is U+17DB.
''' </summary>
Public Class CurrencySymbolSet
    Public Shared RIEL As Integer = 6107
End Class

''' <summary>
''' Digits are contiguous, so digit n is ZERO + n; 6112 is U+17E0.
''' </summary>
Public Class DigitSet
    Public Shared ZERO As Integer = 6112
    Public Shared ONE As Integer = 6113
    Public Shared TWO As Integer = 6114
    Public Shared THREE As Integer = 6115
    Public Shared FOUR As Integer = 6116
    Public Shared FIVE As Integer = 6117
    Public Shared SIX As Integer = 6118
    Public Shared SEVEN As Integer = 6119
    Public Shared EIGHT As Integer = 6120
    Public Shared NINE As Integer = 6121
End Class
''' <summary>
''' 6070 is U+17B6, and the signs run consecutively to 6085, U+17C5.
''' </summary>
Public Class DependentVowelSignSet
    Public Shared SRAK_AA As Integer = 6070
    Public Shared SRAK_I As Integer = 6071
    Public Shared SRAK_II As Integer = 6072
    Public Shared SRAK_Y As Integer = 6073
    Public Shared SRAK_YY As Integer = 6074
    Public Shared SRAK_U As Integer = 6075
    Public Shared SRAK_UU As Integer = 6076
    Public Shared SRAK_UA As Integer = 6077
    Public Shared SRAK_OE As Integer = 6078
    Public Shared SRAK_YA As Integer = 6079
    Public Shared SRAK_IE As Integer = 6080
    Public Shared SRAK_E As Integer = 6081
    Public Shared SRAK_AE As Integer = 6082
    Public Shared SRAK_AI As Integer = 6083
    Public Shared SRAK_OO As Integer = 6084
    Public Shared SRAK_AU As Integer = 6085
End Class
''' <summary>
''' 6109 is U+17DD.
''' </summary>
Public Class DiacriticSignSet
    Public Shared ATTHACAN As Integer = 6109
End Class
#End Region

#Region "KHMERSCRIPT"
Public MustInherit Class DependentVowel
    Inherits KhmerScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer As KhmerScript(), ByRef vowelBuffer As KhmerScript(), _
     ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph As Boolean(,)) As Long
    End Function
End Class

Public Class EastSubscript
    Inherits SubScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer As KhmerScript(), ByRef vowelBuffer As KhmerScript(), _
     ByRef output As String, ByRef currentState As Integer, ByVal index As Long, ByVal terminatorGraph As Boolean(,)) As Long
        Dim jumpTo As Long = 0
        Try
            ' With no syllable open the subscript is written at once as COEUNG plus its code
            ' and state stays -1, so a subscript never opens a syllable by itself.
            If (currentState = -1) Then
                output = output + ChrW(VariousSignSet.COEUNG) + ChrW(khmerUnicode)
                jumpTo = index + 1
            ElseIf isTerminator(terminatorGraph, currentState) Then
                jumpTo = index
            ElseIf (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) Is Nothing) Then
                coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1) = Me
                currentState = TerminatorGraphInfo.ESS
                jumpTo = index + 1
            ElseIf (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) Is Nothing) Then
                coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) = Me
                currentState = TerminatorGraphInfo.ESS
                jumpTo = index + 1
            Else
                jumpTo = index
            End If
            Return jumpTo
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A True cell at row currentState, column ESS allows a subscript after that state.
    ''' currentState must be a row from 0 to 10; -1 is handled in render before this is reached.
    ''' </summary>
    Private Function isTerminator(ByVal terminatorGraph As Boolean(,), ByVal currentState As Integer) As Boolean
        Try
            If (terminatorGraph(currentState, TerminatorGraphInfo.ESS)) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
#End Region
