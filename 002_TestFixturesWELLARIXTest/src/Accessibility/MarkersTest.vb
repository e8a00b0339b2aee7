' NUnit tests of the editor's bookmark and breakpoint queries, all run against one editor control
' fetched once per fixture. Fixture setup activates a session and records the cursor and top
' visible line. Each test starts with bookmarks cleared, the cursor at a fixed line and the undo
' position noted. Each teardown clears markers, restores the view and cursor, and undoes back to
' that position.
Imports NUnit.Framework

Namespace Accessibility

    <TestFixture()> _
    Public Class MarkersTest
        ''' <summary>
        ''' Declared without a type, so it is Object and every call on it is late-bound.
        ''' </summary>
        Dim editorTester
        Const initialLine As Integer = 420
        Dim restoreCursorLine As Integer
        Dim restoreTopLine As Integer
        Dim UndoPosition As Integer

        <TestFixtureSetUp()> _
        Public Sub FixtureInit()
            EditorWrapper.GetInstance.InitialiseActiveSession()
            ' Must be set before the position reads below, which go through this control.
            editorTester = EditorWrapper.GetInstance.GetEditorControl
            ' get current position, to restore after tests
            restoreCursorLine = editorTester.GetCursorLinePosition()
            restoreTopLine = editorTester.GetFirstVisibleLine()
        End Sub

        <TestFixtureTearDown()> _
        Public Sub FixtureDeInit()
            EditorWrapper.GetInstance.InitialiseInactiveSession()
        End Sub

        <SetUp()> _
        Public Sub Init()
            ' we shouldn't need to remove markers here, as they should be removed after the test
            editorTester.RemoveAllBookmarks()
            editorTester.SetSelectionPosInLine(initialLine, 0)
            ' Taken after the cursor move, so teardown's Undo returns to this point.
            UndoPosition = editorTester.GetUndoPosition
        End Sub

        <TearDown()> _
        Public Sub DeInit()
            ' remove anything set during the test
            editorTester.RemoveAllBookmarks()
            ' Breakpoints are cleared only here, which resets marks set by tests such as
            ' IsBreakpointSetAPI.
            editorTester.RemoveAllBreakpoints()
            editorTester.ScrollToLine(restoreTopLine)
            editorTester.SetSelectionPosInLine(restoreCursorLine, 0)
            ' Undo any changes
            editorTester.Undo(UndoPosition)
        End Sub

        <Test()> _
        Public Sub IsBookmarkAPI()
            Dim retVal As Boolean
            retVal = editorTester.IsBookmark(4)
            Assert.AreEqual(False, retVal)
            retVal = editorTester.IsBookmark(5)
            Assert.AreEqual(False, retVal)
            retVal = editorTester.IsBookmark(6)
            Assert.AreEqual(False, retVal)

            ' Per the assertions, a comma-separated list marks each listed line as a bookmark.
            editorTester.SetBookmarks("4, 5, 6")
            retVal = editorTester.IsBookmark(4)
            Assert.AreEqual(True, retVal)
            retVal = editorTester.IsBookmark(5)
            Assert.AreEqual(True, retVal)
            retVal = editorTester.IsBookmark(6)
            Assert.AreEqual(True, retVal)
        End Sub

        <Test()> _
        Public Sub IsBreakpointSetAPI()
            Dim retVal As Boolean
            retVal = editorTester.IsBreakpointSet(12)
            Assert.AreEqual(False, retVal)
            editorTester.SetBreakpoint(12)
            retVal = editorTester.IsBreakpointSet(12)
            Assert.AreEqual(True, retVal)
        End Sub

        <Test()> _
        Public Sub GetNumberedBookmarksAPI()
            Dim retVal As Integer
            retVal = editorTester.GetNumberedBookmarks(4)
            ' A line with no numbered bookmark is expected to give -1.
            Assert.AreEqual(-1, retVal)
            retVal = editorTester.GetNumberedBookmarks(5)
            Assert.AreEqual(-1, retVal)
            retVal = editorTester.GetNumberedBookmarks(6)
            Assert.AreEqual(-1, retVal)

            editorTester.SetBookmarks("4(3), 5(7), 6")
            retVal = editorTester.GetNumberedBookmarks(4)
            Assert.AreEqual(3, retVal)
            retVal = editorTester.GetNumberedBookmarks(5)
            Assert.AreEqual(7, retVal)
            retVal = editorTester.GetNumberedBookmarks(6)
            Assert.AreEqual(-1, retVal)
        End Sub

        <Test()> _
        Public Sub DuplicateNumberedBookmarks()
            Dim retVal As Integer
            editorTester.SetBookmarks("4(3), 4(2), 4(9), 5(7), 6(0), 6(1)")
            retVal = editorTester.GetNumberedBookmarks(4)
            retVal = editorTester.GetNumberedBookmarks(4)
            Assert.AreEqual(9, retVal)
            retVal = editorTester.GetNumberedBookmarks(5)
            Assert.AreEqual(7, retVal)
            retVal = editorTester.GetNumberedBookmarks(6)
            Assert.AreEqual(1, retVal)

        End Sub

    End Class

End Namespace
