Imports NUnit.Framework

Namespace Settings
''' <summary>
''' Each test sets a wrap mode (0 none, 1 window edge, 2 fixed column, 3 hard break) and checks
''' layout or cursor moves; DeInit puts the editor back afterwards, so tests do not depend on run
''' order.
''' </summary>
<TestFixture()> _
Public Class WordWrapTest

    ''' <summary>
    ''' Declared without a type, so it is an Object and every editor call below is late-bound;
    ''' FixtureInit fills it with the editor control, and all tests drive the editor through it.
    ''' </summary>
    Dim editorTester
    ''' <summary>
    ''' The restore fields are read once in FixtureInit, before any test changes the editor, and
    ''' written back in DeInit after every test.
    ''' </summary>
    Dim restoreLine As Integer
    Dim restoreWrapMode As Integer
    Dim restoreWrapPosition As Integer
    ''' <summary>
    ''' Init places the cursor at column 1 of this line before every test, so each test starts from
    ''' the same cursor position.
    ''' </summary>
    Const initialLine As Integer = 1
    ''' <summary>
    ''' Also an untyped Object; it holds the pane whose size sets the wrap point in mode 1.
    ''' </summary>
    Dim workingPane
    Dim restoreWidth As Integer
    Dim restoreHeight As Integer
    ''' <summary>
    ''' Set again in Init before each test, so the Undo in DeInit rolls back only the edits made by
    ''' the current test.
    ''' </summary>
    Dim UndoPosition As Integer

    <TestFixtureSetUp()> _
    Public Sub FixtureInit()
        ' Captured once per fixture so DeInit can restore the pane size, cursor line and wrap
        ' settings after every test.
        workingPane = EditorWrapper.GetInstance().GetWorkingPane()
        ' The control comes from the same EditorWrapper instance as the pane, so both act on one
        ' editor.
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
        restoreWidth = workingPane.WorkingPaneWidth
        restoreHeight = workingPane.WorkingPaneHeight
        restoreLine = editorTester.GetCursorLinePosition()
        restoreWrapMode = editorTester.GetWordWrapMode()
        restoreWrapPosition = editorTester.GetWordWrapPosition()
    End Sub

    <SetUp()> _
    Public Sub Init()
        ' The cursor is moved before the undo position is read, so the saved position already
        ' includes this move.
        editorTester.SetSelectionPosInLine(initialLine, 1)
        UndoPosition = editorTester.GetUndoPosition()
    End Sub

    <TearDown()> _
    Public Sub DeInit()
        ' The cursor goes back to the line saved at fixture start, not to initialLine.
        editorTester.SetSelectionPosInLine(restoreLine, 1)
        editorTester.SetWordWrapMode(restoreWrapMode)
        editorTester.SetWordWrapPosition(restoreWrapPosition)
        workingPane.resizeWorkingPane(restoreWidth, restoreHeight, False)
        ' Rolls the text back to the undo position saved in Init; hard-break mode rewrites the
        ' buffer into separate lines, so without this later tests would see shifted line numbers.
        editorTester.Undo(UndoPosition)
    End Sub

    ''' <summary>
    ''' GetVisibleLineFromReal takes a position in a line and a real line, and returns the screen
    ''' row that position is drawn on; each pair of asserts brackets one break point.
    ''' </summary>
    <Test()> _
    Public Sub WrapEdgeOfWindowLineLayout()
        ' Mode 1 wraps at the window edge, so the pane size fixes where lines break; the resize
        ' makes the expected rows independent of the starting size.
        editorTester.SetWordWrapMode(1)
        workingPane.resizeWorkingPane(71, 29, False)

        Assert.AreEqual(0, editorTester.GetVisibleLineFromReal(47, 0))
        Assert.AreEqual(1, editorTester.GetVisibleLineFromReal(53, 0))

        Assert.AreEqual(4, editorTester.GetVisibleLineFromReal(47, 3))
        Assert.AreEqual(5, editorTester.GetVisibleLineFromReal(53, 3))

        Assert.AreEqual(8, editorTester.GetVisibleLineFromReal(47, 6))
        Assert.AreEqual(9, editorTester.GetVisibleLineFromReal(53, 6))

        Assert.AreEqual(20, editorTester.GetVisibleLineFromReal(37, 17))
        Assert.AreEqual(21, editorTester.GetVisibleLineFromReal(42, 17))

        Assert.AreEqual(23, editorTester.GetVisibleLineFromReal(47, 19))
        Assert.AreEqual(24, editorTester.GetVisibleLineFromReal(53, 19))
    End Sub

    ''' <summary>
    ''' Down and up move by screen rows in wrap mode; where the cursor line is unchanged after a
    ''' move down, the move landed on a continuation row of the same line.
    ''' </summary>
    <Test()> _
    Public Sub WrapEdgeOfWindowCursorMovement()
        editorTester.SetWordWrapMode(1)
        workingPane.resizeWorkingPane(71, 29, False)

        editorTester.SetSelectionPosInLine(7, 1)

        editorTester.MoveCursorLineDown()
        Assert.AreEqual(7, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(7, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)

        editorTester.SetSelectionPosInLine(17, 1)
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Assert.AreEqual(18, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(17, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)

        editorTester.SetSelectionPosInLine(18, 1)
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Assert.AreEqual(18, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(18, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)

        editorTester.SetSelectionPosInLine(25, 1)
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Assert.AreEqual(25, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(25, editorTester.GetCursorLinePosition())
    End Sub

    <Test()> _
    Public Sub WrapPageWidthLineLayout()
        ' Mode 2 wraps at the set column rather than the window edge; the pane is left at the size
        ' DeInit restored.
        editorTester.SetWordWrapMode(2)
        ' The break column is set after the mode; here the pane keeps whatever size DeInit last
        ' restored.
        editorTester.SetWordWrapPosition(50)

        ' Position 49 stays on row 0 and 51 drops to row 1, bracketing the column-50 limit.
        Assert.AreEqual(0, editorTester.GetVisibleLineFromReal(49, 0))
        Assert.AreEqual(1, editorTester.GetVisibleLineFromReal(51, 0))

        Assert.AreEqual(4, editorTester.GetVisibleLineFromReal(49, 3))
        Assert.AreEqual(5, editorTester.GetVisibleLineFromReal(51, 3))

        Assert.AreEqual(8, editorTester.GetVisibleLineFromReal(49, 6))
        Assert.AreEqual(9, editorTester.GetVisibleLineFromReal(51, 6))

        Assert.AreEqual(20, editorTester.GetVisibleLineFromReal(38, 17))
        Assert.AreEqual(21, editorTester.GetVisibleLineFromReal(40, 17))

        Assert.AreEqual(23, editorTester.GetVisibleLineFromReal(49, 19))
        Assert.AreEqual(24, editorTester.GetVisibleLineFromReal(51, 19))

        Assert.AreEqual(31, editorTester.GetVisibleLineFromReal(48, 24))
        Assert.AreEqual(32, editorTester.GetVisibleLineFromReal(50, 24))
    End Sub

    <Test()> _
    Public Sub NoWrapLineLayout()
        editorTester.SetWordWrapMode(0)
        workingPane.resizeWorkingPane(71, 29, False)

        ' Same columns as WrapPageWidthLineLayout, but with wrapping off the visible row always
        ' equals the real line.
        Assert.AreEqual(0, editorTester.GetVisibleLineFromReal(49, 0))
        ' Position 51 is past the column-50 break of the page-width test but stays on row 0.
        Assert.AreEqual(0, editorTester.GetVisibleLineFromReal(51, 0))

        Assert.AreEqual(3, editorTester.GetVisibleLineFromReal(49, 3))
        Assert.AreEqual(3, editorTester.GetVisibleLineFromReal(51, 3))

        Assert.AreEqual(6, editorTester.GetVisibleLineFromReal(49, 6))
        Assert.AreEqual(6, editorTester.GetVisibleLineFromReal(51, 6))

        Assert.AreEqual(17, editorTester.GetVisibleLineFromReal(38, 17))
        Assert.AreEqual(17, editorTester.GetVisibleLineFromReal(40, 17))

        Assert.AreEqual(19, editorTester.GetVisibleLineFromReal(49, 19))
        Assert.AreEqual(19, editorTester.GetVisibleLineFromReal(51, 19))

        Assert.AreEqual(24, editorTester.GetVisibleLineFromReal(48, 24))
        Assert.AreEqual(24, editorTester.GetVisibleLineFromReal(50, 24))
    End Sub

    <Test()> _
    Public Sub NoWrapCursorMovement()
        ' No resize here; with wrapping off, the pane size does not move any line onto another
        ' row.
        editorTester.SetWordWrapMode(0)

        ' Same start lines as the wrapped tests; with no wrap every move down reaches the next
        ' real line.
        editorTester.SetSelectionPosInLine(7, 1)

        editorTester.MoveCursorLineDown()
        Assert.AreEqual(8, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(7, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)

        editorTester.SetSelectionPosInLine(17, 1)
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Assert.AreEqual(18, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(17, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)

        editorTester.SetSelectionPosInLine(18, 1)
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Assert.AreEqual(19, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(18, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)

        editorTester.SetSelectionPosInLine(25, 1)
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Assert.AreEqual(26, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(25, editorTester.GetCursorLinePosition())
    End Sub

    <Test()> _
    Public Sub WrapPageWidthCursorMovement()
        editorTester.SetWordWrapMode(2)
        editorTester.SetWordWrapPosition(50)

        editorTester.SetSelectionPosInLine(7, 1)

        editorTester.MoveCursorLineDown()
        Assert.AreEqual(7, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(7, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)

        editorTester.SetSelectionPosInLine(17, 1)
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Assert.AreEqual(18, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(17, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)

        editorTester.SetSelectionPosInLine(18, 1)
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Assert.AreEqual(18, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(18, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)

        editorTester.SetSelectionPosInLine(25, 1)
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Assert.AreEqual(25, editorTester.GetCursorLinePosition())
        Threading.Thread.Sleep(100)
        editorTester.MoveCursorLineUp()
        Assert.AreEqual(25, editorTester.GetCursorLinePosition())
    End Sub

    <Test()> _
    Public Sub WrapPageWidthHardBreak()
        ' Mode 3 does not only change the display; it splits the text, so GetLineText returns each
        ' part as its own line, and every later line number shifts by one for each split.
        editorTester.SetWordWrapMode(3)
        editorTester.SetWordWrapPosition(50)

        ' Left(..., 60) keeps each check to 60 characters, so a first half running past the
        ' expected break would also fail.
        Assert.AreEqual("*&------------------------------------------------", Left(editorTester.GetLineText(1), 60))
        ' The dash run holds no space, so the break falls inside the dashes and the rest moves to
        ' the next line.
        Assert.AreEqual("---------------------*", Left(editorTester.GetLineText(2), 60))
        ' Here the first part ends with the space before the next word, and the following line
        ' begins with that word.
        Assert.AreEqual("types xpm_type type standard table of ", Left(editorTester.GetLineText(21), 60))
        Assert.AreEqual("xpm_line_type.", Left(editorTester.GetLineText(22), 60))
        Assert.AreEqual("class cl_abap_editor definition inheriting from ", Left(editorTester.GetLineText(32), 60))
        Assert.AreEqual("cl_gui_control.", Left(editorTester.GetLineText(33), 60))
        ' The doubled quote is an escaped double quote inside the VB string literal.
        Assert.AreEqual("        transp_col type i. "" this color RGB(255,", Left(editorTester.GetLineText(101), 60))
        ' The split here falls right after the comma inside the RGB value, so the break can come
        ' at punctuation and not only at a space.
        Assert.AreEqual("0,255) must not be used inside the bitmap", Left(editorTester.GetLineText(102), 60))
    End Sub
End Class
End Namespace
