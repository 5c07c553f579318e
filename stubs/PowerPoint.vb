' Office stand-in for PowerPoint's object model (namespace PowerPoint), as the PowerPoint converter
' (004_PowerPointAutomation) calls it: the application and its presentations, slides, shapes,
' groups, tables, WordArt, diagrams, the slide master and notes pages, and their formatted text.
' PowerPoint itself can't be had here; this is a plain replacement written from that converter.
'
' A presentation is a plain XML file (any extension):
'   <presentation>
'     <master> shapes </master>
'     <slide> shapes <notes> shapes </notes> </slide>
'   </presentation>
' A shape is <shape type="..."> (MsoShapeType, 1 when absent): its text frame is a <text> child
' holding runs (see StandIn.FormattedText); a group (6) holds <shape> children; a table (19) holds
' <row> elements of <cell> elements, each with a <text>; WordArt (15) holds its text itself, its
' font in font="..."; a diagram (21, diagram="MsoDiagramType") holds <node> elements, each with a <text>.
Imports System.Xml.Linq
Imports Microsoft.Office.Core

Namespace PowerPoint

    Public Enum PpSaveAsFileType
        ppSaveAsPresentation = 1
    End Enum

    Public Class Application
        Inherits StandIn.HostApplication

        Private ReadOnly openPresentations As New Presentations(Me)
        Friend active As Presentation

        ''' <summary>
        ''' Visible is only stored here and shows or hides no window, unlike PowerPoint, where
        ''' setting it controls whether the application window is visible.
        ''' </summary>
        Public Property Visible() As MsoTriState

        Public ReadOnly Property Presentations() As Presentations
            Get
                Return openPresentations
            End Get
        End Property

        Public ReadOnly Property ActivePresentation() As Presentation
            Get
                If active Is Nothing Then Throw New InvalidOperationException("No presentation is active.")
                Return active
            End Get
        End Property

        Public Overrides Sub OpenRunning(ByVal fileName As String)
            openPresentations.Open(fileName)
        End Sub
    End Class

    <Runtime.InteropServices.ProgId("PowerPoint.Application")>
    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Presentations
        Inherits StandIn.OneBased(Of Presentation)

        Private ReadOnly app As Application

        Friend Sub New(ByVal app As Application)
            Me.app = app
        End Sub

        ''' <summary>
        ''' ReadOnly, Untitled and WithWindow are ignored in this stub: every presentation opens
        ''' editable, keeps its file name and gets no window, whereas PowerPoint honours each of
        ''' these options.
        ''' </summary>
        Public Function Open(ByVal FileName As String, Optional ByVal [ReadOnly] As MsoTriState = MsoTriState.msoFalse,
                             Optional ByVal Untitled As MsoTriState = MsoTriState.msoFalse,
                             Optional ByVal WithWindow As MsoTriState = MsoTriState.msoTrue) As Presentation
            Dim p As New Presentation(app, FileName)
            List.Add(p)
            app.active = p
            Return p
        End Function
    End Class

    Public Class Presentation
        Private ReadOnly app As Application
        Private ReadOnly root As XElement
        ' The text of every text frame in the file, written back into its <text> element on save.
        Private ReadOnly texts As New Dictionary(Of XElement, StandIn.FormattedText)
        Private savedState As String
        Private name As String

        Friend Sub New(ByVal app As Application, ByVal fileName As String)
            Me.app = app
            name = IO.Path.GetFullPath(fileName)
            root = StandIn.DocumentFile.Load(name)
            For Each t As XElement In root.Descendants("text")
                texts(t) = StandIn.FormattedText.Read(t)
            Next
            savedState = State()
        End Sub

        Friend Function Text(ByVal textElement As XElement) As StandIn.FormattedText
            Return texts(textElement)
        End Function

        ' Writes the texts into the XML and answers the whole document as it would be saved.
        Private Function State() As String
            For Each pair As KeyValuePair(Of XElement, StandIn.FormattedText) In texts
                pair.Key.RemoveNodes()
                pair.Value.Write(pair.Key)
            Next
            Return root.ToString(SaveOptions.DisableFormatting)
        End Function

        Public ReadOnly Property FullName() As String
            Get
                Return name
            End Get
        End Property

        ''' <summary>
        ''' Saved is read-only here and is worked out by comparing the document as it would now be
        ''' written with the content last loaded or saved, so putting an edit back makes it msoTrue
        ''' again; in PowerPoint, Saved can also be set.
        ''' </summary>
        Public ReadOnly Property Saved() As MsoTriState
            Get
                Return If(State() = savedState, MsoTriState.msoTrue, MsoTriState.msoFalse)
            End Get
        End Property

        Public ReadOnly Property Slides() As Slides
            Get
                Return New Slides(Me, root)
            End Get
        End Property

        Public ReadOnly Property SlideMaster() As Master
            Get
                Return New Master(Me, root.Element("master"))
            End Get
        End Property

        Public Sub Save()
            savedState = State()
            StandIn.DocumentFile.Store(root, name)
        End Sub

        ''' <summary>
        ''' FileFormat and EmbedTrueTypeFonts are ignored, so the file is always written in this
        ''' stub's XML form, whereas PowerPoint writes the format asked for and can embed the fonts.
        ''' </summary>
        Public Sub SaveAs(ByVal FileName As String, Optional ByVal FileFormat As PpSaveAsFileType = PpSaveAsFileType.ppSaveAsPresentation,
                          Optional ByVal EmbedTrueTypeFonts As MsoTriState = MsoTriState.msoTriStateMixed)
            name = IO.Path.GetFullPath(FileName)
            Save()
        End Sub

        Public Sub Close()
            app.Presentations.List.Remove(Me)
            If app.active Is Me Then app.active = If(app.Presentations.List.Count > 0, app.Presentations.List(app.Presentations.List.Count - 1), Nothing)
        End Sub
    End Class

    Public Class Slides
        Inherits StandIn.OneBased(Of Slide)

        Friend Sub New(ByVal doc As Presentation, ByVal root As XElement)
            List.AddRange(root.Elements("slide").Select(Function(e) New Slide(doc, e)))
        End Sub
    End Class

    Public Class Slide
        Private ReadOnly doc As Presentation
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Presentation, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
        End Sub

        Public ReadOnly Property Shapes() As Shapes
            Get
                Return New Shapes(doc, element)
            End Get
        End Property

        Public ReadOnly Property NotesPage() As SlideRange
            Get
                Return New SlideRange(doc, element.Element("notes"))
            End Get
        End Property
    End Class

    Public Class SlideRange
        Private ReadOnly list As Shapes

        Friend Sub New(ByVal doc As Presentation, ByVal element As XElement)
            list = New Shapes(doc, element)
        End Sub

        Public ReadOnly Property Shapes() As Shapes
            Get
                Return list
            End Get
        End Property
    End Class

    Public Class Master
        Inherits SlideRange

        Friend Sub New(ByVal doc As Presentation, ByVal element As XElement)
            MyBase.New(doc, element)
        End Sub
    End Class

    ''' <summary>The &lt;shape&gt; children of an element (none when the element is missing).</summary>
    Public Class Shapes
        Inherits StandIn.OneBased(Of Shape)

        Friend Sub New(ByVal doc As Presentation, ByVal container As XElement)
            If container IsNot Nothing Then List.AddRange(container.Elements("shape").Select(Function(e) New Shape(doc, e)))
        End Sub
    End Class

    Public Class GroupShapes
        Inherits Shapes

        Friend Sub New(ByVal doc As Presentation, ByVal group As XElement)
            MyBase.New(doc, group)
        End Sub
    End Class

    Public Class Shape
        Private ReadOnly doc As Presentation
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Presentation, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
        End Sub

        Private Shared Function Tri(ByVal value As Boolean) As MsoTriState
            Return If(value, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Function

        Public ReadOnly Property Type() As MsoShapeType
            Get
                Dim t As XAttribute = element.Attribute("type")
                Return CType(If(t Is Nothing, 1, Integer.Parse(t.Value)), MsoShapeType)
            End Get
        End Property

        Public ReadOnly Property GroupItems() As GroupShapes
            Get
                If Type <> MsoShapeType.msoGroup Then Throw New InvalidOperationException("This shape is not a group.")
                Return New GroupShapes(doc, element)
            End Get
        End Property

        Public ReadOnly Property HasTextFrame() As MsoTriState
            Get
                Return Tri(element.Element("text") IsNot Nothing)
            End Get
        End Property

        Public ReadOnly Property HasTable() As MsoTriState
            Get
                Return Tri(Type = 19)
            End Get
        End Property

        Public ReadOnly Property HasDiagram() As MsoTriState
            Get
                Return Tri(Type = 21)
            End Get
        End Property

        Public ReadOnly Property HasDiagramNode() As MsoTriState
            Get
                Return Tri(element.Name = "node")
            End Get
        End Property

        Public ReadOnly Property TextFrame() As TextFrame
            Get
                If HasTextFrame = MsoTriState.msoFalse Then Throw New InvalidOperationException("This shape has no text frame.")
                Return New TextFrame(doc, element.Element("text"))
            End Get
        End Property

        Public ReadOnly Property TextEffect() As TextEffectFormat
            Get
                If Type <> 15 Then Throw New InvalidOperationException("This shape is not WordArt.")
                Return New TextEffectFormat(element)
            End Get
        End Property

        Public ReadOnly Property Table() As Table
            Get
                If HasTable = MsoTriState.msoFalse Then Throw New InvalidOperationException("This shape is not a table.")
                Return New Table(doc, element)
            End Get
        End Property

        Public ReadOnly Property Diagram() As Diagram
            Get
                If HasDiagram = MsoTriState.msoFalse Then Throw New InvalidOperationException("This shape is not a diagram.")
                Return New Diagram(doc, element)
            End Get
        End Property
    End Class

    Public Class TextFrame
        Private ReadOnly doc As Presentation
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Presentation, ByVal textElement As XElement)
            Me.doc = doc
            element = textElement
        End Sub

        Public ReadOnly Property TextRange() As TextRange
            Get
                Return New TextRange(element, doc.Text(element).Span(1, Integer.MaxValue))
            End Get
        End Property
    End Class

    ''' <summary>A live view of characters of a text frame.</summary>
    Public Class TextRange
        Private ReadOnly element As XElement
        Private ReadOnly span As StandIn.TextSpan

        Friend Sub New(ByVal textElement As XElement, ByVal span As StandIn.TextSpan)
            element = textElement
            Me.span = span
        End Sub

        ''' <summary>length characters from start (1-based), counted within this range.</summary>
        Public Function Characters(ByVal Start As Integer, ByVal Length As Integer) As TextRange
            Return New TextRange(element, span.Owner.Span(span.Start + Start - 1, Math.Min(Length, span.Length - Start + 1)))
        End Function

        Public Property Text() As String
            Get
                Return span.Text
            End Get
            Set(ByVal value As String)
                span.Text = value
            End Set
        End Property

        Public ReadOnly Property Length() As Integer
            Get
                Return span.Length
            End Get
        End Property

        Public ReadOnly Property Font() As Font
            Get
                Return New Font(span)
            End Get
        End Property

        Public ReadOnly Property ParagraphFormat() As ParagraphFormat
            Get
                Return New ParagraphFormat(element)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The font of a range. Over characters that differ, Name answers "", Size 0, Color.RGB 0 and
    ''' the flags msoTriStateMixed.
    ''' </summary>
    Public Class Font
        Private ReadOnly span As StandIn.TextSpan

        Friend Sub New(ByVal span As StandIn.TextSpan)
            Me.span = span
        End Sub

        Private Function Flag(ByVal selector As Func(Of StandIn.CharFormat, Boolean)) As MsoTriState
            Dim value As Boolean
            If Not span.Uniform(selector, value) Then Return MsoTriState.msoTriStateMixed
            Return If(value, MsoTriState.msoTrue, MsoTriState.msoFalse)
        End Function

        Public Property Name() As String
            Get
                Dim value As String = ""
                If span.Uniform(Function(f) f.Name, value) Then Return value
                Return ""
            End Get
            Set(ByVal value As String)
                span.SetEach(Sub(f) f.Name = value)
            End Set
        End Property

        Public Property Size() As Single
            Get
                Dim value As Single
                If span.Uniform(Function(f) f.Size, value) Then Return value
                Return 0
            End Get
            Set(ByVal value As Single)
                span.SetEach(Sub(f) f.Size = value)
            End Set
        End Property

        Public ReadOnly Property Color() As ColorFormat
            Get
                Return New ColorFormat(span)
            End Get
        End Property

        ''' <summary>
        ''' Bold, Italic, Underline, Superscript and Subscript can only be read in this stub, while
        ''' PowerPoint's Font lets each of them be set as well.
        ''' </summary>
        Public ReadOnly Property Bold() As MsoTriState
            Get
                Return Flag(Function(f) f.Bold)
            End Get
        End Property

        Public ReadOnly Property Italic() As MsoTriState
            Get
                Return Flag(Function(f) f.Italic)
            End Get
        End Property

        Public ReadOnly Property Underline() As MsoTriState
            Get
                Return Flag(Function(f) f.Underline)
            End Get
        End Property

        Public ReadOnly Property Superscript() As MsoTriState
            Get
                Return Flag(Function(f) f.Superscript)
            End Get
        End Property

        Public ReadOnly Property Subscript() As MsoTriState
            Get
                Return Flag(Function(f) f.Subscript)
            End Get
        End Property
    End Class

    Public Class ColorFormat
        Private ReadOnly span As StandIn.TextSpan

        Friend Sub New(ByVal span As StandIn.TextSpan)
            Me.span = span
        End Sub

        ''' <summary>
        ''' RGB can only be read here, while PowerPoint's ColorFormat.RGB can also be set to
        ''' recolour the text.
        ''' </summary>
        Public ReadOnly Property RGB() As Integer
            Get
                Dim value As Integer
                If span.Uniform(Function(f) f.Color, value) Then Return value
                Return 0
            End Get
        End Property
    End Class

    ''' <summary>Paragraph spacing of a text frame, kept as spacewithin="..." on its &lt;text&gt;.</summary>
    Public Class ParagraphFormat
        Private ReadOnly element As XElement

        Friend Sub New(ByVal textElement As XElement)
            element = textElement
        End Sub

        Public Property SpaceWithin() As Single
            Get
                Dim a As XAttribute = element.Attribute("spacewithin")
                Return If(a Is Nothing, 1, Single.Parse(a.Value, Globalization.CultureInfo.InvariantCulture))
            End Get
            Set(ByVal value As Single)
                element.SetAttributeValue("spacewithin", value.ToString(Globalization.CultureInfo.InvariantCulture))
            End Set
        End Property
    End Class

    ''' <summary>WordArt: one text in one font, held in the shape element itself.</summary>
    Public Class TextEffectFormat
        Private ReadOnly element As XElement

        Friend Sub New(ByVal shapeElement As XElement)
            element = shapeElement
        End Sub

        Public Property FontName() As String
            Get
                Return If(element.Attribute("font") Is Nothing, "Arial", element.Attribute("font").Value)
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

    ''' <summary>A table: &lt;row&gt; elements of &lt;cell&gt; elements.</summary>
    Public Class Table
        Private ReadOnly doc As Presentation
        Private ReadOnly element As XElement
        Private ReadOnly tableRows As New Rows
        Private ReadOnly tableColumns As New Columns

        Friend Sub New(ByVal doc As Presentation, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
            tableRows.List.AddRange(element.Elements("row"))
            Dim first As XElement = element.Element("row")
            If first IsNot Nothing Then tableColumns.List.AddRange(first.Elements("cell"))
        End Sub

        Public ReadOnly Property Rows() As Rows
            Get
                Return tableRows
            End Get
        End Property

        Public ReadOnly Property Columns() As Columns
            Get
                Return tableColumns
            End Get
        End Property

        Public Function Cell(ByVal Row As Integer, ByVal Column As Integer) As Cell
            Return New Cell(New Shape(doc, element.Elements("row")(Row - 1).Elements("cell")(Column - 1)))
        End Function
    End Class

    ''' <summary>A table's &lt;row&gt; elements.</summary>
    Public Class Rows
        Inherits StandIn.OneBased(Of XElement)
    End Class

    ''' <summary>The &lt;cell&gt; elements of a table's first row.</summary>
    Public Class Columns
        Inherits StandIn.OneBased(Of XElement)
    End Class

    Public Class Cell
        Private ReadOnly cellShape As Shape

        Friend Sub New(ByVal cellShape As Shape)
            Me.cellShape = cellShape
        End Sub

        Public ReadOnly Property Shape() As Shape
            Get
                Return cellShape
            End Get
        End Property
    End Class

    ''' <summary>A diagram: its type in diagram="..." and its &lt;node&gt; elements.</summary>
    Public Class Diagram
        Private ReadOnly doc As Presentation
        Private ReadOnly element As XElement

        Friend Sub New(ByVal doc As Presentation, ByVal element As XElement)
            Me.doc = doc
            Me.element = element
        End Sub

        Public ReadOnly Property Type() As Integer
            Get
                Return Integer.Parse(element.Attribute("diagram").Value)
            End Get
        End Property

        Public ReadOnly Property Nodes() As DiagramNodes
            Get
                Return New DiagramNodes(doc, element)
            End Get
        End Property
    End Class

    Public Class DiagramNodes
        Inherits StandIn.OneBased(Of DiagramNode)

        Friend Sub New(ByVal doc As Presentation, ByVal diagram As XElement)
            List.AddRange(diagram.Elements("node").Select(Function(e) New DiagramNode(New Shape(doc, e))))
        End Sub
    End Class

    ''' <summary>A diagram node: its shape holds its text, for every diagram type.</summary>
    Public Class DiagramNode
        Private ReadOnly nodeShape As Shape

        Friend Sub New(ByVal nodeShape As Shape)
            Me.nodeShape = nodeShape
        End Sub

        Public ReadOnly Property Shape() As Shape
            Get
                Return nodeShape
            End Get
        End Property

        ''' <summary>
        ''' TextShape answers the very same shape as Shape in this stub, whereas in PowerPoint they
        ''' can be different shapes, with the node's text held in TextShape for some diagram types.
        ''' </summary>
        Public ReadOnly Property TextShape() As Shape
            Get
                Return nodeShape
            End Get
        End Property
    End Class
End Namespace
