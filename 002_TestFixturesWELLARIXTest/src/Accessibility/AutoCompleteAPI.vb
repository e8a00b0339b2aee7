' An NUnit fixture that drives one shared editor control to check its auto-complete API: open
' state, entry count, selection, entry text, bold flags, icon types, tooltips and toolbar buttons.
' The editor is fetched once per fixture. Each test records the undo position before it starts and
' reverts to it afterwards, so every test begins from the same document. Most tests insert a
' prefix at a line start, put the caret after it and open the list explicitly before querying.
' Expected counts, texts and positions depend on the text at those lines.
Imports System.Threading
Imports NUnit.Framework
Imports TestFixtures.WELLARIX.Test.Util

Namespace Accessibility
<TestFixture()> _
Public Class AutoCompleteAPI
    ''' <summary>
    ''' Typed As Object, so every call is late bound and resolved only at run time. Spellings like
    ''' GetAutoCompleteEntrycount and SetSelectionPosInline still resolve because VB late binding
    ''' ignores case.
    ''' </summary>
    Dim editorTester As Object
    Dim wrapper As EditorWrapper
    ''' <summary>
    ''' Set in Init and restored in DeInit. AutoCompleteGetToolTipFromIndexAPI also reverts to it
    ''' between its scenarios.
    ''' </summary>
    Dim UndoPosition As Integer

    <TestFixtureSetUp()> _
    Public Sub FixtureInit()
        wrapper = EditorWrapper.GetInstance
        editorTester = wrapper.GetEditorControl
    End Sub

    <SetUp()> _
    Public Sub Init()
        ' Captured before any edit, so the teardown Undo removes every insertion the test makes.
        UndoPosition = editorTester.GetUndoPosition
        editorTester.SetSelectionPosInLine(1, 1) 'Clear selection after last test (*1)
    End Sub

    <TearDown()> _
    Public Sub DeInit()
        editorTester.Undo(UndoPosition)
    End Sub

    <Test()> Public Sub IsAutoCompleteOpenAPI()
        Dim boo As Boolean
        ' Typing and deleting "d" without calling AutoComplete is expected to leave the list
        ' closed. The second half opens it explicitly.
        editorTester.SetSelectionPosInLine(19, 1)
        editorTester.InsertText("d", 19, 1)
        editorTester.SetSelectionPosInLine(19, 2)
        editorTester.DeleteBack
        boo = editorTester.IsAutoCompleteOpen
        Assert.IsFalse(boo)

        editorTester.SetSelectionPosInLine(19, 1)
        editorTester.InsertText("d", 19, 1)
        editorTester.SetSelectionPosInLine(19, 2)
        editorTester.AutoComplete
        boo = editorTester.IsAutoCompleteOpen
        Assert.IsTrue(boo)
    End Sub

    <Test()> Public Sub GetAutoCompleteEntryCountAPI()
        Dim num As Integer
        editorTester.SetSelectionPosInLine(19, 1)
        editorTester.InsertText("d", 19, 1)
        editorTester.SetSelectionPosInLine(19, 2)
        editorTester.AutoComplete
        num = editorTester.GetAutoCompleteEntryCount
        Assert.AreEqual(19, num)
    End Sub

    <Test()> Public Sub GetSelectedAutoCompleteAPI()
        Dim num As Integer
        editorTester.SetSelectionPosInLine(19, 1)
        editorTester.InsertText("d", 19, 1)
        editorTester.SetSelectionPosInLine(19, 2)
        editorTester.AutoComplete
        editorTester.SetSelectedAutoComplete(2)
        num = editorTester.GetSelectedAutoComplete
        ' Reading the selection back must return the index just set.
        Assert.AreEqual(2, num)
    End Sub

    <Test()> Public Sub GetAutoCompleteEntryTextAPI()
        Dim str As String
        editorTester.SetSelectionPosInLine(19, 1)
        editorTester.InsertText("d", 19, 1)
        editorTester.SetSelectionPosInLine(19, 2)
        editorTester.AutoComplete
        str = editorTester.GetAutoCompleteEntryText(0)
        ' With prefix "d", "DATA" is expected as entry 0.
        Assert.AreEqual("DATA", str)
    End Sub

    <Test()> Public Sub IsAutoCompleteEntryBoldAPI()
        editorTester.SetSelectionPosInLine(344, 1)
        editorTester.InsertText("d", 344, 1)
        editorTester.SetSelectionPosInLine(344, 2)
        editorTester.AutoComplete

        Assert.IsTrue(editorTester.IsAutoCompleteEntryBold(0))
        Assert.IsTrue(editorTester.IsAutoCompleteEntryBold(1))
        Assert.IsTrue(editorTester.IsAutoCompleteEntryBold(2))
        Assert.IsTrue(editorTester.IsAutoCompleteEntryBold(3))

        Assert.IsFalse(editorTester.IsAutoCompleteEntryBold(editorTester.GetAutoCompleteEntrycount - 1))
    End Sub

    <Test()> Public Sub AutoCompleteToolTipTextAPI()
        Dim delay As Integer
        Dim str1 As String
        Dim str2 As String

        editorTester.SetSelectionPosInLine(19, 1)
        editorTester.InsertText("d", 19, 1)
        editorTester.SetSelectionPosInLine(19, 2)
        editorTester.AutoComplete

        ' Waits twice the configured tooltip delay, then polls for as long again until the
        ' tooltip is visible.
        delay = editorTester.GetAutoCompleteToolTipDelay * 2
        ' For example, a 500 ms tooltip delay gives 1000 ms here, then at most 10 polls of 100 ms
        ' each. The loop body runs at least once even if the tooltip is already shown.
        Thread.Sleep(delay)
        Do
            Thread.Sleep(100)
            delay -= 100
        Loop While Not editorTester.IsAutoCompleteToolTipVisible AndAlso delay > 0

        str1 = editorTester.GetCurrentToolTipText
        str2 = "ABAP Keyword: DATA"

        ' The tooltip must begin with the keyword header and carry further text after it.
        Assert.AreEqual(str2, Left(str1, Len(str2)))
        Assert.Greater(Len(str1), Len(str2))
    End Sub

    <Test()> Public Sub AutoCompleteIconTypeAPI()
        Dim test As String
        editorTester.SetSelectionPosInLine(341, 25)
        editorTester.AutoComplete

        test = editorTester.GetAutoCompleteIconType(0)
        Assert.AreEqual("Method", test)

        test = editorTester.GetAutoCompleteIconType(4)
        Assert.AreEqual("Variable", test)

        test = editorTester.GetAutoCompleteSubIconType(4)
        Assert.AreEqual("Public", test)
    End Sub

    <Test()> Public Sub AutoCompleteBoldButtonInitState()
        Dim fileCopy As String
        Try
            ' The embedded settings go through a temporary file that is deleted once loaded.
            ' Finally restores the defaults even when an assertion fails, so later tests are
            ' unaffected.
            fileCopy = Util.ByteArrayToTempFile(My.Resources.settings)
            editorTester.LoadSettingsFromFile(fileCopy)
            System.IO.File.Delete(fileCopy)

            editorTester.SetSelectionPosInLine(341, 25)
            editorTester.AutoComplete
            Assert.IsFalse(editorTester.IsAutoCompleteToolbarButtonPressed(0))
            Assert.IsTrue(editorTester.IsAutoCompleteEntryBold(4))
        Finally
            editorTester.LoadDefaultSettingsFile
        End Try

        ' After the defaults are restored, the same position gives the opposite button and bold
        ' state.
        editorTester.SetSelectionPosInLine(341, 25)
        editorTester.AutoComplete
        Assert.IsTrue(editorTester.IsAutoCompleteToolbarButtonPressed(0))
        Assert.IsFalse(editorTester.IsAutoCompleteEntryBold(4))
    End Sub

    <Test()> Public Sub AutoCompleteGetToolTipFromIndexAPI()
        Dim test As String

        editorTester.SetSelectionPosInline(344, 1)
        editorTester.AutoComplete
        test = ""
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(0))

        editorTester.Undo(UndoPosition)
        editorTester.SetSelectionPosInLine(344, 1)
        editorTester.InsertText("editor->", 344, 1)
        editorTester.SetSelectionPosInLine(344, 9)
        editorTester.AutoComplete
        test = "Bold"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(0))
        test = "Public"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(1))
        test = "Class"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(2))
        test = "Variable"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(3))
        test = "Method"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(4))

        ' Sends Enter to the open list before the document is reverted.
        editorTester.MockCharPress(Asc(ControlChars.Cr))

        editorTester.Undo(UndoPosition)
        editorTester.SetSelectionPosInLine(336, 30)
        editorTester.InsertText("->", 336, 30)
        editorTester.SetSelectionPosInLine(336, 32)
        editorTester.AutoComplete
        test = "Bold"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(0))
        test = "Public"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(1))
        test = "Class"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(2))
        test = "Variable"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(3))
        test = "Constant"
        Assert.AreEqual(test, editorTester.GetAutoCompleteToolbarButtonToolTip(4))
    End Sub

    <Test()> Public Sub IsAutoCompleteToolbarButtonPressedAPI()
        editorTester.SetSelectionPosInLine(344, 1)
        editorTester.InsertText("editor->", 344, 1)
        editorTester.SetSelectionPosInLine(344, 9)
        editorTester.AutoComplete
        Assert.IsTrue(editorTester.IsAutoCompleteToolbarButtonPressed(0))

        ' Sends Enter to the open list. Reverting the document is left to DeInit.
        editorTester.MockCharPress(Asc(ControlChars.Cr))
        'Don't Undo. or will get unwanted windows messages!!!
    End Sub

End Class
End Namespace
