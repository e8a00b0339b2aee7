' Stand-in for the GUI scripting host (its application, connections, sessions and screens) and for
' the backend that keeps programs, which can't be had here. It covers the ABAP editor transaction
' as the fixtures' EditorWrapper drives it: the program entry screen, the popups for creating,
' leaving and activating, and the editor screen with its source editor control.
Namespace Global.SapGui
Public Class GuiApplication
    ''' <summary>The backend's programs by name, shared by every connection.</summary>
    Friend ReadOnly Programs As New Dictionary(Of String, AbapProgram)
    Public ReadOnly Property Connections As New List(Of Object)

    Public Function OpenConnection(ByVal description As String) As Object
        Dim connection As New GuiConnection(Me)
        Connections.Add(connection)
        Return connection
    End Function
End Class

Public Class GuiConnection
    Public ReadOnly Property Children As New List(Of Object)

    Friend Sub New(ByVal application As GuiApplication)
        Dim session As New GuiSession(application)
        Children.Add(session)
        ' Logging on completes at once: the session's user is the one running this process.
        session.Info.User = Environment.UserName.ToUpper()
    End Sub
End Class

Public Class GuiSessionInfo
    Public Property User As String = ""
End Class

Friend Class AbapProgram
    Public Source As Byte() = {}
    Public Active As Boolean
End Class

''' <summary>A field, button or menu entry of a screen, found by its id.</summary>
Public Class GuiComponent
    Private ReadOnly session As GuiSession
    Public ReadOnly Property Id As String

    Friend Sub New(ByVal session As GuiSession, ByVal id As String)
        Me.session = session
        Me.Id = id
    End Sub

    Public Property Text As String
        Get
            Return session.GetField(Id)
        End Get
        Set(ByVal value As String)
            session.SetField(Id, value)
        End Set
    End Property

    ''' <summary>A combo box's key is kept as its text.</summary>
    Public Property Key As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Public Sub press()
        session.Press(Id)
    End Sub

    Public Sub [select]()
        session.Press(Id)
    End Sub

    Public Sub setFocus()
    End Sub
End Class

Public Class GuiMainWindow
    Public Property WorkingPaneWidth As Integer = 120
    Public Property WorkingPaneHeight As Integer = 40

    Public Sub resizeWorkingPane(ByVal width As Integer, ByVal height As Integer, ByVal throwOnFail As Boolean)
        WorkingPaneWidth = width
        WorkingPaneHeight = height
    End Sub
End Class

Public Class GuiSession
    Private Const ProgramField = "wnd[0]/usr/ctxtRS38M-PROGRAMM"
    Private Const EditorId = "wnd[0]/usr/cntlEDITOR/shellcont/shell"
    ' The ids that each screen and popup holds; a popup's ids carry the window it opens in.
    Private Shared ReadOnly screenIds As New Dictionary(Of String, String()) From {
        {"start", {"wnd[0]", "wnd[0]/tbar[0]/okcd", "wnd[0]/tbar[0]/btn[0]"}},
        {"entry", {"wnd[0]", "wnd[0]/tbar[0]/okcd", "wnd[0]/tbar[0]/btn[0]", "wnd[0]/tbar[0]/btn[15]", ProgramField,
                   "wnd[0]/usr/btnCHAP", "wnd[0]/usr/btnSHOP", "wnd[0]/usr/btnNEW"}},
        {"editor", {"wnd[0]", "wnd[0]/tbar[0]/okcd", "wnd[0]/tbar[0]/btn[0]", "wnd[0]/tbar[0]/btn[15]", "wnd[0]/usr/txtSOURCE_ID",
                    EditorId, "wnd[0]/tbar[0]/btn[11]", "wnd[0]/tbar[1]/btn[25]", "wnd[0]/mbar/menu[0]/menu[8]"}},
        {"create", {"wnd[1]/tbar[0]/btn[0]"}},
        {"attributes", {"wnd[1]/usr/txtRS38M-REPTI", "wnd[1]/usr/cmbTRDIR-SUBC", "wnd[1]/usr/cmbTRDIR-RSTAT",
                        "wnd[1]/usr/cmbRSAHD-APPL", "wnd[1]/tbar[0]/btn[0]"}},
        {"package", {"wnd[2]/tbar[0]/btn[7]"}},
        {"leave", {"wnd[1]/usr/btnSPOP-OPTION1", "wnd[1]/usr/btnSPOP-OPTION2"}},
        {"activate", {"wnd[1]/tbar[0]/btn[0]"}}}

    Private ReadOnly application As GuiApplication
    Private ReadOnly fields As New Dictionary(Of String, String)
    Private ReadOnly popups As New List(Of String)
    Private ReadOnly window As New GuiMainWindow
    Private ReadOnly editor As New SourceEditor
    Private screen As String = "start"
    Private current As AbapProgram
    Public ReadOnly Property Info As New GuiSessionInfo

    Friend Sub New(ByVal application As GuiApplication)
        Me.application = application
    End Sub

    Public Function findById(ByVal id As String) As Object
        If Not screenIds(screen).Contains(id) AndAlso Not popups.Any(Function(p) screenIds(p).Contains(id)) Then
            Throw New ArgumentException("The control could not be found by id: " & id)
        End If
        If id = "wnd[0]" Then Return window
        If id = EditorId Then Return editor
        Return New GuiComponent(Me, id)
    End Function

    Friend Function GetField(ByVal id As String) As String
        Dim value As String = Nothing
        fields.TryGetValue(id, value)
        Return If(value, "")
    End Function

    Friend Sub SetField(ByVal id As String, ByVal value As String)
        fields(id) = value
    End Sub

    Friend Sub Press(ByVal id As String)
        Dim name As String = GetField(ProgramField).ToUpper()
        Dim top As String = If(popups.Count > 0, popups(popups.Count - 1), "")
        Select Case id
            Case "wnd[0]/tbar[0]/btn[0]"
                If GetField("wnd[0]/tbar[0]/okcd").ToLower() = "/nse38" Then
                    popups.Clear()
                    screen = "entry"
                End If
                SetField("wnd[0]/tbar[0]/okcd", "")
            Case "wnd[0]/usr/btnCHAP", "wnd[0]/usr/btnSHOP"
                ' A program that does not exist leaves the entry screen as it is.
                If application.Programs.ContainsKey(name) Then Open(name, id.EndsWith("SHOP"))
            Case "wnd[0]/usr/btnNEW"
                If Not application.Programs.ContainsKey(name) Then popups.Add("create")
            Case "wnd[1]/tbar[0]/btn[0]"
                If top = "create" Then
                    popups(popups.Count - 1) = "attributes"
                ElseIf top = "attributes" Then
                    popups.Add("package")
                Else
                    popups.Clear()
                    current.Active = True
                    editor.BreakpointsAllowed = True
                End If
            Case "wnd[2]/tbar[0]/btn[7]"
                ' Saved as a local object: the program is created and opened.
                popups.Clear()
                application.Programs(name) = New AbapProgram
                Open(name, False)
            Case "wnd[0]/tbar[0]/btn[11]"
                Save()
            Case "wnd[0]/tbar[0]/btn[15]"
                If screen = "editor" AndAlso editor.IsModified() Then
                    popups.Add("leave")
                Else
                    screen = If(screen = "editor", "entry", "start")
                End If
            Case "wnd[1]/usr/btnSPOP-OPTION1", "wnd[1]/usr/btnSPOP-OPTION2"
                If id.EndsWith("1") Then Save()
                popups.Clear()
                screen = "entry"
            Case "wnd[0]/mbar/menu[0]/menu[8]"
                ' Activating saves first, then lists the object to activate in a popup.
                Save()
                popups.Add("activate")
            Case "wnd[0]/tbar[1]/btn[25]"
                editor.ReadOnly = Not editor.ReadOnly
        End Select
    End Sub

    Private Sub Open(ByVal name As String, ByVal display As Boolean)
        current = application.Programs(name)
        SetField("wnd[0]/usr/txtSOURCE_ID", name)
        editor.LoadFromByteArray(current.Source)
        editor.ReadOnly = display
        editor.BreakpointsAllowed = current.Active
        screen = "editor"
    End Sub

    Private Sub Save()
        Dim source As Byte() = editor.GetBytes(vbCrLf)
        ' A changed source is an inactive version until it is activated again.
        current.Active = current.Active AndAlso source.SequenceEqual(current.Source)
        current.Source = source
        editor.BreakpointsAllowed = current.Active
        editor.SetSaved()
    End Sub
End Class
End Namespace
