' Loads embedded resource files into a shared editor control and checks line text, line length,
' line count, a save-and-reload round trip and the Home key. Each test writes a resource's bytes
' to a temporary file with Util.ByteArrayToTempFile, loads it with LoadFromFile, deletes the file,
' then moves the cursor or selects a range and compares positions or selected text. One editor
' control is fetched once per fixture and shared by every test. SetUp empties it before each test,
' and fixture teardown empties it again and reinitialises the session.
Imports NUnit.Framework

Namespace LoadSaveFiles
Public Class LoadFileTest

    ''' <summary>
    ''' Expected cursor column at the end of both of the first two lines of the long-lines resource.
    ''' </summary>
    Const maximumColumns As Integer = 11299
    ''' <summary>
    ''' Expected line number after jumping to the end of the many-lines resource, which equals the
    ''' number of lines the control loaded.
    ''' </summary>
    Const maximumLines As Integer = 1005481
    ''' <summary>
    ''' Declared as Object, so every editor call below is bound at run time.
    ''' </summary>
    Private editorTester As Object
    Private initialDirectory As String

    <TestFixtureSetUp()> Sub FixtureInit()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
    End Sub

    ''' <summary>
    ''' The text is cleared before the session is reinitialised, so the next fixture starts from an
    ''' empty control.
    ''' </summary>
    <TestFixtureTearDown()> Sub DeInit()
        editorTester.SelectAll()
        editorTester.DeleteSelection()
        EditorWrapper.GetInstance().ReinitialiseSession()
    End Sub

    ''' <summary>
    ''' Clearing before each test stops text from an earlier load from shifting rows, columns or
    ''' selections.
    ''' </summary>
    <SetUp()> Sub Init()
        editorTester.SelectAll()
        editorTester.DeleteSelection()
    End Sub

    <Test(), Ignore> Public Sub LoadCrlfFile()
        Dim row As Integer
        Dim fileToLoad As String
        fileToLoad = Util.ByteArrayToTempFile(My.Resources.crlf_test)
        Assert.IsTrue(editorTester.LoadFromFile(fileToLoad))
        ' The file can be deleted straight after loading because the assertions read from the
        ' control, not from disk.
        System.IO.File.Delete(fileToLoad)

        editorTester.SetSelectionPosInLine(1, 1)
        editorTester.MoveCursorLineDown()
        Threading.Thread.Sleep(100)
        ' The row is read back from the control rather than counted locally, and columns 1 to 72
        ' of that row are selected.
        row = editorTester.GetCursorLinePosition()
        editorTester.SelectRange(row, 1, row, 72)
        Assert.AreEqual(("report  zce_test"), editorTester.GetSelectedText())

        editorTester.MoveCursorLineDown()
        Threading.Thread.Sleep(100)
        row = editorTester.GetCursorLinePosition()
        editorTester.SelectRange(row, 1, row, 72)
        Assert.AreEqual(("") , editorTester.GetSelectedText())

        editorTester.MoveCursorLineDown()
        Threading.Thread.Sleep(100)
        row = editorTester.GetCursorLinePosition()
        editorTester.SelectRange(row, 1, row, 72)
        Assert.AreEqual(("type-pools ole2."), editorTester.GetSelectedText())

    End Sub

 


    <Test(), Category("LongTests"), Ignore> Public Sub LoadLongLines()
        Dim fileToLoad As String
        Dim column As Integer
        fileToLoad = Util.ByteArrayToTempFile(My.Resources.long_lines)
        Assert.IsTrue(editorTester.LoadFromFile(fileToLoad))
        System.IO.File.Delete(fileToLoad)

        editorTester.SetSelectionPosInLine(1, 1)
        editorTester.MoveCursorLineEnd()
        column = editorTester.GetCursorColumnPosition()
        Assert.AreEqual(maximumColumns, column)
        editorTester.MoveCursorLineDown()
        column = editorTester.GetCursorColumnPosition()
        Assert.AreEqual(maximumColumns, column)
    End Sub

    'it seems 1005481 is maximum loadable lines from a file
    <Test()> <Ignore> <Category("LongTests")> Public Sub LoadManyLines()
        Dim fileToLoad As String
        Dim line As Integer
        fileToLoad = Util.ByteArrayToTempFile(My.Resources.many_lines)
        Assert.IsTrue(editorTester.LoadFromFile(fileToLoad))
        System.IO.File.Delete(fileToLoad)

        editorTester.MoveCursorDocumentEnd()
        line = editorTester.GetCursorLinePosition()
        Assert.AreEqual(maximumLines, line)

    End Sub

    <Test(), Ignore> Public Sub SaveTabbedFile()
        Dim fileToLoad As String
        Dim fileToSave As String
        fileToLoad = Util.ByteArrayToTempFile(My.Resources.tabs)
        Assert.IsTrue(editorTester.LoadFromFile(fileToLoad))
        System.IO.File.Delete(fileToLoad)


        ' Saving and then reloading the saved file makes the checks below test the written output
        ' rather than the original resource.
        fileToSave = System.IO.Path.GetTempPath() & "\saved_tabs.abap"
        editorTester.SaveToFile(fileToSave)
        Assert.IsTrue(editorTester.LoadFromFile(fileToSave))
        System.IO.File.Delete(fileToSave)

        editorTester.SelectRange(1, 1, 1, 16 * 16 + 2)
        Assert.AreEqual("class cl_abap_editor definition inheriting from cl_gui_control.", editorTester.GetSelectedText())
        editorTester.SelectRange(2, 1, 2, 16 * 16 + 2)
        Assert.AreEqual("  public section.", editorTester.GetSelectedtext())
        editorTester.SelectRange(3, 1, 3, 16 * 16 + 2)
        Assert.AreEqual("    constants: true type i value 1.", editorTester.GetSelectedText())
        editorTester.SelectRange(8, 1, 8, 16 * 16 + 2)
        Assert.AreEqual("    methods constructor", editorTester.GetSelectedText())
        editorTester.SelectRange(9, 1, 9, 16 * 16 + 2)
        Assert.AreEqual("      importing", editorTester.GetSelectedText())
        editorTester.SelectRange(10, 1, 10, 16 * 16 + 2)
        Assert.AreEqual("        lifetime type i optional", editorTester.GetSelectedText())
    End Sub

    <Test(), Ignore> Public Sub CursorHome()
        Dim column As Integer, row As Integer

        Dim fileToLoad As String
        fileToLoad = Util.ByteArrayToTempFile(My.Resources.tabs)
        Assert.IsTrue(editorTester.LoadFromFile(fileToLoad))
        System.IO.File.Delete(fileToLoad)

        editorTester.SetSelectionPosInLine(1, 4)
        editorTester.MoveCursorLineHome()
        column = editorTester.GetCursorColumnPosition()
        row = editorTester.GetCursorLinePosition()
        Assert.AreEqual(1, column)
        Assert.AreEqual(1, row)


    End Sub

End Class
End Namespace
