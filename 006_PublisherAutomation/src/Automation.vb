' A Windows form that works with a running Publisher instance to save a copy of a publication
' under a "(Unicode)" name and hand that copy to Convert. On load it attaches to Publisher through
' GetObject and fills the source and target boxes from the active document. The Convert button's
' caption acts as the state: "To &Unicode" starts a run and "&Stop Process" aborts one. The
' handlers share myPublisher, myDocument and the hasActiveApplication and hasActiveDocument flags,
' and the Convert handler reads the two text boxes as the source and target paths.
Imports Microsoft.Office.Interop
Imports Microsoft.Office
Imports System.Runtime.InteropServices

Public Class Automation

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' The entry point runs on a single-threaded apartment, which COM automation of Publisher and
    ''' the common file dialogs need.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub main()

        Windows.Forms.Application.EnableVisualStyles()

        ' Run blocks until the form closes, so the whole program lives inside this form's event
        ' handlers.
        Windows.Forms.Application.Run(New Automation)


    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ' The Function when Clicking on the Browse Button ++++++++++++++++++++++++++++++++++
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Try
            Browse_Status = True
            OFD.ShowDialog()

            ' A non-blank name fills both boxes and sets both flags, and a blank one clears the
            ' flags so that the Convert button has to reach Publisher again.
            If OFD.FileName.ToString().Trim() <> "" Then
                txtBrowse.Text = OFD.FileName.ToString()
                ' The target name gets "(Unicode)" before the last dot, so C:\docs\a.pub becomes
                ' C:\docs\a(Unicode).pub. With no dot, LastIndexOf gives -1, Insert throws, and
                ' the Catch below ends the program.
                txtSaveAs.Text = txtBrowse.Text.ToString().Insert(txtBrowse.Text.ToString().LastIndexOf("."), "(Unicode)")
                btnConvert.Select()
                hasActiveApplication = True
                hasActiveDocument = True
            Else
                hasActiveApplication = False
                hasActiveDocument = False

            End If
        Catch Exp As Exception
            ' End stops the process at once, without running the form's Closed handler.
            MsgBox(Exp.Message + vbCrLf + "Exception Source: " + Exp.Source, MsgBoxStyle.Information, "Script Tools Group")
            End
        End Try
    End Sub

    ' The Function when Clicking on the SaveAs Button ++++++++++++++++++++++++++++++++++
    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        Try
            SFD.ShowDialog()

            If SFD.FileName.ToString().Trim() <> "" Then
                txtSaveAs.Text = SFD.FileName.ToString()
                btnConvert.Select()
            End If
        Catch Exp As Exception
            MsgBox(Exp.Message + vbCrLf + "Exception Source: " + Exp.Source, MsgBoxStyle.Information, "Script Tools Group")
            End
        End Try
    End Sub

    ' The Function when the Form is Loaded in Memory +++++++++++++++++++++++++++++++++++
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If the conversion controller cannot be created, the tool is of no use, so the
            ' failure ends the program before the dialogs are set up.
            ConvertToUnicode = New ZenbeLio.ConversionController()
        Catch Exp As Exception
            MsgBox(Exp.Message + vbCrLf + "Exception Source : " + Exp.Source, MsgBoxStyle.Critical, "Script Tools Group")
            End
        End Try
        OFD.Filter = "Publisher Files(*.pub)|*.pub"
        SFD.Filter = "Publisher Files(*.pub)|*.pub"
        Browse_Status = False

        Try
            ' GetObject with no path attaches to an already running Publisher and throws when none
            ' is running. That case closes the form.
            myPublisher = GetObject(, "Publisher.Application")
            hasActiveApplication = True
            myDocument = myPublisher.ActiveDocument
            hasActiveDocument = True
        Catch exp As Exception
            MsgBox("No active publisher application.", MsgBoxStyle.Information, "Script Tools Group of Example Fund")
            Me.Close()
        End Try

        If hasActiveApplication Then
            Try
                ' An unsaved active document has no saved file to copy from, so both boxes are
                ' cleared and the user is sent to Browse instead.
                If myDocument.Saved = False Then
                    MsgBox("The active document [" + myDocument.FullName + "]" + vbCrLf + "Is not saved." + vbCrLf + "Please save your document before converting.", MsgBoxStyle.Information, "Script Tools Group")
                    txtBrowse.Text = ""
                    txtSaveAs.Text = ""
                    btnBrowse.Select()
                    Exit Sub
                Else
                    txtBrowse.Text = myPublisher.ActiveDocument.FullName()
                    ' Any exception in this block, including the Insert failure on a dotless path,
                    ' is swallowed, and the boxes keep whatever they held.
                    txtSaveAs.Text = txtBrowse.Text.ToString().Insert(txtBrowse.Text.ToString().LastIndexOf("."), "(Unicode)")
                    myDocument = myPublisher.ActiveDocument
                    hasActiveDocument = True
                    hasActiveApplication = True
                    btnConvert.Select()
                End If
            Catch exp As Exception

            End Try
        End If
    End Sub

    ' The Publisher that Convert started when none was running, if any.
    Private startedPublisher As Publisher.Application

    ' The Function when the Form is About to close +++++++++++++++++++++++++++++++++++++
    Private Sub Automation_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' A caption still reading "&Stop Process" with the bar below 1000 means a run was under
        ' way when the form closed. The current document is then saved and closed, ignoring
        ' errors.
        If PBar.Value < 1000 And btnConvert.Text.ToString() = "&Stop Process" Then
            Try
                myDocument.Save()
                myDocument.Close()
            Catch exp As Exception

            End Try
        End If
        ' A Publisher that the Convert button started is told to quit. Dropping the reference and
        ' collecting lets the runtime release its COM reference to Publisher.
        If Not startedPublisher Is Nothing Then startedPublisher.Quit()
        myPublisher = Nothing
        GC.Collect()
    End Sub

    ' The Function when Clicking on the Convert Button ++++++++++++++++++++++++++++++++++
    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click

        ' The caption is compared literally, so any change to either caption must be made here and
        ' everywhere it is assigned.
        Select Case btnConvert.Text
            Case "To &Unicode"
                btnConvert.Text = "&Stop Process"
                ' Terminate is cleared at each start, and the Stop branch below is the only shown
                ' place that sets it to True.
                Terminate = False
                btnBrowse.Enabled = False
                btnSaveAs.Enabled = False
                Try
                    ' Publisher is looked up again at each run because it may have been started or
                    ' closed since the form loaded.
                    myPublisher = GetObject(, "Publisher.Application")
                    hasActiveApplication = True
                    myDocument = myPublisher.ActiveDocument
                    hasActiveDocument = True
                Catch exp As Exception
                    ' When no Publisher is running, a new one is created and kept in
                    ' startedPublisher, so the Closed handler quits it.
                    myPublisher = New Publisher.ApplicationClass
                    startedPublisher = myPublisher
                    txtBrowse.Select()
                End Try

                ' An empty source box returns the form to its idle state before any document is
                ' touched.
                If txtBrowse.Text.Trim() = "" Then
                    MsgBox("File does not exist." + vbCrLf + "Please select a file and try again!", MsgBoxStyle.Information, "Script Tools Group")
                    btnBrowse.Select()
                    btnConvert.Text = "To &Unicode"
                    btnBrowse.Enabled = True
                    btnSaveAs.Enabled = True
                    Exit Sub
                End If

                If hasActiveApplication Then
                    If txtSaveAs.Text.Trim() = "" Then
                        MsgBox("Please select the path to save the converted document.", MsgBoxStyle.Exclamation, "Script Tools Group")
                        btnSaveAs.Select()
                    Else
                        If hasActiveDocument Then
                            ' Two paths follow. A source already open in Publisher is reused by
                            ' its index in Documents, while any other source is opened from disk
                            ' and closed again at the end.
                            If ExistsDocument(txtBrowse.Text.ToString()) Then
                                Try
                                    myDocument = myPublisher.Documents.Item(GetIndexOf(txtBrowse.Text.ToString()))
                                    If System.IO.File.Exists(txtSaveAs.Text.ToString()) Then
                                        ' Answering No clears the target box and restores the idle
                                        ' state, so the user must pick a new target before trying
                                        ' again.
                                        If MsgBox("The file [" + txtSaveAs.Text.ToString() + "] already exists," + vbCrLf + "Do you want to over wirte this file?", MsgBoxStyle.YesNo, "Script Tools Group") = MsgBoxResult.No Then
                                            btnConvert.Text = "To &Unicode"
                                            btnBrowse.Enabled = True
                                            btnSaveAs.Enabled = True
                                            txtSaveAs.Text = ""
                                            btnSaveAs.Select()
                                            Exit Sub
                                        End If
                                    End If
                                    ' Any other open document already at the target path is closed
                                    ' first, so the copy is not saved over a file Publisher still
                                    ' holds open.
                                    If ExistsDocument(txtSaveAs.Text.ToString()) AndAlso txtSaveAs.Text <> txtBrowse.Text Then
                                        myPublisher.Documents.Item(GetIndexOf(txtSaveAs.Text.ToString())).Close()
                                    End If
                                    ' SaveAs runs before Convert, so myDocument then refers to the
                                    ' copy at the target path. The conversion and the Save after
                                    ' it change only the copy, and the source file on disk stays
                                    ' as it was.
                                    myDocument.SaveAs(txtSaveAs.Text.ToString(), 1, -1)
                                    PBar.Value = 10
                                    ' Convert receives the form itself. The bar is set to 10 just
                                    ' before, so progress starts off zero.
                                    Call Convert(Me)
                                    myDocument.Save()
                                    txtBrowse.Text = txtSaveAs.Text
                                    ' On the reuse path the form closes straight after a
                                    ' successful run, which ends the program.
                                    Me.Close()
                                Catch exp As Exception
                                    MsgBox(exp.Message + vbCrLf + "Exception Source: " + exp.Source, MsgBoxStyle.Critical, "Script Tools Group")
                                End Try
                            Else
                                Try
                                    ' The document opened here belongs to this run and is closed
                                    ' at the end, unlike the reused one in the branch above.
                                    myDocument = myPublisher.Open(txtBrowse.Text.ToString(), False, -1, 1)
                                    If System.IO.File.Exists(txtSaveAs.Text.ToString()) Then
                                        If MsgBox("The file [" + txtSaveAs.Text.ToString() + "] already exists," + vbCrLf + "Do you want to over wirte this file?", MsgBoxStyle.YesNo, "Script Tools Group") = MsgBoxResult.No Then
                                            myDocument.Close()
                                            btnConvert.Text = "To &Unicode"
                                            btnBrowse.Enabled = True
                                            btnSaveAs.Enabled = True
                                            txtSaveAs.Text = ""
                                            btnSaveAs.Select()
                                            Exit Sub
                                        End If
                                    End If
                                    If ExistsDocument(txtSaveAs.Text.ToString()) AndAlso txtSaveAs.Text <> txtBrowse.Text Then
                                        myPublisher.Documents.Item(GetIndexOf(txtSaveAs.Text.ToString())).Close()
                                    End If
                                    myDocument.SaveAs(txtSaveAs.Text.ToString(), 1, -1)
                                    PBar.Value = 10
                                    Call Convert(Me)
                                    myDocument.Save()
                                    txtBrowse.Text = txtSaveAs.Text
                                    myDocument.Close()
                                Catch exp As Exception
                                    MsgBox(exp.Message + vbCrLf + "Exception Source: " + exp.Source, MsgBoxStyle.Critical, "Script Tools Group")
                                End Try
                            End If
                        End If
                    End If
                End If

                ' Every path through the start branch that reaches this point, including those
                ' whose errors were caught, returns the caption, bar and buttons to the idle
                ' state.
                btnConvert.Text = "To &Unicode"
                PBar.Value = 0
                btnBrowse.Enabled = True
                btnSaveAs.Enabled = True
            Case "&Stop Process"
                Dim current As String = txtSaveAs.Text.ToString()

                btnConvert.Text = "To &Unicode"
                btnBrowse.Enabled = True
                btnSaveAs.Enabled = True
                ' Stopping saves whatever the copy holds now and makes it the new source, so a
                ' later run starts from the partly converted file.
                txtBrowse.Text = txtSaveAs.Text
                myDocument.Save()
                PBar.Value = 0
                btnBrowse.Select()
                ' Terminate is set only after the document has been saved and the form reset.
                Terminate = True
                MsgBox("The process has been aborted.", MsgBoxStyle.Critical, "Script Tools Group")
        End Select
    End Sub

    ' The Function when Clicking on the Quit Button +++++++++++++++++++++++++++++++++++++
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        End
    End Sub

End Class
