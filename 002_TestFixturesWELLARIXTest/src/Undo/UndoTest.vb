' NUnit tests check that each editing command on a shared editor control can be reversed by undo.
' Each test moves the cursor or selects a range by line and column, runs one command, asserts the
' new line text or cursor position, then calls Undo and asserts the earlier state again. The
' fixture takes one editor instance for all tests, and nothing here reloads its text. Each test
' therefore relies on its own undos to put back the lines that other tests read at fixed line
' numbers. SetUp and TearDown wrap every test in keyword upper-case correction and restore the
' previous mode afterwards.
Imports nunit.framework
Imports System.Threading
Imports aiCEDBProxyWrapper.Automation

Namespace Undo

<TestFixture()> Public Class UndoTest

	''' <summary>
	''' Declared without a type, so every call on it is late-bound. A misspelled member shows up
	''' only when the test runs, not at compile time.
	''' </summary>
	Dim editorTester
	''' <summary>
	''' Holds the case-correction mode read in the latest SetUp. Both TearDown and the fixture
	''' teardown write this value back.
	''' </summary>
	Private caseSetting As Integer
	Private Const ecCommandEditTab = &H908B 'For Word Wrap and SmartTab test

	<TestFixtureSetUp()> Public Sub FixtureInit()
		' Fetched once per fixture, so every test works on the same control and the same document.
		editorTester = EditorWrapper.GetInstance.GetEditorControl
	End Sub

	<TestFixtureTearDown()> Public Sub FixtureDeInit()
		' Repeats the per-test restore. It uses the value saved by the last SetUp, because SetUp
		' overwrites the field before each test.
		editorTester.SetCaseCorrection(caseSetting)
	End Sub

	<SetUp()> Public Sub Init()
		'save before test the settings for casesetting
		caseSetting = editorTester.GetCaseCorrection
		' Every test runs in keyword upper case correction whatever the user had; SetUp records the old
		' mode and TearDown puts it back.
		editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
		' Waits half a second after the mode switch before the test body starts issuing commands.
		Thread.Sleep(500)
	End Sub
	<TearDown()> Public Sub DeInit()
		editorTester.SetCaseCorrection(caseSetting)
	End Sub

	<Test()> Public Sub UndoPaste()
		editorTester.SelectRange(25, 1, 25, 255)
		editorTester.ClipboardCopy
		Assert.AreEqual("", editorTester.GetLineText(9))
		editorTester.SetSelectionPosInLine(9, 1)
		editorTester.ClipboardPaste
		Assert.AreEqual("class cl_abap_editor definition inheriting from cl_gui_control.", editorTester.GetLineText(9))
		editorTester.Undo(-1)
		Assert.AreEqual("", editorTester.GetLineText(9))
	End Sub

	<Test()> Public Sub UndoDeleteSelection()
		editorTester.SelectRange(32, 13, 32, 24)
		editorTester.ClipboardCopy
		Assert.AreEqual("    methods initialize.", editorTester.GetLineText(30))
		editorTester.SelectRange(30, 13, 30, 24)
		' Pasting over a selection deletes the selection and inserts the clipboard text, yet one
		' Undo reverts both parts.
		editorTester.ClipboardPaste
		Assert.AreEqual("    methods constructor", editorTester.GetLineText(30))
		editorTester.Undo(-1)
		Assert.AreEqual("    methods initialize.", editorTester.GetLineText(30))
	End Sub

	<Test()> Public Sub UndoCut()
		Assert.AreEqual("class cl_abap_editor definition inheriting from cl_gui_control.", editorTester.GetLineText(25))
		editorTester.SelectRange(25, 1, 25, 255)
		editorTester.ClipboardCut
		Assert.AreEqual("", editorTester.GetLineText(25))
		editorTester.Undo(-1)
		Assert.AreEqual("class cl_abap_editor definition inheriting from cl_gui_control.", editorTester.GetLineText(25))
	End Sub

	<Test()> Public Sub UndoBackspace()
		Assert.AreEqual("types xpm_type type standard table of xpm_line_type.", editorTester.GetLineText(18))
		' Column 53 is just past the final "." of the 52-character line. Fifteen backspaces remove
		' "xpm_line_type." (14 characters) and the space before it.
		editorTester.SetSelectionPosInLine(18, 53)
		For i As Integer = 1 To 15
			editorTester.DeleteBack()
		Next
		Assert.AreEqual("types xpm_type type standard table of", editorTester.GetLineText(18))
		' Each backspace is its own undo step. Two undos restore the space and then "x", and the
		' third restores "p". Twelve more restore the rest of "m_line_type.", so fifteen undos in
		' total match fifteen backspaces.
		editorTester.Undo(-1)
		editorTester.Undo(-1)
		Assert.AreEqual("types xpm_type type standard table of x", editorTester.GetLineText(18))
		editorTester.Undo(-1)
		Assert.AreEqual("types xpm_type type standard table of xp", editorTester.GetLineText(18))
		For i As Integer = 1 To 12
			editorTester.Undo(-1)
		Next
		Assert.AreEqual("types xpm_type type standard table of xpm_line_type.", editorTester.GetLineText(18))
	End Sub

	<Test()> Public Sub UndoIndent()
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(10))
		editorTester.SetSelectionPosInLine(10, 1)
		' Each InsertTab adds two spaces here, so two calls make a four-space indent.
		editorTester.InsertTab
		editorTester.InsertTab
		Assert.AreEqual("    type-pools ole2.", editorTester.GetLineText(10))
		' One tab takes two undo steps: after two undos the line still has two spaces, and two
		' more undos remove them.
		editorTester.Undo(-1)
		editorTester.Undo(-1)
		Assert.AreEqual("  type-pools ole2.", editorTester.GetLineText(10))
		editorTester.Undo(-1)
		editorTester.Undo(-1)
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(10))
	End Sub

	<Test()> Public Sub UndoDragAndDrop()
		Assert.AreEqual("    constants: true type i value 1.", editorTester.GetLineText(27))
		' Columns 25 to 35 select " i value 1", from the space after "type" up to but not
		' including the final "."
		editorTester.SelectRange(27, 25, 27, 35)
		editorTester.DragAndDropSelectedText(16, 21)
		Assert.AreEqual("data xpm type string i value 1.", editorTester.GetLineText(16))
		Assert.AreEqual("    constants: true type.", editorTester.GetLineText(27))
		editorTester.Undo(-1)
		Assert.AreEqual("data xpm type string.", editorTester.GetLineText(16))
		Assert.AreEqual("    constants: true type i value 1.", editorTester.GetLineText(27))
	End Sub

	<Test()> Public Sub UndoReplaceSelection()
		Assert.AreEqual("    constants: true type i value 1.", editorTester.GetLineText(27))
		' Columns 2 to 4 replace two of the four leading spaces, which leaves one space before
		' "^^" and one after.
		editorTester.SelectRange(27, 2, 27, 4)
		editorTester.ReplaceSelection("^^")
		Assert.AreEqual(" ^^ constants: true type i value 1.", editorTester.GetLineText(27))
		editorTester.Undo(-1)
		Assert.AreEqual("    constants: true type i value 1.", editorTester.GetLineText(27))
	End Sub

	<Test()> Public Sub UndoDeleteText()
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(10))
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(11))
		Assert.AreEqual("type-pools cndp.", editorTester.GetLineText(12))
		Assert.AreEqual("*TYPE-POOLS cntl.", editorTester.GetLineText(13))
		Assert.AreEqual("type-pools: abap.", editorTester.GetLineText(14))
		editorTester.SelectRange(10, 1, 16, 1)
		editorTester.DeleteSelection
		Assert.AreEqual("data xpm type string.", editorTester.GetLineText(10))
		Assert.AreEqual("types: xpm_line_type(19) type c.", editorTester.GetLineText(11))
		Assert.AreEqual("types xpm_type type standard table of xpm_line_type.", editorTester.GetLineText(12))
		editorTester.Undo(-1)
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(10))
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(11))
		Assert.AreEqual("type-pools cndp.", editorTester.GetLineText(12))
		Assert.AreEqual("*TYPE-POOLS cntl.", editorTester.GetLineText(13))
		Assert.AreEqual("type-pools: abap.", editorTester.GetLineText(14))
	End Sub

	<Test()> Public Sub UndoAutoIndent()
		' Reads the user's auto-indent setting so the Finally block can turn it back off if it was
		' off. Auto-indent is forced on for the test body.
		Dim toggleAutoIndent = editorTester.AutoIndentEnabled
		If Not toggleAutoIndent Then editorTester.SetAutoIndent(True)
		Try
			Dim posStartRow, posStartCol As Integer
			editorTester.SetSelectionPosInLine(18, 53)
			editorTester.MockCharPress(Keys.Enter)
			posStartRow = editorTester.GetCursorLinePosition
			posStartCol = editorTester.GetCursorColumnPosition
			Assert.AreEqual(19, posStartRow)
			Assert.AreEqual(1, posStartCol)
			editorTester.Undo(-1)
			posStartRow = editorTester.GetCursorLinePosition
			posStartCol = editorTester.GetCursorColumnPosition
			Assert.AreEqual(18, posStartRow)
			Assert.AreEqual(53, posStartCol)
			editorTester.SetSelectionPosInLine(27, 36)
			editorTester.MockCharPress(Keys.Enter)
			posStartRow = editorTester.GetCursorLinePosition
			posStartCol = editorTester.GetCursorColumnPosition
			Assert.AreEqual(28, posStartRow)
			Assert.AreEqual(5, posStartCol)
			' The inserted indentation is a separate undo step from the line break. The first Undo
			' leaves the cursor at 28,1 and the second returns it to 27,36.
			editorTester.Undo(-1)
			posStartRow = editorTester.GetCursorLinePosition
			posStartCol = editorTester.GetCursorColumnPosition
			Assert.AreEqual(28, posStartRow)
			Assert.AreEqual(1, posStartCol)
			editorTester.Undo(-1)
			posStartRow = editorTester.GetCursorLinePosition
			posStartCol = editorTester.GetCursorColumnPosition
			Assert.AreEqual(27, posStartRow)
			Assert.AreEqual(36, posStartCol)
		Finally
			'Turn AutoIndent OFF if initially OFF.
			If Not toggleAutoIndent Then editorTester.SetAutoIndent(False)
		End Try
	End Sub

	<Test()> Public Sub UndoAutoComplete()
		editorTester.SetSelectionPosInLine(19, 1)
		editorTester.InsertText("d", 19, 1)
		editorTester.SetSelectionPosInLine(19, 2)
		editorTester.AutoComplete
		' Enter accepts the completion. The two undos that follow first remove the completed text
		' and then the typed "d".
		editorTester.MockCharPress(Keys.Enter)
		editorTester.Undo(-1)
		Assert.AreEqual("d", editorTester.GetLineText(19))
		editorTester.Undo(-1)
		Assert.AreEqual("", editorTester.GetLineText(19))
	End Sub

	<Test()> Public Sub UndoAutoExpand()
		editorTester.SetSelectionPosInLine(285, 255)
		editorTester.InsertText(vbcrlf, 285, 255)
		editorTester.SetSelectionPosInLine(286, 1)
		editorTester.InsertText("loop", 286, 1)
		editorTester.SetSelectionPosInLine(286, 5)
		' The expansion writes three lines starting at 286. Its keywords come out upper case, in
		' line with the case correction set in SetUp.
		editorTester.AutoExpand
		editorTester.SelectRange(286,1,286,255)
		Assert.AreEqual("LOOP AT .", editorTester.GetLineText(286))
		Assert.AreEqual("ENDLOOP.", editorTester.GetLineText(288))
		' The whole expansion is one undo step back to "loop". The following Undo removes the line
		' break and typed word as well, though nothing checks the result.
		editorTester.Undo(-1)
		Assert.AreEqual("loop", editorTester.GetLineText(286))
		editorTester.Undo(-1)
	End Sub

	<Test()> Public Sub UndoLowerCase()
		editorTester.SelectRange(13, 2, 13, 12)
		Assert.AreEqual("TYPE-POOLS", editorTester.GetSelectedText)
		editorTester.LowerCase
		Assert.AreEqual("type-pools", editorTester.GetSelectedText)
		editorTester.Undo(-1)
		' Selects the same range again before reading, so the check compares the same ten
		' characters as before the change.
		editorTester.SelectRange(13, 2, 13, 12)
		Assert.AreEqual("TYPE-POOLS", editorTester.GetSelectedText)
	End Sub

	<Test()> Public Sub UndoUpperCase()
		editorTester.SelectRange(14, 1, 14, 11)
		Assert.AreEqual("type-pools", editorTester.GetSelectedText)
		editorTester.UpperCase
		Assert.AreEqual("TYPE-POOLS", editorTester.GetSelectedText)
		editorTester.Undo(-1)
		editorTester.SelectRange(14, 1, 14, 11)
		Assert.AreEqual("type-pools", editorTester.GetSelectedText)
	End Sub

	<Test()> Public Sub UndoSwapCase()
		editorTester.SelectRange(50, 1, 50, 255)
		Assert.AreEqual("*        is_systemdispatch TYPE char1.", editorTester.GetLineText(50))
		' Every letter flips case: lower-case names become upper case, and "TYPE" becomes "type".
		editorTester.SwapCase
		Assert.AreEqual("*        IS_SYSTEMDISPATCH type CHAR1.", editorTester.GetLineText(50))
		editorTester.Undo(-1)
		Assert.AreEqual("*        is_systemdispatch TYPE char1.", editorTester.GetLineText(50))
	End Sub

	<Test()> Public Sub UndoCapitalize()
		Assert.AreEqual("*        is_systemdispatch TYPE char1.", editorTester.GetLineText(50))
		editorTester.SelectRange(50, 1, 50, 255)
		' Capitalizes the first letter of each word and lowers the rest, so "TYPE" becomes "Type"
		' and "char1" becomes "Char1".
		editorTester.Capitalize
		Assert.AreEqual("*        Is_systemdispatch Type Char1.", editorTester.GetLineText(50))
		editorTester.Undo(-1)
		Assert.AreEqual("*        is_systemdispatch TYPE char1.", editorTester.GetLineText(50))
	End Sub

	<Test()> Public Sub UndoSentencize()
		editorTester.SelectRange(46, 1, 52, 255)
		editorTester.Sentencize
		Assert.AreEqual("*      Importing", editorTester.GetLineText(46))
		Assert.AreEqual("*        cargo type syucomm", editorTester.GetLineText(47))
		Assert.AreEqual("*        eventid type i", editorTester.GetLineText(48))
		Assert.AreEqual("    "" Call as early as possible when calling automation calls on the editor", editorTester.GetLineText(52))
		editorTester.Undo(-1)
		Assert.AreEqual("*      IMPORTING", editorTester.GetLineText(46))
		Assert.AreEqual("*        cargo TYPE syucomm", editorTester.GetLineText(47))
		Assert.AreEqual("*        eventid TYPE i", editorTester.GetLineText(48))
		Assert.AreEqual("    "" call as early as possible when calling automation calls on the editor", editorTester.GetLineText(52))
	End Sub

	<Test()> Public Sub UndoAddBrace()
		Dim toggleAutoBrace = editorTester.AutoBraceEnabled
		If Not toggleAutoBrace Then editorTester.SetAutoBrace(True)
		Try
			editorTester.SetSelectionPosInLine(9, 1)
			' With auto-brace on, typing "(" also inserts ")". The closing brace is its own undo
			' step, so undo first gives "(" and then an empty line.
			editorTester.MockCharPress(40) 'ascii for "("
			Assert.AreEqual("()", editorTester.GetLineText(9))
			editorTester.Undo(-1)
			Assert.AreEqual("(", editorTester.GetLineText(9))
			editorTester.Undo(-1)
			Assert.AreEqual("", editorTester.GetLineText(9))
		Finally
			'Turn AutoBrace OFF if initially OFF.
			If Not toggleAutoBrace Then editorTester.SetAutoBrace(False)
		End Try
	End Sub

	<Test()> Public Sub UndoAutoCorrect()
		' Reads the user's auto-correct setting so the Finally block can put it back. Auto-correct
		' is forced on for the test body.
		Dim defaultAutoCorrect As Boolean = editorTester.AutoCorrectEnabled
		If Not defaultAutoCorrect Then editorTester.SetAutoCorrect(True)
		Try
			editorTester.SetSelectionPosInLine(9, 1)
			'ascii for "amke eles iu iwth" 
			'wrong word at wrong word and wrong word at end of line
			editorTester.MockCharPress(97)
			editorTester.MockCharPress(109)
			editorTester.MockCharPress(107)
			editorTester.MockCharPress(101)
			editorTester.MockCharPress(32) 'make
			editorTester.MockCharPress(101)
			editorTester.MockCharPress(108)
			editorTester.MockCharPress(101)
			editorTester.MockCharPress(115)
			editorTester.MockCharPress(32) 'else 
			editorTester.MockCharPress(105)
			editorTester.MockCharPress(117)
			editorTester.MockCharPress(32) 'iu  
			editorTester.MockCharPress(105)
			editorTester.MockCharPress(119)
			editorTester.MockCharPress(116)
			editorTester.MockCharPress(104)
			editorTester.MockCharPress(32) 'iwth 
			' Each space triggers correction of the word before it: "amke" to "make", "eles" to
			' "else", "iu" to "i" and "iwth" to "with".
			Assert.AreEqual("make else i with ", editorTester.GetLineText(9))

			editorTester.Undo(-1) 'revert back to wrong word at end of line
			Assert.AreEqual("make else i iwth ", editorTester.GetLineText(9))

			editorTester.Undo(-1) 'revert back to wrong word at end of line(remove space)
			Assert.AreEqual("make else i iwth", editorTester.GetLineText(9))

			' Per the asserts, undoing a word's typed letters also reverses the correction made to
			' the word before it. "make else i iwth" goes straight to "make else iu " here, and
			' the same happens with "eles" and "amke" below.
			editorTester.Undo(-1) 'revert back to wrong word at middle of line
			Assert.AreEqual("make else iu ", editorTester.GetLineText(9))

			editorTester.Undo(-1) 'revert back to wrong word at middle of line(remove the space)
			Assert.AreEqual("make else iu", editorTester.GetLineText(9))

			editorTester.Undo(-1) 'remove e
			Assert.AreEqual("make eles ", editorTester.GetLineText(9))

			editorTester.Undo(-1) 'revert back to typing
			Assert.AreEqual("make eles", editorTester.GetLineText(9))

			editorTester.Undo(-1) 'remove m
			Assert.AreEqual("amke ", editorTester.GetLineText(9))

			editorTester.Undo(-1) 'revert back to typing
			Assert.AreEqual("amke", editorTester.GetLineText(9))

			editorTester.Undo(-1) 'ready for another test case, revert back to normal
			Assert.AreEqual("", editorTester.GetLineText(9))
		Finally
			'Turn AutoCorrect OFF if initially OFF.
			If Not defaultAutoCorrect Then editorTester.SetAutoCorrect(False)
		End Try
	End Sub
	<Test()> Public Sub UndoCorrectCaps()
		Dim defaultCorrectCaps As Boolean = editorTester.CorrectCapsEnabled
		' The real caps-lock state is read from the keyboard. It is switched on so the key codes
		' below arrive as the inverted-case word "cAPS".
		Dim defaultCapsLock As Boolean = My.Computer.Keyboard.CapsLock
		If Not defaultCapsLock Then editorTester.ToggleCapsLock()
		If Not defaultCorrectCaps Then editorTester.SetCorrectCaps(True)

		editorTester.SetSelectionPosInLine(9, 1)
		editorTester.MockCharPress(99)    'Puts character "c"
		editorTester.MockCharPress(65)    'A
		editorTester.MockCharPress(80)    'P
		editorTester.MockCharPress(83)    'S
		editorTester.MockCharPress(32)    'Space
		' With caps correction on, the space turns "cAPS" into "Caps". Both settings are put back
		' before undoing, so the undos run with the user's original modes.
		Assert.AreEqual("Caps ", editorTester.GetLineText(9))
		If Not defaultCorrectCaps Then editorTester.SetCorrectCaps(False)
		' Caps lock is toggled back only if it was off before the test and is still on now.
		If (Not defaultCapsLock) And My.Computer.Keyboard.CapsLock Then editorTester.ToggleCapsLock()
		' The correction and the typed space undo as separate steps, and the four typed letters
		' then go in one more step.
		editorTester.Undo(-1) 'undo hitting space, 
		Assert.AreEqual("cAPS ", editorTester.GetLineText(9))
		editorTester.Undo(-1)
		Assert.AreEqual("cAPS", editorTester.GetLineText(9))
		editorTester.Undo(-1)
		Assert.AreEqual("", editorTester.GetLineText(9))
	End Sub

	<Test()> Public Sub UndoTabsToSpace()
		Dim defaultSmartTab As Boolean = editorTester.SmartTabEnabled
		Dim posStartCol As Integer
		'change to OFF if SmartTabEnabled = True
		'If True Smarttab implicit Indent or Outdent depending on the context
		If defaultSmartTab Then editorTester.SetSmartTab(False)
		editorTester.SetSelectionPosInLine(31, 1)
		' With smart tab off, each command moves the cursor two columns, from 1 to 3 and then to
		' 5.
		editorTester.ExecuteCommand(ecCommandEditTab) '2 times, first time, puts 2 spaces then replaces 2 spaces as tab when pressed again
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(3, posStartCol)
		editorTester.ExecuteCommand(ecCommandEditTab)
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(5, posStartCol)
		'return to setting before case
		If defaultSmartTab Then editorTester.SetSmartTab(True)
		' Each tab command takes two undo steps here. Two undos bring the cursor back to column 3,
		' and two more bring it to column 1.
		editorTester.Undo(-1)
		editorTester.Undo(-1)
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(3, posStartCol)
		editorTester.Undo(-1)
		editorTester.Undo(-1)
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(1, posStartCol)
	End Sub

	<Test()> Public Sub UndoJoinLines()
		'join lines removes first 2 chars of currentline if begins with star
		editorTester.SelectRange(39, 1, 43, 255)
		editorTester.JoinSelectedLines
		Assert.AreEqual("        error_cntl_create        error_cntl_init        error_cntl_link        error_dp_create        gui_type_not_supported .", editorTester.GetLineText(39))
		Assert.AreEqual("", editorTester.GetLineText(40))
		Assert.AreEqual("    methods dispatch redefinition.", editorTester.GetLineText(41))
		editorTester.Undo(-1)
		Assert.AreEqual("        error_cntl_create", editorTester.GetLineText(39))
		Assert.AreEqual("        error_cntl_init", editorTester.GetLineText(40))
		Assert.AreEqual("    methods dispatch redefinition.", editorTester.GetLineText(45))
	End Sub

	<Test()> Public Sub UndoWrap()
		Dim defaultWordWrapMode = editorTester.GetWordWrapMode
		editorTester.SetWordWrapMode(3)
		editorTester.SetWordWrapPosition(50)
		Assert.AreEqual("0,255) must not be used inside the bitmap", editorTester.GetLineText(102))
		editorTester.Undo(-1)
		editorTester.SetWordWrapPosition(255)
		editorTester.SetWordWrapMode(defaultWordWrapMode)
		Assert.AreEqual("        transp_col type i. " & Chr(34) & " this color RGB(255,0,255) must not be used inside the bitmap", editorTester.GetLineText(90))
		Assert.AreEqual("", editorTester.GetLineText(102))
	End Sub

	<Test()> Public Sub UndoSmartTab()
		Dim defaultSmartTab As Boolean = editorTester.SmartTabEnabled
		Dim posStartCol As Integer
		'change to ON if SmartTabEnabled = False
		If Not defaultSmartTab Then editorTester.SetSmartTab(True)
		editorTester.SetSelectionPosInLine(31, 1)
		editorTester.ExecuteCommand(ecCommandEditTab)
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(5, posStartCol)
		editorTester.Undo(-1)
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(3, posStartCol)
		editorTester.Undo(-1)
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(1, posStartCol)
		editorTester.SetSelectionPosInLine(34, 1)
		editorTester.ExecuteCommand(ecCommandEditTab)
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(9, posStartCol)
		'return to setting before case
		If Not defaultSmartTab Then editorTester.SetSmartTab(False)
		editorTester.Undo(-1)
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(3, posStartCol)
		editorTester.Undo(-1)
		posStartCol = editorTester.GetCursorColumnPosition
		Assert.AreEqual(1, posStartCol)
	End Sub

	<Test()> Public Sub UndoCommentLines()
		editorTester.SelectRange(10, 1, 14, 18)
		editorTester.CommentSelectedLines
		Assert.AreEqual("*type-pools ole2.", editorTester.GetLineText(10))
		Assert.AreEqual("**TYPE-POOLS cntl.", editorTester.GetLineText(13))
		Assert.AreEqual("*type-pools: abap.", editorTester.GetLineText(14))
		editorTester.Undo(-1)
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(10))
		Assert.AreEqual("*TYPE-POOLS cntl.", editorTester.GetLineText(13))
		Assert.AreEqual("type-pools: abap.", editorTester.GetLineText(14))
	End Sub

	<Test()> Public Sub UndoUncommentLines()
		Dim keywordChar As String
		editorTester.SelectRange(46, 1, 50, 255)
		' Only one leading "*" is removed from each line in 46 to 50. The keyword case is left as
		' it was.
		editorTester.UncommentSelectedLines
		Assert.AreEqual("      IMPORTING", editorTester.GetLineText(46))
		Assert.AreEqual("        eventid TYPE i", editorTester.GetLineText(48))
		Assert.AreEqual("        is_systemdispatch TYPE char1.", editorTester.GetLineText(50))
		editorTester.Undo(-1)
		keywordChar = editorTester.GetLineText(46)
		Assert.AreEqual("*      IMPORTING", keywordChar)
		keywordChar = editorTester.GetLineText(48)
		Assert.AreEqual("*        eventid TYPE i", keywordChar)
		keywordChar = editorTester.GetLineText(50)
		Assert.AreEqual("*        is_systemdispatch TYPE char1.", keywordChar)
	End Sub

	<Test()> Public Sub UndoSortLines()
		editorTester.SelectRange(133, 5, 140, 20)
		' The sort compares whole lines including their leading spaces. Lines with eight spaces
		' come first, then the six-space "exceptions" and "importing", then the four-space
		' "methods" line last.
		editorTester.SortSelectedLines
		Assert.AreEqual("        data type standard table", editorTester.GetLineText(133))
		Assert.AreEqual("        dp_error_general.", editorTester.GetLineText(134))
		Assert.AreEqual("        dp_invalid_parameter", editorTester.GetLineText(135))
		Assert.AreEqual("        name type c", editorTester.GetLineText(136))
		Assert.AreEqual("        size_bytes type i " & Chr(34) & " size of data's content in bytes", editorTester.GetLineText(137))
		Assert.AreEqual("      exceptions", editorTester.GetLineText(138))
		Assert.AreEqual("      importing", editorTester.GetLineText(139))
		Assert.AreEqual("    methods load_doc", editorTester.GetLineText(140))
		editorTester.Undo(-1)
		Assert.AreEqual("    methods load_doc", editorTester.GetLineText(133))
		Assert.AreEqual("      importing", editorTester.GetLineText(134))
		Assert.AreEqual("        name type c", editorTester.GetLineText(135))
		Assert.AreEqual("        data type standard table", editorTester.GetLineText(136))
		Assert.AreEqual("        size_bytes type i " & Chr(34) & " size of data's content in bytes", editorTester.GetLineText(137))
		Assert.AreEqual("      exceptions", editorTester.GetLineText(138))
		Assert.AreEqual("        dp_invalid_parameter", editorTester.GetLineText(139))
		Assert.AreEqual("        dp_error_general.", editorTester.GetLineText(140))
	End Sub

	<Test()> Public Sub UndoFormat()
		editorTester.SelectRange(32, 1, 38, 255)
		editorTester.FormatSelectedLines
		' Waits a second after formatting and again after undoing, before reading the lines.
		Thread.Sleep(1000)
		' Right compares only the end of each line, so the indentation that formatting adds or
		' changes is not checked. Only the keyword upper-casing is.
		Assert.AreEqual("METHODS constructor", Right(editorTester.GetLineText(32), 19))
		Assert.AreEqual("IMPORTING", Right(editorTester.GetLineText(33), 9))
		Assert.AreEqual("lifetime TYPE I OPTIONAL", Right(editorTester.GetLineText(34), 24))
		Assert.AreEqual("shellstyle TYPE I OPTIONAL", Right(editorTester.GetLineText(35), 26))
		Assert.AreEqual("parent TYPE REF TO cl_gui_container", Right(editorTester.GetLineText(36), 35))
		Assert.AreEqual("name TYPE string OPTIONAL", Right(editorTester.GetLineText(37), 25))
		Assert.AreEqual("EXCEPTIONS", Right(editorTester.GetLineText(38),10))
		editorTester.Undo(-1)
		Thread.Sleep(1000)
		Assert.AreEqual("methods constructor", Right(editorTester.GetLineText(32), 19))
		Assert.AreEqual("importing", Right(editorTester.GetLineText(33), 9))
		Assert.AreEqual("lifetime type i optional", Right(editorTester.GetLineText(34), 24))
		Assert.AreEqual("shellstyle type i optional", Right(editorTester.GetLineText(35), 26))
		Assert.AreEqual("parent type ref to cl_gui_container", Right(editorTester.GetLineText(36), 35))
		Assert.AreEqual("name type string optional", Right(editorTester.GetLineText(37), 25))
		Assert.AreEqual("exceptions", Right(editorTester.GetLineText(38), 10))
	End Sub

	<Test()> Public Sub UndoTranspose()
		editorTester.SetSelectionPosInLine(12, 1)
		editorTester.TransposeLine
		' TransposeLine swaps the cursor line with the one above it. Both swaps are undone below,
		' the second first.
		Assert.AreEqual("type-pools cndp.", editorTester.GetLineText(11))
		editorTester.SetSelectionPosInLine(10, 1)
		editorTester.TransposeLine
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(9))
		Assert.AreEqual("", editorTester.GetLineText(10))
		editorTester.Undo(-1)
		Assert.AreEqual("", editorTester.GetLineText(9))
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(10))
		editorTester.Undo(-1)
	End Sub

	<Test()> Public Sub UndoDuplicate()
		Dim currentLine As String
		Assert.AreEqual("", editorTester.GetLineText(15))
		editorTester.SetSelectionPosInLine(14, 1)
		editorTester.DuplicateLine
		currentLine = editorTester.GetLineText(14)
		Assert.AreEqual(currentLine, editorTester.GetLineText(15))
		editorTester.Undo(-1)
		Assert.AreEqual("", editorTester.GetLineText(15))
	End Sub

	<Test()> Public Sub UndoMoveLine()
		editorTester.SelectRange(12, 1, 13, 255)
		editorTester.MoveLineUp
		editorTester.SetSelectionPosInLine(13, 1)
		editorTester.MoveLineDown
		Assert.AreEqual("type-pools cndp.", editorTester.GetLineText(11))
		Assert.AreEqual("*TYPE-POOLS cntl.", editorTester.GetLineText(12))
		Assert.AreEqual("type-pools: abap.", editorTester.GetLineText(13))
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(14))
		editorTester.Undo(-1)
		Assert.AreEqual("type-pools: abap.", editorTester.GetLineText(14))
		editorTester.Undo(-1)
		Assert.AreEqual("type-pools ole2.", editorTester.GetLineText(11))
		Assert.AreEqual("type-pools cndp.", editorTester.GetLineText(12))
		Assert.AreEqual("*TYPE-POOLS cntl.", editorTester.GetLineText(13))
	End Sub

End Class
End Namespace
