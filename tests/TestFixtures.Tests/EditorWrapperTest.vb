''' <summary>
''' EditorWrapper's session set-up through the stand-ins in stubs/sapgui. All tests share the one
''' session that GetInstance opens, as the fixtures do.
''' </summary>
<TestFixture()> _
Public Class EditorWrapperTest

    <Test()> Public Sub GetInstanceLoadsAndSavesZagTest0()
        Dim editor As Object = EditorWrapper.GetInstance().GetEditorControl()
        Assert.AreEqual("report  zag_test0.", editor.GetLineText(8))
        Assert.AreEqual(1709, editor.GetLineCount())
        Assert.IsFalse(editor.IsModified(), "the loaded sample is saved as ZAG_TEST0")
    End Sub

    <Test()> Public Sub InitialiseActiveSessionCreatesThenReusesActiveProgram()
        Dim wrapper As EditorWrapper = EditorWrapper.GetInstance()
        wrapper.InitialiseActiveSession()
        Dim editor As Object = wrapper.GetEditorControl()
        Assert.AreEqual("counter = counter + 1.", editor.GetLineText(12))
        ' Only an activated program takes breakpoints.
        editor.SetBreakpoint(12)
        Assert.IsTrue(editor.IsBreakpointSet(12))

        wrapper.InitialiseInactiveSession()
        wrapper.InitialiseActiveSession()
        ' The second time the existing program opens for display, as it stands.
        Assert.AreEqual("counter = counter + 1.", editor.GetLineText(12))
        editor.InsertText("x", 12, 1)
        Assert.AreEqual("counter = counter + 1.", editor.GetLineText(12))
        editor.SetBreakpoint(12)
        Assert.IsTrue(editor.IsBreakpointSet(12))
        wrapper.InitialiseInactiveSession()
    End Sub

    <Test()> Public Sub InitialiseInactiveSessionReturnsToZagTest0()
        Dim wrapper As EditorWrapper = EditorWrapper.GetInstance()
        Dim editor As Object = wrapper.GetEditorControl()
        ' An unsaved edit makes leaving ask; the wrapper answers "no", so the edit is dropped.
        editor.InsertText("*", 9, 1)
        wrapper.InitialiseActiveSession()
        wrapper.InitialiseInactiveSession()
        Assert.AreEqual("report  zag_test0.", editor.GetLineText(8))
        Assert.AreEqual("", editor.GetLineText(9))
        ' ZAG_TEST0 opens for change and takes no breakpoints until it is activated.
        editor.SetBreakpoint(8)
        Assert.IsFalse(editor.IsBreakpointSet(8))
        editor.InsertText("*", 9, 1)
        Assert.AreEqual("*", editor.GetLineText(9))
        editor.Undo(0)
    End Sub

End Class
