Imports Extensibility
Imports Microsoft.Office.Core
Imports KhmerConversion
Imports Xunit

Public Class ConnectTests

    ''' <summary>
    ''' Matches on caption rather than Tag, so a repeated button with the same caption still counts
    ''' and Assert.Single can catch it.
    ''' </summary>
    Private Shared Function Buttons(ByVal host As StandIn.HostApplication) As List(Of CommandBarControl)
        Return host.CommandBars("Standard").Controls.Cast(Of CommandBarControl)().Where(Function(c) c.Caption = "Khmer Conversion").ToList()
    End Function

    ''' <summary>
    ''' Runs once for each of the four host classes the add-in may be connected to.
    ''' </summary>
    <Theory>
    <InlineData(GetType(Microsoft.Office.Interop.Word.Application))>
    <InlineData(GetType(Microsoft.Office.Interop.Excel.Application))>
    <InlineData(GetType(Microsoft.Office.Interop.PowerPoint.Application))>
    <InlineData(GetType(Microsoft.Office.Interop.Publisher.ApplicationClass))>
    Public Sub StartAddsOneKhmerConversionButtonAndShutdownRemovesIt(ByVal hostType As Type)
        Dim host As StandIn.HostApplication = Activator.CreateInstance(hostType)
        Dim custom As Array = New Object() {}
        ' Built directly, with no ProgId lookup through CreateObject.
        Dim addIn As IDTExtensibility2 = New Connect
        addIn.OnConnection(host, ext_ConnectMode.ext_cm_Startup, addIn, custom)
        Dim button As CommandBarButton = Assert.Single(Buttons(host))
        Assert.Equal("Khmer Conversion", button.Tag)
        Assert.Equal("!<KhmerConversion.Connect>", button.OnAction)

        ' The host starts the add-in again while its button is still on the bar.
        addIn = New Connect
        ' A fresh instance connected to the same host must leave exactly one button, not add a
        ' second beside the one already on the bar.
        addIn.OnConnection(host, ext_ConnectMode.ext_cm_Startup, addIn, custom)
        Assert.Single(Buttons(host))

        ' Shutting down the second instance must remove the button, even though the first instance
        ' put it there.
        addIn.OnBeginShutdown(custom)
        Assert.Empty(Buttons(host))
    End Sub

    <Fact>
    Public Sub MenuCallsAddAndRemoveTheKhmerToolsMenu()
        Dim host As New Microsoft.Office.Interop.Excel.Application
        Dim menuBar As CommandBar = host.CommandBars("Menu Bar")
        Dim help As Integer = menuBar.Controls("Help").Index
        Dim bar As New MsOfficeControls(host)

        ' AddMenu places the new popup before Help, so the popup takes Help's old index and Help
        ' moves one place on.
        Dim menu As CommandBarPopup = bar.AddMenu("Help", "&Khmer Tools (TALRITEC)")
        Assert.Equal(help, menu.Index)
        Assert.Equal(help + 1, menuBar.Controls("Help").Index)
        Dim convert As CommandBarButton = bar.AddButtonInMenu(menu, "Convert", "!<KhmerConversion.Connect>")
        Dim fonts As CommandBarControl = bar.AddSubMenu(menu, "Fonts")
        Assert.Equal({"Convert", "Fonts"}, menu.Controls.Cast(Of CommandBarControl)().Select(Function(c) c.Caption))
        ' The button gets its caption as its Tag, while the submenu gets no Tag.
        Assert.Equal({"Convert", ""}, {convert.Tag, fonts.Tag})
        Assert.IsType(Of CommandBarPopup)(fonts)

        ' Once the menu is deleted, Help must be back at its first index.
        bar.DelMenu("Menu Bar", "&Khmer Tools (TALRITEC)")
        Assert.Null(menuBar.FindControl(, , "&Khmer Tools (TALRITEC)"))
        Assert.Equal(help, menuBar.Controls("Help").Index)
    End Sub
End Class
