' Exercises the editor's find, replace, mark-all, incremental-search and hidden-text search
' against one shared editor control whose document contains known occurrences at fixed line
' numbers. FixtureInit fetches the control once, Init records its undo position before each test,
' and DeInit rolls back to that position so edits made by Replace or ReplaceAll do not shift the
' line numbers later tests expect. The search options are held in shared fields and passed to
' every call, so a test that changes one must set it back before it ends. Calls go through an
' Object reference and are resolved by late binding at run time.
Imports NUnit.Framework

Namespace FindReplace

  <TestFixture> _
  Public Class FindReplaceTest

    ''' <summary>
    ''' Declared as Object, so every member call on it is late-bound and a misspelt method name
    ''' fails only when the test runs.
    ''' </summary>
    Private editorTester As Object
    Private UndoPosition As Integer

    ' Use these options for Find/Replace Dialog
    Private bMatchCase As Object = False
    ''' <summary>
    ''' These option fields and bMatchCase live on the one fixture instance NUnit uses for all
    ''' tests, so a value left True by one test would change the matches of every later test.
    ''' </summary>
    Private bMatchWholeWord As Object = False
    Private bRegExp As Object = False
    Private bDirectionUp As Object = False
    Private bSearchHiddenText As Object = False
    Private bScopeSelection As Object = False
    Private bIncrementalSearch As Object = False

    ''' <summary>
    ''' Scratch values reused by each test for the current cursor line and selection read back after
    ''' a search.
    ''' </summary>
    Private nLine As Integer
    Private sTextSelected As String

    ''' <summary>
    ''' Runs once before any test, so all tests share the same editor control and the same loaded
    ''' document.
    ''' </summary>
    <TestFixtureSetUp> _
    Public Sub FixtureInit()
      ' This is one master instance of the source editor wrapper class
      editorTester = EditorWrapper.GetInstance.GetEditorControl()
    End Sub


    ''' <summary>
    ''' Taken before every test so that DeInit can return to exactly this undo state.
    ''' </summary>
    <SetUp()> _
    Sub Init()
      UndoPosition = editorTester.GetUndoPosition()
    End Sub

    <TearDown()> _
    Sub DeInit()
      ' Passing the position saved in Init undoes everything the test changed, keeping the
      ' expected line numbers valid for the next test.
      editorTester.Undo(UndoPosition)
    End Sub

    ''' <summary>
    ''' Walks forward, case-sensitive, wrap-around and upward searches for the same word, each
    ''' starting from where the previous one left the cursor.
    ''' </summary>
    <Test()> _
Public Sub FindNext()

      editorTester.SetSelectionPosInLine(1, 0)

      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "restore_state")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(72, nLine)

      sTextSelected = editorTester.GetSelectedText()
      Assert.AreEqual("restore_state", sTextSelected)

      ' find next in uppper case
      bMatchCase = True

      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "restore_state")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(470, nLine)

      sTextSelected = editorTester.GetSelectedText()
      Assert.AreEqual("restore_state", sTextSelected)

      ' find next in upper case, no result -> from beginning
      editorTester.MoveCursorDocumentEnd()

      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "restore_state")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(72, nLine)


      ' find up, from end to beginning of line
      bDirectionUp = True

      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "restore_state")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(1182, nLine)

      sTextSelected = editorTester.GetSelectedText()
      Assert.AreEqual("restore_state", sTextSelected)

      ' Reset so later tests see the default options.
      bMatchCase = False
      bDirectionUp = False
    End Sub

    ''' <summary>
    ''' FindRepeat takes only the search text, so the options come from the preceding FindNext: with
    ''' match case on the repeat from 72 goes to 470, with it off it goes to 417.
    ''' </summary>
    <Test()> _
Public Sub FindRepeat()

      editorTester.SetSelectionPosInLine(1, 0)

      bMatchCase = True
      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "restore_state")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(72, nLine)

      sTextSelected = editorTester.GetSelectedText()
      Assert.AreEqual("restore_state", sTextSelected)

      ' find next in uppper case
      editorTester.FindRepeat("restore_state")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(470, nLine)

      sTextSelected = editorTester.GetSelectedText()
      Assert.AreEqual("restore_state", sTextSelected)

      editorTester.SetSelectionPosInLine(1, 0)

      bMatchCase = False
      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "restore_state")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(72, nLine)

      sTextSelected = editorTester.GetSelectedText()
      Assert.AreEqual("restore_state", sTextSelected)

      editorTester.FindRepeat("restore_state")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(417, nLine)

      sTextSelected = editorTester.GetSelectedText()
      ' The selection keeps the document's own case, showing that the repeat used the
      ' case-insensitive setting of the last FindNext.
      Assert.AreEqual("RESTORE_STATE", sTextSelected)


    End Sub

    ''' <summary>
    ''' Each Replace finds the next match from the cursor and the cursor is checked on that match's
    ''' line; DeInit undoes the replacements.
    ''' </summary>
    <Test()> Public Sub Replace()
      editorTester.SetSelectionPosInLine(1, 0)

      editorTester.Replace(bMatchCase, _
                           bMatchWholeWord, _
                           bRegExp, _
                           bDirectionUp, _
                           bSearchHiddenText, _
                           bScopeSelection, _
                           bIncrementalSearch, _
                           "restore_state", "restore_state_1")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(72, nLine)

      ' Replace downwards
      bMatchCase = True
      editorTester.Replace(bMatchCase, _
                           bMatchWholeWord, _
                           bRegExp, _
                           bDirectionUp, _
                           bSearchHiddenText, _
                           bScopeSelection, _
                           bIncrementalSearch, _
                           "restore_state", "restore_state_1")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(470, nLine)

      bDirectionUp = True
      editorTester.Replace(bMatchCase, _
                           bMatchWholeWord, _
                           bRegExp, _
                           bDirectionUp, _
                           bSearchHiddenText, _
                           bScopeSelection, _
                           bIncrementalSearch, _
                           "restore_state_1", "restore_state_2")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(72, nLine)

      sTextSelected = editorTester.GetSelectedText()

      ' The selection holds the matched search text, not the second replacement string.
      Assert.AreEqual("restore_state_1", sTextSelected)

      bMatchCase = False
      bDirectionUp = False
    End Sub

    ''' <summary>
    ''' Bookmarks are cleared first so that MarkAll's count and the bookmark walk see only the marks
    ''' it sets.
    ''' </summary>
    <Test()> Public Sub MarkAll()
      editorTester.RemoveAllBookmarks()
      editorTester.SetSelectionPosInLine(1, 0)
      Dim ret As Integer

      ret = editorTester.MarkAll(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "restore_state")

      ' Case-insensitive, six lines contain the word, matching the six bookmark lines walked below
      ' in ascending order.
      Assert.AreEqual(6, ret)


      ' GoNextBookmark from beginning
      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(72, nLine)

      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(417, nLine)

      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(469, nLine)

      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(470, nLine)

      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(1175, nLine)

      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(1182, nLine)

      bDirectionUp = True
      editorTester.SetSelectionPosInLine(900, 1)

      editorTester.RemoveAllBookmarks()
      ret = editorTester.MarkAll(bMatchCase, _
                       bMatchWholeWord, _
                       bRegExp, _
                       bDirectionUp, _
                       bSearchHiddenText, _
                       bScopeSelection, _
                       bIncrementalSearch, _
                       "container_1")

      ' Five marks are expected even though the search starts mid-document and runs up.
      Assert.AreEqual(5, ret)

      editorTester.MoveCursorDocumentEnd()
      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()

      Assert.AreEqual(299, nLine)

      bDirectionUp = False

    End Sub ' MarkAll

    ''' <summary>
    ''' ReplaceAll returns how many replacements it made; with default options every one of the six
    ''' occurrences is replaced.
    ''' </summary>
    <Test()> Public Sub ReplaceAll()
      Dim ret As Integer
      editorTester.SetSelectionPosInLine(1, 0)

      ret = editorTester.ReplaceAll(bMatchCase, _
                           bMatchWholeWord, _
                           bRegExp, _
                           bDirectionUp, _
                           bSearchHiddenText, _
                           bScopeSelection, _
                           bIncrementalSearch, _
                           "restore_state", "restore_state_xx")

      Assert.AreEqual(6, ret)

      bDirectionUp = True
      editorTester.MoveCursorDocumentEnd()

      ' Replacing the new text with itself from the end, upward, still reports six, so the count
      ' does not depend on start point or direction, nor on whether the text changes.
      ret = editorTester.ReplaceAll(bMatchCase, bMatchWholeWord, bRegExp, bDirectionUp, bSearchHiddenText, bScopeSelection, bIncrementalSearch, "restore_state_xx", "restore_state_xx")
      Assert.AreEqual(6, ret)

      bDirectionUp = False
    End Sub

    ''' <summary>
    ''' With regular expressions on, each dot matches any single character, so the pattern matches
    ''' "_gui_" with one character on each side.
    ''' </summary>
    <Test()> Public Sub FindWithRegExp()
      Dim ret As Integer

      bRegExp = True
      editorTester.RemoveAllBookmarks()
      editorTester.SetSelectionPosInLine(1, 0)

      editorTester.FindNext(bMatchCase, _
                        bMatchWholeWord, _
                        bRegExp, _
                        bDirectionUp, _
                        bSearchHiddenText, _
                        bScopeSelection, _
                        bIncrementalSearch, _
                        "._gui_.")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(25, nLine)

      ret = editorTester.MarkAll(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "._gui_.")

      ' Fourteen matches are expected; only the first four bookmarks are walked below.
      Assert.AreEqual(14, ret)

      ' GoNextBookmark from beginning
      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(25, nLine)

      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(36, nLine)

      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(299, nLine)

      editorTester.GoNextBookMark()
      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(476, nLine)

      bRegExp = False

    End Sub ' Find With RegExp

    ''' <summary>
    ''' With scope set to the selection, searches are limited to the text between the two selected
    ''' positions.
    ''' </summary>
    <Test()> Public Sub FindReplaceInSelectedRange()

      ' Reselected here and again before the replace, because a successful find moves the
      ' selection onto the match.
      editorTester.SelectRange(25, 1, 45, 37)

      bScopeSelection = True

      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "initialize")

      nLine = editorTester.GetCursorLinePosition()

      Assert.AreEqual(30, nLine)

      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "begin_update_block")

      nLine = editorTester.GetCursorLinePosition()

      Assert.AreEqual(30, nLine)

      ' now we have to replace the content
      editorTester.SelectRange(25, 1, 45, 37)

      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "initialize")

      ' The line text is checked before and after the replace to show only the found word changed
      ' and the trailing dot stayed.
      Assert.AreEqual("    methods initialize.", editorTester.GetLineText(30))

      editorTester.Replace(bMatchCase, _
                           bMatchWholeWord, _
                           bRegExp, _
                           bDirectionUp, _
                           bSearchHiddenText, _
                           bScopeSelection, _
                           bIncrementalSearch, _
                           "initialize", "initialize_1")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(30, nLine)

      Assert.AreEqual("    methods initialize_1.", editorTester.GetLineText(30))

      bScopeSelection = False
    End Sub

    ''' <summary>
    ''' Incremental search is driven by a numeric editor command and simulated key presses; each
    ''' typed character extends the search text and moves the cursor to the nearest match behind the
    ''' start line.
    ''' </summary>
    <Test()> _
