' These NUnit tests save an editor control's text to a mock backend under each line-feed style and
' check the bytes it writes. Each test empties the shared editor, loads a resource through a temp
' file, sets a style, saves to the mock, then reads bytes back and checks them at fixed offsets.
' The editor is fetched once per fixture from the EditorWrapper singleton. Per-test setup and
' teardown move the current directory to the temp path and back, and reset the style. Every test
' carries Ignore, so NUnit skips them all.
Imports NUnit.Framework

Namespace LoadSaveFiles
Public Class SaveFileTest

    ''' <summary>
    ''' Declared with no type, so it is Object and every call on it is late-bound.
    ''' </summary>
    Dim editorTester ' for test
    Dim initialDirectory As String

    ''' <summary>
    ''' Deleting the whole selection first makes each test start from an empty editor before the
    ''' resource is loaded.
    ''' </summary>
    Private Sub PrepareTextForSaving(ByVal byteArray() As Byte)
        editorTester.SelectAll()
        editorTester.DeleteSelection()

        Dim tmpFilename As String
        ' The bytes are written to a temp file only so LoadFromFile can read them; the file is
        ' deleted right after loading.
        tmpFilename = Util.ByteArrayToTempFile(byteArray)

        editorTester.LoadFromFile(tmpFilename)

        IO.File.Delete(tmpFilename)
    End Sub

    <TestFixtureSetUp()> Public Sub FixtureInit()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
    End Sub


    <TestFixtureTearDown()> Public Sub FixtureDeInit()
        ' Runs once after every test in the fixture, followed by a fixed three-second pause.
        EditorWrapper.GetInstance().ReinitialiseSession()
        System.Threading.Thread.Sleep(3000)
    End Sub

    <SetUp()> Public Sub Init()
        ' Saved so DeInit can restore it after the test has run with the temp path as the current
        ' directory.
        initialDirectory = System.Environment.CurrentDirectory
        IO.Directory.SetCurrentDirectory(IO.Path.GetTempPath())
    End Sub

    <TearDown()> Public Sub DeInit()
        ' The editor is shared across tests, so without this reset a style set by one test would
        ' carry into the next.
        editorTester.SetLineFeedStyle(Constants.LineFeedStyle.R3)
        IO.Directory.SetCurrentDirectory(initialDirectory)
    End Sub

    <Test(), Ignore()>
    Public Sub SaveToBackendMockDOS()
        PrepareTextForSaving(My.Resources.strip_cr_test)

        editorTester.SetLineFeedStyle(Constants.LineFeedStyle.Dos)
        editorTester.SaveToBackendMock()

        Dim buffer
        ' The two arguments are the character codes 70 and 78; the returned buffer is indexed from
        ' 0.
        buffer = editorTester.ReadBytesFromMockStream(Asc("F"), Asc("N"))

        Assert.AreEqual(Asc("-"), buffer(0))
        Assert.AreEqual(Asc("*"), buffer(1))
        ' DOS expects a two-byte break, 13 then LF at offsets 2 and 3, so "*&" starts at offset 4.
        Assert.AreEqual(13, buffer(2))
        Assert.AreEqual(Asc(vbLf), buffer(3))
        Assert.AreEqual(Asc("*"), buffer(4))
        Assert.AreEqual(Asc("&"), buffer(5))
        Assert.AreEqual(Asc(" "), buffer(6))
        Assert.AreEqual(Asc("S"), buffer(7))
    End Sub

    <Test(), Ignore()>
    Public Sub SaveToBackendMockUNIX()
        PrepareTextForSaving(My.Resources.strip_cr_test)

        editorTester.SetLineFeedStyle(Constants.LineFeedStyle.Unix)
        editorTester.SaveToBackendMock()

        Dim buffer
        buffer = editorTester.ReadBytesFromMockStream(Asc("F"), Asc("N"))

        Assert.AreEqual(Asc("-"), buffer(0))
        Assert.AreEqual(Asc("*"), buffer(1))
        ' Unix expects a one-byte break, a single LF, so "*&" starts at offset 3.
        Assert.AreEqual(Asc(vbLf), buffer(2))
        Assert.AreEqual(Asc("*"), buffer(3))
        Assert.AreEqual(Asc("&"), buffer(4))
        Assert.AreEqual(Asc(" "), buffer(5))
        Assert.AreEqual(Asc("S"), buffer(6))
    End Sub

    <Test(), Ignore()>
    Public Sub SaveToBackendMockMAC()
        PrepareTextForSaving(My.Resources.strip_cr_test)

        editorTester.SetLineFeedStyle(Constants.LineFeedStyle.Mac)
        editorTester.SaveToBackendMock()

        Dim buffer
        buffer = editorTester.ReadBytesFromMockStream(Asc("F"), Asc("N"))

        Assert.AreEqual(Asc("-"), buffer(0))
        Assert.AreEqual(Asc("*"), buffer(1))
        ' Mac expects the same layout as the Unix test: one LF at offset 2, with "*&" starting at
        ' offset 3.
        Assert.AreEqual(Asc(vbLf), buffer(2))
        Assert.AreEqual(Asc("*"), buffer(3))
        Assert.AreEqual(Asc("&"), buffer(4))
        Assert.AreEqual(Asc(" "), buffer(5))
        Assert.AreEqual(Asc("S"), buffer(6))
    End Sub

    <Test(), Ignore()>
    Public Sub SaveToBackendMockR3()
        PrepareTextForSaving(My.Resources.strip_cr_test)

        editorTester.SetLineFeedStyle(Constants.LineFeedStyle.R3)
        editorTester.SaveToBackendMock()

        Dim buffer
        buffer = editorTester.ReadBytesFromMockStream(Asc("F"), Asc("N"))

        Assert.AreEqual(Asc("-"), buffer(0))
        Assert.AreEqual(Asc("*"), buffer(1))
        ' R3 expects a lone byte 13 at offset 2, with no LF after it.
        Assert.AreEqual(13, buffer(2))
        Assert.AreEqual(Asc("*"), buffer(3))
        Assert.AreEqual(Asc("&"), buffer(4))
        Assert.AreEqual(Asc(" "), buffer(5))
        Assert.AreEqual(Asc("S"), buffer(6))
    End Sub

    <Test(), Ignore()>
    Public Sub SaveToBackendMockHardBreak()
        ' Overwrites the field with a fresh GetEditorControl result, even though FixtureInit
        ' already set it.
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
        PrepareTextForSaving(My.Resources.hardbreak_test)

        editorTester.SaveToBackendMock()

        ' Check hardbreak is correct
        editorTester.SelectRange(1, 1, 1, 260)
        Assert.AreEqual("*&---------------------------------------------------------------------*" + _
                               "*& Module Pool       ", editorTester.GetSelectedText)

        editorTester.SelectRange(2, 1, 2, 260)
        Assert.AreEqual("ZAG_TEST0*&*&---------------------------------------------------------------------*" + _
                               "*&*&*&---------------------------------------------------------------------*" + _
                           "report  zag_test.*&-------------------------------------------------------------*" + _
                            "*& Module ", editorTester.GetSelectedText)

        editorTester.SelectRange(3, 1, 3, 260)
        Assert.AreEqual("Pool       ZAG_TEST0*&", editorTester.GetSelectedText)
    End Sub

End Class
End Namespace
