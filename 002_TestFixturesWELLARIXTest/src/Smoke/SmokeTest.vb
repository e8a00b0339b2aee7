' Smoke tests that check the editor holds the expected starting text and that undoing to a saved
' position reverts several inserts. There is no per-test undo teardown here, so UndoSymmetry
' restores the text itself.
Imports NUnit.Framework


Namespace Smoke
<Category("SmokeTests")> _
<TestFixture()> _
Public Class SmokeTest

    Private editorTester As Object

    <TestFixtureSetUp()> Public Sub FixtureInit()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
    End Sub

    <Test()> Public Sub EditorTextContents()
        Me.editorTester.SelectRange(8, 1, 8, 255)
        NUnit.Framework.Assert.AreEqual("report  zag_test0.", Me.editorTester.GetSelectedText())
    End Sub

    'test undo symmetry
    <Test()> Public Sub UndoSymmetry()

        ' Captured before editing, so a single Undo call reverts all four inserts.
        Dim undoPosition As Integer = Me.editorTester.GetUndoPosition()
        Me.editorTester.SetSelectionPosInLine(8, 1)
        Me.editorTester.InsertText(vbCrLf, 8, 1)
        Me.editorTester.InsertText(vbCrLf, 9, 1)
        Me.editorTester.InsertText(vbCrLf, 10, 1)
        Me.editorTester.InsertText(vbCrLf, 11, 1)

        NUnit.Framework.Assert.AreEqual("", Me.editorTester.GetLineText(8))
        NUnit.Framework.Assert.AreEqual("report  zag_test0.", Me.editorTester.GetLineText(12))

        'restore original text
        Me.editorTester.Undo(undoPosition)
        'check that restore did work - the last undone cr/lf 
        NUnit.Framework.Assert.AreEqual("report  zag_test0.", Me.editorTester.GetLineText(8))

    End Sub

End Class
End Namespace
