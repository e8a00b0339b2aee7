' Drives one shared editor session through NUnit to check its line APIs against a fixed loaded
' document: visible lines, selected and per-line text, line count, modified flags, cursor
' position, folding and comment detection. FixtureInit reinitialises the session once and caches
' the pane and editor control. Init and DeInit bracket every test: the undo position is recorded
' before the test and undone to afterwards, and the pane size captured at fixture start is
' reapplied. Expected values are fixed line numbers and texts of the loaded source, which holds
' 1709 lines.
Namespace Accessibility
<NUnit.Framework.TestFixture()> Public Class LineNavigateTest
    ''' <summary>
    ''' Declared As Object, so every member call on these two fields is bound at run time, and a
    ''' wrong member name fails only when the test runs.
    ''' </summary>
    Private editorTester as Object
    Private workingPane As Object

    ''' <summary>
    ''' Captured once in FixtureInit before any test resizes the pane, and reapplied in every
    ''' DeInit.
    ''' </summary>
    Private restoreWidth As Integer
    Private restoreHeight As Integer

    Private Const testWidth As Integer = 124
    Private Const testHeight As Integer = 29

    ''' <summary>
    ''' Passed to ExecuteCommand in FirstVisibleLineAPI, which expects it to move the first visible
    ''' line from 1 to 2.
    ''' </summary>
    Private Const ecCommandEditScrollDown As Integer = 37113

    ''' <summary>
    ''' Set in Init before each test touches the document, and handed back to Undo in DeInit so
    ''' edits such as deletions do not carry into later tests.
    ''' </summary>
    Private UndoPosition As Integer

    <NUnit.Framework.TestFixtureSetUp()> Public Sub FixtureInit()

        EditorWrapper.GetInstance().ReinitialiseSession()

        System.Threading.Thread.Sleep(1000) ' allow editor to load

        ' Both handles are read after the fixed delay, so they come from the reinitialised
        ' session.
        workingPane = EditorWrapper.GetInstance().GetWorkingPane()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()

        restoreWidth = workingPane.WorkingPaneWidth
        restoreHeight = workingPane.WorkingPaneHeight

    End Sub

    <NUnit.Framework.SetUp()> Public Sub Init()

        ' Recorded before the cursor move so the rollback point comes before any change the test
        ' makes.
        UndoPosition = editorTester.GetUndoPosition()
        editorTester.SetSelectionPosInLine(1, 1)

    End Sub

    <NUnit.Framework.TearDown()> Public Sub DeInit()

        ' The pane is resized before the undo, so the next test starts at the original size
        ' whether or not the test resized.
        workingPane.resizeWorkingPane(restoreWidth, restoreHeight, False)

        '
        ' Restore the created commands
        '
        editorTester.Undo(UndoPosition)

    End Sub

    <NUnit.Framework.Test()> Public Sub FirstVisibleLineAPI()

        Dim result As Integer

        ' A fixed pane size makes the first and last visible line numbers predictable.
        workingPane.resizeWorkingPane(testWidth, testHeight, False)

        result = editorTester.GetFirstVisibleLine()
        NUnit.Framework.Assert.AreEqual(1, result)

        '
        ' Scrolldown by one line
        '

        Call editorTester.ExecuteCommand(ecCommandEditScrollDown)

        result = editorTester.GetFirstVisibleLine()
        NUnit.Framework.Assert.AreEqual(2, result)

    End Sub

    <NUnit.Framework.Test()> Public Sub LastVisibleLineAPI()

        Dim result As Integer

        workingPane.resizeWorkingPane(testWidth, testHeight, False)

        editorTester.MoveCursorDocumentEnd()
        result = editorTester.GetLastVisibleLine()
        ' At document end the last visible line equals the total line count, the same 1709 that
        ' GetLineCountAPI expects.
        NUnit.Framework.Assert.AreEqual(1709, result)

    End Sub

    <NUnit.Framework.Test()> Public Sub SelectedTextAPI()

        Dim selText As String
        Dim stringReader As System.IO.StringReader

        editorTester.SetSelectionPosInLine(8, 1)
        editorTester.SelectRange(8, 1, 15, 1)

        selText = editorTester.GetSelectedText()

        stringReader = New System.IO.StringReader(selText)

        NUnit.Framework.Assert.AreEqual("report  zag_test0.", stringReader.ReadLine())
        NUnit.Framework.Assert.AreEqual("", stringReader.ReadLine())
        NUnit.Framework.Assert.AreEqual("type-pools ole2.", stringReader.ReadLine())
        NUnit.Framework.Assert.AreEqual("type-pools ole2.", stringReader.ReadLine())
        NUnit.Framework.Assert.AreEqual("type-pools cndp.", stringReader.ReadLine())
        NUnit.Framework.Assert.AreEqual("*TYPE-POOLS cntl.", stringReader.ReadLine())
        NUnit.Framework.Assert.AreEqual("type-pools: abap.", stringReader.ReadLine())

    End Sub

    <NUnit.Framework.Test()> Public Sub GetLineTextAPI()

        Dim lineText As String

        lineText = Me.editorTester.GetLineText(14)
        NUnit.Framework.Assert.AreEqual("type-pools: abap.", lineText)

        lineText = Me.editorTester.GetLineText(18)
        NUnit.Framework.Assert.AreEqual("types xpm_type type standard table of xpm_line_type.", lineText)

        lineText = Me.editorTester.GetLineText(1705)
        NUnit.Framework.Assert.AreEqual("    registered_simple_events[] = events.", lineText)

        lineText = Me.editorTester.GetLineText(1710)
        NUnit.Framework.Assert.AreEqual("", lineText)
    End Sub

    <NUnit.Framework.Test()> Public Sub GetLineCountAPI()

        Dim lineCount As Integer

        lineCount = Me.editorTester.GetLineCount()
        NUnit.Framework.Assert.AreEqual(1709, lineCount)

        Me.editorTester.SelectRange(1, 1, 10, 1)
        ' Deleting from (1,1) to (10,1) removes nine line breaks, so 1709 becomes 1700. DeInit's
        ' undo restores them.
        Me.editorTester.DeleteSelection()

        lineCount = Me.editorTester.GetLineCount()
        NUnit.Framework.Assert.AreEqual(1700, lineCount)
    End Sub

    <NUnit.Framework.Test()> Public Sub LineModifiedAPI()

        Dim result As Boolean

        ' Replaces the document with a different resource, so the line numbers below refer to that
        ' content, not to the document the other tests use.
        Me.editorTester.LoadFromByteArray(My.Resources.crlf_test)
        EditorWrapper.GetInstance().ReinitialiseSession() ' need to do this due to big delay in making the test window pristine

        result = Me.editorTester.IsModified()
        NUnit.Framework.Assert.IsFalse(result)

        result = Me.editorTester.IsLineModified(14)
        NUnit.Framework.Assert.IsFalse(result)

        ' Check a line after an empty line
        result = Me.editorTester.IsLineModified(13)
        NUnit.Framework.Assert.IsFalse(result)

        ' Check an empty line
        result = Me.editorTester.IsLineModified(12)
        NUnit.Framework.Assert.IsFalse(result)

        ' Modify line 12
        Me.editorTester.SetSelectionPosInLine(12, 1)
        Me.editorTester.Delete()

        result = Me.editorTester.IsModified()
        NUnit.Framework.Assert.IsTrue(result)

        result = Me.editorTester.IsLineModified(12)
        NUnit.Framework.Assert.IsTrue(result)

        result = Me.editorTester.IsLineModified(13)
        NUnit.Framework.Assert.IsFalse(result)


        ' Modify line 14
        Me.editorTester.SetSelectionPosInLine(14, 1)
        Me.editorTester.Delete()

        ' A second edit elsewhere is tracked on its own line as well.
        result = Me.editorTester.IsLineModified(14)
        NUnit.Framework.Assert.IsTrue(result)

    End Sub

    <NUnit.Framework.Test()> Public Sub CursorLineColumnPositionAPI()

        Dim linePos As Integer
        Dim colPos As Integer
        Dim index As Integer

        Me.editorTester.SetSelectionPosInLine(1, 1)

        For index = 0 To 9 Step 1

            Me.editorTester.MoveCursorLineDown()
            System.Threading.Thread.Sleep(500)
        Next

        Me.editorTester.MoveWordRight()

        linePos = Me.editorTester.GetCursorLinePosition()
        NUnit.Framework.Assert.AreEqual(11, linePos)

        colPos = Me.editorTester.GetCursorColumnPosition()
        NUnit.Framework.Assert.AreEqual(6, colPos)

        ' We need this extra check because the GetCursorColumnPosition
        ' needs to work with the Start\End positions and that speaks in visible positions
        Me.editorTester.SelectRange(11, 5, 12, 2)
        ' With a selection from (11,5) to (12,2), the reported cursor line is still the start
        ' line, 11.
        linePos = Me.editorTester.GetCursorLinePosition()
        NUnit.Framework.Assert.AreEqual(11, linePos)

    End Sub

    <NUnit.Framework.Test()> Public Sub IsCollapsedAPI()

        Dim result As Boolean

        '
        ' Give the parsers time to kick-in
        '
        System.Threading.Thread.Sleep(5000)

        Me.editorTester.ToggleStructureBlock(25)
        System.Threading.Thread.Sleep(1000)
        Me.editorTester.ToggleStructureBlock(1)
        System.Threading.Thread.Sleep(1000)

        result = Me.editorTester.IsLineCollapsed(1)
        NUnit.Framework.Assert.IsTrue(result)

        result = Me.editorTester.IsLineCollapsed(25)
        NUnit.Framework.Assert.IsTrue(result)

        ' Expanding both blocks returns the editor to its unfolded state before the final checks.
        Me.editorTester.ToggleStructureBlock(1)
        System.Threading.Thread.Sleep(1000)

        Me.editorTester.ToggleStructureBlock(25)
        System.Threading.Thread.Sleep(1000)

        result = Me.editorTester.IsLineCollapsed(1)
        NUnit.Framework.Assert.IsFalse(result)

        result = Me.editorTester.IsLineCollapsed(25)
        NUnit.Framework.Assert.IsFalse(result)

    End Sub
    <NUnit.Framework.Test()> Public Sub BlockStartLineAPI()

        Dim result As Integer

        result = Me.editorTester.GetStructureBlockStartLine(3)
        NUnit.Framework.Assert.AreEqual(1, result)

        result = Me.editorTester.GetStructureBlockStartLine(4)
        NUnit.Framework.Assert.AreEqual(1, result)

        result = Me.editorTester.GetStructureBlockStartLine(25)
        NUnit.Framework.Assert.AreEqual(25, result)

        ' testHeight (29) is used as a line number that falls inside the block that starts at 25.
        result = Me.editorTester.GetStructureBlockStartLine(testHeight)
        NUnit.Framework.Assert.AreEqual(25, result)

    End Sub

    <NUnit.Framework.Test()> Public Sub BlockEndLineAPI()

        Dim result As Integer

        result = Me.editorTester.GetStructureBlockEndLine(3)
        NUnit.Framework.Assert.AreEqual(7, result)

        result = Me.editorTester.GetStructureBlockEndLine(4)
        NUnit.Framework.Assert.AreEqual(7, result)

        result = Me.editorTester.GetStructureBlockEndLine(25)
        NUnit.Framework.Assert.AreEqual(285, result)

        result = Me.editorTester.GetStructureBlockEndLine(testHeight)
        NUnit.Framework.Assert.AreEqual(285, result)

    End Sub

    <NUnit.Framework.Test()> Public Sub LineCommentAPI()

        Dim isComment As Boolean
        Dim loop_counter As Integer

        '
        ' The code at the top is
        ' NULL lines
        '
        isComment = True
        For loop_counter = 1 To 7 Step 1
            If Not Me.editorTester.IsLineComment(loop_counter) Then
                isComment = False
                Exit For
            End If
        Next
        NUnit.Framework.Assert.IsTrue(isComment)

        '
        ' Line 8 to 12 are
        ' Actual code - so not comments
        '
        isComment = False
        For loop_counter = 8 To 12 Step 1
            If Me.editorTester.IsLineComment(loop_counter) Then
                isComment = True
                Exit For
            End If
        Next
        NUnit.Framework.Assert.IsFalse(isComment)

        '
        ' Line 13 is a null line
        '
        NUnit.Framework.Assert.IsTrue(Me.editorTester.IsLineComment(13))

        '
        ' line 14 to 19 are actual code
        '
        isComment = False
        For loop_counter = 14 To 19 Step 1
            If Me.editorTester.IsLineComment(loop_counter) Then
                isComment = True
                Exit For
            End If
        Next
        NUnit.Framework.Assert.IsFalse(isComment)

        isComment = True
        For loop_counter = 20 To 24 Step 1
            If Not Me.editorTester.IsLineComment(loop_counter) Then
                isComment = False
                Exit For
            End If
        Next
        NUnit.Framework.Assert.IsTrue(isComment)

    End Sub


End Class
End Namespace
