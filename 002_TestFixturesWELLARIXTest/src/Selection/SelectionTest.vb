' NUnit tests that drive a shared editor control and check the text produced by tab and untab on a
' line selection, tab and delete on a block selection, deleting a whole line, and dragging lines
' to a new place. FixtureInit gets the editor from the EditorWrapper instance and turns code hints
' off for the whole fixture. FixtureDeInit turns them back on only if they were on before. Init
' records the undo position before each test, and DeInit undoes back to it afterwards, so every
' test starts from the same document text.
Imports NUnit.Framework


Namespace Selection
    

    <TestFixture()> _
Public Class SelectionTest

    ''' <summary>
    ''' Declared as Object, so every editor call is late bound and resolved at run time, which needs
    ''' Option Strict Off.
    ''' </summary>
    Private editorTester As Object

    ''' <summary>
    ''' Holds whether hints were on before the fixture ran, so that FixtureDeInit re-enables them
    ''' only in that case.
    ''' </summary>
    Dim codeHints As Boolean

    'save and restore the settings
    <TearDown()> Public Sub DeInit()
        ' Rolls back to the position captured in Init, so one test's edits don't shift the line
        ' text that the next test expects.
        Me.editorTester.Undo(UndoPosition)
    End Sub


    <TestFixtureSetUp()> Public Sub FixtureInit()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
        codeHints = editorTester.CodeHintsEnabled
        If (codeHints) Then
            editorTester.SetCodeHints(False)
        End If
    End Sub

    <TestFixtureTearDown()> Public Sub FixtureDeInit()
        If (codeHints) Then
            editorTester.SetCodeHints(True)
        End If
    End Sub

    Private UndoPosition As Integer

    <SetUp()> Public Sub Init()
        UndoPosition = editorTester.GetUndoPosition()
    End Sub

    <Test()> Public Sub TabUnTab()

        Me.editorTester.SelectRange(34, 13, 36, 13)

        Me.editorTester.InsertTab()

        ' The expected text shows each selected line going from eight leading spaces to ten, so
        ' tab indents by two.
        NUnit.Framework.Assert.AreEqual("          lifetime type i optional", Me.editorTester.GetLineText(34))
        NUnit.Framework.Assert.AreEqual("          shellstyle type i optional", Me.editorTester.GetLineText(35))
        NUnit.Framework.Assert.AreEqual("          parent type ref to cl_gui_container", Me.editorTester.GetLineText(36))
        NUnit.Framework.Assert.AreEqual("        name type string optional", Me.editorTester.GetLineText(37))

        'restore original text
        Me.editorTester.Undo(-1)


        'same test backwards direction
        Me.editorTester.SelectRange(34, 13, 36, 13)

        ' Undo(-1) above restored the original text, so untab works on the eight-space indent and
        ' is expected to leave six.
        Me.editorTester.UnTab()

        NUnit.Framework.Assert.AreEqual("      lifetime type i optional", Me.editorTester.GetLineText(34))
        NUnit.Framework.Assert.AreEqual("      shellstyle type i optional", Me.editorTester.GetLineText(35))
        NUnit.Framework.Assert.AreEqual("      parent type ref to cl_gui_container", Me.editorTester.GetLineText(36))
        NUnit.Framework.Assert.AreEqual("        name type string optional", Me.editorTester.GetLineText(37))

    End Sub

    <Test()> Public Sub TabBlockSelection()
        Me.editorTester.SelectBlockRange(34, 13, 37, 44)

        Me.editorTester.InsertTab()

        NUnit.Framework.Assert.AreEqual("        life  time type i optional", Me.editorTester.GetLineText(34))
        NUnit.Framework.Assert.AreEqual("        shel  lstyle type i optional", Me.editorTester.GetLineText(35))
        NUnit.Framework.Assert.AreEqual("        pare  nt type ref to cl_gui_container", Me.editorTester.GetLineText(36))
        NUnit.Framework.Assert.AreEqual("        name   type string optional", Me.editorTester.GetLineText(37))

    End Sub

    <Test()> Public Sub DeleteBlockSelection()
        Me.editorTester.SelectBlockRange(10, 5, 14, 11)

        Me.editorTester.DeleteSelection()

        NUnit.Framework.Assert.AreEqual("type ole2.", Me.editorTester.GetLineText(10))
        NUnit.Framework.Assert.AreEqual("type ole2.", Me.editorTester.GetLineText(11))
        NUnit.Framework.Assert.AreEqual("type cndp.", Me.editorTester.GetLineText(12))
        NUnit.Framework.Assert.AreEqual("*TYPS cntl.", Me.editorTester.GetLineText(13))
        NUnit.Framework.Assert.AreEqual("type: abap.", Me.editorTester.GetLineText(14))

    End Sub

    <Test()> Public Sub LineSelection()

        Me.editorTester.SelectRange(18, 1, 19, 1)

        Me.editorTester.DeleteSelection()

        NUnit.Framework.Assert.AreEqual("*---------------------------------------------------------------------*", Me.editorTester.GetLineText(19))

    End Sub

    <Test()> Public Sub LineMove()
        Me.editorTester.SelectRange(13, 1, 14, 1)
        Me.editorTester.DragAndDropSelectedText(19, 1)

        NUnit.Framework.Assert.AreEqual("type-pools: abap.", Me.editorTester.GetLineText(13))
        NUnit.Framework.Assert.AreEqual("*TYPE-POOLS cntl.", Me.editorTester.GetLineText(18))
        NUnit.Framework.Assert.AreEqual("", Me.editorTester.GetLineText(19))
    End Sub

End Class
End Namespace
