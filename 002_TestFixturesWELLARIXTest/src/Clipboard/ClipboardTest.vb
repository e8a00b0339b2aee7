' Drives a shared editor control through copy, paste and clipboard-ring operations. It checks the
' resulting document lines, the bytes the editor saves, and the HTML and RTF formats that copying
' places on the clipboard. Every test edits the same document, so setup records the undo position
' and teardown undoes back to it; this keeps line numbers such as 13–17 or 284 pointing at the
' same text for each test. Tests read a whole line by selecting from column 1 to a column past the
' line's end.
Imports System.IO
Imports NUnit.Framework

Namespace Clipboard
	<TestFixture> _
	Public Class ClipboardTest
		''' <summary>
		''' Late-bound control object whose members are resolved at run time.
		''' </summary>
		Dim editorTester
		Dim UndoPosition As Integer
		
		<TestFixtureSetUp()> _
		Public Sub FixtureInit()
			editorTester = EditorWrapper.GetInstance().GetEditorControl()
		End Sub
		
		<SetUp()> _
		Public Sub Init()
			editorTester = EditorWrapper.GetInstance().GetEditorControl()
			' Must be read before the test makes any edit, or DeInit would leave part of the
			' test's changes in the document.
			UndoPosition = editorTester.GetUndoPosition()
		End Sub
		
		<TearDown()> _
		Public Sub DeInit()
			editorTester.Undo(UndoPosition)
		End Sub
		
		<Test()> _
		Public Sub ClipboardRing()
			Dim i As Integer = 32
			
			Do While (i <= 43)
				editorTester.SelectRange(i, 1, i + 1, 1)
				editortester.ClipboardCopy()
				i = i + 1
			Loop
			' The asserts below find only the twelve copied lines, so text placed on the clipboard
			' this way must not become a ring entry.
			editorTester.InsertTextToClipboard("This text should not appear in clipboard ring")
			editorTester.SetSelectionPosInLine(1, 1)

			' Paste ring
			editorTester.ClipboardRingPaste(4)				'        error_cntl_init
			editorTester.ClipboardRingPaste(12)				'    methods constructor
			editorTester.ClipboardRingPaste(10)				'        shellstyle type i optional
			' Index 9 is pasted three times and yields three different lines, so a ring paste
			' changes which entry sits at a given index; the indices follow that shifting order,
			' not the copy order.
			editorTester.ClipboardRingPaste(9)				'        name type string optional
			editorTester.ClipboardRingPaste(11)				'        lifetime type i optional
			editorTester.ClipboardRingPaste(6)				'        gui_type_not_supported .
			editorTester.ClipboardRingPaste(7)				'        error_dp_create
			editorTester.ClipboardRingPaste(9)				'        error_cntl_create
			editorTester.ClipboardRingPaste(9)				'        error_cntl_link
			editorTester.ClipboardRingPaste(12)				'      importing
			editorTester.ClipboardRingPaste(11)				'      exceptions
			editorTester.ClipboardRingPaste(12)				'        parent type ref to cl_gui_container
			
			editorTester.SelectRange(1, 1, 1, 60)
			Assert.AreEqual("        error_cntl_init", editorTester.GetSelectedText())
			editorTester.SelectRange(2, 1, 2, 60)
			Assert.AreEqual("    methods constructor", editorTester.GetSelectedText())
			editorTester.SelectRange(3, 1, 3, 60)
			Assert.AreEqual("        shellstyle type i optional", editorTester.GetSelectedText())
			editorTester.SelectRange(4, 1, 4, 60)
			Assert.AreEqual("        name type string optional", editorTester.GetSelectedText())
			editorTester.SelectRange(5, 1, 5, 60)
			Assert.AreEqual("        lifetime type i optional", editorTester.GetSelectedText())
			editorTester.SelectRange(6, 1, 6, 60)
			Assert.AreEqual("        gui_type_not_supported .", editorTester.GetSelectedText())
			editorTester.SelectRange(7, 1, 7, 60)
			Assert.AreEqual("        error_dp_create", editorTester.GetSelectedText())
			editorTester.SelectRange(8, 1, 8, 60)
			Assert.AreEqual("        error_cntl_create", editorTester.GetSelectedText())
			editorTester.SelectRange(9, 1, 9, 60)
			Assert.AreEqual("        error_cntl_link", editorTester.GetSelectedText())
			editorTester.SelectRange(10, 1, 10, 60)
			Assert.AreEqual("      importing", editorTester.GetSelectedText())
			editorTester.SelectRange(11, 1, 11, 60)
			Assert.AreEqual("      exceptions", editorTester.GetSelectedText())
			editorTester.SelectRange(12, 1, 12, 60)
			Assert.AreEqual("        parent type ref to cl_gui_container", editorTester.GetSelectedText())
			
		End Sub

		''' <summary>
		''' Tagged so runs can include or exclude it by NUnit category; the CR and LF variants carry
		''' the same tag.
		''' </summary>
		<Test(), Category("UnstableTests")> _
		Public Sub CopyCRLF()
			Dim cString
			Dim orgString As String = "* First test line" & Chr(13) & Chr(10) & "* Second test line" _
					& Chr(13) & Chr(10) & "* Third line"
			editorTester.InsertTextToClipboard(orgString)
			editorTester.SelectAll()
			editorTester.DeleteSelection()
			editorTester.ClipboardPaste()
			editorTester.SelectRange(1,1,1,60)
			Assert.AreEqual("* First test line", editorTester.GetSelectedText())
			editorTester.SelectRange(2,1,2,60)
			Assert.AreEqual("* Second test line", editorTester.GetSelectedText())
			editorTester.SelectRange(3,1,3,60)
			Assert.AreEqual("* Third line", editorTester.GetSelectedText())
			
			editorTester.SaveToBackendMock()
			' "* First test line" has 17 characters, so its final 'e' (101) is at offset 16; after
			' it the read expects one CR (13) and the '*' (42) of the next line. "* Second test
			' line" fills indices 2–19, so its 'e' is at 19, again followed by CR and '*'. One
			' byte separates the lines, so a CRLF break is saved as a lone CR.
			cString = editorTester.ReadBytesFromMockStream(16	, 3 * 16)
			Assert.AreEqual(101, cString(0),	"Unexpected character at position 0")
			Assert.AreEqual(13, cString(1),		"Unexpected character at position 1")
			Assert.AreEqual(42, cString(2),		"Unexpected character at position 2")
			Assert.AreEqual(101, cString(19),	"Unexpected character at position 19")
			Assert.AreEqual(13, cString(20),	"Unexpected character at position 20")
			Assert.AreEqual(42, cString(21),	"Unexpected character at position 21")
		End Sub
		
		<Test(), Category("UnstableTests")> _
		Public Sub CopyCR()
			Dim cString
			Dim orgString As String = "* First test line" & Chr(13) & "* Second test line" _
					& Chr(13) & "* Third line" 
			editorTester.InsertTextToClipboard(orgString)
			editorTester.SelectAll()
			editorTester.DeleteSelection()
			editorTester.ClipboardPaste()
			editorTester.SelectRange(1,1,1,60)
			Assert.AreEqual("* First test line", editorTester.GetSelectedText())
			editorTester.SelectRange(2,1,2,60)
			Assert.AreEqual("* Second test line", editorTester.GetSelectedText())
			editorTester.SelectRange(3,1,3,60)
			Assert.AreEqual("* Third line", editorTester.GetSelectedText())
			editorTester.SaveToBackendMock()
			' Same expectations as the CRLF test: a lone CR break is saved as a single CR.
			cString = editorTester.ReadBytesFromMockStream(16	, 3 * 16)
			Assert.AreEqual(101, cString(0),	"Unexpected character at position 0")
			Assert.AreEqual(13, cString(1),		"Unexpected character at position 1")
			Assert.AreEqual(42, cString(2),		"Unexpected character at position 2")
			Assert.AreEqual(101, cString(19),	"Unexpected character at position 19")
			Assert.AreEqual(13, cString(20),	"Unexpected character at position 20")
			Assert.AreEqual(42, cString(21),	"Unexpected character at position 21")
		End Sub

		<Test(), Category("UnstableTests")> _
		Public Sub CopyLF()
			Dim cString
			Dim orgString As String = "* First test line" & Chr(10) & "* Second test line" _
					& Chr(10) & "* Third line" 
			editorTester.InsertTextToClipboard(orgString)
			editorTester.SelectAll()
			editorTester.DeleteSelection()
			editorTester.ClipboardPaste()
			editorTester.SelectRange(1,1,1,60)
			Assert.AreEqual("* First test line", editorTester.GetSelectedText())
			editorTester.SelectRange(2,1,2,60)
			Assert.AreEqual("* Second test line", editorTester.GetSelectedText())
			editorTester.SelectRange(3,1,3,60)
			Assert.AreEqual("* Third line", editorTester.GetSelectedText())
			editorTester.SaveToBackendMock()
			
			' LF-only breaks must also be saved as one CR (13), matching the CRLF and CR tests.
			cString = editorTester.ReadBytesFromMockStream(16	, 3 * 16)
			Assert.AreEqual(101, cString(0),	"Unexpected character at position 0")
			Assert.AreEqual(13, cString(1),		"Unexpected character at position 1")
			Assert.AreEqual(42, cString(2),		"Unexpected character at position 2")
			Assert.AreEqual(101, cString(19),	"Unexpected character at position 19")
			Assert.AreEqual(13, cString(20),	"Unexpected character at position 20")
			Assert.AreEqual(42, cString(21),	"Unexpected character at position 21")
		End Sub
		
		<Test()> _
		Public Sub CopyWideBlock()
			Dim e As Exception
			editorTester.SelectBlockRange(154, 7, 159, 60)
			editorTester.ClipboardCopy()
			editorTester.SetSelectionPosInLine(284, 1)
			' A paste failure is only written to standard error; the line checks below are what
			' fail the test.
			Try
				editorTester.ClipboardPaste()
			Catch e
				Console.Error.Write("Error : " & e.ToString())
			End Try
			
			editorTester.SelectRange(284, 1, 284, 90)
			Assert.AreEqual("importing", editorTester.GetSelectedText())
			editorTester.SelectRange(285, 1, 285, 90)
			Assert.AreEqual("  data type standard tableendclass.                    ""cl_abap_editor DEFINITION", editorTester.GetSelectedText())
			editorTester.SelectRange(286, 1, 286, 90)
			Assert.AreEqual("  size_bytes type i "" size of data's content in bytes", editorTester.GetSelectedText())
			editorTester.SelectRange(287, 1, 287, 90)
			Assert.AreEqual("exceptions* Globals", editorTester.GetSelectedText())
			editorTester.SelectRange(288, 1, 288, 90)
			Assert.AreEqual("  dp_invalid_parameter", editorTester.GetSelectedText())
			editorTester.SelectRange(289, 1, 289, 90)
			Assert.AreEqual("  dp_error_general."" Dynpro", editorTester.GetSelectedText())
		End Sub

		<Test()> _
		Public Sub HTMLPaste()
			Dim x as StringReader
			editorTester.SelectRange(13, 1, 17, 34)
			editorTester.ClipboardCopy()
			' The header of this HTML clipboard text gives byte offsets into the same text.
			x = New StringReader(editorTester.GetHTMLClipboardContents())
			Assert.AreEqual("Version:0.9", x.ReadLine())
			' With two-character line breaks the header lines take 13+20+18+24+22 = 97 characters,
			' giving StartHTML; "<html><body>" and its break add 14, giving StartFragment 111. Any
			' change to the header or markup shifts these fixed numbers.
			Assert.AreEqual("StartHTML:00000097", x.ReadLine())
			Assert.AreEqual("EndHTML:00000795", x.ReadLine())
			Assert.AreEqual("StartFragment:00000111", x.ReadLine())
			Assert.AreEqual("EndFragment:00000759", x.ReadLine())
			Assert.AreEqual("<html><body>", x.ReadLine())
			Assert.AreEqual("<!--StartFragment -->", x.ReadLine())
			Assert.AreEqual("<style type=""text/css"">", x.ReadLine())
			Assert.AreEqual("SPAN {", x.ReadLine())
			Assert.AreEqual("font-family: ""Courier New"";", x.ReadLine())
			Assert.AreEqual("font-size: 10pt;", x.ReadLine())
			Assert.AreEqual("color: #000000;", x.ReadLine())
			Assert.AreEqual("background: #FFFFFF;", x.ReadLine())
			Assert.AreEqual("}", x.ReadLine())
			' One class per highlighting style in the fragment: L1S31 for the line starting with
			' '*', L1S52 for words such as type and data, L1S32 for the literal 19.
			Assert.AreEqual(".L1S31 {", x.ReadLine())
			Assert.AreEqual("font-style: italic;", x.ReadLine())
			Assert.AreEqual("color: #808080;", x.ReadLine())
			Assert.AreEqual("}", x.ReadLine())
			Assert.AreEqual(".L1S32 {", x.ReadLine())
			Assert.AreEqual("color: #3399FF;", x.ReadLine())
			Assert.AreEqual("}", x.ReadLine())
			Assert.AreEqual(".L1S52 {", x.ReadLine())
			Assert.AreEqual("color: #0000FF;", x.ReadLine())
			Assert.AreEqual("}", x.ReadLine())
			Assert.AreEqual("</style>", x.ReadLine())
			' Spaces become &nbsp; and line breaks become <br>, so the five source lines,
			' including the empty one, stay in one outer span.
			Assert.AreEqual("<span><span class=""L1S31"">*TYPE-POOLS&nbsp;cntl.</span><br>", x.ReadLine())
			Assert.AreEqual("<span class=""L1S52"">type</span>-pools:&nbsp;abap.<br>", x.ReadLine())
			Assert.AreEqual("<br>", x.ReadLine())
			Assert.AreEqual("<span class=""L1S52"">data</span>&nbsp;xpm&nbsp;<span class=""L1S52"">type</span>&nbsp;string.<br>", x.ReadLine())
			Assert.AreEqual("<span class=""L1S52"">types</span>:&nbsp;xpm_line_type(<span class=""L1S32"">19</span>)&nbsp;<span class=""L1S52"">type</span>&nbsp;<span class=""L1S52"">c</span>.</span>", x.ReadLine())
			Assert.AreEqual("<!--EndFragment-->", x.ReadLine())
			Assert.AreEqual("</body>", x.ReadLine())
			Assert.AreEqual("</html>", x.ReadLine())
			Assert.IsNull(x.ReadLine())
		End Sub
		
		<Test()> _
		Public Sub RichTextPaste()
			Dim x as StringReader
			editorTester.SelectRange(13, 1, 17, 34)
			editorTester.ClipboardCopy()
			x = New StringReader(editorTester.GetRTFClipboardContents())
			' The color table holds a foreground and a background entry per style: gray (0) with
			' white (1), 0,0,255 (2) with white (3), and 51,153,255 (4) with white (5); \cfN and
			' \chcbpatN below pick from these pairs.
			Assert.AreEqual("{\rtf1\ansi\deff0\deftab720{\fonttbl{\f0\fnil\fcharset1 Courier New;}}" & _
    			"{\colortbl\red128\green128\blue128;\red255\green255\blue255;" & _
    			"\red0\green0\blue255;\red255\green255\blue255;\red51\green153\blue255;" & _
    			"\red255\green255\blue255;}\f0\fs20",x.ReadLine())
			' The '*' line uses the first pair and italic, matching the italic gray L1S31 style in
			' the HTML test.
			Assert.AreEqual("{\i \cf0\chcbpat1 *TYPE-POOLS cntl.}\line", x.ReadLine())
			Assert.AreEqual("{\cf2\chcbpat3 type}{-pools: abap.}\line", x.ReadLine())
			' An empty source line still yields an empty group and a \line break.
			Assert.AreEqual("{}\line", x.ReadLine())
			Assert.AreEqual("{\cf2\chcbpat3 data}{ xpm }{\cf2\chcbpat3 type}{ string.}\line", x.ReadLine())
			' The last line has no \line; its extra closing brace ends the document group opened
			' by the header.
			Assert.AreEqual("{\cf2\chcbpat3 types}{: xpm_line_type(}{\cf4\chcbpat5 19}{) }{\cf2\chcbpat3 type}{ }{\cf2\chcbpat3 c}{.}}", x.ReadLine())
			Assert.IsNull(x.ReadLine())
		End Sub
		
		<Test()> _
		Public Sub BlockAndLinePaste()
			' The block copy comes first and the stream copy of the same range second, so a plain
			' paste uses the stream copy while ring index 2 reaches the block.
			editorTester.SelectBlockRange(16, 6, 17, 80)
			editorTester.ClipboardCopy()
			editorTester.SelectRange(16, 6, 17, 80)
			editorTester.ClipboardCopy()
			editorTester.SetSelectionPosInLine(8, 19)
			editorTester.ClipboardPaste()
			
			editorTester.SelectRange(8, 1, 8, 100)
			Assert.AreEqual("report  zag_test0.xpm type string.", editorTester.GetSelectedText())
			
			editorTester.SelectRange(9, 1, 9, 100)
			Assert.AreEqual("types: xpm_line_type(19) type c.", editorTester.GetSelectedText())

			' Undo this big paste
			editorTester.Undo(-1)
			
			' Do Paste from ring
			editorTester.SetSelectionPosInLine(8, 19)
			editorTester.ClipboardRingPaste(2)
			
			editorTester.SelectRange(8, 1, 8, 100)
			Assert.AreEqual("report  zag_test0.xpm type string.", editorTester.GetSelectedText())
			
			editorTester.SelectRange(9, 1, 9, 100)
			Assert.AreEqual("                  : xpm_line_type(19) type c.", editorTester.GetSelectedText())
		End Sub
	End Class
End Namespace
