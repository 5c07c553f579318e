' Provides a Windows form that reads a legacy-encoded text file, passes its text and a chosen font
' name to a conversion controller, and writes the Unicode result to a second file. The form keeps
' one FormatString instance for its whole life. The font combo box sets that instance's fontName,
' and the Convert button fills its sentence and passes it to ConversionController.toUnicode. The
' browse button fills in the input path and proposes an output path beside it, which the save
' button may replace. Errors in the constructor or in the event handlers are shown in a message
' box, and then the program ends.
Option Strict Off
Option Explicit On 

Imports ZenbeLio
Imports System.Runtime.InteropServices.Marshal
Imports System.IO

Public Class Form1

    Private graphF As String
    Private limonF As String
    Private abcF As String
    Private khekF As String
    Private FkF As String

    Private cc As ConversionController
    ''' <summary>
    ''' Shared between the font selector and the convert handler; it is created once, so the
    ''' fontName chosen earlier carries over to every later conversion.
    ''' </summary>
    Private input As FormatString
    ''' <summary>
    ''' Single-threaded apartment mode is required for the Windows Forms file dialogs this form
    ''' opens.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub main()
        Application.EnableVisualStyles()
        Application.Run(New Form1())
    End Sub

    Public Sub New()
        MyBase.New()
        Try
            ' These objects are created before InitializeComponent, so any handler raised while
            ' the designer code runs already finds input set; this default font name pairs with
            ' the engine label set on load.
            input = New ZenbeLio.FormatString("", "Limon S1")
            cc = New ZenbeLio.ConversionController()
        Catch ex As Exception
            ' A failure here cannot be recovered, so after the message End stops the whole
            ' process.
            MsgBox(ex.Message + ControlChars.NewLine + "Exception Source : " + ex.Source, MsgBoxStyle.Critical, "Northwind Language Lab")
            End
        End Try

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    '************************************************************************************'
    '*      This function is used to read all contents of a text file in byte with     *'
    '*          default encoding system.                                                *'
    '*                                                                                  *'
    '************************************************************************************'
    Private Function getFileContent(ByVal fileName As String) As String
        Dim fileReader As System.IO.StreamReader
        getFileContent = ""
        Try
            ' This reader is opened only so that an unreadable path fails before reading starts;
            ' the text itself comes from the second reader.
            fileReader = System.IO.File.OpenText(fileName)
            ' Encoding.Default decodes with the machine's ANSI code page, so the characters handed
            ' to the converter depend on that system setting.
            Dim textReader As New System.IO.StreamReader(fileName, System.Text.Encoding.Default)
            getFileContent = textReader.ReadToEnd()
            textReader.Close()
            fileReader.Close()
        Catch
            ' Every failure, including a read error on a file that does exist, surfaces with this
            ' same message, and the original exception is discarded.
            Throw New Exception("The source file does not exist..")
        End Try

    End Function
    '************************************************************************************'
    '*         This function is used to write the content to an output file.            *'
    '*                                                                                  *'
    '************************************************************************************'
    Private Sub writeToFile(ByVal fileWrite As String, ByVal output As String)
        Try
            ' A StreamWriter created from a path alone writes UTF-8 and replaces any existing
            ' content in that file.
            Dim fileWriter As New System.IO.StreamWriter(fileWrite)
            fileWriter.Write(output)
            fileWriter.Close()
        Catch
            ' Write failures are reported with the same wording that read failures use.
            Throw New Exception("The source file does not exist..")
        End Try
    End Sub

    '************************************************************************************'
    '*       This function is used to check whether the converter can locates to the   *'
    '*      source text file and output text file.                                      *'
    '*                                                                                  *'
    '************************************************************************************'
    Private Function checkFilesExist() As Boolean
        Try

            ' These checks read each dialog's CheckFileExists option rather than looking at the
            ' disk; the result is True only when both options are enabled, and only the first case
            ' shows a message.
            If (OpenFileDialog2.CheckFileExists = False) Then
                MsgBox("File does not exists. Please insert text file document and try again!")
                Return False
            End If


            If (SaveFileDialog1.CheckFileExists = False) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    '************************************************************************************'
    '*      This function used read the input file and call the process command in the  *'
    '*      controller class to convert the encoding into Unicode.                      *'
    '*                                                                                  *'
    '************************************************************************************'
    Private Sub ConvertBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ConvertBtn.Click
        Dim informationCollection As New Collection
        Dim output As FormatString
        Try
            ' Or evaluates both sides; if either path is empty, nothing is converted and focus
            ' goes to the first empty box, input before output.
            If tbNonUniFile.Text = "" Or tbUniFile.Text = "" Then
                MsgBox("Please select the file.", MsgBoxStyle.Information, "Northwind Language Lab")
                If tbNonUniFile.Text = "" Then
                    tbNonUniFile.Focus()
                Else : tbUniFile.Focus()
                End If
            Else
                ' Only the text of the shared input object changes here; its fontName is whatever
                ' the combo box last set.
                input.sentence = getFileContent(tbNonUniFile.Text)
                ' An empty file skips conversion entirely, so no output file is created.
                If input.sentence <> "" Then
                    output = cc.toUnicode(input)
                    ' The success message appears only after writing returns without throwing.
                    writeToFile(tbUniFile.Text, output.sentence)
                    MsgBox("The process has been successfully completed.", MsgBoxStyle.Information, "Northwind Language Lab")
                Else
                    MsgBox("This file might be empty.", MsgBoxStyle.Information, "Northwind Language Lab")
                End If
            End If
        Catch ex As Exception
            ' Any failure during reading, conversion or writing ends the application after this
            ' message.
            MsgBox(ex.Message + ControlChars.NewLine + "Exception Source : " + ex.Source, MsgBoxStyle.Critical, "Northwind Language Lab")
            End
        End Try
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This initial label matches the default font name given to input in the constructor.
        engineLabel.Text = "Limon engine"
    End Sub


    '************************************************************************************'
    '*                This function returns the File locate path.                       *'
    '*                                                                                  *'
    '************************************************************************************'
    Private Function getFileDirectory(ByVal filename As String) As String

        ' Despite its name, this function removes only the last dot-separated segment, the
        ' extension. Example: C:\docs\a.b.txt splits into C:\docs\a, b and txt; the loop rebuilds
        ' C:\docs\a.b. and the trailing dot is then removed, giving C:\docs\a.b.
        Dim filenameTemp() As String = Nothing
        Dim i As Integer
        Try
            filenameTemp = filename.Split(".")

            ' A name with no dot is returned unchanged.
            If (filenameTemp.Length = 1) Then
                getFileDirectory = filenameTemp(0)
                Exit Function
            End If
            For i = 0 To filenameTemp.Length - 2
                ' The return variable starts as Nothing, which VB string concatenation treats as
                ' empty.
                getFileDirectory &= filenameTemp(i) & "."
            Next i
            ' Drops the dot appended after the last kept segment.
            getFileDirectory = getFileDirectory.Remove(getFileDirectory.Length - 1, 1)
            Exit Function
        Catch ex As Exception
            Throw New Exception(ex.Message)

        End Try
    End Function



    '************************************************************************************'
    '*          Called when user clicked on to the Browse Button, User can open           *'
    '*          input File.                                                             *'
    '*                                                                                  *'
    '************************************************************************************'
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim uniFile As String = ""
        Dim disk As String
        Try
            disk = tbNonUniFile.Text
            disk.ToCharArray()

            ' InitialDirectory is set only when the text looks like a drive-letter path, with a
            ' colon as its second character, and the full current text is passed as it stands.
            If (tbNonUniFile.Text <> "" AndAlso disk.Length > 1 AndAlso disk(1) = ":") Then
                OpenFileDialog2.InitialDirectory = disk
            End If

            OpenFileDialog2.Filter = "txt files (*.txt)|*.txt"

            If OpenFileDialog2.ShowDialog() = DialogResult.OK Then

                tbNonUniFile.Text = OpenFileDialog2.FileName
                uniFile = getFileDirectory(OpenFileDialog2.FileName)
                ' Proposes an output file beside the input: C:\docs\a.txt becomes
                ' C:\docs\a(Unicode).txt.
                uniFile &= "(Unicode).txt"
                tbUniFile.Text = uniFile


            End If
        Catch ex As Exception
            MsgBox(ex.Message + ControlChars.NewLine + "Exception Source : " + ex.Source, MsgBoxStyle.Critical, "Northwind Language Lab")
            End
        End Try
    End Sub
    '************************************************************************************'
    '*          Called when user clicked on to the Save to Button, User can select the   *'
    '*          location to store the file.                                              *'
    '*                                                                                  *'
    '************************************************************************************'
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            SaveFileDialog1.Filter = "txt files (*.txt)|*.txt"
            Dim saveLocation As String
            If tbUniFile.Text <> "" Then
                ' The previous output path is kept so Cancel can restore it; when the box was
                ' empty, saveLocation stays Nothing and assigning it leaves the box blank.
                saveLocation = tbUniFile.Text
                ' GetDirectoryName supplies the folder part, so the dialog opens where the current
                ' output would be written.
                SaveFileDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(tbUniFile.Text)
            End If

            ' Only Cancel restores the old path; any other result takes the file name chosen in
            ' the dialog.
            If SaveFileDialog1.ShowDialog() = DialogResult.Cancel Then
                tbUniFile.Text = saveLocation
            Else
                tbUniFile.Text = SaveFileDialog1.FileName
            End If
        Catch ex As Exception
            MsgBox(ex.Message + ControlChars.NewLine + "Exception Source : " + ex.Source, MsgBoxStyle.Critical, "Northwind Language Lab")
            End
        End Try
    End Sub
    '************************************************************************************'
    '*             Called when the empasis clicked on to the Quit Button, The software  *'
    '*      ends to run in windows module.                                              *'
    '*                                                                                  *'
    '************************************************************************************'
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Closing the main form ends the Application.Run loop started in main.
        Me.Close()
    End Sub

    '************************************************************************************'
    '*          User is free to change the Font Engine to any fonts and the label       *'
    '*          will load current Engine's Name. The conversion will then convert       *'
    '*          base on the current FONT selected.                                      *'
    '*                                                                                  *'
    '************************************************************************************'
    Private Sub ComboBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.TextChanged
        Try
            ' Each recognised family label, compared exactly, maps to a font name stored on the
            ' shared input object, and the next conversion uses that name; text matching none of
            ' these leaves the previous font and label as they were.
            Dim selectedFont As String = ComboBox1.Text
            If selectedFont = "Limon Family" Then

                ' The label and the font name are set together, so the label shows which engine
                ' the next conversion will use.
                engineLabel.Text = "Limon Engine"
                input.fontName = "Limon S1"

            ElseIf selectedFont = "ABC Family" Then

                engineLabel.Text = "ABC Engine"
                input.fontName = "ABC-FANCY-01"

            ElseIf selectedFont = "ABC Zero SPACE" Then
                engineLabel.Text = "ABC Zero Space Engine"
                input.fontName = "ABC-FANCY-01A"
            ElseIf selectedFont = "Khek Family" Then
                engineLabel.Text = "Khek Engine"
                input.fontName = "Khek Anlongvill"
            ElseIf selectedFont = "FK Family" Then
                engineLabel.Text = "FK Engine"
                input.fontName = "FK1"
            ElseIf selectedFont = "Bhatambang and Shiemreap Font" Then
                engineLabel.Text = "Battambang and Siemreap Engine"
                input.fontName = "Bhatambang"
            ElseIf selectedFont = "APSARA Font" Then
                engineLabel.Text = "APSARA Engine"
                input.fontName = "APSARA"
            ElseIf selectedFont = "VORLEAK Font" Then
                engineLabel.Text = "VORLEAK Engine"
                input.fontName = "VORLEAK"
            ElseIf selectedFont = "NORLEAK Font" Then
                engineLabel.Text = "NORLEAK Engine"
                input.fontName = "NORLEAK"
            End If
        Catch ex As Exception
            ' A failure while switching fonts also ends the application after the message.
            MsgBox(ex.Message + ControlChars.NewLine + "Exception Source : " + ex.Source, MsgBoxStyle.Critical, "Northwind Language Lab")
            End
        End Try
    End Sub
End Class
