' Office stand-in for Microsoft Publisher (Microsoft.Office.Interop.Publisher), which can't be had
' here: the application with its open documents, a document's master pages (header and footer)
' and pages, their shapes (text boxes, groups, tables, WordArt, charts) and formatted text. Only
' the members 006_PublisherAutomation calls. A document is a plain XML file:
'   <publication>
'     <masterpage><header><run font="Limon S1" size="20">...</run></header><footer>...</footer></masterpage>
'     <page>
'       <textbox><run ...>...</run></textbox>
'       <group><textbox>...</textbox><group>...</group></group>
'       <table><row><cell><run ...>...</run></cell></row></table>
'       <wordart font="Limon S1" size="40">...</wordart>
'       <chart />
'     </page>
'   </publication>
Imports System.Runtime.InteropServices
Imports System.Xml.Linq
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Publisher

    ''' <summary>The application: its open documents, the last opened one active.</summary>
    Partial Public Class Application
        Inherits StandIn.HostApplication

        Private ReadOnly docs As New Documents
        Private active As Document

        Public Property ScreenUpdating() As Boolean = True

        Public ReadOnly Property Documents() As Documents
            Get
                Return docs
            End Get
        End Property

        Public ReadOnly Property ActiveDocument() As Document
            Get
                Return active
            End Get
        End Property

        ''' <summary>
        ''' Reads the file and makes it the active document. There is no recent-files list, and
        ''' documents already open stay open.
        ''' </summary>
        Public Function Open(ByVal Filename As String, Optional ByVal [ReadOnly] As Boolean = False, Optional ByVal AddToRecentFiles As Boolean = True, Optional ByVal SaveChanges As Integer = 1) As Document
            Dim d As New Document(Me, Filename)
            docs.List.Add(d)
            active = d
            Return d
        End Function

        Public Overrides Sub OpenRunning(ByVal fileName As String)
            Open(fileName)
        End Sub

        ''' <summary>Ends the application: its documents close unsaved.</summary>
        Public Sub Quit()
            docs.List.Clear()
            active = Nothing
        End Sub

        Friend Sub Closed(ByVal d As Document)
            docs.List.Remove(d)
            If active Is d Then active = If(docs.Count > 0, docs(docs.Count), Nothing)
        End Sub
    End Class

    <ProgId("Publisher.Application")>
    Public Class ApplicationClass
        Inherits Application
    End Class

    ''' <summary>The open documents, 1-based.</summary>
    Public Class Documents
        Inherits StandIn.OneBased(Of Document)
    End Class

    ''' <summary>
    ''' A document read from its XML file. The text of headers, footers, text boxes and cells is held
    ''' as formatted characters and written back into the XML by Save and SaveAs.
    ''' </summary>
    Public Class Document

        Private ReadOnly app As Application
        Private ReadOnly root As XElement
        Private ReadOnly texts As New Dictionary(Of XElement, StandIn.FormattedText)
        Private fileName As String
        Private stored As String

        Friend Sub New(ByVal app As Application, ByVal fileName As String)
            Me.app = app
            Me.fileName = IO.Path.GetFullPath(fileName)
            root = StandIn.DocumentFile.Load(Me.fileName)
            For Each master As XElement In root.Elements("masterpage")
                If master.Element("header") Is Nothing Then master.Add(New XElement("header"))
                If master.Element("footer") Is Nothing Then master.Add(New XElement("footer"))
            Next
            For Each e As XElement In root.Descendants()
                Select Case e.Name.LocalName
                    Case "header", "footer", "textbox", "cell"
                        texts(e) = StandIn.FormattedText.Read(e)
                End Select
            Next
            stored = Flush()
        End Sub

        ''' <summary>Writes the texts back into the XML and answers it.</summary>
        Private Function Flush() As String
            For Each pair As KeyValuePair(Of XElement, StandIn.FormattedText) In texts
                pair.Key.RemoveNodes()
                pair.Value.Write(pair.Key)
            Next
            Return root.ToString()
        End Function

        Friend Function Text(ByVal owner As XElement) As TextRange
            Dim t As StandIn.FormattedText = texts(owner)
            Return New TextRange(t.Span(1, t.Chars.Count))
        End Function

        Public ReadOnly Property FullName() As String
            Get
                Return fileName
            End Get
        End Property

        ''' <summary>True while the document matches its file as last read or written.</summary>
        Public ReadOnly Property Saved() As Boolean
            Get
                Return Flush() = stored
            End Get
        End Property

        Public Sub Save()
            stored = Flush()
            StandIn.DocumentFile.Store(root, fileName)
        End Sub

        ''' <summary>Saves under the new name, which the document then keeps; there is one format.</summary>
        Public Sub SaveAs(ByVal Filename As String, Optional ByVal Format As Integer = 1, Optional ByVal AddToRecentFiles As Boolean = True)
            Me.fileName = IO.Path.GetFullPath(Filename)
            Save()
        End Sub

        Public Sub Close()
            app.Closed(Me)
        End Sub

        Public ReadOnly Property Pages() As Pages
            Get
                Return New Pages(Me, root.Elements("page"))
            End Get
        End Property

        Public ReadOnly Property MasterPages() As MasterPages
            Get
                Return New MasterPages(Me, root.Elements("masterpage"))
            End Get
        End Property
    End Class

    ''' <summary>The pages of a document, 1-based.</summary>
    Public Class Pages
        Inherits StandIn.OneBased(Of Page)

        Friend Sub New(ByVal doc As Document, ByVal elements As IEnumerable(Of XElement))
            List.AddRange(elements.Select(Function(e) New Page(doc, e)))
        End Sub
    End Class

    Public Class MasterPages
        Inherits Pages

        Friend Sub New(ByVal doc As Document, ByVal elements As IEnumerable(Of XElement))
            MyBase.New(doc, elements)
        End Sub
    End Class

    ''' <summary>A page or master page: its shapes, and on a master page its header and footer.</summary>
    Public Class Page
        Private ReadOnly doc As Document
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Document, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
        End Sub

        Public ReadOnly Property Shapes() As Shapes
            Get
                Return New Shapes(doc, element.Elements().Where(Function(e) e.Name <> "header" AndAlso e.Name <> "footer"))
            End Get
        End Property

        Public ReadOnly Property Header() As HeaderFooter
            Get
                Return New HeaderFooter(doc, element.Element("header"))
            End Get
        End Property

        Public ReadOnly Property Footer() As HeaderFooter
            Get
                Return New HeaderFooter(doc, element.Element("footer"))
            End Get
        End Property
    End Class

    Public Class HeaderFooter
        Private ReadOnly doc As Document
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Document, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
        End Sub

        Public ReadOnly Property TextRange() As TextRange
            Get
                Return doc.Text(element)
            End Get
        End Property
    End Class

    ''' <summary>The shapes of a page or group, 1-based.</summary>
    Public Class Shapes
        Inherits StandIn.OneBased(Of Shape)

        Friend Sub New(ByVal doc As Document, ByVal elements As IEnumerable(Of XElement))
            List.AddRange(elements.Select(Function(e) New Shape(doc, e)))
        End Sub
    End Class

    Public Class GroupShapes
        Inherits Shapes

        Friend Sub New(ByVal doc As Document, ByVal elements As IEnumerable(Of XElement))
            MyBase.New(doc, elements)
        End Sub
    End Class

    ''' <summary>
    ''' A shape: a text box, group, table, WordArt or chart, after its element's name. Type answers
    ''' 6 for a group, 7 for a chart and 15 for WordArt, as the converter reads them; 1 for a text box
    ''' and 2 for a table.
    ''' </summary>
    Public Class Shape
        Private ReadOnly doc As Document
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Document, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
        End Sub

        Public ReadOnly Property Type() As Integer
            Get
                Select Case element.Name.LocalName
                    Case "group" : Return MsoShapeType.msoGroup
                    Case "chart" : Return 7
                    Case "wordart" : Return 15
                    Case "table" : Return 2
                    Case Else : Return 1
                End Select
            End Get
        End Property

        Public ReadOnly Property GroupItems() As GroupShapes
            Get
                If Type <> MsoShapeType.msoGroup Then Throw New InvalidOperationException("The shape is not a group.")
                Return New GroupShapes(doc, element.Elements())
            End Get
        End Property

        Public ReadOnly Property HasTextFrame() As MsoTriState
            Get
                Return If(element.Name = "textbox", MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
        End Property

        Public ReadOnly Property TextFrame() As TextFrame
            Get
                If HasTextFrame = MsoTriState.msoFalse Then Throw New InvalidOperationException("The shape has no text frame.")
                Return New TextFrame(doc, element)
            End Get
        End Property

        Public ReadOnly Property HasTable() As MsoTriState
            Get
                Return If(element.Name = "table", MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
        End Property

        Public ReadOnly Property Table() As Table
            Get
                If HasTable = MsoTriState.msoFalse Then Throw New InvalidOperationException("The shape is not a table.")
                Return New Table(doc, element)
            End Get
        End Property

        Public ReadOnly Property TextEffect() As TextEffectFormat
            Get
                If Type <> 15 Then Throw New InvalidOperationException("The shape is not WordArt.")
                Return New TextEffectFormat(element)
            End Get
        End Property
    End Class

    Public Class TextFrame
        Private ReadOnly doc As Document
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Document, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
        End Sub

        Public ReadOnly Property TextRange() As TextRange
            Get
                Return doc.Text(element)
            End Get
        End Property
    End Class

    ''' <summary>A table: rows of cells.</summary>
    Public Class Table
        Private ReadOnly doc As Document
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Document, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
        End Sub

        ''' <summary>Every cell, row by row: the converter asks with -1 for all four bounds.</summary>
        Public Function Cells(Optional ByVal StartRow As Integer = -1, Optional ByVal StartColumn As Integer = -1, Optional ByVal EndRow As Integer = -1, Optional ByVal EndColumn As Integer = -1) As CellRange
            Dim picked As New CellRange
            picked.List.AddRange(element.Elements("row").Elements("cell").Select(Function(c) New Cell(doc, c)))
            Return picked
        End Function
    End Class

    Public Class CellRange
        Inherits StandIn.OneBased(Of Cell)
    End Class

    Public Class Cell
        Private ReadOnly doc As Document
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Document, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
        End Sub

        Public ReadOnly Property TextRange() As TextRange
            Get
                Return doc.Text(element)
            End Get
        End Property
    End Class

    ''' <summary>WordArt: one text in one font, held in the element's font attribute and text.</summary>
    Public Class TextEffectFormat
        Private ReadOnly element As XElement

        Friend Sub New(ByVal element As XElement)
            Me.element = element
        End Sub

        Public Property FontName() As String
            Get
                Return CStr(element.Attribute("font"))
            End Get
            Set(ByVal value As String)
                element.SetAttributeValue("font", value)
            End Set
        End Property

        Public Property Text() As String
            Get
                Return element.Value
            End Get
            Set(ByVal value As String)
                element.Value = value
            End Set
        End Property
    End Class

    ''' <summary>A live range of characters: Characters(start, length) is relative to it and kept within it.</summary>
    Public Class TextRange
        Private ReadOnly span As StandIn.TextSpan

        Friend Sub New(ByVal span As StandIn.TextSpan)
            Me.span = span
        End Sub

        Public ReadOnly Property Length() As Integer
            Get
                Return span.Length
            End Get
        End Property

        Public Property Text() As String
            Get
                Return span.Text
            End Get
            Set(ByVal value As String)
                span.Text = value
            End Set
        End Property

        Public Function Characters(ByVal Start As Integer, ByVal Length As Integer) As TextRange
            Dim first As Integer = span.Start + Start - 1
            Return New TextRange(New StandIn.TextSpan(span.Owner, first, Math.Max(0, Math.Min(Length, span.Start + span.Length - first))))
        End Function

        Public ReadOnly Property Font() As Font
            Get
                Return New Font(span)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The font of a range. Name is Nothing over characters of different fonts; Bold, Italic and
    ''' Underline answer msoTriStateMixed; Size and Color.RGB answer the first character's.
    ''' </summary>
    Public Class Font
        Private ReadOnly span As StandIn.TextSpan

        Friend Sub New(ByVal span As StandIn.TextSpan)
            Me.span = span
        End Sub

        Public Property Name() As String
            Get
                Dim value As String = Nothing
                If span.Uniform(Function(f) f.Name, value) Then Return value
                Return Nothing
            End Get
            Set(ByVal value As String)
                span.SetEach(Sub(f) f.Name = value)
            End Set
        End Property

        Public Property Size() As Single
            Get
                Dim value As Single
                span.Uniform(Function(f) f.Size, value)
                Return value
            End Get
            Set(ByVal value As Single)
                span.SetEach(Sub(f) f.Size = value)
            End Set
        End Property

        ''' <summary>The size of complex-script text. Each character has one size here, serving both.</summary>
        Public Property SizeBi() As Single
            Get
                Return Size
            End Get
            Set(ByVal value As Single)
                Size = value
            End Set
        End Property

        Public ReadOnly Property Bold() As MsoTriState
            Get
                Return TriState(Function(f) f.Bold)
            End Get
        End Property

        Public ReadOnly Property Italic() As MsoTriState
            Get
                Return TriState(Function(f) f.Italic)
            End Get
        End Property

        Public ReadOnly Property Underline() As MsoTriState
            Get
                Return TriState(Function(f) f.Underline)
            End Get
        End Property

        Public ReadOnly Property Color() As ColorFormat
            Get
                Return New ColorFormat(span)
            End Get
        End Property

        Private Function TriState(ByVal selector As Func(Of StandIn.CharFormat, Boolean)) As MsoTriState
            Dim value As Boolean
            If Not span.Uniform(selector, value) Then Return MsoTriState.msoTriStateMixed
            Return If(value, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Function
    End Class

    Public Class ColorFormat
        Private ReadOnly span As StandIn.TextSpan

        Friend Sub New(ByVal span As StandIn.TextSpan)
            Me.span = span
        End Sub

        Public ReadOnly Property RGB() As Integer
            Get
                Dim value As Integer
                span.Uniform(Function(f) f.Color, value)
                Return value
            End Get
        End Property
    End Class
End Namespace