Public Sub MockViewIncrementalSearchBackward()

      editorTester.SetSelectionPosInLine(810, 0)
      editorTester.ExecuteCommand(37229)

      editorTester.MockCharPress(Keys.C)
      editorTester.MockCharPress(Keys.L)

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(754, nLine)

      editorTester.MockCharPress(Keys.Underscore)
      editorTester.MockCharPress(Keys.G)

      nLine = editorTester.GetCursorLinePosition()
      ' Extending the text to "cl_g" skips 754 and lands on 707, whose text has it in upper case,
      ' so this search is expected to ignore case.
      Assert.AreEqual(707, nLine)

      ' cursor keeps here we check the line content
      Dim sLine As String = "  "" coied from CL_GUI_SOURCEEDIT"
      Assert.AreEqual(sLine, editorTester.GetLineText(707))

      editorTester.ExecuteCommand(37001)

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(754, nLine)

      ' Enter is pressed last, ending the incremental search with the cursor where it is.
      editorTester.MockCharPress(Keys.Enter)

    End Sub

    <Test()> Public Sub MockViewIncrementalSearchForward()
      bIncrementalSearch = True ' Incremental search forward
      editorTester.SetSelectionPosInLine(1, 0)

      editorTester.ExecuteCommand(37228)

      editorTester.MockCharPress(Keys.C)
      editorTester.MockCharPress(Keys.L)

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(21, nLine)

      editorTester.MockCharPress(Keys.Underscore)
      editorTester.MockCharPress(Keys.G)

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(25, nLine)

      ' cursor keeps here we check the line content
      Dim sLine As String = "class cl_abap_editor definition inheriting from cl_gui_control."
      Assert.AreEqual(sLine, editorTester.GetLineText(25))

      editorTester.ExecuteCommand(37001)

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(21, nLine)

      editorTester.MockCharPress(Keys.Enter)

      bIncrementalSearch = False

    End Sub

    <Test()> Public Sub FindHiddenText()

      editorTester.ToggleStructureBlock(25)
      editorTester.SetSelectionPosInLine(1, 0)

      bSearchHiddenText = False
      editorTester.SetSelectionPosInLine(1, 0)

      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "add_")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(410, nLine)

      editorTester.SetSelectionPosInLine(1, 0)
      bSearchHiddenText = True
      editorTester.FindNext(bMatchCase, _
                            bMatchWholeWord, _
                            bRegExp, _
                            bDirectionUp, _
                            bSearchHiddenText, _
                            bScopeSelection, _
                            bIncrementalSearch, _
                            "add_")

      nLine = editorTester.GetCursorLinePosition()
      Assert.AreEqual(58, nLine)

      Assert.AreEqual("    methods add_doc", editorTester.GetLineText(58))

      ' Toggling the same block again returns it to its earlier state for later tests.
      editorTester.ToggleStructureBlock(25)
      bSearchHiddenText = False

    End Sub

    <Test()> _
    Public Sub ReplaceWithNewline()
      ' Every option is set here so that the result does not depend on what other tests left in
      ' the shared fields.
      editorTester.SetSelectionPosInLine(780, 0)

      bMatchCase = True
      bMatchWholeWord = False
      bRegExp = True
      bDirectionUp = False
      bSearchHiddenText = False
      bScopeSelection = False
      bIncrementalSearch = False

      ' In regular-expression mode, "\n" in the replacement inserts a line break, so the matched
      ' line is split in two.
      editorTester.Replace(bMatchCase, _
                           bMatchWholeWord, _
                           bRegExp, _
                           bDirectionUp, _
                           bSearchHiddenText, _
                           bScopeSelection, _
                           bIncrementalSearch, _
                           "raise error_code_page.", "raise \nerror_code_page.")

      nLine = editorTester.GetCursorLinePosition()

      Assert.AreEqual(792, nLine)

      editorTester.Replace(bMatchCase, _
                           bMatchWholeWord, _
                           bRegExp, _
                           bDirectionUp, _
                           bSearchHiddenText, _
                           bScopeSelection, _
                           bIncrementalSearch, _
                           "raise error_code_page.", "raise \nerror_code_page.")

      Dim sText As String = "error_code_page."
      Assert.AreEqual(sText, editorTester.GetLineText(793))

    End Sub

  End Class

End Namespace
