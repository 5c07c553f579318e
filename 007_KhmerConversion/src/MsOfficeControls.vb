' Wraps a host application's command bars, held late-bound as Object so the same calls serve any
' of the Office hosts Connect passes in. The builders create temporary popups and caption-style
' buttons and copy each caption into Tag, and the delete methods look controls up by that tag, so
' the caption used to add a control is also the key for removing it. The host must be supplied,
' through the constructor or SetApplicationObject, before any other member is called.
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Core

Public Class MsOfficeControls

	''' <summary>
	''' Late-bound host; every CommandBars access below is resolved at runtime, so an unknown bar or
	''' control name fails only when that call runs.
	''' </summary>
	Dim ObjApp As Object

	''' <summary>
	''' Lets an instance made with the parameterless constructor receive its host afterwards.
	''' </summary>
	WriteOnly Property SetApplicationObject() As Object
		Set(ByVal Value As Object)
			ObjApp = Value
		End Set
	End Property

	Public Sub DelMenu(ByVal ComBarCtrlName As String, ByVal CtrlName As String)
		Dim MsCtrl As CommandBarControl

		' The third FindControl argument is the tag, which the builders set equal to the caption;
		' FindControl returns a single control, so one call deletes at most one match.
		MsCtrl = ObjApp.CommandBars(ComBarCtrlName).FindControl(, , CtrlName, , )
		If Not IsNothing(MsCtrl) Then
			MsCtrl.Delete()
		End If
	End Sub

	''' <summary>
	''' Same tag lookup as DelMenu; when no control carries the tag, nothing is deleted.
	''' </summary>
	Public Sub DelButton(ByVal ComBarName As String, ByVal CtrlName As String)
		Dim MsCtrl As CommandBarControl

		MsCtrl = ObjApp.CommandBars(ComBarName).FindControl(, , CtrlName, , )
		If Not IsNothing(MsCtrl) Then
			MsCtrl.Delete()
		End If
		MsCtrl = Nothing
	End Sub

	Public Function AddMenu(ByVal AfterMenu As String, ByVal ctlname As String) As CommandBarPopup
		Dim MsCtrlPop As CommandBarPopup
		Dim AfterMenuIndex As Integer

		' The popup is inserted at the named menu's index, so it takes that slot and the named
		' menu moves right: if that menu has Index 7, the popup becomes 7 and the named menu 8.
		AfterMenuIndex = ObjApp.CommandBars("Menu Bar").Controls(AfterMenu).Index
		MsCtrlPop = ObjApp.CommandBars("Menu Bar").Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlPopup, , , AfterMenuIndex, True)
		MsCtrlPop.Caption = ctlname
		MsCtrlPop.Visible = True
		MsCtrlPop.Tag = MsCtrlPop.Caption

		Return MsCtrlPop
	End Function
	''' <summary>
	''' Takes the insertion position directly instead of looking it up from a menu name.
	''' </summary>
	Public Function AddMenu(ByVal AfterMenu As Integer, ByVal ctlname As String) As CommandBarPopup
		Dim MsCtrlPop As CommandBarPopup

		MsCtrlPop = ObjApp.CommandBars("Menu Bar").Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlPopup, , , AfterMenu, True)
		MsCtrlPop.Caption = ctlname
		MsCtrlPop.Visible = True
		MsCtrlPop.Tag = MsCtrlPop.Caption

		Return MsCtrlPop
	End Function

	Public Function AddButtonInMenu(ByVal myctl As CommandBarPopup, ByVal btnname As String, ByVal ActionString As String) As CommandBarButton
		Dim tmp As CommandBarButton
		' Temporary button inside the given popup; OnAction receives the action string the host
		' uses when it is clicked.
		tmp = myctl.Controls.Add(MsoControlType.msoControlButton, , , , True)
		tmp.Caption = btnname
		tmp.Tag = tmp.Caption
		tmp.Style = MsoButtonStyle.msoButtonCaption
		tmp.OnAction = ActionString
		tmp.Visible = True

		Return tmp
	End Function

	Public Function AddButtonInMenu(ByVal myctl As CommandBarPopup, ByVal btnname As String) As CommandBarButton
		Dim tmp As CommandBarButton
		tmp = myctl.Controls.Add(MsoControlType.msoControlButton, , , , True)
		tmp.Caption = btnname
		tmp.Tag = tmp.Caption
		tmp.Style = MsoButtonStyle.msoButtonCaption
		tmp.Visible = True

		Return tmp
	End Function

	''' <summary>
	''' MyType must produce a control that converts to CommandBarButton, because the result is
	''' assigned to one.
	''' </summary>
	Public Function AddButtonInMenu(ByVal myctl As CommandBarPopup, ByVal btnname As String, ByVal MyType As MsoControlType, ByVal ActionString As String) As CommandBarButton
		Dim tmp As CommandBarButton
		tmp = myctl.Controls.Add(MyType, , , , True)
		tmp.Caption = btnname
		tmp.Tag = tmp.Caption
		tmp.Style = MsoButtonStyle.msoButtonCaption
		tmp.OnAction = ActionString
		tmp.Visible = True

		Return tmp
	End Function

	Public Function AddButtonInToolBar(ByVal BasicToolBarName As String, ByVal btnname As String) As CommandBarButton
		Dim tmp As CommandBarButton

		' The last argument makes the control temporary, so
		' Office does not keep it after the host closes.
		tmp = ObjApp.CommandBars(BasicToolBarName).Controls.Add(MsoControlType.msoControlButton, , , , True)
		tmp.Caption = btnname
		tmp.Tag = tmp.Caption
		tmp.Style = MsoButtonStyle.msoButtonCaption
		tmp.Visible = True

		Return tmp
	End Function
	''' <summary>
	''' Same as the overload above but also sets OnAction; Connect passes its ProgId action string
	''' here.
	''' </summary>
	Public Function AddButtonInToolBar(ByVal BasicToolBarName As String, ByVal btnname As String, ByVal Action As String) As CommandBarButton
		Dim tmp As CommandBarButton

		tmp = ObjApp.CommandBars(BasicToolBarName).Controls.Add(MsoControlType.msoControlButton, , , , True)
		tmp.Caption = btnname
		tmp.Tag = tmp.Caption
		tmp.Style = MsoButtonStyle.msoButtonCaption
		tmp.OnAction = Action
		tmp.Visible = True

		Return tmp
	End Function

	''' <summary>
	''' Unlike the other builders this sets no Tag, so DelMenu cannot find it by caption.
	''' </summary>
	Public Function AddSubMenu(ByVal myctl As CommandBarPopup, ByVal ctlname As String) As CommandBarControl
		Dim tmp As CommandBarControl

		tmp = myctl.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlPopup, , , , True)
		tmp.Caption = ctlname
		tmp.Visible = True

		Return tmp
	End Function


	''' <summary>
	''' Keeps the host that every later command-bar call uses.
	''' </summary>
	Sub New(ByVal ApplicationObject As Object)
		ObjApp = ApplicationObject
	End Sub
	Sub New()
	End Sub
End Class
