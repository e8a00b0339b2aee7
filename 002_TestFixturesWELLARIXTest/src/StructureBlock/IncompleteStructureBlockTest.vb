' Runs NUnit checks against a shared editor control, asking for the block that encloses a given
' line in two ways: once through the incomplete-structure lookup and once through the
' complete-structure lookup. Each lookup turns a line into an index, then turns that index into a
' start line, and the test compares the result with a fixed expectation. The expected numbers
' assume a known text is loaded, and -1 stands for "no block". Fixture setup records the view and
' starts a partial block session, and teardown puts the view back.
Imports NUnit.Framework
Imports TestFixtures.CommonEditorCommands
Imports TestFixtures.TextTags
Imports TestFixtures.Utilities

'  Testcases to ensure that only the correct (first) incomplete block
'  is truly selected.
'
Namespace StructureBlock

    <TestFixture()> Public Class IncompleteStructureBlockTest

        ''' <summary>
        ''' Declared without a type, so it is an Object and every call on it is late-bound at
        ''' runtime. All tests share this one instance.
        ''' </summary>
        Dim editorTester
        ''' <summary>
        ''' Saved in setup so that teardown can return the cursor to the line it was on before the
        ''' fixture ran.
        ''' </summary>
        Dim restoreCursorLine As Integer
        Dim restoreTopLine As Integer

        <TestFixtureSetUp()> Public Sub FixtureInit()
            ' Taken before the partial block session starts, so the saved cursor and top lines
            ' describe the editor as it was before the tests.
            editorTester = EditorWrapper.GetInstance().GetEditorControl()

            restoreCursorLine = editorTester.GetCursorLinePosition()
            restoreTopLine = editorTester.GetFirstVisibleLine()
            EditorWrapper.GetInstance().InitialisePartialBlockSession()

            ' Fetched again after the session is initialised, so the tests use the control as it
            ' stands after that call.
            editorTester = EditorWrapper.GetInstance().GetEditorControl()

        End Sub

        ''' <summary>
        ''' Scrolls back first, then places the cursor at position 1 of the saved line; the original
        ''' column is not recorded.
        ''' </summary>
        <TestFixtureTearDown()> Public Sub FixtureDeInit()
            editorTester.ScrollToLine(restoreTopLine)
            editorTester.SetSelectionPosInLine(restoreCursorLine, 1)
        End Sub

        <SetUp()> Public Sub Init()
            ' Pauses one second before every test, so each test takes at least that long.
            System.Threading.Thread.Sleep(1000)
        End Sub

        <Test()> Public Sub OutsideAllBlocksTest()
            Dim index As Integer
            Dim startLine As Integer
            ' The area lookup yields an index, and the assertion is made on the start line derived
            ' from it; an expected -1 therefore means the incomplete lookup found no block.
            index = editorTester.GetIncompleteStructureFromArea(2)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(-1, startLine)

            ' Here the complete lookup is checked on the index itself, so -1 is expected before
            ' any conversion to a line.
            index = editorTester.GetStructureFromArea(2)
            Assert.AreEqual(-1, index)
        End Sub

        <Test()> Public Sub FirstCompleteBlockTest()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(3)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(-1, startLine)

            index = editorTester.GetStructureFromArea(3)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(3, startLine)
        End Sub

        <Test()> Public Sub SecondCompleteBlockTest()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(4)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(-1, startLine)

            index = editorTester.GetStructureFromArea(4)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(4, startLine)
        End Sub

        <Test()> Public Sub FirstIncompleteBlockTest()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(7)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(7, startLine)

            index = editorTester.GetStructureFromArea(7)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(3, startLine)
        End Sub

        <Test()> Public Sub EndOfFirstIncompleteBlockTest()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(9)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(7, startLine)

            index = editorTester.GetStructureFromArea(9)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(3, startLine)
        End Sub

        <Test()> Public Sub AfterFirstCompleteBlockTest()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(11)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(-1, startLine)

            index = editorTester.GetStructureFromArea(11)
            Assert.AreEqual(-1, index)
        End Sub

        <Test()> Public Sub AfterFirstIncompleteMethodTest()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(13)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(12, startLine)

            index = editorTester.GetStructureFromArea(13)
            Assert.AreEqual(-1, index)
        End Sub

        <Test()> Public Sub InsideSecondCompleteMethodTest()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(15)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(-1, startLine)

            index = editorTester.GetStructureFromArea(15)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(14, startLine)
        End Sub

        <Test()> Public Sub EndOfSecondCompleteMethodTest()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(17)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(-1, startLine)

            index = editorTester.GetStructureFromArea(17)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(14, startLine)
        End Sub

        <Test()> Public Sub AfterSecondCompleteMethodTest()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(18)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(12, startLine)

            index = editorTester.GetStructureFromArea(18)
            Assert.AreEqual(-1, index)
        End Sub

        <Test()> Public Sub StartOfLastIncompleteMethod()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetStructureFromArea(3)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(3, startLine)

            index = editorTester.GetStructureFromarea(14)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(14, startLine)

            index = editorTester.GetIncompleteStructureFromArea(19)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(19, startLine)
        End Sub

        <Test()> Public Sub InsideLastIncompleteMethod()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(20)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(19, startLine)

            index = editorTester.GetStructureFromArea(20)
            Assert.AreEqual(-1, index)
        End Sub

        <Test()> Public Sub EndOfLastIncompleteMethod()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(21)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(19, startLine)

            index = editorTester.GetStructureFromArea(21)
            Assert.AreEqual(-1, index)
        End Sub

        <Test()> Public Sub IncompleteWhileBlockInIfBlock()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(30)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(29, startLine)

            index = editorTester.GetStructureFromArea(30)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(28, startLine)
        End Sub

        <Test()> Public Sub IncompleteWhileBlockOutsideIfBlock()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(32)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(26, startLine)

            index = editorTester.GetStructureFromArea(32)
            startLine = editorTester.GetStartLineFromIndex(index)
            Assert.AreEqual(23, startLine)
        End Sub

        <Test()> Public Sub MatchIncompleteDoAfterCompleteIf()

            Dim index As Integer
            Dim startLine As Integer

            index = editorTester.GetIncompleteStructureFromArea(39)
            startLine = editorTester.GetIncompleteStartLineFromIndex(index)
            Assert.AreEqual(34, startLine)
        End Sub
    End Class
End Namespace
