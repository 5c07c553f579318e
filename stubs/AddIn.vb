' Office stand-in for the add-in (007_KhmerConversion): the add-in interface an Office host calls
' (Extensibility), the command bars every host shows (Microsoft.Office.Core), and the Word, Excel
' and PowerPoint applications the add-in tells apart (Microsoft.Office.Interop.*). Office itself
' can't be had here; this is a plain replacement written from the add-in's calls.

Namespace Extensibility
    Public Enum ext_ConnectMode
        ext_cm_Startup = 1
    End Enum

    Public Enum ext_DisconnectMode
        ext_dm_HostShutdown = 0
    End Enum

    ''' <summary>What a host calls on an add-in while it loads, runs and closes.</summary>
    Public Interface IDTExtensibility2
        Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As Array)
        Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As Array)
        Sub OnAddInsUpdate(ByRef custom As Array)
        Sub OnStartupComplete(ByRef custom As Array)
        Sub OnBeginShutdown(ByRef custom As Array)
    End Interface
End Namespace

Namespace Microsoft.Office.Core
    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    Public Enum MsoButtonStyle
        msoButtonCaption = 2
    End Enum

    ''' <summary>A host's command bars, found by name.</summary>
    Public Class CommandBars
        Private ReadOnly bars As New List(Of CommandBar)

        Friend Sub New()
            Dim standard As New CommandBar("Standard")
            For Each caption As String In New String() {"&New", "&Open", "&Save", "&Print"}
                standard.Controls.Add(MsoControlType.msoControlButton).Caption = caption
            Next
            Dim menus As New CommandBar("Menu Bar")
            For Each caption As String In New String() {"&File", "&Edit", "&View", "&Insert", "F&ormat", "&Tools", "&Window", "&Help"}
                menus.Controls.Add(MsoControlType.msoControlPopup).Caption = caption
            Next
            bars.Add(standard)
            bars.Add(menus)
        End Sub

        ''' <summary>A bar by its name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As String) As CommandBar
            Get
                For Each bar As CommandBar In bars
                    If String.Equals(bar.Name, Index, StringComparison.OrdinalIgnoreCase) Then Return bar
                Next
                Throw New ArgumentException("No command bar named " & Index & ".")
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public ReadOnly Name As String
        Private ReadOnly items As CommandBarControls

        Friend Sub New(ByVal name As String)
            Me.Name = name
            items = New CommandBarControls()
        End Sub

        Public ReadOnly Property Controls() As CommandBarControls
            Get
                Return items
            End Get
        End Property

        ''' <summary>The first control on this bar with the Tag; Nothing when none has it. The callers give the Tag alone.</summary>
        Public Function FindControl(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Tag As Object = Nothing, Optional ByVal Visible As Object = Nothing, Optional ByVal Recursive As Object = Nothing) As CommandBarControl
            Return items.List.Find(Function(c) c.Tag = CStr(Tag))
        End Function
    End Class

    ''' <summary>The controls of a bar or of a popup, 1-based, found by caption.</summary>
    Public Class CommandBarControls
        Inherits StandIn.OneBased(Of CommandBarControl)

        ''' <summary>A control by its caption (the &amp; of its access key aside).</summary>
        Default Public Shadows ReadOnly Property Item(ByVal Index As String) As CommandBarControl
            Get
                For Each c As CommandBarControl In List
                    If String.Equals(c.Caption.Replace("&", ""), Index.Replace("&", ""), StringComparison.OrdinalIgnoreCase) Then Return c
                Next
                Throw New ArgumentException("No control named " & Index & ".")
            End Get
        End Property

        ''' <summary>
        ''' Adds a popup when Type is msoControlPopup, else a button, before the 1-based position Before, or at the end.
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim c As CommandBarControl
            If CInt(Type) = MsoControlType.msoControlPopup Then
                c = New CommandBarPopup()
            Else
                c = New CommandBarButton()
            End If
            c.Parent = Me
            If Given(Before) Then
                List.Insert(CInt(Before) - 1, c)
            Else
                List.Add(c)
            End If
            Return c
        End Function

        ''' <summary>Whether an optional argument was given: a late-bound call leaves out Missing.</summary>
        Private Shared Function Given(ByVal value As Object) As Boolean
            Return value IsNot Nothing AndAlso Not TypeOf value Is System.Reflection.Missing
        End Function

        Friend Sub Remove(ByVal c As CommandBarControl)
            List.Remove(c)
        End Sub

        Friend Function IndexOf(ByVal c As CommandBarControl) As Integer
            Return List.IndexOf(c) + 1
        End Function
    End Class

    Public MustInherit Class CommandBarControl
        Friend Parent As CommandBarControls
        Public Caption As String = ""
        Public Tag As String = ""
        Public OnAction As String = ""
        Public Visible As Boolean = True

        Public ReadOnly Property Index() As Integer
            Get
                Return Parent.IndexOf(Me)
            End Get
        End Property

        Public Sub Delete()
            Parent.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Style As MsoButtonStyle

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        ''' <summary>What the host does when the button is clicked: tells its Click handlers.</summary>
        Public Sub Execute()
            Dim cancelDefault As Boolean = False
            RaiseEvent Click(Me, cancelDefault)
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl

        Private ReadOnly items As New CommandBarControls()

        Public ReadOnly Property Controls() As CommandBarControls
            Get
                Return items
            End Get
        End Property
    End Class
End Namespace

Namespace StandIn
    ''' <summary>Every host shows command bars, "Standard" and "Menu Bar" among them.</summary>
    Partial Public MustInherit Class HostApplication
        Private bars As Microsoft.Office.Core.CommandBars

        Public ReadOnly Property CommandBars() As Microsoft.Office.Core.CommandBars
            Get
                If bars Is Nothing Then bars = New Microsoft.Office.Core.CommandBars()
                Return bars
            End Get
        End Property
    End Class
End Namespace

' The hosts the add-in tells apart. They hold no document model: the converters reach their own
' hosts (namespaces PowerPoint, Excel, Microsoft.Office.Interop.Publisher) through GetObject.
Namespace Microsoft.Office.Interop.Word
    Public Class Application
        Inherits StandIn.HostApplication
    End Class
End Namespace

Namespace Microsoft.Office.Interop.Excel
    Public Class Application
        Inherits StandIn.HostApplication
    End Class
End Namespace

Namespace Microsoft.Office.Interop.PowerPoint
    Public Class Application
        Inherits StandIn.HostApplication
    End Class
End Namespace
