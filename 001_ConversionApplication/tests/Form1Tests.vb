Imports System.IO
Imports Xunit
Imports ConversionApplication

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own temp folder from the
''' constructor, and Dispose removes that folder afterwards.
''' </summary>
Public Class Form1Tests
    Implements IDisposable
    ''' <summary>
    ''' The GUID in "N" format (32 hex digits, no hyphens) keeps the folders of repeated or parallel
    ''' runs apart.
    ''' </summary>
    Private folder As String = Path.Combine(Path.GetTempPath(), "ConversionApplication001." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Relative paths then resolve against the test output folder instead of the runner's start
        ' folder.
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub

    ' Fills the boxes the Browse dialog fills, presses Convert and answers the MsgBox it opens
    ' (a Windows Forms timer closes it); returns the message shown.
    Private Function Convert(ByVal source As String, ByVal target As String) As String
        ' Show is needed because Button.PerformClick only raises Click when the button can be
        ' selected, which requires a visible form.
        Dim f As New Form1()
        f.Show()
        f.tbNonUniFile.Text = source
        f.tbUniFile.Text = target
        ' The click runs inside Answering, so the box Convert opens is answered and its text
        ' returned instead of blocking the test.
        Dim said As String = Answering(AddressOf f.ConvertBtn.PerformClick)
        f.Close()
        Return said
    End Function

    <Fact>
    Public Sub ConvertsLimonFileIntoUnicodeFile()
        Dim source As String = Path.Combine(folder, "letter.txt")
        Dim target As String = Path.Combine(folder, "letter(Unicode).txt")
        ' Limon "sala" / "man kar": SA AA LO AA, then MO AA NO, a space, KA AA RO.
        File.WriteAllText(source, "sala" & vbCrLf & "man kar" & vbCrLf)
        ' "sala" and "man kar" come out as the expected Khmer letters, and each CRLF and the space
        ' are copied into the target unchanged.
        Assert.Equal("The process has been successfully completed.", Convert(source, target))
        Assert.Equal(ChrW(&H179F) & ChrW(&H17B6) & ChrW(&H179B) & ChrW(&H17B6) & vbCrLf &
                     ChrW(&H1798) & ChrW(&H17B6) & ChrW(&H1793) & " " & ChrW(&H1780) & ChrW(&H17B6) & ChrW(&H179A) & vbCrLf,
                     File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub ReadingTheSourceLeavesItClosed()
        Dim source As String = Path.Combine(folder, "letter.txt")
        File.WriteAllText(source, "sala")
        ' The form is created but never shown; Using disposes it after the reflective call.
        Using f As New Form1()
            ' getFileContent is non-public, so it is reached with NonPublic and Instance binding
            ' flags; Invoke returns Object, which is compared with the file text.
            Assert.Equal("sala", GetType(Form1).GetMethod("getFileContent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {source}))
        End Using
        ' Opening with FileShare.None throws if any handle on the file is still open, so success
        ' shows the read released it, and Close lets Dispose delete the folder.
        File.Open(source, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

    <Fact>
    Public Sub EmptySourceFileWritesNothing()
        Dim source As String = Path.Combine(folder, "empty.txt")
        Dim target As String = Path.Combine(folder, "empty(Unicode).txt")
        File.WriteAllText(source, "")
        Assert.Equal("This file might be empty.", Convert(source, target))
        ' A zero-length source produces a message and no target file.
        Assert.False(File.Exists(target))
    End Sub
End Class
