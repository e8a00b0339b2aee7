Imports System.Threading
Imports NUnit.Framework
Namespace Selection
<TestFixture()> _
Public Class CaseCorrectionFormatTest    

    ''' <summary>
    ''' Declared As Object, so every call on it is late bound. A misspelt member name or a wrong
    ''' argument count fails only when the test runs, not at compile time.
    ''' </summary>
    Private editorTester As Object
    ''' <summary>
    ''' Both are saved in Init for each test and written back in DeInit. undoPosition is the point
    ''' DeInit undoes back to, so it has to be read before the test makes any edit.
    ''' </summary>
    Private undoPosition, autoHideDelay As Int32
    ''' <summary>
    ''' Simple autocompletion setting found when the fixture starts, kept so that FixtureDeInit can
    ''' give the shared editor back unchanged.
    ''' </summary>
    Private useSimple As Boolean
    ''' <summary>
    ''' Case correction mode in force before each test. Every test overwrites it with
    ''' SetCaseCorrection, so without the restore in DeInit the last mode a test set would stay in
    ''' force after that test.
    ''' </summary>
    Private caseCorrection As Int32
    ''' <summary>
    ''' Runs once before any test. The editor reference obtained here is used by every setup,
    ''' teardown and test method, so none of them works without it.
    ''' </summary>
    <TestFixtureSetUp()> _
Public Sub FixtureInit()
        ' One editor control serves the whole fixture. Tests are isolated by the undo in DeInit
        ' rather than by loading a fresh document.
        editorTester = EditorWrapper.GetInstance.GetEditorControl()
        ' Read before the setting is changed. Otherwise the value restored at the end of the
        ' fixture would be the forced True, not the original value.
        useSimple = editorTester.GetUseSimpleAutocomp()
        ' Simple autocompletion stays on for every test, and the earlier value is put back in
        ' FixtureDeInit.
        editorTester.SetUseSimpleAutocomp(True)
    End Sub

    ''' <summary>
    ''' Runs once after all tests, and undoes only the fixture-wide change; DeInit handles the
    ''' per-test settings.
    ''' </summary>
    <TestFixtureTearDown()> _
        Public Sub FixtureDeInit()
        editorTester.SetUseSimpleAutocomp(useSimple)
    End Sub
    ''' <summary>
    ''' NUnit calls this before each test method, so every test gets its own snapshot of the mode,
    ''' the undo position and the delay.
    ''' </summary>
    <SetUp()> _
Public Sub Init()
        ' Each value read here is restored in DeInit, so a test can change these settings freely
        ' without affecting later tests.
        caseCorrection = editorTester.GetCaseCorrection()
        ' Taken after the fixture-level change and before any formatting or key press, since
        ' DeInit undoes back to exactly this point.
        undoPosition = editorTester.GetUndoPosition()
        autoHideDelay = editorTester.GetAutoHideDelay()
        ' The delay is 0 for the whole of each test; the value read just above is put back in
        ' DeInit.
        editorTester.SetAutoHideDelay(0)
    End Sub

    ''' <summary>
    ''' NUnit runs this after every test, whether its assertions passed or not, so the restores
    ''' still happen when a test stops at a failed assertion.
    ''' </summary>
    <TearDown()> _
        Public Sub DeInit()
        editorTester.SetCaseCorrection(caseCorrection)
        ' Undoing to the position saved in Init throws away this test's formatting and key
        ' presses. Each test therefore starts from the same document text, and the expected
        ' strings rely on the editor lines the tests use being unchanged.
        editorTester.Undo(undoPosition)
        ' The delay goes back last, after the undo, so the whole teardown runs while the delay is
        ' still 0.
        editorTester.SetAutoHideDelay(autoHideDelay)
    End Sub
#Region "Region CaseCorrectionFormatTest"

    ''' <summary>
    ''' The expected strings across this region show how each mode sorts the words. append and to
    ''' are cased as keywords and XPM_TAB as a non-keyword, and the quoted literals stay the same
    ''' under every mode.
    ''' </summary>
    <Test()> _
    Public Sub TextLowerToKeywordLower()
        Dim testString As String
        ' Under keyword lower the expected text lower-cases the keywords append and to but
        ' upper-cases XPM_TAB, so this mode differs from text lower for non-keywords.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        ' Both editor lines are formatted in one pass. Each line is then selected on its own so
        ' that each assertion checks a single line. Columns 1 to 255 are meant to take in the
        ' whole line; the asserted strings are far shorter than that.
        editorTester.SelectRange(363, 1, 364, 255)
        ' Only this call formats. The SelectRange calls after it only pick the text to read back.
        editorTester.FormatSelectedLines()
        ' The asserted strings hold no line break, so the read-back selection starts and ends on
        ' the same editor line.
        editorTester.SelectRange(363, 1, 363, 255)
        ' Called without parentheses. Late binding accepts this whether GetSelectedText is a
        ' property or a method without parameters.
        testString = editorTester.GetSelectedText
        ' The comparison is exact, so a change in spacing fails the test just as a change in case
        ' does.
        Assert.AreEqual("      append '/* XPM */'              to XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        ' This line's literal holds characters such as *, [, ], { and = and a lower-case word. The
        ' expected text keeps it exactly as written, so formatting must leave literal content
        ' alone.
        Assert.AreEqual("      append 'static char* ic[]={'  to XPM_TAB.", testString)
    End Sub

    <Test()> _
    Public Sub TextLowerToTextUpper()
        Dim testString As String
        ' Text upper upper-cases every word outside the literals, keywords and XPM_TAB alike. The
        ' XPM inside the first literal is already upper case and is not touched.
        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()
        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO XPM_TAB.", testString)
    End Sub

    <Test()> _
        Public Sub TextLowerToTextLower()
        Dim testString As String
        ' Text lower lower-cases every word outside the literals, so XPM_TAB becomes xpm_tab here,
        ' unlike under keyword lower.
        editorTester.SetCaseCorrection(EditorWrapper.ecTextLower)
        ' textLower
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()
        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append '/* XPM */'              to xpm_tab.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append 'static char* ic[]={'  to xpm_tab.", testString)
    End Sub

    <Test()> _
        Public Sub TextLowerToAsTyped()
        Dim testString As String
        ' Formatting still runs under this mode; the assertions check that it makes no case change
        ' at all.
        editorTester.SetCaseCorrection(EditorWrapper.ecTextAsTyped)
        ' textLower
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()
        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        ' As typed leaves the lines as the document holds them, which shows the source text is lower
        ' case before any formatting.
        Assert.AreEqual("      append '/* XPM */'              to xpm_tab.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append 'static char* ic[]={'  to xpm_tab.", testString)
    End Sub


    <Test()> _
        Public Sub TextLowerToKeywordUpper()
        Dim testString As String
        ' Keyword upper upper-cases only the keywords. xpm_tab stays lower case, whereas keyword
        ' lower turns the same word into XPM_TAB.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()
        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO xpm_tab.", testString)
        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO xpm_tab.", testString)
    End Sub

    <Test()> _
        Public Sub TextUpperToKeywordLower()
        Dim testString As String
        ' The first pass with text upper puts the lines in upper case. The second pass then shows
        ' how keyword lower treats upper-case input, and the result matches the one from lower-case
        ' input.
        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        ' The mode is changed between the two passes. Each FormatSelectedLines call uses the mode
        ' set when it runs, as the differing results of these chained tests show.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        ' The range is selected again before the second pass, so the test does not depend on
        ' whether the first selection survives formatting.
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append '/* XPM */'              to XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append 'static char* ic[]={'  to XPM_TAB.", testString)
    End Sub

    <Test()> _
        Public Sub TextUpperToKeywordUpper()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        ' The first pass leaves everything upper case, and keyword upper then turns XPM_TAB back
        ' into xpm_tab. So this mode sets non-keywords to lower case rather than leaving them as
        ' they are.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO xpm_tab.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO xpm_tab.", testString)
    End Sub

    <Test()> _
        Public Sub TextUpperToTextUpper()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        ' Formatting twice with the same mode changes nothing further.
        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO XPM_TAB.", testString)
    End Sub


    <Test()> _
        Public Sub TextUpperToTextAsTyped()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        ' As typed does not bring back the earlier case. Text upper-cased by the first pass stays
        ' upper case.
        editorTester.SetCaseCorrection(EditorWrapper.ecTextAsTyped)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO XPM_TAB.", testString)
    End Sub

    <Test()> _
        Public Sub TextUpperToTextLower()
        Dim testString As String
        ' Text upper is followed by text lower. The result equals a single text lower pass on the
        ' original lines, so the first pass leaves no trace.
        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecTextLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append '/* XPM */'              to xpm_tab.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append 'static char* ic[]={'  to xpm_tab.", testString)
    End Sub



    <Test()> _
    Public Sub KeywordUpperToKeywordLower()
        Dim testString As String
        ' After keyword upper, keywords are upper case and other words lower case. The second pass must
        ' swap both groups.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append '/* XPM */'              to XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append 'static char* ic[]={'  to XPM_TAB.", testString)
    End Sub

    ''' <summary>
    ''' Formatting twice under keyword upper gives the same text as formatting once.
    ''' </summary>
    <Test()> _
        Public Sub KeywordUpperToKeywordUpper()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO xpm_tab.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO xpm_tab.", testString)
    End Sub

    <Test()> _
        Public Sub KeywordUpperToTextUpper()
        Dim testString As String
        ' The first pass leaves xpm_tab lower case. Text upper raises it as well, so the final
        ' text equals a single text upper pass.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO XPM_TAB.", testString)
    End Sub

    <Test()> _
        Public Sub KeywordUpperToTextAsTyped()
        Dim testString As String
        ' As typed keeps the mixed result of the first pass: APPEND and TO stay upper case and
        ' xpm_tab stays lower.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecTextAsTyped)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO xpm_tab.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO xpm_tab.", testString)
    End Sub

    <Test()> _
        Public Sub KeywordUpperToTextLower()
        Dim testString As String
        ' Text lower brings the upper-cased keywords back down, which restores the case the
        ' document had before this test.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecTextLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append '/* XPM */'              to xpm_tab.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append 'static char* ic[]={'  to xpm_tab.", testString)
    End Sub

    ''' <summary>
    ''' Formatting twice under keyword lower gives the same text as formatting once.
    ''' </summary>
    <Test()> _
        Public Sub KeywordLowerToKeywordLower()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append '/* XPM */'              to XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append 'static char* ic[]={'  to XPM_TAB.", testString)
    End Sub

    <Test()> _
        Public Sub KeywordLowerToKeywordUpper()
        Dim testString As String
        ' Keyword upper after keyword lower both upper-cases the keywords and lower-cases XPM_TAB,
        ' which the first pass had upper-cased.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO xpm_tab.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO xpm_tab.", testString)
    End Sub

    <Test()> _
        Public Sub KeywordLowerToTextUpper()
        Dim testString As String
        ' Text upper needs to change only the keywords here, since keyword lower has already
        ' upper-cased XPM_TAB.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND '/* XPM */'              TO XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      APPEND 'static char* ic[]={'  TO XPM_TAB.", testString)
    End Sub

    <Test()> _
        Public Sub KeywordLowerToTextAsTyped()
        Dim testString As String
        ' As typed keeps the keyword lower result, including the upper-case XPM_TAB.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecTextAsTyped)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append '/* XPM */'              to XPM_TAB.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append 'static char* ic[]={'  to XPM_TAB.", testString)
    End Sub

    <Test()> _
        Public Sub KeywordLowerToTextLower()
        Dim testString As String
        ' Text lower lowers XPM_TAB again, so the result matches the lines before any formatting.
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SetCaseCorrection(EditorWrapper.ecTextLower)
        editorTester.SelectRange(363, 1, 364, 255)
        editorTester.FormatSelectedLines()

        editorTester.SelectRange(363, 1, 363, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append '/* XPM */'              to xpm_tab.", testString)

        editorTester.SelectRange(364, 1, 364, 255)
        testString = editorTester.GetSelectedText
        Assert.AreEqual("      append 'static char* ic[]={'  to xpm_tab.", testString)
    End Sub
#End Region

#Region "Region CaseCorrectionHintTest"
    ''' <summary>
    ''' Hints are cased differently from formatting. Under text lower and text upper a non-keyword
    ''' hint follows the mode. Under keyword upper and keyword lower it keeps the case of the typed
    ''' characters, whereas formatting under keyword lower upper-cases non-keywords. A keyword hint
    ''' is lower case under text lower and keyword lower and upper case under text upper and
    ''' keyword upper.
    ''' </summary>
    <Test()> _
    Public Sub NonKeywordHintTextUpper()
        ' Each hint test sets the mode before it positions the selection and presses keys, so the
        ' hint is produced under that mode.
        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        ' Every hint test starts from the same selection position, and the undo in DeInit removes
        ' the typed characters afterwards.
        editorTester.SetSelectionPosInLine(9, 1)
        ' MockCharPress takes a numeric code. Two presses are expected to narrow the hint to
        ' XPM_TAB alone, since the assertion compares the whole tooltip text.
        editorTester.MockCharPress(120)
        editorTester.MockCharPress(112)
        ' The tooltip is read only after a one-second wait, so a hint that appears later than that
        ' fails the assertion.
        Thread.Sleep(1000)
        ' Only the tooltip text is compared; the characters typed into the document are not read
        ' back.
        Assert.AreEqual("XPM_TAB", editorTester.GetCurrentToolTipText)
    End Sub

    <Test()> _
        Public Sub NonKeywordHintTextLower()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecTextLower)
        editorTester.SetSelectionPosInLine(9, 1)
        editorTester.MockCharPress(120)
        editorTester.MockCharPress(112)
        ' Every hint test repeats this one-second wait, so each one adds at least a second to the
        ' run.
        Thread.Sleep(1000)
        testString = editorTester.GetCurrentToolTipText
        ' Same presses as NonKeywordHintTextUpper. Only the mode differs, and the hint follows it
        ' into lower case.
        Assert.AreEqual("xpm_tab", testString)
    End Sub

    <Test()> _
    Public Sub LCTypedNonKeywordHintKeywordLower()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SetSelectionPosInLine(9, 1)
        editorTester.MockCharPress(120)
        editorTester.MockCharPress(112)
        Thread.Sleep(1000)
        testString = editorTester.GetCurrentToolTipText
        ' Formatting under keyword lower writes XPM_TAB, but the hint here stays lower case,
        ' following the lower-case presses.
        Assert.AreEqual("xpm_tab", testString)
    End Sub

    <Test()> _
        Public Sub UCTypedNonKeywordHintKeywordLower()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SetSelectionPosInLine(9, 1)
        ' The presses here and those in LCTypedNonKeywordHintKeywordLower are expected to give the
        ' same hint in opposite case under the same mode.
        editorTester.MockCharPress(88)
        ' Each code here is 32 less than the matching code in the lower-case test: 88 against 120
        ' and 80 against 112.
        editorTester.MockCharPress(80)
        Thread.Sleep(1000)
        testString = editorTester.GetCurrentToolTipText
        ' The upper case comes from the presses, not from the mode. The same mode gave xpm_tab for
        ' the other codes.
        Assert.AreEqual("XPM_TAB", testString)
    End Sub

    <Test()> _
       Public Sub LCTypedNonKeywordHintKeywordUpper()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SetSelectionPosInLine(9, 1)
        editorTester.MockCharPress(120)
        editorTester.MockCharPress(112)
        Thread.Sleep(1000)
        testString = editorTester.GetCurrentToolTipText
        ' Lower case here comes from the presses. Under this mode formatting also writes xpm_tab,
        ' so this test alone does not separate the two.
        Assert.AreEqual("xpm_tab", testString)
    End Sub

    <Test()> _
        Public Sub UCTypedNonKeywordHintKeywordUpper()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SetSelectionPosInLine(9, 1)
        editorTester.MockCharPress(88)
        editorTester.MockCharPress(80)
        Thread.Sleep(1000)
        testString = editorTester.GetCurrentToolTipText
        ' These presses give the same result under keyword lower, so neither keyword mode changes
        ' the case of a non-keyword hint.
        Assert.AreEqual("XPM_TAB", testString)
    End Sub

    <Test()> _
    Public Sub KeywordHintKeywordLower()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordLower)
        editorTester.SetSelectionPosInLine(9, 1)
        ' Three presses are expected to narrow the hint to the keyword alone.
        editorTester.MockCharPress(99)
        editorTester.MockCharPress(108)
        editorTester.MockCharPress(97)
        Thread.Sleep(1000)
        testString = editorTester.GetCurrentToolTipText
        ' Lower case matches how formatting cases keywords under keyword lower.
        Assert.AreEqual("class", testString)
    End Sub

    <Test()> _
        Public Sub KeywordHintKeywordUpper()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecKeywordUpper)
        editorTester.SetSelectionPosInLine(9, 1)
        editorTester.MockCharPress(99)
        editorTester.MockCharPress(108)
        editorTester.MockCharPress(97)
        Thread.Sleep(1000)
        testString = editorTester.GetCurrentToolTipText
        ' The presses are the same as in KeywordHintKeywordLower, yet the result is upper case.
        ' For a keyword hint the mode, not the typed characters, sets the case.
        Assert.AreEqual("CLASS", testString)
    End Sub

    <Test()> _
        Public Sub KeywordHintTextLower()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecTextLower)
        editorTester.SetSelectionPosInLine(9, 1)
        editorTester.MockCharPress(99)
        editorTester.MockCharPress(108)
        editorTester.MockCharPress(97)
        Thread.Sleep(1000)
        testString = editorTester.GetCurrentToolTipText
        ' Under text lower the keyword hint is lower case, the same as under keyword lower.
        Assert.AreEqual("class", testString)
    End Sub

    <Test()> _
        Public Sub KeywordHintTextUpper()
        Dim testString As String
        editorTester.SetCaseCorrection(EditorWrapper.ecTextUpper)
        editorTester.SetSelectionPosInLine(9, 1)
        editorTester.MockCharPress(99)
        editorTester.MockCharPress(108)
        editorTester.MockCharPress(97)
        Thread.Sleep(1000)
        testString = editorTester.GetCurrentToolTipText
        ' Under text upper both kinds of hint are upper case, as NonKeywordHintTextUpper also
        ' expects for XPM_TAB.
        Assert.AreEqual("CLASS", testString)
    End Sub
#End Region
End Class
End Namespace
