''' <summary>
''' Hosts a Windows Forms window that copies a PowerPoint presentation to a target path and then
''' hands the form to Convert. On load it attaches to a running PowerPoint through COM and, if the
''' active presentation is saved, fills in the source path and a suggested target path. The browse
''' and save-as buttons let the user change either path. The convert button's caption is the process
''' state: "To &amp;Unicode" means idle and "&amp;Stop Process" means running, and both the click
''' handler and the Closed handler branch on it. The variables myApp, myPresent,
''' hasActiveApplication and hasActivePresentation carry the COM objects and readiness flags between
''' the handlers.
''' </summary>
Public Class Automation

    <STAThread()> _
    Public Shared Sub main()
        Application.EnableVisualStyles()
        Application.Run(New Automation)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "Buttons Event"
    ''' <summary>
    ''' Picking any file marks both flags ready, even though the file is not yet open in PowerPoint;
    ''' the convert handler later decides whether to open it or reuse an open copy.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Try
            Browse_Status = True
            OFD.ShowDialog()

            If OFD.FileName.Trim <> "" Then
                Me.txtBrowse.Text = OFD.FileName
                ' Inserts the suffix before the last dot, so "C:\d\deck.ppt" becomes
                ' "C:\d\deck(Unicode).ppt".
                Me.txtSaveAs.Text = Me.txtBrowse.Text.Insert(Me.txtBrowse.Text.LastIndexOf("."), "(Unicode)")
                Me.btnConvert.Select()
                hasActiveApplication = True
                hasActivePresentation = True
            Else
                hasActiveApplication = False
                hasActivePresentation = False
            End If

        Catch ex As Exception
            ' End stops the whole process at once, without running the form's Closed handler.
            MsgBox(ex.Message & vbNewLine & "Exception Source: " & ex.Source, vbInformation, "Northwind Language Lab")
            End
        End Try
    End Sub


    ''' <summary>
    ''' Only replaces the target path; a cancelled dialog leaves the earlier suggestion in place.
    ''' </summary>
    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        Try
            SFD.ShowDialog()
            If SFD.FileName.Trim <> "" Then
                Me.txtSaveAs.Text = SFD.FileName
                Me.btnConvert.Select()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & "Exception Source: " & ex.Source, vbInformation, "Northwind Language Lab")
            End
        End Try

    End Sub
#End Region

