' Tests how reformatting two editor rows changes the case of the keywords and of the identifier,
' under each operand-case setting, both on the text as loaded and after a first pass under another
' case-correction value. FixtureInit saves the editor's case correction and switches it to
' ecUnassigned for the whole fixture, and FixtureDeInit puts it back. Init and DeInit wrap each
' test by recording and then restoring the operand case and the undo position, so every test
' starts from the same text. Tests named after a correction value format twice: once under that
' correction, then, with the correction restored, under the chosen operand case.
#Region "Imports directives"

Imports NUnit.Framework

#End Region

Namespace Selection
	
	<TestFixture()> Public Class CaseCorrectionOldStyle
		
		''' <summary>
		''' Declared with no type, so it is an Object and every call on it is late-bound and
		''' resolved at run time; FixtureInit stores the editor control here once, and all tests
		''' share it.
		''' </summary>
		Dim editorTester
		
		''' <summary>
		''' Recorded by Init before each test; DeInit undoes back to it, so reformat edits made by
		''' one test never reach the next.
		''' </summary>
		Dim undoPosition As Integer
		''' <summary>
		''' Operand case in force before each test, put back by DeInit because every test changes
		''' it.
		''' </summary>
		Dim initialCase As Integer
		''' <summary>
		''' Case-correction value found when the fixture started, restored by FixtureDeInit after
		''' the last test.
		''' </summary>
		Dim caseSetting As Integer
		
		''' <summary>
		''' These values are passed to SetOperandCase.
		''' </summary>
		Const AsTyped  As Integer = 0
		Const UpperCase As Integer = 1
		Const LowerCase As Integer = 2
		
		<TestFixtureSetUp()> Public Sub FixtureInit
			editorTester = EditorWrapper.GetInstance.GetEditorControl
			' This read must come before the SetCaseCorrection call below, or caseSetting would
			' hold ecUnassigned and the starting value would be lost.
			caseSetting = editorTester.GetCaseCorrection()
			' All tests run with case correction unassigned; tests that change it put back the value
			' they read, which is this one.
			editorTester.SetCaseCorrection(EditorWrapper.ecUnassigned)
		End Sub
		
		<TestFixtureTearDown()> Public Sub FixtureDeInit
			editorTester.SetCaseCorrection(caseSetting)
		End Sub
		
		<SetUp()> Public Sub Init
			
			' Both values are taken before the test body edits anything, so DeInit returns the
			' editor to exactly this point.
			initialCase = editorTester.GetOperandCase()
			undoPosition = editorTester.GetUndoPosition()
		End Sub
		
		<TearDown()> Public Sub DeInit
			editorTester.SetOperandCase(initialCase)
			editorTester.Undo(undoPosition)
		End Sub
		
		'######################################################################
		<Test()> Public Sub TextLowerToKeywordLower()
			
			Dim actual As String
			Dim expected As String
			
			' No first pass here, so the rows are formatted as loaded; TextLowerToAsTyped expects
			' the same strings, which shows the loaded rows are already all lowercase.
			editorTester.SetOperandCase(LowerCase)
			' Columns 1 to 255 on rows 363 to 364 cover both whole rows if neither is longer than
			' 255 characters; the format acts on both, then each row is selected alone so it can
			' be compared by itself.
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			' The expected text keeps the leading spaces, the padding before the second keyword
			' and the quoted literal exactly, so only the case of unquoted words may differ.
			expected = "      append '/* XPM */'              to xpm_tab."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      append 'static char* ic[]={'  to xpm_tab."
			Assert.AreEqual(expected, actual)
			
		End Sub
		
		<Test()> Public Sub TextLowerToKeywordUpper()
			
			Dim actual As String
			Dim expected As String
			
			' UpperCase turns APPEND and TO upper while xpm_tab stays lower, so in these
			' expectations the operand case acts on keywords only.
			editorTester.SetOperandCase(UpperCase)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND '/* XPM */'              TO xpm_tab."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND 'static char* ic[]={'  TO xpm_tab."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub TextLowerToAsTyped()
			
			Dim actual As String
			Dim expected As String
			
			' AsTyped expects both rows unchanged from the loaded lowercase text.
			editorTester.SetOperandCase(AsTyped)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      append '/* XPM */'              to xpm_tab."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      append 'static char* ic[]={'  to xpm_tab."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub TextUpperToKeywordLower()
			
			Dim actual As String
			Dim expected As String
			Dim casecorrection
			
			' The value read here is ecUnassigned, set by FixtureInit, so restoring it before the
			' second format leaves only the operand case acting on that pass.
			casecorrection = editorTester.GetCaseCorrection()
			' First pass under ecTextUpper; the asserts below show it leaves the identifier as
			' XPM_TAB, which the later LowerCase pass does not undo.
			editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SetCaseCorrection(casecorrection)
			editorTester.SetOperandCase(LowerCase)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      append '/* XPM */'              to XPM_TAB."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      append 'static char* ic[]={'  to XPM_TAB."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub TextUpperToKeywordUpper()
			Dim actual As String
			Dim expected As String
			Dim casecorrection
			
			casecorrection = editorTester.GetCaseCorrection()
			editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SetCaseCorrection(casecorrection)
			' UpperCase on top of the text-upper pass gives every unquoted word in upper case.
			editorTester.SetOperandCase(UpperCase)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND '/* XPM */'              TO XPM_TAB."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND 'static char* ic[]={'  TO XPM_TAB."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub TextUpperToAsTyped()
			Dim actual As String
			Dim expected As String
			Dim casecorrection
			
			casecorrection = editorTester.GetCaseCorrection()
			editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SetCaseCorrection(casecorrection)
			' AsTyped leaves the first pass's result as it is, so the expected rows match those of
			' TextUpperToKeywordUpper.
			editorTester.SetOperandCase(AsTyped)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND '/* XPM */'              TO XPM_TAB."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND 'static char* ic[]={'  TO XPM_TAB."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub KeywordUpperToKeywordLower()
			Dim actual As String
			Dim expected As String
			Dim casecorrection
			
			casecorrection = editorTester.GetCaseCorrection()
			' First pass under ecKeywordUpper; afterwards LowerCase lowers the keywords again, and
			' xpm_tab, never raised, stays lower, giving the same rows as TextLowerToKeywordLower.
			editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SetCaseCorrection(casecorrection)
			editorTester.SetOperandCase(LowerCase)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      append '/* XPM */'              to xpm_tab."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      append 'static char* ic[]={'  to xpm_tab."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub KeywordUpperToKeywordUpper()
			Dim actual As String
			Dim expected As String
			Dim casecorrection
			
			casecorrection = editorTester.GetCaseCorrection()
			editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SetCaseCorrection(casecorrection)
			' UpperCase keeps the keywords upper and leaves xpm_tab lower.
			editorTester.SetOperandCase(UpperCase)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND '/* XPM */'              TO xpm_tab."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND 'static char* ic[]={'  TO xpm_tab."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub KeywordUpperToAsTyped()
			Dim actual As String
			Dim expected As String
			Dim casecorrection
			
			casecorrection = editorTester.GetCaseCorrection()
			editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SetCaseCorrection(casecorrection)
			' AsTyped keeps the upper keywords from the first pass, so the rows match
			' KeywordUpperToKeywordUpper.
			editorTester.SetOperandCase(AsTyped)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND '/* XPM */'              TO xpm_tab."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND 'static char* ic[]={'  TO xpm_tab."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub KeywordLowerToKeywordLower()
			Dim actual As String
			Dim expected As String
			Dim casecorrection
			
			casecorrection = editorTester.GetCaseCorrection()
			' First pass under ecKeywordLower; the asserts expect XPM_TAB afterwards although the
			' loaded identifier is lowercase, so that pass leaves the identifier in upper case.
			editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SetCaseCorrection(casecorrection)
			editorTester.SetOperandCase(LowerCase)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      append '/* XPM */'              to XPM_TAB."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      append 'static char* ic[]={'  to XPM_TAB."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub KeywordLowerToKeywordUpper()
			Dim actual As String
			Dim expected As String
			Dim casecorrection
			
			casecorrection = editorTester.GetCaseCorrection()
			editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SetCaseCorrection(casecorrection)
			' UpperCase raises the keywords, and the identifier is already upper from the first
			' pass, so everything unquoted ends upper.
			editorTester.SetOperandCase(UpperCase)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND '/* XPM */'              TO XPM_TAB."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      APPEND 'static char* ic[]={'  TO XPM_TAB."
			Assert.AreEqual(expected, actual)
		End Sub
		
		<Test()> Public Sub KeywordLowerToAsTyped()
			Dim actual As String
			Dim expected As String
			Dim casecorrection
			
			casecorrection = editorTester.GetCaseCorrection()
			editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SetCaseCorrection(casecorrection)
			' AsTyped keeps the first pass's lowercase keywords and uppercase identifier, matching
			' KeywordLowerToKeywordLower.
			editorTester.SetOperandCase(AsTyped)
			editorTester.SelectRange(363,1,364,255)
			editorTester.FormatSelectedLines
			editorTester.SelectRange(363,1,363,255)
			actual = editorTester.GetSelectedText()
			expected = "      append '/* XPM */'              to XPM_TAB."
			Assert.AreEqual(expected, actual)
			
			editorTester.SelectRange(364,1,364,255)
			actual = editorTester.GetSelectedText()
			expected = "      append 'static char* ic[]={'  to XPM_TAB."
			Assert.AreEqual(expected, actual)
		End Sub
	End Class
End Namespace
