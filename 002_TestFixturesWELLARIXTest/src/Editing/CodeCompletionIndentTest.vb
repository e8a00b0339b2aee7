Imports NUnit.Framework

Namespace Editing
''' <summary>
''' Every test shares one editor control from the EditorWrapper singleton, edits it at fixed line
''' and column positions, and checks where completion places the next keyword.
''' </summary>
<TestFixture()> _
Public Class CodeCompletionIndentTest

    Private editorTester
    Private UndoPosition As Integer

    <TestFixtureSetUp()> _
    Public Sub FixtureInit()
        ' The completion session is initialised before the control is fetched, so the control the
        ' tests drive already has completion set up.
        EditorWrapper.GetInstance.InitialiseCodeCompletionSession()
        editorTester = EditorWrapper.GetInstance.GetEditorControl

    End Sub

    <TestFixtureTearDown()> _
    Public Sub FixtureDeInit()

    End Sub

    <SetUp()> _
    Public Sub Init()

        ' The undo position is taken before any edit so the teardown can roll the text back,
        ' keeping the absolute line numbers the tests use valid.
        UndoPosition = editorTester.GetUndoPosition

        editorTester.SelectRange(14, 1, 15, 255)
        editorTester.UnCommentSelectedLines()
        editorTester.SetSelectionPosInLine(13, 35)
        editorTester.InsertText(".", 13, 35)

    End Sub

    <TearDown()> _
    Public Sub DeInit()
        ' Rolling back to the recorded position removes every edit the test made, including the
        ' Init edits.
        editorTester.Undo(UndoPosition)
    End Sub

    <Test()> _
    Public Sub PrecedingComments()

        Dim lineText As String

        editorTester.SetSelectionPosInLine(17, 1)
        editorTester.MoveLineUp()
        editorTester.SetSelectionPosInLine(19, 45)
        editorTester.AutoComplete()

        editorTester.SetSelectedAutoComplete(0)

        ' 13 is the carriage return, so this simulates pressing Enter to accept the completion.
        editorTester.MockCharPress(Keys.Enter)

        '-- check change in indent
        editorTester.SelectRange(20, 6, 20, 255)
        lineText = editorTester.GetSelectedText
        ' Selecting from column 6 to the end only equals the keyword if completion indented it to
        ' column 6; ToUpper makes the case irrelevant.
        Assert.AreEqual("EXPORTING", lineText.ToUpper)

    End Sub

    <Test()> _
    Public Sub NoPrecedingComments()

        Dim lineText As String

        editorTester.DeleteRange(15, 9, 18, 255)

        editorTester.SetSelectionPosInLine(16, 45)
        editorTester.AutoComplete()

        editorTester.SetSelectedAutoComplete(0)

        editorTester.MockCharPress(Keys.Enter)

        editorTester.SelectRange(17, 6, 17, 255)
        lineText = editorTester.GetSelectedText
        Assert.AreEqual("EXPORTING", lineText.ToUpper)

    End Sub

    <Test()> _
    Public Sub IncompletePrecedingStatement()

        'make incomplete statement
        editorTester.SelectRange(14, 1, 15, 255)
        editorTester.CommentSelectedLines()
        editorTester.SetSelectionPosInLine(13, 36)
        editorTester.DeleteBack()

        editorTester.SetSelectionPosInLine(19, 45)
        editorTester.AutoComplete()

        editorTester.MockCharPress(Keys.Enter)

        editorTester.SelectRange(20, 6, 20, 255)
        ' With an incomplete preceding statement, nothing is expected from column 6 onward.
        Assert.AreEqual("", editorTester.GetSelectedText)
    End Sub

    <Test()> _
    Public Sub CompletePrecedingStatement()

        Dim lineText As String

        ' make a complete preceding statement
        editorTester.SelectRange(14, 1, 15, 255)
        editorTester.CommentSelectedLines()

        editorTester.SetSelectionPosInLine(19, 45)
        editorTester.AutoComplete()
        editorTester.MockCharPress(Keys.Enter)


        editorTester.SelectRange(20, 6, 20, 255)
        lineText = editorTester.GetSelectedText
        Assert.AreEqual("EXPORTING", lineText.ToUpper)

    End Sub

    <Test()> _
    Public Sub ParsePerformStatement()

        editorTester.SetSelectionPosInLine(22, 10)
        editorTester.AutoComplete()
        editorTester.MockCharPress(Keys.Enter)

        Dim testtext As String = "perform MYSUBROUTINE"
        Assert.AreEqual(testtext, editorTester.GetLineText(22))

        ' "perform MYSUBROUTINE" is 20 characters, so column 21 is just after the name.
        editorTester.SetSelectionPosInLine(22, 21)
        editorTester.AutoComplete()
        editorTester.MockCharPress(Keys.Enter)


        '-- check change in indent
        editorTester.SelectRange(23, 3, 23, 255)
        ' Keywords are expected at column 3 and their parameters at column 5, one level deeper.
        Assert.AreEqual("TABLES", editorTester.GetSelectedText)
        editorTester.SelectRange(24, 5, 24, 255)
        Assert.AreEqual("PARAM1", editorTester.GetSelectedText)
        editorTester.SelectRange(25, 3, 25, 255)
        Assert.AreEqual("USING", editorTester.GetSelectedText)
        editorTester.SelectRange(26, 5, 26, 255)
        Assert.AreEqual("PARAM2", editorTester.GetSelectedText)

    End Sub

End Class
End Namespace
