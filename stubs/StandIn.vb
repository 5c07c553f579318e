' Office stand-in, shared parts: the running application that GetObject attaches to, and the
' formatted text that every host's documents hold. Office itself can't be had here; this is a
' plain replacement written from the callers in this project. Beside it, Shell for the add-in:
' the VB runtime's fails here on the Windows path the add-in builds.
Imports System.Xml
Imports System.Xml.Linq

''' <summary>
''' Preferred by the compiler over Interaction.GetObject. With no path and OFFICE_DOCUMENT naming
''' a document, it answers the running stand-in application for the ProgId with that document open;
''' every other call is handed on to the VB runtime, which throws here as it does without Office.
''' </summary>
Public Module RunningOffice
    Private ReadOnly running As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        Dim document As String = Environment.GetEnvironmentVariable("OFFICE_DOCUMENT")
        If String.IsNullOrEmpty(PathName) AndAlso [Class] IsNot Nothing AndAlso Not String.IsNullOrEmpty(document) Then
            SyncLock running
                If running.ContainsKey([Class]) Then Return running([Class])
                For Each t As Type In GetType(RunningOffice).Assembly.GetTypes()
                    Dim progId = CType(Attribute.GetCustomAttribute(t, GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)
                    If progId IsNot Nothing AndAlso String.Equals(progId.Value, [Class], StringComparison.OrdinalIgnoreCase) Then
                        Dim host = CType(Activator.CreateInstance(t), StandIn.HostApplication)
                        host.OpenRunning(document)
                        running([Class]) = host
                        Return host
                    End If
                Next
            End SyncLock
        End If
        Return Microsoft.VisualBasic.Interaction.GetObject(PathName, [Class])
    End Function
End Module

''' <summary>
''' Preferred by the compiler over Interaction.Shell: Mono starts a program only by a path with
''' the system's separators, so the add-in's backslash path is handed on with them.
''' </summary>
Public Module ShellOnMono
    Public Function Shell(ByVal PathName As String, Optional ByVal Style As AppWinStyle = AppWinStyle.MinimizedFocus, Optional ByVal Wait As Boolean = False, Optional ByVal Timeout As Integer = -1) As Integer
        Return Microsoft.VisualBasic.Interaction.Shell(PathName.Replace("\"c, IO.Path.DirectorySeparatorChar), Style, Wait, Timeout)
    End Function
End Module

Namespace StandIn

    ''' <summary>
    ''' A host application: the running one opens OFFICE_DOCUMENT and makes it active. A host that
    ''' holds no document model opens nothing.
    ''' </summary>
    Partial Public MustInherit Class HostApplication
        Public Overridable Sub OpenRunning(ByVal fileName As String)
        End Sub
    End Class

    ''' <summary>A host's 1-based collection, as Office answers them: Count, Item(i) and For Each.</summary>
    Public Class OneBased(Of T)
        Implements IEnumerable

        Friend ReadOnly List As New List(Of T)

        Public ReadOnly Property Count() As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As T
            Get
                Return List(Index - 1)
            End Get
        End Property

        ''' <summary>Over a copy, so that the loop may close or remove what it passes.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToArray().GetEnumerator()
        End Function
    End Class

    ''' <summary>The formatting of one character.</summary>
    Public Class CharFormat
        Public Name As String = "Arial"
        Public Size As Single = 18
        Public Bold As Boolean
        Public Italic As Boolean
        Public Underline As Boolean
        Public Superscript As Boolean
        Public Subscript As Boolean
        Public Color As Integer

        Public Function Clone() As CharFormat
            Return CType(MemberwiseClone(), CharFormat)
        End Function

        Friend Shared Function Read(ByVal run As XElement) As CharFormat
            Dim f As New CharFormat
            If run.Attribute("font") IsNot Nothing Then f.Name = run.Attribute("font").Value
            If run.Attribute("size") IsNot Nothing Then f.Size = Single.Parse(run.Attribute("size").Value, Globalization.CultureInfo.InvariantCulture)
            If run.Attribute("color") IsNot Nothing Then f.Color = Integer.Parse(run.Attribute("color").Value)
            f.Bold = run.Attribute("bold") IsNot Nothing
            f.Italic = run.Attribute("italic") IsNot Nothing
            f.Underline = run.Attribute("underline") IsNot Nothing
            f.Superscript = run.Attribute("superscript") IsNot Nothing
            f.Subscript = run.Attribute("subscript") IsNot Nothing
            Return f
        End Function

        Friend Function Write(ByVal text As String) As XElement
            Dim run As New XElement("run", New XAttribute("font", Name), New XAttribute("size", Size.ToString(Globalization.CultureInfo.InvariantCulture)), text)
            If Color <> 0 Then run.Add(New XAttribute("color", Color))
            If Bold Then run.Add(New XAttribute("bold", "1"))
            If Italic Then run.Add(New XAttribute("italic", "1"))
            If Underline Then run.Add(New XAttribute("underline", "1"))
            If Superscript Then run.Add(New XAttribute("superscript", "1"))
            If Subscript Then run.Add(New XAttribute("subscript", "1"))
            Return run
        End Function

        Friend Function SameAs(ByVal other As CharFormat) As Boolean
            Return Name = other.Name AndAlso Size = other.Size AndAlso Bold = other.Bold AndAlso Italic = other.Italic AndAlso
                Underline = other.Underline AndAlso Superscript = other.Superscript AndAlso Subscript = other.Subscript AndAlso Color = other.Color
        End Function
    End Class

    ''' <summary>
    ''' Characters with their formatting, stored in a document as &lt;run font=".." size=".."
    ''' bold="1" italic="1" underline="1" color="..."&gt;text&lt;/run&gt; children of an element.
    ''' </summary>
    Public Class FormattedText
        Public ReadOnly Chars As New List(Of Char)
        Public ReadOnly Formats As New List(Of CharFormat)

        Public Shared Function Read(ByVal owner As XElement) As FormattedText
            Dim t As New FormattedText
            If owner Is Nothing Then Return t
            For Each run As XElement In owner.Elements("run")
                Dim f As CharFormat = CharFormat.Read(run)
                For Each c As Char In run.Value
                    t.Chars.Add(c)
                    t.Formats.Add(f.Clone())
                Next
            Next
            Return t
        End Function

        ''' <summary>Writes the characters as runs of equal formatting into owner.</summary>
        Public Sub Write(ByVal owner As XElement)
            Dim i As Integer = 0
            While i < Chars.Count
                Dim j As Integer = i + 1
                While j < Chars.Count AndAlso Formats(j).SameAs(Formats(i))
                    j += 1
                End While
                owner.Add(Formats(i).Write(New String(Chars.GetRange(i, j - i).ToArray())))
                i = j
            End While
        End Sub

        Public ReadOnly Property Text() As String
            Get
                Return New String(Chars.ToArray())
            End Get
        End Property

        ''' <summary>A live view of length characters from start (1-based).</summary>
        Public Function Span(ByVal start As Integer, ByVal length As Integer) As TextSpan
            Return New TextSpan(Me, start, length)
        End Function
    End Class

    ''' <summary>
    ''' A live view over characters of a FormattedText: Text reads and replaces them, the new ones
    ''' taking the format of the first one replaced.
    ''' </summary>
    Public Class TextSpan
        Public ReadOnly Owner As FormattedText
        Public ReadOnly Start As Integer
        Private count As Integer

        Public Sub New(ByVal owner As FormattedText, ByVal start As Integer, ByVal length As Integer)
            Me.Owner = owner
            Me.Start = Math.Max(1, Math.Min(start, owner.Chars.Count + 1))
            count = length
        End Sub

        Public ReadOnly Property Length() As Integer
            Get
                Return Math.Max(0, Math.Min(count, Owner.Chars.Count - Start + 1))
            End Get
        End Property

        Public Property Text() As String
            Get
                Return New String(Owner.Chars.GetRange(Start - 1, Length).ToArray())
            End Get
            Set(ByVal value As String)
                Dim format As CharFormat
                If Length > 0 Then
                    format = Owner.Formats(Start - 1)
                ElseIf Start > 1 Then
                    format = Owner.Formats(Start - 2)
                Else
                    format = New CharFormat
                End If
                Dim replaced As Integer = Length
                value = If(value, "")
                Owner.Chars.RemoveRange(Start - 1, replaced)
                Owner.Formats.RemoveRange(Start - 1, replaced)
                Owner.Chars.InsertRange(Start - 1, value)
                For k As Integer = 1 To value.Length
                    Owner.Formats.Insert(Start - 1, format.Clone())
                Next
                count = value.Length
            End Set
        End Property

        Public ReadOnly Property Formats() As List(Of CharFormat)
            Get
                Return Owner.Formats.GetRange(Start - 1, Length)
            End Get
        End Property

        ''' <summary>True and the value when every character of the view shares it.</summary>
        Public Function Uniform(Of T)(ByVal selector As Func(Of CharFormat, T), ByRef value As T) As Boolean
            Dim all = Formats
            If all.Count = 0 Then Return False
            value = selector(all(0))
            For Each f As CharFormat In all
                If Not Equals(selector(f), value) Then Return False
            Next
            Return True
        End Function

        Public Sub SetEach(ByVal change As Action(Of CharFormat))
            For Each f As CharFormat In Formats
                change(f)
            Next
        End Sub
    End Class

    ''' <summary>Document files: plain XML, read by Open and written by Save and SaveAs.</summary>
    Public Module DocumentFile
        Public Function Load(ByVal fileName As String) As XElement
            Return XElement.Load(fileName, LoadOptions.PreserveWhitespace)
        End Function

        Public Sub Store(ByVal root As XElement, ByVal fileName As String)
            Dim settings As New XmlWriterSettings With {.Indent = True, .NewLineHandling = NewLineHandling.Entitize}
            Using w As XmlWriter = XmlWriter.Create(fileName, settings)
                root.Save(w)
            End Using
        End Sub
    End Module
End Namespace
