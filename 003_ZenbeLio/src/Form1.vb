Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Converts one fixed sample in the APSARA font and shows it in the Khmer Kep text box.
        Dim c As New ConversionController
        RichTextBox1.Text = c.toUnicode(New FormatString("eKaH", "APSARA")).sentence
    End Sub
End Class
