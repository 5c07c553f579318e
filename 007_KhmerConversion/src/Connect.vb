' Adds a Khmer Conversion button to the Standard toolbar of whichever Office host loads it (Word,
' Excel, Publisher or PowerPoint) and starts a matching external converter program when the button
' is clicked. OnConnection checks the host's type, stores the host in a typed field, and builds
' the button through MsOfficeControls into a WithEvents field whose Click handler launches the
' converter. Each handler works out the system drive, switches the working directory to the
' converter's install folder, starts the executable there and restores the directory.
' OnBeginShutdown removes the button again for the same host.
Imports Extensibility
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Publisher
Imports Microsoft.Office.Interop.PowerPoint
Imports Microsoft.Office.Core
Imports System.Runtime.InteropServices


'''<summary>The object for implementing an Add-in.</summary>
'''<seealso class='IDTExtensibility2' />
<GuidAttribute("A738BC86-8FC8-452E-9332-94CE914A4432"),ProgId("KhmerConversion.Connect")> _
Public Class Connect
	Implements IDTExtensibility2

	''' <summary>
	''' Host passed in at connection; its runtime type decides which typed field below is filled and
	''' which branch OnConnection and OnBeginShutdown take.
	''' </summary>
	Private applicationObject As Object
	Private addInInstance As Object
	''' <summary>
	''' Only the field matching the host is set in a loaded instance; the other three stay Nothing.
	''' </summary>
	Private WrdApp As Microsoft.Office.Interop.Word.Application
	Private XslApp As Microsoft.Office.Interop.Excel.Application
	Private PbsApp As Microsoft.Office.Interop.Publisher.Application
	Private PptApp As Microsoft.Office.Interop.PowerPoint.Application
	''' <summary>
	''' Assigning a created button to one of these WithEvents fields is what hooks it to the
	''' matching Click handler below, and the field holds the button while the add-in is loaded.
	''' </summary>
	WithEvents BtnWrdCon As Microsoft.Office.Core.CommandBarButton
	WithEvents BtnXslCon As Microsoft.Office.Core.CommandBarButton
	WithEvents BtnPbsCon As Microsoft.Office.Core.CommandBarButton
	WithEvents BtnPptCon As Microsoft.Office.Core.CommandBarButton
	''' <summary>
	''' Scratch values shared by the four Click handlers; every click recomputes all three, so none
	''' carries meaning between clicks.
	''' </summary>
	Dim Path As String
	Dim RootPath As String
	Dim OrigPath As String

	Private Sub BtnPbsCon_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles BtnPbsCon.Click
		Dim termArray As String()
		' Splitting the system directory on backslashes leaves the drive in the first element: for
		' C:\Windows\System32 the parts are C:, Windows and System32, so RootPath becomes C: and
		' the install folder resolves under C:\Program Files.
		ReDim termArray(System.Environment.SystemDirectory.Split("\").Length)
		termArray = System.Environment.SystemDirectory.Split("\")
		RootPath = termArray(0)

		' The converter inherits the host's working directory. It is switched to the install
		' folder for the launch and put back right afterwards, even when the launch fails, so
		' the host keeps its own directory. The path holds spaces, so it is quoted.
		OrigPath = System.Environment.CurrentDirectory
		System.Environment.CurrentDirectory = RootPath & "\Program Files\TALRITEC Software\Khmer Unicode Conversion"
		Path = RootPath & "\Program Files\TALRITEC Software\Khmer Unicode Conversion"

		Try
			' Shell starts the converter without waiting for it to exit, so the Finally block
			' restores the directory as soon as the process is launched, not when the conversion
			' ends.
			Shell("""" & Path & "\PublisherConversion.exe""", AppWinStyle.NormalFocus)
		Finally
			System.Environment.CurrentDirectory = OrigPath
		End Try
	End Sub

	''' <summary>
	''' Same steps as the Publisher handler, launching the PowerPoint converter from the same
	''' install folder.
	''' </summary>
	Private Sub BtnPptCon_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles BtnPptCon.Click
		Dim termArray As String()
		ReDim termArray(System.Environment.SystemDirectory.Split("\").Length)
		termArray = System.Environment.SystemDirectory.Split("\")
		RootPath = termArray(0)

		OrigPath = System.Environment.CurrentDirectory
		System.Environment.CurrentDirectory = RootPath & "\Program Files\TALRITEC Software\Khmer Unicode Conversion"
		Path = RootPath & "\Program Files\TALRITEC Software\Khmer Unicode Conversion"

		Try
			Shell("""" & Path & "\PowerPointConversion.exe""", AppWinStyle.NormalFocus)
		Finally
			System.Environment.CurrentDirectory = OrigPath
		End Try
	End Sub

	''' <summary>
	''' Same steps as the Publisher handler, launching the Word converter.
	''' </summary>
	Private Sub BtnWrdCon_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles BtnWrdCon.Click
		Dim termArray As String()
		ReDim termArray(System.Environment.SystemDirectory.Split("\").Length)
		termArray = System.Environment.SystemDirectory.Split("\")
		RootPath = termArray(0)

		OrigPath = System.Environment.CurrentDirectory
		System.Environment.CurrentDirectory = RootPath & "\Program Files\TALRITEC Software\Khmer Unicode Conversion"
		Path = RootPath & "\Program Files\TALRITEC Software\Khmer Unicode Conversion"

		Try
			Shell("""" & Path & "\wordConversion.exe""", AppWinStyle.NormalFocus)
		Finally
			System.Environment.CurrentDirectory = OrigPath
		End Try
	End Sub

	''' <summary>
	''' Same steps as the Publisher handler, launching the Excel converter.
	''' </summary>
	Private Sub BtnXslCon_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles BtnXslCon.Click
		Dim termArray As String()
		ReDim termArray(System.Environment.SystemDirectory.Split("\").Length)
		termArray = System.Environment.SystemDirectory.Split("\")
		RootPath = termArray(0)

		OrigPath = System.Environment.CurrentDirectory
		System.Environment.CurrentDirectory = RootPath & "\Program Files\TALRITEC Software\Khmer Unicode Conversion"
		Path = RootPath & "\Program Files\TALRITEC Software\Khmer Unicode Conversion"

		Try
			Shell("""" & Path & "\ExcelConversion.exe""", AppWinStyle.NormalFocus)
		Finally
			System.Environment.CurrentDirectory = OrigPath
		End Try
	End Sub

	''' <summary>
	''' Removes the toolbar button through the typed field OnConnection filled for this host; if the
	''' host matched none of the four types, nothing is removed.
	''' </summary>
	Public Sub OnBeginShutdown(ByRef custom As Array) Implements IDTExtensibility2.OnBeginShutdown
		If TypeOf (applicationObject) Is Microsoft.Office.Interop.Word.Application Then
			Dim bar As New MsOfficeControls(WrdApp)
			bar.DelButton("Standard", "Khmer Conversion")
		ElseIf TypeOf (applicationObject) Is Microsoft.Office.Interop.Excel.Application Then
			Dim bar As New MsOfficeControls(XslApp)
			bar.DelButton("Standard", "Khmer Conversion")
		ElseIf TypeOf (applicationObject) Is Microsoft.Office.Interop.Publisher.Application Then
			Dim bar As New MsOfficeControls(PbsApp)
			bar.DelButton("Standard", "Khmer Conversion")
		ElseIf TypeOf (applicationObject) Is Microsoft.Office.Interop.PowerPoint.Application Then
			Dim bar As New MsOfficeControls(PptApp)
			bar.DelButton("Standard", "Khmer Conversion")
		End If
	End Sub

	''' <summary>
	''' Required by IDTExtensibility2 but empty here, as are OnStartupComplete and OnDisconnection;
	''' button cleanup happens only in OnBeginShutdown.
	''' </summary>
	Public Sub OnAddInsUpdate(ByRef custom As Array) Implements IDTExtensibility2.OnAddInsUpdate
	End Sub

	Public Sub OnStartupComplete(ByRef custom As Array) Implements IDTExtensibility2.OnStartupComplete
	End Sub

	Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As Array) Implements IDTExtensibility2.OnDisconnection
	End Sub

	''' <summary>
	''' Stores the host, then for whichever of the four hosts it is, deletes any button already
	''' tagged Khmer Conversion before adding a fresh one, so connecting again does not leave a
	''' duplicate.
	''' </summary>
	Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As Array) Implements IDTExtensibility2.OnConnection
		applicationObject = application
		addInInstance = addInInst

		If TypeOf (applicationObject) Is Microsoft.Office.Interop.Word.Application Then
			WrdApp = applicationObject
			Dim bar As New MsOfficeControls(WrdApp)
			bar.DelButton("Standard", "Khmer Conversion")
			' The action string names this class's ProgId, tying the button to this add-in; the
			' returned button lands in the WithEvents field that enables click handling.
			BtnWrdCon = bar.AddButtonInToolBar("Standard", "Khmer Conversion", "!<KhmerConversion.Connect>")
		ElseIf TypeOf (applicationObject) Is Microsoft.Office.Interop.Excel.Application Then
			XslApp = applicationObject
			Dim bar As New MsOfficeControls(XslApp)
			bar.DelButton("Standard", "Khmer Conversion")
			BtnXslCon = bar.AddButtonInToolBar("Standard", "Khmer Conversion", "!<KhmerConversion.Connect>")
		ElseIf TypeOf (applicationObject) Is Microsoft.Office.Interop.Publisher.Application Then
			PbsApp = applicationObject
			Dim bar As New MsOfficeControls(PbsApp)
			bar.DelButton("Standard", "Khmer Conversion")
			BtnPbsCon = bar.AddButtonInToolBar("Standard", "Khmer Conversion", "!<KhmerConversion.Connect>")
		ElseIf TypeOf (applicationObject) Is Microsoft.Office.Interop.PowerPoint.Application Then
			PptApp = applicationObject
			Dim bar As New MsOfficeControls(PptApp)
			bar.DelButton("Standard", "Khmer Conversion")
			BtnPptCon = bar.AddButtonInToolBar("Standard", "Khmer Conversion", "!<KhmerConversion.Connect>")
		End If
	End Sub
End Class
