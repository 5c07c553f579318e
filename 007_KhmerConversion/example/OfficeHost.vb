Imports Extensibility
Imports Microsoft.Office.Core

''' <summary>
''' Plays the Office host for the add-in, and no more: creates KhmerConversion.Connect as Office
''' does, connects it to the named host's stand-in with the document open, clicks its button, and
''' shuts the host down.
''' Usage: OfficeHost Word|Excel|PowerPoint|Publisher document
''' </summary>
Module OfficeHost

    Function Main(ByVal args As String()) As Integer
        If args.Length <> 2 Then
            Console.WriteLine("Usage: OfficeHost Word|Excel|PowerPoint|Publisher document")
            Return 1
        End If

        Dim host As StandIn.HostApplication
        Select Case args(0).ToLowerInvariant()
            Case "word" : host = New Microsoft.Office.Interop.Word.Application
            Case "excel" : host = New Microsoft.Office.Interop.Excel.Application
            Case "powerpoint" : host = New Microsoft.Office.Interop.PowerPoint.Application
            Case "publisher" : host = New Microsoft.Office.Interop.Publisher.ApplicationClass
            Case Else
                Console.WriteLine("Unknown host: " & args(0))
                Return 1
        End Select
        Dim document As String = IO.Path.GetFullPath(args(1))
        host.OpenRunning(document)
        ' The converter that the button starts inherits this and finds the running host's document.
        Environment.SetEnvironmentVariable("OFFICE_DOCUMENT", document)

        ' CreateObject finds the class by its ProgId among the loaded assemblies: load the add-in's.
        Console.WriteLine("Loading add-in " & GetType(KhmerConversion.Connect).Assembly.GetName().Name & " into " & args(0) & " with " & document)
        Dim addIn As IDTExtensibility2 = CreateObject("KhmerConversion.Connect")
        Dim custom As Array = New Object() {}
        addIn.OnConnection(host, ext_ConnectMode.ext_cm_Startup, addIn, custom)
        PrintBar(host)

        Dim button As CommandBarButton = host.CommandBars("Standard").FindControl(, , "Khmer Conversion")
        Console.WriteLine("Clicking " & button.Caption)
        Try
            button.Execute()
            ' The converter runs on its own: give it time to attach to the document.
            Threading.Thread.Sleep(5000)
        Catch ex As Exception
            Console.WriteLine("The add-in's click failed: " & ex.Message)
        End Try

        Console.WriteLine("Closing " & args(0))
        addIn.OnBeginShutdown(custom)
        PrintBar(host)
        Return 0
    End Function

    Private Sub PrintBar(ByVal host As StandIn.HostApplication)
        Console.WriteLine("Standard bar:")
        For Each c As CommandBarControl In host.CommandBars("Standard").Controls
            Console.WriteLine("  " & c.Caption.Replace("&", "") & If(c.OnAction <> "", "  [Tag " & c.Tag & ", OnAction " & c.OnAction & "]", ""))
        Next
    End Sub
End Module
