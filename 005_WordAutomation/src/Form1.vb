' A Windows form that picks an Excel workbook, saves it under a second path, and runs
' ShapeModule.ConvertExcel on that copy through Excel automation. Form1_Load attaches to a running
' Excel, fills both paths from its active saved workbook, and ends the application if no Excel or
' workbook is found. btnBrowse and btnSaveAs let the user change the paths. btnConvert reuses the
' shared xlApp and xlBook fields to write the copy, open it, convert it and save it, then closes
' the form. Form1_Closed makes Excel visible again and ends the process.
Imports ZenbeLio
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Threading
Imports VB = Microsoft.VisualBasic
Imports System.IO

Public Class Form1

    Private xlApp As Excel.Application
    Private xlBook As Excel.Workbook
    Private xlSheet As Excel.Worksheet
    Private path As String
    ''' <summary>
    ''' Starts as Yes, so the check in btnConvert_Click passes when no visibility prompt is shown.
    ''' </summary>
    Private response As MsgBoxResult = MsgBoxResult.Yes
    ''' <summary>
    ''' Created in Form1_Load; if the constructor throws, the application ends before anything else
    ''' runs.
    ''' </summary>
    Public Shared ConvertToUnicode As ConversionController
    Private i As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Try
            OFD.Filter = "Excel files(*.XLS)|*.XLS|(*.XL*)|*.XL*|(*.XLT)|*.XLT|" & _
                         "HTML Files(*.HTML)|*.HTML|(*.HTM)|*.HTM|(*.MHT)|*.MHT|(*.MHTML)|*.MHTML|" & _
                         "XML Files(*.XML)|*.XML|(*.XLA)|*.XLA|(*.XLM)|*.XLM|(*.XLC)|*.XLC|(*.XLW)|*.XLW|" & _
                         "(*.ODC)|*.ODC|(*.UXDC)|*.UXDC|TEXT FILES(*.TXT)|*.TXT|(*.MDB)|*.MDB|(*.Mde)|*.Mde|" & _
                         "(*.XLT)|*.XLT|(*.dBF)|*.dBF|(*.XLA)|*.XLA|(*.XLL)|*.XLL"

            OFD.ShowDialog()
            If Not (OFD.FileName = "") Then
                txtBrowse.Text = OFD.FileName
                ' Proposes a target beside the source, for example C:\data\a.xls becomes
                ' C:\data\a(Unicode).xls. A name with no dot gives LastIndexOf -1, Insert throws,
                ' and the Catch shows the message.
                txtSaveAs.Text = txtBrowse.Text.Insert(txtBrowse.Text.LastIndexOf("."), "(Unicode)")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unicode Converter Project (UCP)")
        End Try
    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        Try
            SFD.Filter = "Excel Files(*.XLS)|*.XLS"
            SFD.ShowDialog()
            ' A cancelled dialog leaves FileName empty, which blanks the box and makes Convert
            ' refuse to run.
            txtSaveAs.Text = SFD.FileName
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unicode Converter Project (UCP)")
        End Try
    End Sub

    Private Sub btnConvert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConvert.Click
        Dim book As Excel.Workbook = Nothing
        Dim xlFound As Boolean = False
        Try
            If txtBrowse.Text = "" Then
                MsgBox("There is no work book to convert," & vbCrLf & _
                        "Please browse the work book to convert.", MsgBoxStyle.Exclamation, "Unicode Converter Project")
                Application.DoEvents()
                Exit Sub
            End If

            If txtSaveAs.Text = "" Then
                MsgBox("Please select the path to save the converted workbook.", MsgBoxStyle.Exclamation, "Unicode Converter Project")
                Application.DoEvents()
                Exit Sub
            End If

            ' xlApp is already set when Form1_Load attached to a running Excel, so in that case
            ' the user must confirm before Excel is hidden.
            If Not xlApp Is Nothing Then
                response = MsgBox("Excel application will not be visible during conversion process. Do you want to proceed?", _
                      MsgBoxStyle.YesNo, "Unicode Converter Project")
                Application.DoEvents()
            End If

            If response = MsgBoxResult.No Then
                Application.DoEvents()
                Exit Sub
            End If

            If xlApp Is Nothing Then
                xlApp = New Excel.ApplicationClass()
                xlBook = xlApp.Workbooks.Open(txtBrowse.Text)
                xlSheet = DirectCast(xlBook.ActiveSheet, Excel.Worksheet)
            Else
                ' Looks for the source among the open workbooks so an open copy is reused rather
                ' than opened twice. If it is not found, it is opened from disk.
                xlApp = CType(GetObject(, "excel.application"), Excel.Application)
                For Each book In xlApp.Workbooks
                    If book.FullName = txtBrowse.Text Then
                        xlFound = True
                        xlSheet = DirectCast(book.ActiveSheet, Excel.Worksheet)
                        Exit For
                    End If
                Next
                xlBook = book
                If xlFound = False Then
                    xlBook = xlApp.Workbooks.Open(txtBrowse.Text)
                End If
            End If

            ' Closes any open workbook that already uses the target path, so the save below can
            ' write that file.
            For Each book In xlApp.Workbooks
                If book.FullName = txtSaveAs.Text Then
                    book.Close()
                    Exit For
                End If
            Next

            ' SaveCopyAs writes the file but leaves xlBook on the source. SaveAs turns xlBook into
            ' the new file. The Open below makes both branches end on the copy.
            If File.Exists(txtSaveAs.Text) Then
                response = MsgBox("The file [" & txtSaveAs.Text & "] is already exist" & vbCrLf & _
                        "Do you want to overwrite?", MsgBoxStyle.YesNo, "Unicode Converter Project")
                If response = MsgBoxResult.No Then
                    txtSaveAs.Text = ""
                    Exit Sub
                Else
                    xlBook.SaveCopyAs(txtSaveAs.Text)
                End If
            Else
                ' Stops Excel from showing its own prompts during SaveAs; this setting is not
                ' restored later.
                xlApp.DisplayAlerts = False
                xlBook.SaveAs(txtSaveAs.Text, _
                    AccessMode:=Excel.XlSaveAsAccessMode.xlNoChange)
            End If
            ' A failure after the copy is open is ignored. If the copy itself can't be opened,
            ' xlBook may still be the source, so the error is passed on and nothing is converted.
            Try
                xlApp.Visible = False
                xlBook = xlApp.Workbooks.Open(txtSaveAs.Text)
                xlApp.Range("A1").Activate()
            Catch exc As Exception
                If xlBook.FullName <> txtSaveAs.Text Then Throw
            End Try
            ' Runs only after xlBook refers to the workbook at the save path, so the source file
            ' on disk is left as it was.
            Call ShapeModule.ConvertExcel(xlApp, xlBook)
            MsgBox("Text has already converted into Khmer Unicode", MsgBoxStyle.Information, "Unicode Converter Project (UCP)")


            ' Restores Excel's display and saves the converted book. Any failure here is ignored
            ' so the form still closes.
            Try
                xlApp.Visible = True
                xlApp.ScreenUpdating = True
                xlBook.Worksheets(1).Activate()
                xlBook.Save()
            Catch exc As Exception
            End Try
            ' Closing raises Form1_Closed, which shows Excel again and ends the process.
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unicode Converter Project (UCP)")
            ' Shows Excel again when any step fails, since it may have been hidden before the
            ' failure.
            If Not xlApp Is Nothing Then xlApp.Visible = True
        End Try

    End Sub

    ''' <summary>
    ''' End stops the application at once, without closing the form first.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        End
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                     Handles MyBase.Load
        Try
            ConvertToUnicode = New ConversionController()
        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + "Exception Source : " & ex.Source, MsgBoxStyle.Critical, "Unicode Converter Project (UCP)")
            End
        End Try

        ' Records the working directory at start-up.
        path = System.IO.Directory.GetCurrentDirectory()
        Try
            ' Excel calls made from this thread after this line run under the en-US culture.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            If Not (GetObject(, "excel.Application") Is Nothing) Then
                xlApp = CType(GetObject(, "excel.Application"), Excel.Application)
                xlBook = xlApp.ActiveWorkbook
                If Not xlBook Is Nothing Then
                    xlSheet = DirectCast(xlBook.ActiveSheet, Excel.Worksheet)
                    ' Name equals FullName only for a workbook that has never been saved and so
                    ' has no folder path.
                    If xlBook.Name <> xlBook.FullName Then
                        txtBrowse.Text = xlBook.FullName
                        txtSaveAs.Text = txtBrowse.Text.Insert(txtBrowse.Text.LastIndexOf("."), "(Unicode)")
                    Else
                        MsgBox("The active work book [" & xlBook.FullName & "] is not saved." & vbCrLf & _
                                "Please save the work book before converting.", MsgBoxStyle.Information, "Unicode Converter Project")
                        Application.DoEvents()
                        ' Clearing xlBook here leaves both boxes empty, so Convert asks for a
                        ' workbook to be browsed. xlApp stays set, so Convert will prompt before
                        ' hiding Excel.
                        xlBook = Nothing
                        Exit Sub
                    End If
                Else
                    MsgBox("No active Excel workbook", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Unicode Converter Project (UCP)")
                    End
                End If
            Else
                MsgBox("No active Excel application", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Unicode Converter Project (UCP)")
                End
            End If
        Catch LaunchException As Exception
            ' GetObject throws, rather than returning Nothing, when no Excel is running.
            If xlApp Is Nothing Then
                MsgBox("No active Excel application", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Unicode Converter Project (UCP)")
                End
            End If
            ' Reached only when xlApp was obtained before the failure. Only the message is kept in
            ' the new exception.
            Throw (New Exception(LaunchException.Message))
        End Try


    End Sub

    Private Sub Form1_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            ' Saves only a book without a path. After a conversion xlBook is the copy saved on
            ' disk, so this is skipped.
            If Not xlBook Is Nothing AndAlso xlBook.Name = xlBook.FullName Then
                xlBook.Save()
            End If
            If Not xlApp Is Nothing Then
                xlApp.Visible = True
            End If
            xlApp = Nothing
            GC.Collect() ' release RCW
            End
        Catch ex As Exception
            ' On any failure while closing, the reference is dropped and the process still ends.
            xlApp = Nothing
            End
        End Try
    End Sub
End Class
