' Drives a shared editor control through NUnit to check two things: that collapsing and expanding
' structure blocks changes where the cursor lands when it moves down, and that accepting an
' auto-complete suggestion keeps the cursor on its line. The fixture setup takes the control from
' the EditorWrapper singleton, reinitialises the session and saves the cursor line and top line,
' which teardown puts back. Every test uses the same control, so fold state and text left by one
' test can affect the next. After each toggle a sleep gives the control time to update before
' positions are read.
Imports Microsoft.VisualBasic
Imports System
Imports System.Threading
Imports System.Windows.Forms
Imports NUnit.Framework

Namespace StructureBlock
<TestFixture()> _
Public Class StructureBlockTest

    ''' <summary>
    ''' Declared without a type, so every call on it is late bound and resolved at run time.
    ''' </summary>
    Dim editorTester
    Dim restoreCursorLine As Integer
    Dim restoreTopLine As Integer
    
    <TestFixtureSetUp()> _
    Public Sub FixtureInit()
        editorTester = EditorWrapper.GetInstance().GetEditorControl()
        EditorWrapper.GetInstance().ReinitialiseSession()
        ' These positions are read after the session is reinitialised, so teardown returns to the
        ' state the fixture started from.
        restoreCursorLine = editorTester.GetCursorLinePosition()
        restoreTopLine = editorTester.GetFirstVisibleLine()
    End Sub

    <TestFixtureTearDown()> _
    Public Sub FixtureDeInit()
        ' Scrolls first and then places the cursor in column 1 of the saved line, so both the view
        ' and the cursor position are restored.
        editorTester.ScrollToLine(restoreTopLine)
        editorTester.SetSelectionPosInLine(restoreCursorLine, 1)
    End Sub

    <Test()> _
    Public Sub ToggleOuterBlock()
        Dim line As Integer
        Dim actual As Object
        Dim expected As String
        ' Check at position 25
        editorTester.SetSelectionPosInLine(25, 1)
        line = editorTester.GetCursorLinePosition()
        expected = "class cl_abap_editor definition inheriting from cl_gui_control."
        actual = editorTester.GetLineText(line)
        Assert.AreEqual(expected, actual)
        Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        line = editorTester.GetCursorLinePosition()
        expected = "  public section."
        actual = editorTester.GetLineText(line)
        Assert.AreEqual(expected, actual)
        editorTester.ToggleStructureBlock(25)
        Thread.Sleep(1000)
        ' Check at position 25
        editorTester.SetSelectionPosInLine(25, 1)
        line = editorTester.GetCursorLinePosition()
        expected = "class cl_abap_editor definition inheriting from cl_gui_control."
        actual = editorTester.GetLineText(line)
        Assert.AreEqual(expected, actual)
        Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        line = editorTester.GetCursorLinePosition()
        expected = ""
        actual = editorTester.GetLineText(line)
        Assert.AreEqual(expected, actual)
        Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        line = editorTester.GetCursorLinePosition()
        ' The line number is taken while the block is collapsed and its text is read after
        ' expanding, so the check finds the globals comment at the position reached past the fold.
        editorTester.ToggleStructureBlock(25)
        Thread.Sleep(1000)
        expected = "* Globals"
        actual = editorTester.GetLineText(line)
        Assert.AreEqual(expected, actual)
    End Sub


    <Test()> _
    Public Sub AutoCompleteAfterCollapsed()
        Dim line As Integer

        editorTester.ScrollToLine(1)

        editorTester.ToggleStructureBlock(1)
        Thread.Sleep(1000)
        editorTester.SetSelectionPosInLine(16, 5)
        editorTester.AutoComplete()
        editorTester.SetSelectedAutoComplete(0)
        editorTester.MockCharPress(Keys.Enter)
        line = editorTester.GetCursorLinePosition()
        ' Collapse again
        editorTester.ToggleStructureBlock(1)
        Thread.Sleep(1000)
        Assert.AreEqual(16, line)
    End Sub


    <Test()> _
    Public Sub AutoCompleteAfterExpanded()
        editorTester.ScrollToLine(1)

        ' Same steps as the collapsed case but with no toggle first, so the result is checked
        ' against the current fold state.
        editorTester.SetSelectionPosInLine(16, 5)
        editorTester.AutoComplete()
        editorTester.SetSelectedAutoComplete(0)
        editorTester.MockCharPress(Keys.Enter)
        Assert.AreEqual(16, editorTester.GetCursorLinePosition())
    End Sub

    <Test()> _
    Public Sub NestedBlocks()
        editorTester.ScrollToLine(360)
        'Expand
        editorTester.ToggleStructureBlock(360)
        Thread.Sleep(1000)
        editorTester.ScrollToLine(330)
        editorTester.ToggleStructureBlock(334)
        Thread.Sleep(1000)
        
        'Collapse again
        editorTester.ToggleStructureBlock(332)
        Thread.Sleep(1000)
        'Verify
        editorTester.SetSelectionPosInLine(332, 1)
        Thread.Sleep(100)
        editorTester.MoveCursorLineDown()

        Assert.AreEqual(423, editorTester.GetCursorLinePosition())
        'expand again
        editorTester.ToggleStructureBlock(332)
        Thread.Sleep(1000)
        editorTester.SetSelectionPosInLine(332, 1)
        Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        ' Two steps below 332 once it is expanded again. This line number is collapsed next and
        ' later used to read that line's text.
        Dim line As Integer = editorTester.GetCursorLinePosition()
        'collapse
        editorTester.ToggleStructureBlock(line)
        Thread.Sleep(1000)
        Dim actual As Object
        Dim expected As String

        editorTester.SetSelectionPosInLine(360, 1)
        expected = "    if user_marker_id >= min_user_marker_number. "" only if not predefined"
        Assert.AreEqual(expected, editorTester.GetLineText(360))
        Thread.Sleep(100)
        editorTester.MoveCursorLineDown()
        Dim nextLine As Integer = editorTester.GetCursorLinePosition()
        ' Reaching 390 in one step from 360 shows the block at 360 is still collapsed and hides
        ' 361 to 389.
        Assert.AreEqual(390, nextLine)

        ' do not react if cursor is inside the block
        editorTester.SetSelectionPosInLine(360, 1)
        editorTester.ToggleStructureBlock(360)
        Thread.Sleep(100)
        Thread.Sleep(1000)
        editorTester.MoveCursorLineDown()
        ' The line below 360 is captured after the toggle, and its text must be the xpm_tab
        ' declaration.
        Dim line_end As Integer = editorTester.GetCursorLinePosition()
        editorTester.MoveCursorLineUp()
        'verify
        expected = "  if container_1 is initial."
        actual = editorTester.GetLineText(line)
        Assert.AreEqual(expected, actual)

        expected = "      data xpm_tab type xpm_type."
        actual = editorTester.GetLineText(line_end)
        Assert.AreEqual(expected, actual)
    End Sub

End Class
End Namespace
