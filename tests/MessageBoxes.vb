' Shared by the test projects that press a button which shows a MsgBox: a Windows Forms timer
' answers each box, so the test goes on.
Public Module MessageBoxes
    ''' <summary>Runs action while a timer closes every MsgBox it shows; returns the last message shown.</summary>
    Public Function Answering(ByVal action As Action) As String
        Dim said As String = Nothing
        Using t As New Timer()
            t.Interval = 200
            AddHandler t.Tick, Sub()
                                   For Each box As Form In Application.OpenForms
                                       If box.GetType().Name = "MessageBoxForm" Then
                                           said = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                           box.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
            t.Start()
            action()
            t.Stop()
        End Using
        Return said
    End Function
End Module
