' NUnit tests check how an editor control treats line endings when content is loaded and saved
' through SaveToBackendMock. One editor instance is fetched once per fixture and shared by every
' test. SetUp records the undo position before each test, and TearDown rolls back to it and then
' reloads zag_test0, so each test starts from the same content.
Imports NUnit.Framework
Imports System.Threading

Namespace Streams


<TestFixture()> _
Public Class LineEndTest
   ''' <summary>
   ''' Declared as Object, so every member call below is late-bound and resolved at run time.
   ''' </summary>
   Private editorTester As Object
   Private UndoPosition As Integer

   <TestFixtureSetUp()> _
   Public Sub FixtureInit()
      editorTester = EditorWrapper.GetInstance.GetEditorControl()
   End Sub

   <SetUp()> _
   Public Sub Init()
      UndoPosition = editorTester.GetUndoPosition()
   End Sub

   <TearDown()> _
   Public Sub DeInit()
      ' Undo runs before the reload, so the reload of zag_test0 is what each following test starts
      ' from.
      editorTester.Undo(UndoPosition)
      editorTester.LoadFromByteArray(My.Resources.zag_test0)
   End Sub

   <Test()> _
   Public Sub SaveToBackendMockR3()
      Dim backupdata As Object

      editorTester.LoadFromByteArray(My.Resources.rogue_new_line)

      editorTester.SaveToBackendMock()
      ' Only the first three elements of the bytes read back between these two offsets are
      ' asserted.
      backupdata = editorTester.ReadBytesFromMockStream(&HD7, &HDC)

      Assert.AreEqual(80, backupdata(0))
      Assert.AreEqual(13, backupdata(1))
      Assert.AreEqual(42, backupdata(2))

   End Sub

   <Test()> _
   Public Sub LoadRogueNewLine()
      Dim index As Integer

      editorTester.LoadFromByteArray(My.Resources.rogue_new_line)
      
      editorTester.SetSelectionPosInLine(1, 1)
      editorTester.MoveCursorLineDown()
      Thread.Sleep(500)
      editorTester.MoveCursorLineDown()
      Thread.Sleep(500)
      editorTester.MoveCursorLineDown()
      Thread.Sleep(500)
      editorTester.MoveCursorLineDown()
      Thread.Sleep(500)
      editorTester.MoveCursorLineDown()
      Thread.Sleep(500)
      editorTester.MoveCursorLineDown()
      Thread.Sleep(500)
      
      ' The asserted line is wherever the cursor ends up, so the result depends on how the loaded
      ' line breaks are counted.
      index = editorTester.GetCursorLinePosition
      
      Assert.AreEqual("*""     VALUE(IV_LGPLA) TYPE  LGPLA", editorTester.GetLineText(index))
   End Sub

   <Test()> _
   Public Sub SaveToBackendMockHardBreak()
      
      editorTester.LoadFromByteArray(My.Resources.hardbreak_test)
      
      editorTester.SaveToBackendMock()

      editorTester.SelectRange(1,1,1,260)
      
      Assert.AreEqual("*&---------------------------------------------------------------------**& Module Pool       ", editorTester.GetSelectedText)
      
      editorTester.SelectRange(2,1,2,260)
      
      Assert.AreEqual("ZAG_TEST0*&*&---------------------------------------------------------------------**&*&*&---------------------------------------------------------------------*report  zag_test.*&-------------------------------------------------------------**& Module ", _
      editorTester.GetSelectedText)
      
      editorTester.SelectRange(3,1,3,260)
      
      Assert.AreEqual("Pool       ZAG_TEST0*&", _
      editorTester.GetSelectedText)
      
   End Sub

End Class


End Namespace

Namespace My
End Namespace