#Region "Form Events"
    Private Sub Automation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' Failing to create the controller is fatal, so the app ends before any PowerPoint
            ' work starts.
            ConvertToUnicode = New ZenbeLio.ConversionController
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & "Exception Source : " & ex.Source, vbCritical, "Northwind Language Lab")
            End
        End Try

        Me.OFD.Filter = "Power Point Presentations(*.ppt, *.pps, *.pot)|*.ppt;*.pps;*.pot"
        Me.SFD.Filter = "Power Point Presentations(*.ppt)|*.ppt"
        Browse_Status = False
        ' Try to connect and assign values to variables.

        Try
            ' GetObject with no path attaches only to an already running PowerPoint and throws if
            ' there is none. ActivePresentation also throws when no presentation is open, which
            ' leaves hasActivePresentation unset.
            myApp = GetObject(, "PowerPoint.Application")
            hasActiveApplication = True
            myPresent = myApp.ActivePresentation
            hasActivePresentation = True
        Catch ex As Exception
            MsgBox("No active Powerpoint application", vbInformation, "Northwind Language Lab of Contoso Research")
        End Try

        ' This Try has an empty Catch, so an error while reading the presentation's name or state
        ' leaves the text boxes as they were.
        If hasActiveApplication = True Then
            Try
                ' Saved is a tri-state, where msoFalse means unsaved changes. The paths are cleared so
                ' the user must browse to a saved file instead.
                If myPresent.Saved = Microsoft.Office.Core.MsoTriState.msoFalse Then
                    MsgBox("The active presentation [" & myPresent.FullName & "]" & vbNewLine & "Is not saved." & vbNewLine & "Please save your presentation before converting.", vbInformation, "Northwind Language Lab")
                    Me.txtBrowse.Text = ""
                    Me.txtSaveAs.Text = ""
                    Me.btnBrowse.Select()
                Else
                    Me.txtBrowse.Text = myApp.ActivePresentation.FullName
                    Me.txtSaveAs.Text = Me.txtBrowse.Text.Insert(Me.txtBrowse.Text.LastIndexOf("."), "(Unicode)")

                    myPresent = myApp.ActivePresentation
                    hasActivePresentation = True
                    hasActiveApplication = True
                    Me.btnConvert.Select()
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The flow is: attach to PowerPoint, check both paths, then either reuse the source if it is
    ''' already open or open it, close any open copy of the target, SaveAs, and call Convert.
    ''' </summary>
    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click

        Select Case Me.btnConvert.Text
            Case "To &Unicode"
                Me.btnConvert.Text = "&Stop Process"
                terminator = False
                Me.btnBrowse.Enabled = False
                Me.btnSaveAs.Enabled = False

                Try
                    ' Reattaching here picks up a PowerPoint the user may have started or closed
                    ' since the form loaded.
                    myApp = GetObject(, "PowerPoint.Application")
                    hasActiveApplication = True
                    myPresent = myApp.ActivePresentation
                    hasActivePresentation = True
                Catch ex As Exception
                    ' With no running instance a new one is started, but hasActiveApplication
                    ' keeps whatever Load or Browse set. The check below therefore relies on those
                    ' earlier values.
                    myApp = New PowerPoint.ApplicationClass
                    Me.txtBrowse.Select()

                End Try
                If Me.txtBrowse.Text.Trim = "" Or hasActiveApplication = False Then
                    MsgBox("File does not exist." & vbNewLine & "Please select a file and try again!", vbInformation, "Northwind Language Lab")
                    Me.btnBrowse.Select()
                    Me.btnConvert.Text = "To &Unicode"
                    Me.btnBrowse.Enabled = True
                    Me.btnSaveAs.Enabled = True
                    Exit Sub
                End If


                If hasActiveApplication = True Then
                    If Me.txtSaveAs.Text.Trim = "" Then
                        MsgBox("Please select the path to Save the converted document.", vbInformation, "Northwind Language Lab")
                        Me.btnSaveAs.Select()
                        Me.btnConvert.Text = "To &Unicode"
                        Me.btnBrowse.Enabled = True
                        Me.btnSaveAs.Enabled = True
                        Exit Sub
                    Else
                        If hasActivePresentation = True Then

                            ' An already open source is reused as is; otherwise the file is opened
                            ' from disk in the branch below.
                            If ExistsPresentation(Me.txtBrowse.Text) = True Then

                                Try
                                    ' GetIndexOf turns the path into an index into Presentations,
                                    ' so Presentations must still contain that path at this point.
                                    myPresent = myApp.Presentations(GetIndexOf(Me.txtBrowse.Text))
                                    If IO.File.Exists(Me.txtSaveAs.Text) Then
                                        If MsgBox("The file [" & Me.txtSaveAs.Text & "] already exists," & vbNewLine & _
                                        "Do you want to over wirte this file?", MsgBoxStyle.YesNo, "Northwind Language Lab") = MsgBoxResult.No Then
                                            Me.btnConvert.Text = "To &Unicode"
                                            Me.btnBrowse.Enabled = True
                                            Me.btnSaveAs.Enabled = True
                                            Me.txtSaveAs.Text = ""
                                            Me.btnSaveAs.Select()
                                            Exit Sub
                                        End If
                                    End If
                                    ' Any presentation already open under the target path is
                                    ' closed first, so SaveAs does not collide with a file that
                                    ' PowerPoint holds.
                                    If ExistsPresentation(Me.txtSaveAs.Text) Then
                                        myApp.Presentations(GetIndexOf(Me.txtSaveAs.Text)).Close()
                                    End If
                                    ' After SaveAs, myPresent stands for the file at the target
                                    ' path. Convert and the Save that follows therefore work on
                                    ' the copy, and the source file on disk is left unchanged.
                                    myPresent.SaveAs(Me.txtSaveAs.Text, PowerPoint.PpSaveAsFileType.ppSaveAsPresentation, Microsoft.Office.Core.MsoTriState.msoTriStateMixed)
                                    Me.PBar.Value = 10
                                    Convert(Me)

                                    myPresent.Save()
                                    ' Closing while the caption still reads "&Stop Process" makes
                                    ' the Closed handler save and close the presentation again
                                    ' whenever PBar is below 1000.
                                    Me.txtBrowse.Text = Me.txtSaveAs.Text
                                    Me.Close()
                                Catch ex As Exception
                                    MsgBox(ex.Message & vbNewLine & "Exception Source: " & ex.Source, vbInformation, "Northwind Language Lab")
                                End Try
                            Else
                                Try
                                    myApp.Visible = Microsoft.Office.Core.MsoTriState.msoCTrue
                                    ' The arguments after the path are ReadOnly = false, Untitled
                                    ' = false and WithWindow = true, so the file opens editable in
                                    ' a visible window.
                                    myPresent = myApp.Presentations.Open(Me.txtBrowse.Text, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue)
                                    If IO.File.Exists(Me.txtSaveAs.Text) Then
                                        If MsgBox("The file [" & Me.txtSaveAs.Text & "] already exists," & vbNewLine & _
                                        "Do you want to over wirte this file?", MsgBoxStyle.YesNo, "Northwind Language Lab") = MsgBoxResult.No Then
                                            Application.DoEvents()
                                            Me.btnConvert.Text = "To &Unicode"
                                            Me.btnBrowse.Enabled = True
                                            Me.btnSaveAs.Enabled = True
                                            Me.txtSaveAs.Text = ""
                                            Me.btnSaveAs.Select()
                                            Exit Sub
                                        End If
                                    End If
                                    If ExistsPresentation(Me.txtSaveAs.Text) Then
                                        myApp.Presentations(GetIndexOf(Me.txtSaveAs.Text)).Close()
                                    End If
                                    myPresent.SaveAs(Me.txtSaveAs.Text, PowerPoint.PpSaveAsFileType.ppSaveAsPresentation, Microsoft.Office.Core.MsoTriState.msoTriStateMixed)
                                    Me.PBar.Value = 10
                                    Convert(Me)

                                    myPresent.Save()

                                Catch ex As Exception
                                    MsgBox(ex.Message & vbNewLine & "Exception Source: " & ex.Source, vbInformation, "Northwind Language Lab")
                                End Try
                            End If
                        End If
                    End If
                End If
                ' Every path that reaches this point, including a caught error above, closes the
                ' form.
                Me.PBar.Value = 0
                Me.Close()
            ' Stopping saves whatever state the copy has reached and sets terminator to True
            ' before closing; any error here is swallowed.
            Case "&Stop Process"
                Try
                    Dim saveAsPath As String = Me.txtSaveAs.Text
                    myPresent.Save()
                    Me.PBar.Value = 0
                    terminator = True
                    MsgBox("The process has been aborted.", vbExclamation, "Northwind Language Lab")
                    Me.Close()
                Catch ex As Exception

                End Try
        End Select

    End Sub

    Private Sub Automation_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Runs only when the form closes mid-process, meaning the caption still reads "&Stop
        ' Process" and PBar has not reached 1000. It saves and closes the presentation, ignoring
        ' errors.
        If Me.PBar.Value < 1000 And Me.btnConvert.Text = "&Stop Process" Then
            Try
                myPresent.Save()
                myPresent.Close()
            Catch ex As Exception

            End Try
        End If
        ' Dropping the reference and forcing a collection lets the runtime release its COM wrapper
        ' around PowerPoint.
        myApp = Nothing
        GC.Collect()
    End Sub

#End Region

    ''' <summary>
    ''' End terminates the process immediately, skipping the Closed handler's save-and-close.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        End
    End Sub

End Class
