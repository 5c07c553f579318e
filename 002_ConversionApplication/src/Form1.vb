''' <summary>
''' A Windows Forms front end that converts text typed in legacy font encodings into Unicode through
''' ZenbeLio.ConversionController. The form keeps one shared FormatString: the combo box handler
''' sets its fontName, and the convert and clear buttons set its sentence. Converting passes that
''' object to cc.toUnicode and shows the returned sentence in the Unicode box. On load the combo box
''' gets a starting value, which runs its handler so the font is set before the first conversion. If
''' the converter objects cannot be built, the form shows the error and the whole process ends.
''' </summary>
Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Visual styles are enabled before Run, and so before any control in Form1 is created, so that
    ''' the controls get themed rendering; the STA thread is what Windows Forms requires.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub main()
        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.Run(New Form1())
    End Sub

    Public Sub New()
        MyBase.New()

        ' Both converter objects are created before InitializeComponent; if either constructor
        ' throws, End stops the process, so no handler can run with input or cc still Nothing.
        Try
            input = New ZenbeLio.FormatString("", "limon S1")
            cc = New ZenbeLio.ConversionController
        Catch e As Exception
            MsgBox(e.Message + vbCrLf + "Exception Source : " + e.Source, MsgBoxStyle.Critical, "Example Language Lab")
            End
        End Try
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    Dim graphF, limonF, abcF, khekF As String
    ''' <summary>
    ''' Both live for the whole life of the form, and every handler reuses the same input instance
    ''' instead of creating a new one.
    ''' </summary>
    Dim cc As ZenbeLio.ConversionController
    Dim input As ZenbeLio.FormatString

    Private Sub ConvertBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConvertBtn.Click
        Try

            ' Only the sentence is replaced here; fontName keeps the last combo box choice, so
            ' conversion follows the font family currently selected.
            input.sentence = NonUnicodeTextArea.Text
            Dim error_list As New Collection
            Dim output As ZenbeLio.FormatString

            output = cc.toUnicode(input)

            unicodeTextArea.Text = output.sentence

        Catch ex As Exception
            ' If toUnicode throws, the assignment above is skipped, so the Unicode box keeps the
            ' text from the previous conversion.
            MsgBox(ex.Message + ControlChars.NewLine + "Exception Source : " + ex.Source, MsgBoxStyle.Critical, "Example Language Lab")

        End Try
    End Sub

    Private Sub clearBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearBtn.Click
        Try

            unicodeTextArea.Text = ""
            NonUnicodeTextArea.Text = ""
            ' The shared sentence is also reset, while fontName stays as selected.
            input.sentence = ""

        Catch ex As Exception
            MsgBox(ex.Message + ControlChars.NewLine + "Exception Source : " + ex.Source, MsgBoxStyle.Critical, "Example Language Lab")

        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()

    End Sub

    Private Sub ComboBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.TextChanged
        Try

            ' Each case keeps three things in step: the input box's 20-point regular font, the
            ' engine label, and input.fontName, which matches that font's name. For example, "ABC
            ' Zero SPACE" sets both the font and fontName to "ABC-FANCY-01A". Text that matches no
            ' case changes nothing, because there is no Case Else.
            Select Case ComboBox1.Text
                Case "Limon Family"
                    NonUnicodeTextArea.Font = New System.Drawing.Font("Limon S1", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                    engineLabel.Text = "Limon Engine"
                    input.fontName = "Limon S1"

                Case "ABC Family"
                    NonUnicodeTextArea.Font = New System.Drawing.Font("ABC-FANCY-01", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                    engineLabel.Text = "ABC Engine"
                    input.fontName = "ABC-FANCY-01"

                Case "ABC Zero SPACE"
                    NonUnicodeTextArea.Font = New System.Drawing.Font("ABC-FANCY-01A", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                    engineLabel.Text = "ABC Zero Space Engine"
                    input.fontName = "ABC-FANCY-01A"

                Case "Khek Family"
                    NonUnicodeTextArea.Font = New System.Drawing.Font("Khek Anlongvill", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                    engineLabel.Text = "Khek Engine"
                    input.fontName = "Khek Anlongvill"

                Case "FK Family"
                    NonUnicodeTextArea.Font = New System.Drawing.Font("FK1", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                    engineLabel.Text = "FK Engine"
                    input.fontName = "FK1"

                Case "Bhatambang and Shiemreap Font"
                    NonUnicodeTextArea.Font = New System.Drawing.Font("Bhatambang", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                    engineLabel.Text = "Battambang and Siemreap Engine"
                    input.fontName = "Bhatambang"

                Case "APSARA Font"
                    NonUnicodeTextArea.Font = New System.Drawing.Font("APSARA", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                    engineLabel.Text = "APSARA Engine"
                    input.fontName = "APSARA"

                Case "VORLEAK Font"
                    NonUnicodeTextArea.Font = New System.Drawing.Font("VORLEAK", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                    engineLabel.Text = "VORLEAK Engine"
                    input.fontName = "VORLEAK"

                Case "NORLEAK Font"
                    NonUnicodeTextArea.Font = New System.Drawing.Font("NORLEAK", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                    engineLabel.Text = "APSARA Engine"
                    input.fontName = "NORLEAK"
            End Select
        Catch ex As Exception
            MsgBox(ex.Message + ControlChars.NewLine + "Exception Source : " + ex.Source, MsgBoxStyle.Critical, "Example Language Lab")
        End Try
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting Text raises TextChanged, so the handler above replaces the fontName given in the
        ' constructor before the user can convert.
        ComboBox1.Text = "Limon Family"

    End Sub
End Class
