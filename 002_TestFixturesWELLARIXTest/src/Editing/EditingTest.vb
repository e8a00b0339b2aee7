' Drives an editor control through NUnit with simulated keystrokes, cursor moves and selections,
' then checks the selected text, the cursor position or the RTF clipboard output. The editor
' session is reset once for the whole fixture. Each test runs between a setup that records the
' undo position and a teardown that undoes back to it, so every test starts from the same document
' text. The tests go to fixed line and column positions in that document, so they depend on its
' content staying unchanged. Tests that depend on overwrite mode save it, force the mode they need
' and put it back before asserting.
Imports System
Imports NUnit.Framework
Imports System.Runtime.InteropServices
Imports System.Threading
Imports TestFixtures.Util

Namespace Editing
    <TestFixture()> _
    Public Class EditingTest

        ''' <summary>
        ''' Declared without a type, so it holds an Object and every member call on it is resolved
        ''' late, at run time; it is assigned once in FixtureInit and shared by all tests.
        ''' </summary>
        Dim editorTester

        ''' <summary>
        ''' Undo position captured before each test; DeInit rolls the document back to it, which
        ''' keeps one test's edits out of the next.
        ''' </summary>
        Dim UndoPosition As Integer

        <TestFixtureSetUp()> _
        Public Sub FixtureInit()
            ' Runs once per fixture rather than per test, so between tests the document is kept
            ' consistent only by the undo rollback in Init and DeInit.
            EditorWrapper.GetInstance.ReinitialiseSession()
            editorTester = EditorWrapper.GetInstance.GetEditorControl
        End Sub

        <SetUp()> _
        Public Sub Init()
            ' Read before any edit in the test; if it were taken later, DeInit would undo only
            ' part of the test's changes.
            UndoPosition = editorTester.GetUndoPosition
        End Sub

        <TearDown()> _
        Public Sub DeInit()
            ' Undoes all text changes made since Init; each test restores the overwrite setting
            ' itself before it reaches this point.
            editorTester.Undo(UndoPosition)
        End Sub

        <Test()> _
        Public Sub OverWrite()
            editorTester.SetSelectionPosInLine(27, 1)
            editorTester.MoveWordRight()
            editorTester.MoveWordRight()
            ' The current setting is saved so it can be restored afterwards; overwrite is switched
            ' on only if it was off.
            Dim mode As Boolean = editorTester.OverwriteModeEnabled
            If Not mode Then editorTester.SetOverwriteMode(True)
            ' Codes 102, 97, 108, 115 and 101 are ASCII for f, a, l, s and e, typed one key at a
            ' time.
            editorTester.MockCharPress(102)
            editorTester.MockCharPress(97)
            editorTester.MockCharPress(108)
            editorTester.MockCharPress(115)
            editorTester.MockCharPress(101)
            If Not mode Then editorTester.SetOverwriteMode(False)
            ' Columns 1 to 255 take the whole line as long as it is shorter than that; in
            ' overwrite mode the five keys replace five characters, so false runs straight into
            ' type.
            editorTester.SelectRange(27, 1, 27, 255)
            Assert.AreEqual("    constants: falsetype i value 1.", editorTester.GetSelectedText)
        End Sub

        <Test()> _
        Public Sub Insert()
            editorTester.SetSelectionPosInLine(27, 1)
            editorTester.MoveWordRight()
            editorTester.MoveWordRight()
            Dim mode As Boolean = editorTester.OverwriteModeEnabled
            ' Opposite of OverWrite: insert mode is forced so the typed characters push the
            ' existing text right.
            If mode Then editorTester.SetOverwriteMode(False)
            editorTester.MockCharPress(102)
            editorTester.MockCharPress(97)
            editorTester.MockCharPress(108)
            editorTester.MockCharPress(115)
            editorTester.MockCharPress(101)
            If mode Then editorTester.SetOverwriteMode(True)
            ' The four deletes remove the four characters after the inserted text. With the
            ' OverWrite result this implies a four-character word followed by a space stood there,
            ' so insert plus delete leaves false followed by that space.
            editorTester.Delete()
            editorTester.Delete()
            editorTester.Delete()
            editorTester.Delete()
            editorTester.SelectRange(27, 1, 27, 255)
            Assert.AreEqual("    constants: false type i value 1.", editorTester.GetSelectedText)
        End Sub

        ' Text Manipulation related tests


        <Test()> _
        Public Sub DeleteWords()
            editorTester.SetSelectionPosInLine(27, 1)
            editorTester.MoveWordRight()
            editorTester.MoveWordRight()
            Dim mode As Boolean = editorTester.OverwriteModeEnabled
            If Not mode Then editorTester.SetOverwriteMode(True)
            ' In overwrite mode the word behind the cursor is removed first, false is typed, and
            ' four forward word deletes clear the rest, so the line is expected to end right after
            ' false.
            editorTester.DeleteWordBack()
            editorTester.MockCharPress(102)
            editorTester.MockCharPress(97)
            editorTester.MockCharPress(108)
            editorTester.MockCharPress(115)
            editorTester.MockCharPress(101)
            editorTester.DeleteWord()
            editorTester.DeleteWord()
            editorTester.DeleteWord()
            editorTester.DeleteWord()
            If Not mode Then editorTester.SetOverwriteMode(False)
            editorTester.SelectRange(27, 1, 27, 255)
            Assert.AreEqual("    false", editorTester.GetSelectedText)
        End Sub

        <Test()> _
        Public Sub SelectWord()
            ' Column 16 follows "    constants: " (4 + 10 + 1 = 15 characters). Selecting the word
            ' to the right and typing in insert mode replaces that word and its trailing space,
            ' which yields the same line as OverWrite.
            editorTester.SetSelectionPosInLine(27, 16)
            editorTester.SelectWordRight()
            Dim mode As Boolean = editorTester.OverwriteModeEnabled
            If mode Then editorTester.SetOverwriteMode(False)
            editorTester.MockCharPress(102)
            editorTester.MockCharPress(97)
            editorTester.MockCharPress(108)
            editorTester.MockCharPress(115)
            editorTester.MockCharPress(101)
            If mode Then editorTester.SetOverwriteMode(True)
            editorTester.SelectRange(27, 1, 27, 255)
            Assert.AreEqual("    constants: falsetype i value 1.", editorTester.GetSelectedText)
        End Sub

        <Test()> _
        Public Sub SelectAndOverwriteWord()
            editorTester.SetSelectionPosInLine(27, 1)
            ' The assertion expects the line to begin with false i value 1., so the three word
            ' selections from column 1 span the indentation, constants:, the next word and type,
            ' all replaced by the typed text.
            editorTester.SelectWordRight()
            editorTester.SelectWordRight()
            editorTester.SelectWordRight()
            Dim mode As Boolean = editorTester.OverwriteModeEnabled
            If Not mode Then editorTester.SetOverwriteMode(True)
            editorTester.MockCharPress(102)
            editorTester.MockCharPress(97)
            editorTester.MockCharPress(108)
            editorTester.MockCharPress(115)
            editorTester.MockCharPress(101)
            If Not mode Then editorTester.SetOverwriteMode(False)
            editorTester.SelectRange(27, 1, 27, 255)
            Assert.AreEqual("false i value 1.", editorTester.GetSelectedText)
        End Sub

        <Test()> _
        Public Sub WordNavigationSpaceAndPointer()
            editorTester.SetSelectionPosInLine(385, 1)
            editorTester.MoveWordRight()
            editorTester.MoveWordRight()
            ' After each move, line and column are read back. The expected columns show that two
            ' right moves from column 1 stop at 12, one left move goes back to 7, and two further
            ' right moves from there reach 19.
            Dim line As Integer = editorTester.GetCursorLinePosition
            Dim col As Integer = editorTester.GetCursorColumnPosition
            Assert.AreEqual(385, line)
            Assert.AreEqual(12, col)
            editorTester.MoveWordLeft()
            line = editorTester.GetCursorLinePosition
            col = editorTester.GetCursorColumnPosition
            Assert.AreEqual(385, line)
            Assert.AreEqual(7, col)
            editorTester.MoveWordRight()
            editorTester.MoveWordRight()
            line = editorTester.GetCursorLinePosition
            col = editorTester.GetCursorColumnPosition
            Assert.AreEqual(385, line)
            Assert.AreEqual(19, col)
            editorTester.MoveWordRight()
            line = editorTester.GetCursorLinePosition
            col = editorTester.GetCursorColumnPosition
            Assert.AreEqual(385, line)
            ' One more right move goes from 19 to 27 on the same line.
            Assert.AreEqual(27, col)
        End Sub

        <Test()> _
        Public Sub WordNavigationUnderscoreParens()
            ' Starts in the middle of the line at column 21. A single right move is expected to
            ' land at 30; starting again from 45, moves land at 68 and then 74.
            editorTester.SetSelectionPosInLine(394, 21)
            editorTester.MoveWordRight()
            Dim line As Integer = editorTester.GetCursorLinePosition
            Dim col As Integer = editorTester.GetCursorColumnPosition
            Assert.AreEqual(394, line)
            Assert.AreEqual(30, col)
            editorTester.SetSelectionPosInLine(394, 45)
            editorTester.MoveWordRight()
            line = editorTester.GetCursorLinePosition
            col = editorTester.GetCursorColumnPosition
            Assert.AreEqual(394, line)
            Assert.AreEqual(68, col)
            editorTester.MoveWordRight()
            line = editorTester.GetCursorLinePosition
            col = editorTester.GetCursorColumnPosition
            Assert.AreEqual(394, line)
            Assert.AreEqual(74, col)
        End Sub

        <Test()> _
        Public Sub HighlightScope()
            editorTester.SetSelectionPosInLine(416, 3)
            editorTester.SelectWordRight()
            editorTester.ClipboardCopy()
            ' ClipboardCopy puts the selection on the clipboard as RTF. Reading it line by line
            ' separates the header line from the body line.
            Dim reader As System.IO.StringReader = New System.IO.StringReader(editorTester.GetRTFClipboardContents)
            ' Header: one Courier New font and a two-entry colour table, blue (0,0,255) then white
            ' (255,255,255); fs20 is 10 point because RTF font sizes are given in half-points.
            Assert.AreEqual("{\rtf1\ansi\deff0\deftab720{\fonttbl{\f0\fnil\fcharset1 Courier New;}}{\colortbl\red0\green0\blue255;\red255\green255\blue255;}\f0\fs20", reader.ReadLine)
            ' cf0 and chcbpat1 give the keyword blue text on the white background entry. The
            ' trailing space selected with it sits in a separate group without those colours.
            Assert.AreEqual("{\cf0\chcbpat1 loop}{ }}", reader.ReadLine)
            editorTester.SetSelectionPosInLine(421, 3)
            editorTester.SelectWordRight()
            editorTester.ClipboardCopy()
            reader = New System.IO.StringReader(editorTester.GetRTFClipboardContents)
            Assert.AreEqual("{\rtf1\ansi\deff0\deftab720{\fonttbl{\f0\fnil\fcharset1 Courier New;}}{\colortbl\red0\green0\blue255;\red255\green255\blue255;}\f0\fs20", reader.ReadLine)
            Assert.AreEqual("{\cf0\chcbpat1 endloop}{.}}", reader.ReadLine)
            editorTester.SetSelectionPosInLine(417, 1)
            ' The selection is expected to give if without leading whitespace, so this Home move
            ' has to leave the cursor at the start of the keyword, not at column 1.
            editorTester.MoveCursorLineHome()
            editorTester.SelectWordRight()
            editorTester.ClipboardCopy()
            reader = New System.IO.StringReader(editorTester.GetRTFClipboardContents)
            Assert.AreEqual("{\rtf1\ansi\deff0\deftab720{\fonttbl{\f0\fnil\fcharset1 Courier New;}}{\colortbl\red0\green0\blue255;\red255\green255\blue255;}\f0\fs20", reader.ReadLine)
            Assert.AreEqual("{\cf0\chcbpat1 if}{ }}", reader.ReadLine)
            editorTester.SetSelectionPosInLine(420, 1)
            editorTester.MoveCursorLineHome()
            editorTester.SelectWordRight()
            editorTester.ClipboardCopy()
            reader = New System.IO.StringReader(editorTester.GetRTFClipboardContents)
            Assert.AreEqual("{\rtf1\ansi\deff0\deftab720{\fonttbl{\f0\fnil\fcharset1 Courier New;}}{\colortbl\red0\green0\blue255;\red255\green255\blue255;}\f0\fs20", reader.ReadLine)
            Assert.AreEqual("{\cf0\chcbpat1 endif}{.}}", reader.ReadLine)
        End Sub

        <Test()> _
        Public Sub AutoExpandTemplateDo()
            editorTester.MoveCursorDocumentEnd()
            editorTester.MoveCursorLineUp()
            ' Fixed pauses between moves are the only synchronisation with the editor; nothing
            ' waits on an editor state.
            Thread.Sleep(200)
            editorTester.MoveCursorLineUp()
            Thread.Sleep(200)
            editorTester.MoveCursorLineUp()
            ' Enter opens a new line above the final lines, and the keyword is typed on it.
            editorTester.MockCharPress(Keys.Enter)
            Thread.Sleep(200)
            ' Codes 100 and 111 are ASCII for d and o.
            editorTester.MockCharPress(100)
            editorTester.MockCharPress(111)
            ' After expansion the assertions expect DO and TIMES. on the current line with the
            ' cursor between them, and ENDDO. two lines below at the line start.
            editorTester.AutoExpand()
            editorTester.SelectWordLeft()
            Assert.AreEqual("DO ", editorTester.GetSelectedText)
            editorTester.SelectWordRight()
            editorTester.SelectWordRight()
            Assert.AreEqual(" TIMES.", editorTester.GetSelectedText)
            editorTester.MoveCursorLineDown()
            Thread.Sleep(500)
            editorTester.MoveCursorLineDown()
            editorTester.MoveCursorLineHome()
            editorTester.SelectWordRight()
            Assert.AreEqual("ENDDO.", editorTester.GetSelectedText)
        End Sub

        <Test()> _
        Public Sub AutoExpandTemplateCase()
            editorTester.MoveCursorDocumentEnd()
            editorTester.MoveCursorLineUp()
            Thread.Sleep(200)
            editorTester.MoveCursorLineUp()
            Thread.Sleep(200)
            editorTester.MoveCursorLineUp()
            Thread.Sleep(200)
            ' Unlike the DO test, no Enter is pressed, so case (ASCII 99, 97, 115, 101) is typed
            ' on the line the third up move lands on.
            editorTester.MockCharPress(99)
            editorTester.MockCharPress(97)
            editorTester.MockCharPress(115)
            editorTester.MockCharPress(101)
            editorTester.AutoExpand()
            editorTester.SelectWordLeft()
            Assert.AreEqual("CASE ", editorTester.GetSelectedText)
            editorTester.SelectWordRight()
            ' Right after the cursor, the expanded CASE line is expected to hold only the period.
            Assert.AreEqual(".", editorTester.GetSelectedText)
            editorTester.MoveCursorLineDown()
            Thread.Sleep(200)
            editorTester.MoveCursorLineDown()
            Thread.Sleep(200)
            Dim line As Integer = editorTester.GetCursorLinePosition
            ' The WHEN line is selected from column 1, so the tab the template inserts is part of
            ' the expected text.
            editorTester.SetSelectionPosInLine(line, 1)
            editorTester.SelectWordRight()
            editorTester.SelectWordRight()
            Assert.AreEqual(vbTab & "WHEN .", editorTester.GetSelectedText)
            editorTester.MoveCursorLineDown()
            Thread.Sleep(200)
            line = editorTester.GetCursorLinePosition
            ' A whole-line selection, as in the earlier tests, checks the complete WHEN OTHERS.
            ' branch.
            editorTester.SelectRange(line, 1, line, 255)
            Assert.AreEqual(vbTab & "WHEN OTHERS.", editorTester.GetSelectedText)
            editorTester.MoveCursorLineDown()
            editorTester.MoveCursorLineHome()
            editorTester.SelectWordRight()
            ' The closing line is expected to start at column 1 with no tab, unlike the WHEN
            ' branches.
            Assert.AreEqual("ENDCASE.", editorTester.GetSelectedText)
        End Sub

        <Test()> _
        Public Sub AutoExpandTemplateWhile()
            editorTester.MoveCursorDocumentEnd()
            editorTester.MoveCursorLineUp()
            Thread.Sleep(200)
            editorTester.MoveCursorLineUp()
            Thread.Sleep(200)
            editorTester.MoveCursorLineUp()
            Thread.Sleep(200)
            ' Codes 119, 104, 105, 108 and 101 are ASCII for w, h, i, l and e.
            editorTester.MockCharPress(119)
            editorTester.MockCharPress(104)
            editorTester.MockCharPress(105)
            editorTester.MockCharPress(108)
            editorTester.MockCharPress(101)
            editorTester.AutoExpand()
            editorTester.SelectWordLeft()
            Assert.AreEqual("WHILE ", editorTester.GetSelectedText)
            editorTester.SelectWordRight()
            Assert.AreEqual(".", editorTester.GetSelectedText)
            editorTester.MoveCursorLineDown()
            Thread.Sleep(200)
            editorTester.MoveCursorLineHome()
            Dim line As Integer = editorTester.GetCursorLinePosition
            editorTester.SelectRange(line, 1, line, 255)
            ' The line between WHILE and ENDWHILE. is expected to be empty, so a whole-line
            ' selection returns an empty string.
            Assert.AreEqual("", editorTester.GetSelectedText)
            editorTester.MoveCursorLineDown()
            Thread.Sleep(200)
            editorTester.MoveCursorLineHome()
            editorTester.SelectWordRight()
            Assert.AreEqual("ENDWHILE.", editorTester.GetSelectedText)
        End Sub

    End Class
End Namespace
