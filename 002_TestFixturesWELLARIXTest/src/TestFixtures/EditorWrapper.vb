' Drives a GUI scripting engine, obtained from the running logon process, to open programs in a
' remote source editor and fill them with test content taken from resource byte arrays. The shared
' constructor fetches the engine once. GetInstance builds a single wrapper, which either opens a
' fresh connection (waiting for login, opening the editor and loading the initial program) or
' reuses the first existing connection's first session. The public Initialise methods then reset
' the editor to a known program before a test, and all of them work through the one session held
' in mGuiSession.
Imports TestFixtures.WELLARIX.Test
Imports System.Threading
Imports NUnit.Framework
Imports System.Resources

Namespace Global.TestFixtures
Public Class EditorWrapper
    Public Const ecUnassigned = -1
    Public Const ecTextAsTyped = 0
    Public Const ecTextLower = 1
    Public Const ecTextUpper = 2
    Public Const ecKeywordUpper = 3
    Public Const ecKeywordLower = 4

    Private Const initialProgName = "ZAG_TEST0"
    Private Const activeProgName = "ZAG_ACTIVE"
    Private Const blockProgName = "ZAG_BLOCK_TEST"
    Private Const complProgName = "cocoinsert"
    Private Const editorName = "/nse38"

    ''' <summary>
    ''' Set only by the shared constructor, so it is available before any instance constructor reads
    ''' its Connections.
    ''' </summary>
    Private Shared msGuiApplication As Object
    Private Shared msEditorWrapperInstance As EditorWrapper

    ''' <summary>
    ''' Every findById call goes through this session, so all methods act on whatever screen it
    ''' currently shows.
    ''' </summary>
    Private mGuiSession As Object

    Private fileLoaded As Boolean = False
    ''' <summary>
    ''' Name of the last program loaded through LoadFromByteArray. It starts as Nothing, which
    ''' compares equal to an empty string, so the first load always differs and is saved.
    ''' </summary>
    Private programName As String

    ''' <summary>
    ''' Failures are logged and thrown on, so the first use of the class fails with their cause.
    ''' </summary>
    Shared Sub New()
        Dim wmgr As Object

        Try
            wmgr = GetObject("SAPGUI")
        Catch e As Exception
            Console.Error.WriteLine(e.ToString())
            Console.Error.WriteLine("Could not connect to SAPlogon process. Did you start it?")
            Throw
        End Try
        Try
            msGuiApplication = wmgr.GetScriptingEngine()
        Catch e As Exception
            Console.Error.WriteLine(e.ToString())
            Console.Error.WriteLine("Could not access GuiApplication. Maybe Scripting is disabled?")
            Throw
        End Try
    End Sub

    Public Shared Function GetInstance() As EditorWrapper
        ' The first call runs the instance constructor and its connection setup; later calls
        ' return that same object.
        If msEditorWrapperInstance Is Nothing Then
            msEditorWrapperInstance = New EditorWrapper
        End If
        Return msEditorWrapperInstance
    End Function

    Private Sub New()
        Dim newCon As Object
        ' Program setup happens only for a newly opened connection; a reused connection keeps
        ' whatever screen and program it already shows.
        If msGuiApplication.Connections.Count < 1 Then
            Try
                newCon = msGuiApplication.OpenConnection("B20 [PUBLIC]")
            Catch e As Exception
                Console.Error.WriteLine(e.ToString())
                Console.Error.WriteLine("Could not create connection. Check if Saplogon 'B20 [PUBLIC]' entry exists")
                Throw
            End Try
            mGuiSession = newCon.Children(0)
            ' Blocks, polling every 500 ms, until the session reports a user name, meaning a login
            ' has finished.
            While (mGuiSession.Info.User = "")
                Thread.Sleep(500)
            End While
            mGuiSession.findById("wnd[0]/tbar[0]/okcd").Text = editorName
            mGuiSession.findById("wnd[0]/tbar[0]/btn[0]").press()
            ' Must run before LoadFromByteArray, so that the editor control path it looks up
            ' belongs to the opened program.
            CreateEditorSession(initialProgName, False, My.Resources.zag_test_active)
            LoadFromByteArray(initialProgName, My.Resources.zag_test0)
        Else
            newCon = msGuiApplication.Connections(0)
            mGuiSession = newCon.Children(0)
        End If
    End Sub

    Private Sub CreateNewABAPProgram(ByVal progName As String)
        mGuiSession.findById("wnd[0]/usr/ctxtRS38M-PROGRAMM").text = progName
        mGuiSession.findById("wnd[0]/usr/btnNEW").press()
        mGuiSession.findById("wnd[1]/tbar[0]/btn[0]").press()
        mGuiSession.findById("wnd[1]/usr/txtRS38M-REPTI").text = "Test program"
        ' Each combo box receives focus before its key is set.
        mGuiSession.findById("wnd[1]/usr/cmbTRDIR-SUBC").setFocus()
        mGuiSession.findById("wnd[1]/usr/cmbTRDIR-SUBC").key = "M"
        mGuiSession.findById("wnd[1]/usr/cmbTRDIR-RSTAT").setFocus()
        mGuiSession.findById("wnd[1]/usr/cmbTRDIR-RSTAT").key = "T"
        mGuiSession.findById("wnd[1]/usr/cmbRSAHD-APPL").setFocus()
        mGuiSession.findById("wnd[1]/usr/cmbRSAHD-APPL").key = "R"
        ' Enter the attributes;
        mGuiSession.findById("wnd[1]/tbar[0]/btn[0]").press()
        ' go back to main window
        mGuiSession.findById("wnd[2]/tbar[0]/btn[7]").press()
    End Sub

    Private Function CreateEditorSession(ByVal progName As String, ByVal ro As Boolean, ByVal fileResource As Byte()) As Boolean
        Dim result As Boolean = False
        ' Transfer program name.
        mGuiSession.findById("wnd[0]/usr/ctxtRS38M-PROGRAMM").Text = progName
        If (ro) Then
            mGuiSession.findById("wnd[0]/usr/btnSHOP").press()
        Else
            mGuiSession.findById("wnd[0]/usr/btnCHAP").press()
        End If
        Try
            ' A missing source field throws, and that is treated like a mismatch. For example, if
            ' the field reads ZAG_ACTIVE for progName ZAG_ACTIVE, the result is True and nothing
            ' is created; otherwise a new program is created and False is returned.
            If progName = mGuiSession.findById("wnd[0]/usr/txtSOURCE_ID").Text Then
                result = True
            End If
        Catch
            result = False
        End Try
        If result = False Then
            CreateNewABAPProgram(progName)
        End If

        Return result
    End Function

    Private Sub ActivateCurrentSession()
        Dim sapSession = mGuiSession
        sapSession.findById("wnd[0]/mbar/menu[0]/menu[8]").select()
        sapSession.findById("wnd[1]/tbar[0]/btn[0]").press()
        sapSession.findById("wnd[0]/tbar[1]/btn[25]").press()
    End Sub

    Private Sub LoadFromByteArray(ByVal progName As String, ByVal fileResource As Byte())
        Dim editorControl As Object
        editorControl = GetEditorControl()
        editorControl.LoadFromByteArray(fileResource)
        ' Saves only when the program name changes. ReinitialiseSession reloads ZAG_TEST0 after
        ' the constructor has already recorded that name, so it replaces the editor text without
        ' saving.
        If progName <> programName Then
            programName = progName
            SaveToBackend()
        End If
    End Sub

    Public Function GetEditorControl() As Object
        Return mGuiSession.findById("wnd[0]/usr/cntlEDITOR/shellcont/shell")
    End Function

    Public Function GetWorkingPane() As Object
        Return mGuiSession.findById("wnd[0]")
    End Function

    Public Sub SaveToBackend()
        mGuiSession.findById("wnd[0]/tbar[0]/btn[11]").press()
    End Sub

    Public Sub InitialiseInactiveSession()
        mGuiSession.findById("wnd[0]/tbar[0]/btn[15]").press()
        Try
            ' The popup may not appear, so a failed lookup is ignored and the steps carry on.
            mGuiSession.findById("wnd[1]/usr/btnSPOP-OPTION2").press()
        Catch
            ' just in case of pop up not present;

        End Try
        mGuiSession.findById("wnd[0]/usr/ctxtRS38M-PROGRAMM").Text = initialProgName
        ' Reopens the initial program through the same change-mode button that CreateEditorSession
        ' uses when ro is False.
        mGuiSession.findById("wnd[0]/usr/btnCHAP").press()
    End Sub

    Public Sub ReinitialiseSession()
        LoadFromByteArray(initialProgName, My.Resources.zag_test0)
    End Sub

    Public Sub InitialiseActiveSession()
        mGuiSession.findById("wnd[0]/tbar[0]/btn[15]").press()
        Try
            mGuiSession.findById("wnd[1]/usr/btnSPOP-OPTION2").press()
        Catch
            ' just in case of pop up not present;
        End Try
        ' An existing program is only opened for display. A newly created one (False) is filled
        ' with content, saved because its name is new, and then activated.
        If Not CreateEditorSession(activeProgName, True, My.Resources.zag_test_active) Then
            LoadFromByteArray(activeProgName, My.Resources.zag_test_active)
            ActivateCurrentSession()
        End If
    End Sub

    Public Sub InitialisePartialBlockSession()
        LoadFromByteArray(blockProgName, My.Resources.incomplete_structures)
    End Sub

    Public Sub InitialiseCodeCompletionSession()
        LoadFromByteArray(complProgName, My.Resources.code_completion_insert)
    End Sub
End Class
End Namespace
