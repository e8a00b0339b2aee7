' Checks that each case-correction text resource, applied to the shared editor control through
' SetCaseCorrectionFromString, reads back as the matching EditorWrapper constant. The fixture
' fetches the editor control once. Before each test it saves the current setting, and after each
' test it restores it, so tests cannot change the control's state for each other.
Imports TestFixtures.WELLARIX.Test.Framework

Namespace Settings
<NUnit.Framework.TestFixture()> _
Public Class CaseCorrectionSettingTest
	''' <summary>
	''' Declared as Object, so every call on it binds late and is resolved only at run time.
	''' </summary>
	Private editorTester As Object
	''' <summary>
	''' Setting saved before each test and read only by DeInit to restore it.
	''' </summary>
	Private caseCorrection As Integer
	Private initialDirectory As String

	<NUnit.Framework.TestFixtureSetUp()> _
	Public Sub FixtureInit()
		editorTester = EditorWrapper.GetInstance.GetEditorControl
	End Sub

	<NUnit.Framework.SetUp()> _
	Public Sub Init()
		caseCorrection = editorTester.GetCaseCorrection()
	End Sub

	<NUnit.Framework.TearDown()> _
	Public Sub DeInit()
		' NUnit runs TearDown even when an assertion fails, so the saved setting is restored after
		' every test.
		editorTester.SetCaseCorrection(caseCorrection)
	End Sub

	<NUnit.Framework.Test()> _
	Public Sub UnassignedCaseSetting()
		' Sets the value from a text resource, then reads it back as an integer, so the test
		' checks the string-to-constant mapping.
		editorTester.SetCaseCorrectionFromString(My.Resources.unassigned)
		Dim realcaseCorrection As Integer = editorTester.GetCaseCorrection
		NUnit.Framework.Assert.AreEqual(EditorWrapper.ecUnassigned, realcaseCorrection)
	End Sub

	<NUnit.Framework.Test()> _
	Public Sub TextLowerCaseSetting()
		editorTester.SetCaseCorrectionFromString(My.Resources.text_lower)
		Dim realcaseCorrection As Integer = editorTester.GetCaseCorrection
		NUnit.Framework.Assert.AreEqual(EditorWrapper.ecTextLower, realcaseCorrection)
	End Sub

	<NUnit.Framework.Test()> _
	Public Sub TextUpperCaseSetting()
		editorTester.SetCaseCorrectionFromString(My.Resources.text_upper)
		Dim realcaseCorrection As Integer = editorTester.GetCaseCorrection
		NUnit.Framework.Assert.AreEqual(EditorWrapper.ecTextUpper, realcaseCorrection)
	End Sub

	<NUnit.Framework.Test()> _
	Public Sub KeywordLowerCaseSetting()
		editorTester.SetCaseCorrectionFromString(My.Resources.keyword_lower)
		Dim realcaseCorrection As Integer = editorTester.GetCaseCorrection
		NUnit.Framework.Assert.AreEqual(EditorWrapper.ecKeywordLower, realcaseCorrection)
	End Sub

	<NUnit.Framework.Test()> _
	Public Sub KeywordUpperCaseSetting()
		editorTester.SetCaseCorrectionFromString(My.Resources.keyword_upper)
		Dim realcaseCorrection As Integer = editorTester.GetCaseCorrection
		NUnit.Framework.Assert.AreEqual(EditorWrapper.ecKeywordUpper, realcaseCorrection)
	End Sub

	<NUnit.Framework.Test()> _
	Public Sub AsTypedCaseSetting()
		editorTester.SetCaseCorrectionFromString(My.Resources.as_typed)
		Dim realcaseCorrection As Integer = editorTester.GetCaseCorrection
		NUnit.Framework.Assert.AreEqual(EditorWrapper.ecTextAsTyped, realcaseCorrection)
	End Sub
End Class
End Namespace
