Imports NUnit.Framework

Namespace Bookmarks

<TestFixture> Public Class BookmarkTest
''' <summary>
''' Declared without a type, so it is `Object` and every member call on it is late bound; this needs
''' `Option Strict Off`, and a misspelt member only fails at run time. VB names are
''' case-insensitive, so `GoNextBookMark` and `GoNextBookmark` resolve to the same member.
''' </summary>
Private editorTester

    ''' <summary>
    ''' Every test starts from this line. It lies above all plain bookmarks the tests set, so the
    ''' first `GoNextBookMark` from here exercises wrap-around to the lowest bookmark.
    ''' </summary>
    Private Const initialLine As Integer = 420
    Private restoreCursorLine As Integer
    Private restoreTopLine As Integer
    Private UndoPosition As Integer
    
    <TestFixtureSetUp> Public Sub FixtureInit()

        editorTester = EditorWrapper.GetInstance().GetEditorControl()
        restoreCursorLine = editorTester.GetCursorLinePosition()
        restoreTopLine = editorTester.GetFirstVisibleLine()

    End Sub

    <SetUp> Public Sub Init()

        editorTester.RemoveAllBookmarks()
        editorTester.SetSelectionPosInLine(initialLine,0)
        ' Captured after the cursor move, so `TearDown`'s `Undo` reverts only what the test itself
        ' changes, such as the deletions in `DeleteBookmarkLines`.
        UndoPosition = editorTester.GetUndoPosition()

    End Sub

    <TearDown> Public Sub DeInit()

        editorTester.RemoveAllBookmarks()
        editorTester.ScrollToLine(restoreTopLine)
        editorTester.SetSelectionPosInLine(restoreCursorLine,0)
        ' Runs last, after bookmarks are cleared and the cursor is restored.
        editorTester.Undo(UndoPosition)

    End Sub
    <Test> Public Sub AddBookmarks()

        Dim currentLine As Integer

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(initialLine,currentLine)

        editorTester.SetBookmarks("59, 4, 2(7), 2(3), 59, 300, 2(5), 1(5), 23(5)")
        editorTester.GoNextBookMark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(4,currentLine)

        editorTester.GoNextBookMark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(59,currentLine)

        editorTester.GoNextBookMark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(300,currentLine)

         editorTester.GoNumberedBookMark(7)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(300,currentLine)

        editorTester.GoNextBookmark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(4,currentLine)

        editorTester.GoNumberedBookmark(5)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(23,currentLine)

        editorTester.GoNumberedBookmark(3)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(23,currentLine)
    End Sub

    <Test> Public Sub RemoveBookmarks()

        Dim currentLine As Integer

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(initialLine,currentLine)

        editorTester.SetBookmarks("230, 9, 100, 300, 401")
        editorTester.GoNextBookMark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(9,currentLine,"First bookmark not reached")

        editorTester.GoNextBookMark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(100,currentLine,"Second bookmark not reached")

        ' The removal list names each line twice and in a different order; the test expects this
        ' to be accepted, leaving only 9 and 100. From 100, next then wraps to 9.
        editorTester.RemoveBookmarks("401, 230, 300, 300, 230, 401")
        editorTester.GoNextBookMark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(9,currentLine,"Third bookmark not reached")

        editorTester.GoNextBookMark()

        ' Removing the bookmarks under and before the cursor must not move it, so the check below
        ' still sees 100.
        editorTester.RemoveBookmarks("100, 9")

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(100,currentLine,"Fourth bookmark not reached")

        ' With no bookmarks left, `GoNextBookMark` must leave the cursor where it is.
        editorTester.SetSelectionPosInLine(200,1)
        editorTester.GoNextBookMark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(200,currentLine,"Cursor should not have moved")
    End Sub

    <Test> Public Sub PreviousBookmarks()

        Dim currentLine As Integer

        editorTester.SetBookmarks("10, 350, 65, 200")

        ' From 420, previous picks the nearest bookmark above the cursor, which is 350 (not 200,
        ' the last one listed).
        editorTester.GoPreviousBookmark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(350,currentLine,"Call to previous bookmark failed")

        editorTester.GoNextBookMark()
        ' From 10, the lowest bookmark, previous wraps backward to the highest, 350.
        editorTester.GoPreviousBookmark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(350,currentLine,"Call to previous bookmark failed")

        editorTester.GoNextBookMark()
        editorTester.GoNextBookMark()
        editorTester.GoPreviousBookmark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(10,currentLine,"Call to previous bookmark failed")

        editorTester.GoNextBookMark()
        editorTester.GoNextBookMark()
        editorTester.GoNextBookMark()
        editorTester.GoPreviousBookmark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(200,currentLine,"Call to previous bookmark failed")

        editorTester.GoPreviousBookmark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(65,currentLine,"Call to previous bookmark failed")

        editorTester.GoPreviousBookmark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(10,currentLine,"Call to previous bookmark failed")

        ' Backward wrap again, this time from 10 after a run of previous calls: 200→65→10→350.
        editorTester.GoPreviousBookmark()

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(350,currentLine,"Call to previous bookmark failed")
    End Sub

    <Test> Public Sub NumberedBookmarks()

        Dim currentLine As Integer

        ' Arguments are (line, number). Jumping to a number that was never set leaves the cursor
        ' on 420.
        editorTester.ToggleNumberedBookmark(20,0)

        editorTester.GoNumberedBookmark(1)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(initialLine,currentLine,"Cursor moved although bookmark 1 does not exist")

        editorTester.GoNumberedBookmark(0)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(20,currentLine,"Bookmark number 0 not reached")

        ' Toggling number 0 on a different line moves it from 20 to 29 instead of removing it.
        editorTester.ToggleNumberedBookmark(29,0)

        editorTester.GoNumberedBookmark(0)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(29,currentLine,"Bookmark number 0 not reached")

        editorTester.ToggleNumberedBookmark(29,5)
        editorTester.ToggleNumberedBookmark(50,9)

        editorTester.GoNumberedBookmark(9)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(50,currentLine,"Bookmark 9 not reached")

        editorTester.ToggleNumberedBookmark(50,0)

        editorTester.GoNumberedBookmark(5)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(29,currentLine,"Bookmark number 5 not reached")

        editorTester.GoNumberedBookmark(0)
        ' Toggling the same line and number again removes the bookmark. The cursor was first moved
        ' to 50 by bookmark 0, so "not moved" is distinguishable from "reached 29".
        editorTester.ToggleNumberedBookmark(29,5)
        editorTester.GoNumberedBookmark(5)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(50,currentLine,"Bookmark number 5 reached despite being removed")

        editorTester.ToggleNumberedBookmark(1,0)
        editorTester.ToggleNumberedBookmark(2,1)
        editorTester.ToggleNumberedBookmark(3,2)
        editorTester.ToggleNumberedBookmark(4,3)
        editorTester.ToggleNumberedBookmark(5,4)
        editorTester.ToggleNumberedBookmark(6,5)
        editorTester.ToggleNumberedBookmark(7,6)
        editorTester.ToggleNumberedBookmark(8,7)
        editorTester.ToggleNumberedBookmark(9,8)
        editorTester.ToggleNumberedBookmark(10,9)

        editorTester.GoNumberedBookmark(0)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(1,currentLine)

        editorTester.GoNumberedBookmark(1)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(2,currentLine)

        ' Each step below follows the same pattern. Go(k+1) moves to line k+2, the toggle removes
        ' number k from line k+1, and Go(k) must then leave the cursor on k+2. This runs from k =
        ' 0 to 8.
        editorTester.ToggleNumberedBookmark(1,0)
        editorTester.GoNumberedBookmark(0)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(2,currentLine)

        editorTester.GoNumberedBookmark(2)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(3,currentLine)

        editorTester.ToggleNumberedBookmark(2,1)
        editorTester.GoNumberedBookmark(1)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(3,currentLine)

        editorTester.GoNumberedBookmark(3)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(4,currentLine)

        editorTester.ToggleNumberedBookmark(3,2)
        editorTester.GoNumberedBookmark(2)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(4,currentLine)

        editorTester.GoNumberedBookmark(4)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(5,currentLine)

        editorTester.ToggleNumberedBookmark(4,3)
        editorTester.GoNumberedBookmark(3)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(5,currentLine)

        editorTester.GoNumberedBookmark(5)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(6,currentLine)

        editorTester.ToggleNumberedBookmark(5,4)
        editorTester.GoNumberedBookmark(4)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(6,currentLine)

        editorTester.GoNumberedBookmark(6)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(7,currentLine)

        editorTester.ToggleNumberedBookmark(6,5)
        editorTester.GoNumberedBookmark(5)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(7,currentLine)

        editorTester.GoNumberedBookmark(7)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(8,currentLine)

        editorTester.ToggleNumberedBookmark(7,6)
        editorTester.GoNumberedBookmark(6)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(8,currentLine)

        editorTester.GoNumberedBookmark(8)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(9,currentLine)

        editorTester.ToggleNumberedBookmark(8,7)
        editorTester.GoNumberedBookmark(7)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(9,currentLine)

        editorTester.GoNumberedBookmark(9)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(10,currentLine)

        editorTester.ToggleNumberedBookmark(9,8)
        editorTester.GoNumberedBookmark(8)

        currentLine = editorTester.GetCursorLinePosition()
        Assert.AreEqual(10,currentLine)
    End Sub

    <Test> Public Sub DeleteBookmarkLines()

        editorTester.SetBookmarks("14, 15, 16")
        editorTester.GoNextBookmark()

        Assert.AreEqual(14,editorTester.GetCursorLinePosition())

        editorTester.GoNextBookmark()

        Assert.AreEqual(15,editorTester.GetCursorLinePosition())

        editorTester.GoNextBookmark()

        Assert.AreEqual(16,editorTester.GetCursorLinePosition())

        editorTester.DeleteRange(14,1,17,1)
        editorTester.SetSelectionPosInLine(1,1)
        editorTester.GoNextBookmark()

        Assert.AreEqual(14,editorTester.GetCursorLinePosition())

        editorTester.DeleteRange(13,1,14,1)
        editorTester.SetSelectionPosInLine(1,1)
        editorTester.GoNextBookmark()

        Assert.AreEqual(1,editorTester.GetCursorLinePosition())
    End Sub
End Class

End Namespace
