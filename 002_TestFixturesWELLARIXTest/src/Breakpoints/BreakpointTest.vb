Imports NUnit.Framework

Namespace Breakpoints
<TestFixture()> _
Public Class BreakpointTest

    ''' <summary>
    ''' Declared without a type, so it is Object and its calls are late-bound.
    ''' </summary>
    Private editorTester
    Const initialLine As Integer = 420
    Private restoreLine As Integer

    <TestFixtureSetUp()> _
    Public Sub FixtureInit()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
        restoreLine = editorTester.GetCursorLinePosition()
    End Sub

    <SetUp()> _
    Public Sub Init()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
        editorTester.RemoveAllBreakpoints()
        editorTester.SetSelectionPosInLine( initialLine, 1 )
    End Sub

    <TearDown()> _
    Public Sub DeInit()
        editorTester.RemoveAllBreakpoints()
        editorTester.SetSelectionPosInLine( restoreLine, 1 )
    End Sub

    <Test()> _
    Public Sub ValidBreakpoint()
        EditorWrapper.GetInstance().InitialiseActiveSession()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
        editorTester.SetBreakpoint(12)
        Assert.IsTrue( editorTester.IsBreakpointSet(12) )
        EditorWrapper.GetInstance().InitialiseInactiveSession()
    End Sub

    <Test()> _
    Public Sub InvalidBreakpoint()
        editorTester.SetBreakpoint(20)
        Assert.IsFalse( editorTester.IsBreakpointSet(20) )
    End Sub

    <Test()> _
    Public Sub ToggleBreakpoint()
        EditorWrapper.GetInstance().InitialiseActiveSession()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
        editorTester.SetBreakpoint(12)
        Assert.IsTrue( editorTester.IsBreakpointSet(12) )
        editorTester.RemoveBreakpoint(12)
        Assert.IsFalse( editorTester.IsBreakpointSet(12) )
        EditorWrapper.GetInstance().InitialiseInactiveSession()
    End Sub

End Class
End Namespace
