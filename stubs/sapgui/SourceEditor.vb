' Stand-in for the source editor control of the GUI host, which can't be had here. Plain-text
' editing is real: text kept as lines, load and save with line-feed styles, cursor, selections,
' typing, deleting, tabs, clipboard, undo positions, find and replace, bookmarks, breakpoints and
' settings. What needs an ABAP language engine (keyword case formatting, structure blocks,
' auto-complete entries, code hints, templates), a screen's layout (word-wrap rendering) or RTF and
' HTML rendering is not rebuilt: those members keep the values they are given and answer as a
' control without that engine would.
Imports System.Text.RegularExpressions

Namespace Global.SapGui
Public Class SourceEditor
    Private Const TabWidth = 2
    Private Const PageLines = 25

    Private Class Line
        Public Text As String
        Public Bookmark As Boolean
        Public Number As Integer = -1
        Public Breakpoint As Boolean
        Public Modified As Boolean

        Public Sub New(ByVal text As String)
            Me.Text = text
        End Sub
    End Class

    Private Class UndoStep
        Public Lines As Line(), Texts As String(), Modified As Boolean()
        Public Row, Col As Integer
    End Class

    Private lines As New List(Of Line) From {New Line("")}
    Private row As Integer = 1, col As Integer = 1
    Private anchorRow As Integer = 1, anchorCol As Integer = 1
    Private block As Boolean
    Private ReadOnly steps As New List(Of UndoStep)
    Private savedDepth As Integer
    Private typedRow, typedCol As Integer
    Private firstVisible As Integer = 1
    Private clipboard As String = ""
    Private clipboardBlock As Boolean
    Private ReadOnly ring As New List(Of Tuple(Of String, Boolean))
    Private mockStream As Byte() = {}
    Private lineFeedStyle As Integer
    Private ReadOnly settings As New Dictionary(Of String, String)
    Private lastFind As Object()
    Private scopeRows As Integer()
    Private searchActive As Boolean, searchUp As Boolean, searchText As String = ""
    Private searchRow, searchCol As Integer
    Private autoCompleteOpenedAt As Date?
    Private selectedAutoComplete As Integer
    Private capsLock As Boolean
    Private caseCorrection As Integer = -1
    Private operandCase As Integer
    Private autoHideDelay As Integer
    Private useSimpleAutocomp As Boolean
    Private wordWrapMode As Integer
    Private wordWrapPosition As Integer = 255

    Public Property [ReadOnly] As Boolean
    ''' <summary>Set by the session: breakpoints are taken only in an active program.</summary>
    Public Property BreakpointsAllowed As Boolean
    Public ReadOnly Property AutoBraceEnabled As Boolean
    Public ReadOnly Property AutoCorrectEnabled As Boolean
    Public ReadOnly Property AutoIndentEnabled As Boolean = True
    Public ReadOnly Property CodeHintsEnabled As Boolean = True
    Public ReadOnly Property CorrectCapsEnabled As Boolean
    Public ReadOnly Property OverwriteModeEnabled As Boolean
    Public ReadOnly Property SmartTabEnabled As Boolean

    Public Sub SetAutoBrace(ByVal value As Boolean)
        _AutoBraceEnabled = value
    End Sub

    Public Sub SetAutoCorrect(ByVal value As Boolean)
        _AutoCorrectEnabled = value
    End Sub

    Public Sub SetAutoIndent(ByVal value As Boolean)
        _AutoIndentEnabled = value
    End Sub

    Public Sub SetCodeHints(ByVal value As Boolean)
        _CodeHintsEnabled = value
    End Sub

    Public Sub SetCorrectCaps(ByVal value As Boolean)
        _CorrectCapsEnabled = value
    End Sub

    Public Sub SetOverwriteMode(ByVal value As Boolean)
        _OverwriteModeEnabled = value
    End Sub

    Public Sub SetSmartTab(ByVal value As Boolean)
        _SmartTabEnabled = value
    End Sub

    Public Sub ToggleCapsLock()
        capsLock = Not capsLock
    End Sub


    ' ---- text primitives ----

    Private Function Text(ByVal r As Integer) As String
        Return lines(r - 1).Text
    End Function

    Private Function ClampRow(ByVal r As Integer) As Integer
        Return Math.Max(1, Math.Min(r, lines.Count))
    End Function

    Private Function ClampCol(ByVal r As Integer, ByVal c As Integer) As Integer
        Return Math.Max(1, Math.Min(c, Text(r).Length + 1))
    End Function

    Private Shared Function Before(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As Boolean
        Return r1 < r2 OrElse (r1 = r2 AndAlso c1 < c2)
    End Function

    Private Sub MoveTo(ByVal r As Integer, ByVal c As Integer, Optional ByVal extend As Boolean = False)
        row = ClampRow(r)
        col = ClampCol(row, c)
        If Not extend Then
            anchorRow = row : anchorCol = col : block = False
        End If
        If row < firstVisible Then firstVisible = row
        If row > firstVisible + PageLines - 1 Then firstVisible = row - PageLines + 1
    End Sub

    Private Function HasSelection() As Boolean
        Return anchorRow <> row OrElse anchorCol <> col
    End Function

    ''' <summary>The selection as start and end, in document order.</summary>
    Private Sub Selection(ByRef r1 As Integer, ByRef c1 As Integer, ByRef r2 As Integer, ByRef c2 As Integer)
        If Before(row, col, anchorRow, anchorCol) Then
            r1 = row : c1 = col : r2 = anchorRow : c2 = anchorCol
        Else
            r1 = anchorRow : c1 = anchorCol : r2 = row : c2 = col
        End If
    End Sub

    ''' <summary>Records an undo step; False when the text can't be changed.</summary>
    Private Function BeginStep() As Boolean
        If [ReadOnly] Then Return False
        steps.Add(New UndoStep With {.Lines = lines.ToArray(), .Texts = lines.Select(Function(l) l.Text).ToArray(),
                                     .Modified = lines.Select(Function(l) l.Modified).ToArray(), .Row = row, .Col = col})
        typedRow = 0
        Return True
    End Function

    Private Function GetRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As String
        If r1 = r2 Then Return Text(r1).Substring(c1 - 1, c2 - c1)
        Dim parts As New List(Of String) From {Text(r1).Substring(c1 - 1)}
        For r = r1 + 1 To r2 - 1
            parts.Add(Text(r))
        Next
        parts.Add(Text(r2).Substring(0, c2 - 1))
        Return String.Join(vbCrLf, parts)
    End Function

    Private Shared Function SplitLines(ByVal value As String) As String()
        Return Regex.Split(value, "\r\n|\r|\n")
    End Function

    ''' <summary>
    ''' Replaces the text from (r1, c1) up to (r2, c2) by value and puts the cursor after it. The first
    ''' line keeps its marks; the other replaced lines go with theirs.
    ''' </summary>
    Private Sub ReplaceRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer, ByVal value As String)
        Dim tail As String = Text(r2).Substring(c2 - 1)
        Dim parts As String() = SplitLines(value)
        lines.RemoveRange(r1, r2 - r1)
        Dim first As Line = lines(r1 - 1)
        first.Text = first.Text.Substring(0, c1 - 1) & parts(0)
        first.Modified = True
        For i = 1 To parts.Length - 1
            lines.Insert(r1 - 1 + i, New Line(parts(i)) With {.Modified = True})
        Next
        Dim last As Line = lines(r1 - 1 + parts.Length - 1)
        Dim endCol As Integer = last.Text.Length + 1
        last.Text &= tail
        MoveTo(r1 + parts.Length - 1, endCol)
    End Sub

    Private Function Indent(ByVal r As Integer) As String
        Return Text(r).Substring(0, Text(r).Length - Text(r).TrimStart().Length)
    End Function

    ''' <summary>Inserts value at (r, c) of that line only, padding a short line with spaces.</summary>
    Private Sub InsertInLine(ByVal r As Integer, ByVal c As Integer, ByVal value As String)
        lines(r - 1).Text = Text(r).PadRight(c - 1).Insert(c - 1, value)
        lines(r - 1).Modified = True
    End Sub

    Private Sub Insert(ByVal value As String)
        ReplaceRange(row, col, row, col, value)
    End Sub

    Private Sub DeleteSelected()
        Dim r1, c1, r2, c2 As Integer
        Selection(r1, c1, r2, c2)
        If block Then
            For r = r1 To r2
                Dim t As String = Text(r)
                If t.Length >= c1 Then lines(r - 1).Text = t.Remove(c1 - 1, Math.Min(c2, t.Length + 1) - c1)
                lines(r - 1).Modified = True
            Next
            MoveTo(r1, c1)
        Else
            ReplaceRange(r1, c1, r2, c2, "")
        End If
    End Sub

    ''' <summary>Replaces each selected line (the cursor line without a selection) in one step.</summary>
    Private Sub EditLines(ByVal change As Func(Of String, String))
        Dim r1, c1, r2, c2 As Integer
        Selection(r1, c1, r2, c2)
        If r2 > r1 AndAlso c2 = 1 AndAlso Not block Then r2 -= 1
        If Not BeginStep() Then Return
        For r = r1 To r2
            lines(r - 1).Text = change(Text(r))
            lines(r - 1).Modified = True
        Next
        MoveTo(row, col, True)
        anchorCol = ClampCol(anchorRow, anchorCol)
    End Sub

    ''' <summary>Applies a change to the selected text and keeps it selected.</summary>
    Private Sub EditSelection(ByVal change As Func(Of String, String))
        If Not HasSelection() OrElse Not BeginStep() Then Return
        Dim r1, c1, r2, c2 As Integer
        Selection(r1, c1, r2, c2)
        ReplaceRange(r1, c1, r2, c2, change(GetRange(r1, c1, r2, c2)))
        anchorRow = r1 : anchorCol = c1
    End Sub

    Private Shared Function IsWord(ByVal c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c
    End Function

    Private Function WordRight(ByVal r As Integer, ByVal c As Integer) As Integer()
        Dim t As String = Text(r)
        If c > t.Length Then Return If(r < lines.Count, {r + 1, 1}, {r, c})
        Dim i As Integer = c - 1
        While i < t.Length AndAlso IsWord(t(i)) : i += 1 : End While
        While i < t.Length AndAlso Not IsWord(t(i)) : i += 1 : End While
        Return {r, i + 1}
    End Function

    Private Function WordLeft(ByVal r As Integer, ByVal c As Integer) As Integer()
        If c <= 1 Then Return If(r > 1, {r - 1, Text(r - 1).Length + 1}, {r, c})
        Dim t As String = Text(r)
        Dim i As Integer = c - 1
        While i > 0 AndAlso Not IsWord(t(i - 1)) : i -= 1 : End While
        While i > 0 AndAlso IsWord(t(i - 1)) : i -= 1 : End While
        Return {r, i + 1}
    End Function

    ' ---- load and save ----

    Public Function LoadFromByteArray(ByVal data As Byte()) As Boolean
        Dim content As String = System.Text.Encoding.UTF8.GetString(data)
        Dim parts As New List(Of String)(SplitLines(content))
        If parts.Count > 1 AndAlso parts(parts.Count - 1) = "" Then parts.RemoveAt(parts.Count - 1)
        lines = parts.Select(Function(t) New Line(t)).ToList()
        steps.Clear()
        savedDepth = 0
        firstVisible = 1
        MoveTo(1, 1)
        Return True
    End Function

    Public Function LoadFromFile(ByVal path As String) As Boolean
        Return LoadFromByteArray(IO.File.ReadAllBytes(path))
    End Function

    Public Function GetBytes(ByVal lineEnd As String) As Byte()
        Return System.Text.Encoding.UTF8.GetBytes(String.Concat(lines.Select(Function(l) l.Text & lineEnd)))
    End Function

    Public Sub SaveToFile(ByVal path As String)
        IO.File.WriteAllBytes(path, GetBytes(vbCrLf))
    End Sub

    ''' <summary>Called when the text was saved: it is no longer modified.</summary>
    Public Sub SetSaved()
        savedDepth = steps.Count
        lines.ForEach(Sub(l) l.Modified = False)
    End Sub

    ''' <summary>Line-feed styles: 0 R3 (CR), 1 DOS (CR LF), 2 Unix (LF), 3 Mac (CR).</summary>
    Public Sub SetLineFeedStyle(ByVal style As Integer)
        lineFeedStyle = style
    End Sub

    Public Sub SaveToBackendMock()
        mockStream = GetBytes({vbCr, vbCrLf, vbLf, vbCr}(lineFeedStyle))
    End Sub

    Public Function ReadBytesFromMockStream(ByVal first As Integer, ByVal last As Integer) As Object
        Return mockStream.Skip(first).Take(Math.Max(0, last - first + 1)).ToArray()
    End Function

    ''' <summary>Settings files hold name=value lines.</summary>
    Public Sub LoadSettingsFromFile(ByVal path As String)
        For Each entry In IO.File.ReadAllLines(path).Where(Function(l) l.Contains("="))
            settings(entry.Substring(0, entry.IndexOf("="c)).Trim()) = entry.Substring(entry.IndexOf("="c) + 1).Trim()
        Next
    End Sub

    ''' <summary>
    ''' Only clears the values read by LoadSettingsFromFile, so every getter that reads settings
    ''' falls back to its built-in default; unlike the real control, which loads its default
    ''' settings file, this stub reads no file at all.
    ''' </summary>
    Public Sub LoadDefaultSettingsFile()
        settings.Clear()
    End Sub

    Private Function Setting(ByVal name As String, ByVal defaultValue As String) As String
        Return If(settings.ContainsKey(name), settings(name), defaultValue)
    End Function

    ' ---- reading ----

    Public Function GetLineCount() As Integer
        Return lines.Count
    End Function

    Public Function GetLineText(ByVal r As Integer) As String
        Return If(r >= 1 AndAlso r <= lines.Count, Text(r), "")
    End Function

    Public Function GetSelectedText() As String
        Dim r1, c1, r2, c2 As Integer
        Selection(r1, c1, r2, c2)
        If Not block Then Return GetRange(r1, c1, r2, c2)
        Return String.Join(vbCrLf, Enumerable.Range(r1, r2 - r1 + 1).Select(
            Function(r) If(Text(r).Length >= c1, Text(r).Substring(c1 - 1, Math.Min(c2, Text(r).Length + 1) - c1), "")))
    End Function

    Public Function GetCursorLinePosition() As Integer
        Return row
    End Function

    Public Function GetCursorColumnPosition() As Integer
        Return col
    End Function

    Public Function GetUndoPosition() As Integer
        Return steps.Count
    End Function

    Public Function IsModified() As Boolean
        Return steps.Count <> savedDepth
    End Function

    Public Function IsLineModified(ByVal r As Integer) As Boolean
        Return lines(ClampRow(r) - 1).Modified
    End Function

    Public Function IsLineComment(ByVal r As Integer) As Boolean
        Dim t As String = GetLineText(r)
        Return t.StartsWith("*") OrElse t.TrimStart().StartsWith("""")
    End Function

    Public Function GetFirstVisibleLine() As Integer
        Return firstVisible
    End Function

    Public Function GetLastVisibleLine() As Integer
        Return Math.Min(lines.Count, firstVisible + PageLines - 1)
    End Function

    Public Sub ScrollToLine(ByVal r As Integer)
        firstVisible = ClampRow(r)
    End Sub

    ' ---- cursor and selection ----

    Public Sub SetSelectionPosInLine(ByVal r As Integer, ByVal c As Integer)
        MoveTo(r, c)
    End Sub

    ''' <summary>Selects up to (r2, c2), not including it; the cursor stands at the start.</summary>
    Public Sub SelectRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
        MoveTo(r2, c2)
        MoveTo(r1, c1, True)
    End Sub

    Public Sub SelectBlockRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
        MoveTo(r1, c1)
        row = ClampRow(r2) : col = Math.Max(1, c2)
        anchorCol = c1
        block = True
    End Sub

    Public Sub SelectAll()
        MoveTo(1, 1)
        MoveTo(lines.Count, Integer.MaxValue, True)
    End Sub

    Public Sub MoveCursorLineDown()
        MoveTo(row + 1, col)
    End Sub

    Public Sub MoveCursorLineUp()
        MoveTo(row - 1, col)
    End Sub

    Public Sub MoveCursorLineEnd()
        MoveTo(row, Integer.MaxValue)
    End Sub

    Public Sub MoveCursorDocumentEnd()
        MoveTo(lines.Count, Integer.MaxValue)
    End Sub


    ''' <summary>Home goes to the first non-blank character, or to column 1 from there.</summary>
    Public Sub MoveCursorLineHome()
        Dim first As Integer = Indent(row).Length + 1
        MoveTo(row, If(col = first, 1, first))
    End Sub

    Public Sub MoveWordRight()
        Dim p = WordRight(row, col) : MoveTo(p(0), p(1))
    End Sub

    Public Sub MoveWordLeft()
        Dim p = WordLeft(row, col) : MoveTo(p(0), p(1))
    End Sub

    Public Sub SelectWordRight()
        Dim p = WordRight(row, col) : MoveTo(p(0), p(1), True)
    End Sub

    Public Sub SelectWordLeft()
        Dim p = WordLeft(row, col) : MoveTo(p(0), p(1), True)
    End Sub

    ' ---- editing ----

    Public Sub InsertText(ByVal value As String, ByVal r As Integer, ByVal c As Integer)
        If Not BeginStep() Then Return
        MoveTo(r, c)
        Insert(value)
    End Sub

    Public Sub ReplaceSelection(ByVal value As String)
        If Not BeginStep() Then Return
        DeleteSelected()
        Insert(value)
    End Sub

    Public Sub DeleteSelection()
        If HasSelection() AndAlso BeginStep() Then DeleteSelected()
    End Sub

    Public Sub DeleteRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
        SelectRange(r1, c1, r2, c2)
        DeleteSelection()
    End Sub

    Public Sub Delete()
        If Not HasSelection() Then
            If col <= Text(row).Length Then
                MoveTo(row, col + 1, True)
            ElseIf row < lines.Count Then
                MoveTo(row + 1, 1, True)
            End If
        End If
        DeleteSelection()
    End Sub

    Public Sub DeleteBack()
        autoCompleteOpenedAt = Nothing
        If Not HasSelection() Then
            If col > 1 Then
                MoveTo(row, col - 1, True)
            ElseIf row > 1 Then
                MoveTo(row - 1, Integer.MaxValue, True)
            End If
        End If
        DeleteSelection()
    End Sub

    Public Sub DeleteWord()
        Dim p = WordRight(row, col) : MoveTo(p(0), p(1), True)
        DeleteSelection()
    End Sub

    Public Sub DeleteWordBack()
        Dim p = WordLeft(row, col) : MoveTo(p(0), p(1), True)
        DeleteSelection()
    End Sub

    ''' <summary>Moves the selected text to (r, c).</summary>
    Public Sub DragAndDropSelectedText(ByVal r As Integer, ByVal c As Integer)
        If Not HasSelection() OrElse Not BeginStep() Then Return
        Dim r1, c1, r2, c2 As Integer
        Selection(r1, c1, r2, c2)
        Dim moved As String = GetRange(r1, c1, r2, c2)
        If Before(r2, c2, r, c) OrElse (r = r2 AndAlso c = c2) Then
            If r = r2 Then c = c1 + c - c2
            r -= r2 - r1
        ElseIf Before(r1, c1, r, c) Then
            r = r1 : c = c1
        End If
        ReplaceRange(r1, c1, r2, c2, "")
        MoveTo(r, c)
        Insert(moved)
    End Sub

    ''' <summary>
    ''' A key typed by its character code. A run of typed word characters makes one undo step;
    ''' Enter takes a second step for the indentation when auto-indent is on.
    ''' </summary>
    Public Sub MockCharPress(ByVal code As Integer)
        If searchActive Then
            If code = 13 Then
                searchActive = False
            Else
                searchText &= ChrW(code)
                IncrementalSearch()
            End If
            Return
        End If
        If code = 13 AndAlso autoCompleteOpenedAt.HasValue Then
            autoCompleteOpenedAt = Nothing
            Return
        End If
        autoCompleteOpenedAt = Nothing
        If code = 13 Then
            Dim indent As String = Me.Indent(row)
            If Not BeginStep() Then Return
            If HasSelection() Then DeleteSelected()
            Insert(vbCrLf)
            If AutoIndentEnabled AndAlso indent <> "" AndAlso BeginStep() Then Insert(indent)
            Return
        End If
        Dim ch As Char = ChrW(code)
        If capsLock Then ch = If(Char.IsUpper(ch), Char.ToLower(ch), Char.ToUpper(ch))
        Dim typing As Boolean = IsWord(ch) AndAlso row = typedRow AndAlso col = typedCol AndAlso Not HasSelection()
        If Not typing AndAlso Not BeginStep() Then Return
        If HasSelection() Then
            DeleteSelected()
        ElseIf OverwriteModeEnabled AndAlso col <= Text(row).Length Then
            MoveTo(row, col + 1, True)
            DeleteSelected()
        End If
        Insert(ch)
        If IsWord(ch) Then typedRow = row : typedCol = col
        If ch = "("c AndAlso AutoBraceEnabled AndAlso BeginStep() Then
            Insert(")")
            MoveTo(row, col - 1)
        End If
    End Sub

    ''' <summary>Without a selection a tab inserts two spaces, one undo step each.</summary>
    Public Sub InsertTab()
        If Not HasSelection() Then
            For i = 1 To TabWidth
                If BeginStep() Then Insert(" ")
            Next
        ElseIf block Then
            Dim r1, c1, r2, c2 As Integer
            Selection(r1, c1, r2, c2)
            If Not BeginStep() Then Return
            For r = r1 To r2
                InsertInLine(r, c1, Space(TabWidth))
            Next
        Else
            EditLines(Function(t) Space(TabWidth) & t)
        End If
    End Sub

    Public Sub UnTab()
        EditLines(Function(t) t.Substring(Math.Min(TabWidth, t.Length - t.TrimStart(" "c).Length)))
    End Sub

    Public Sub CommentSelectedLines()
        EditLines(Function(t) "*" & t)
    End Sub

    Public Sub UnCommentSelectedLines()
        EditLines(Function(t) If(t.StartsWith("*"), t.Substring(1), t))
    End Sub

    Public Sub JoinSelectedLines()
        If Not HasSelection() OrElse Not BeginStep() Then Return
        Dim r1, c1, r2, c2 As Integer
        Selection(r1, c1, r2, c2)
        Dim joined As String = String.Concat(Enumerable.Range(r1, r2 - r1 + 1).Select(Function(r) Text(r)))
        ReplaceRange(r1, 1, r2, Text(r2).Length + 1, joined)
    End Sub

    Private Sub ReplaceLines(ByVal r1 As Integer, ByVal r2 As Integer, ByVal texts As IEnumerable(Of String))
        ReplaceRange(r1, 1, r2, Text(r2).Length + 1, String.Join(vbCrLf, texts))
    End Sub

    Public Sub SortSelectedLines()
        Dim r1, c1, r2, c2 As Integer
        Selection(r1, c1, r2, c2)
        If r2 > r1 AndAlso BeginStep() Then
            ReplaceLines(r1, r2, Enumerable.Range(r1, r2 - r1 + 1).Select(Function(r) Text(r)).OrderBy(Function(t) t, StringComparer.Ordinal).ToList())
        End If
    End Sub

    ''' <summary>Swaps the cursor line with the line above.</summary>
    Public Sub TransposeLine()
        If row > 1 AndAlso BeginStep() Then
            Dim r As Integer = row
            ReplaceLines(r - 1, r, {Text(r), Text(r - 1)})
            MoveTo(r, 1)
        End If
    End Sub

    Public Sub DuplicateLine()
        If BeginStep() Then
            Dim r As Integer = row, c As Integer = col
            ReplaceLines(r, r, {Text(r), Text(r)})
            MoveTo(r + 1, c)
        End If
    End Sub

    ''' <summary>Moves the selected lines (or the cursor line) one line up or down, marks and all.</summary>
    Private Sub MoveLines(ByVal offset As Integer)
        Dim r1, c1, r2, c2 As Integer
        Selection(r1, c1, r2, c2)
        If r1 + offset < 1 OrElse r2 + offset > lines.Count OrElse Not BeginStep() Then Return
        Dim moved As List(Of Line) = lines.GetRange(r1 - 1, r2 - r1 + 1)
        lines.RemoveRange(r1 - 1, r2 - r1 + 1)
        lines.InsertRange(r1 - 1 + offset, moved)
        moved.ForEach(Sub(l) l.Modified = True)
        row += offset
        anchorRow += offset
    End Sub

    Public Sub MoveLineUp()
        MoveLines(-1)
    End Sub

    Public Sub MoveLineDown()
        MoveLines(1)
    End Sub

    Public Sub UpperCase()
        EditSelection(Function(t) t.ToUpper())
    End Sub

    Public Sub LowerCase()
        EditSelection(Function(t) t.ToLower())
    End Sub


    Public Sub SwapCase()
        EditSelection(Function(t) New String(t.Select(Function(ch) If(Char.IsUpper(ch), Char.ToLower(ch), Char.ToUpper(ch))).ToArray()))
    End Sub

    ''' <summary>Each word starts upper case, the rest lower.</summary>
    Public Sub Capitalize()
        EditSelection(Function(t) Regex.Replace(t.ToLower(), "\b\w", Function(m) m.Value.ToUpper()))
    End Sub

    ''' <summary>The first letter of each sentence upper case, the rest lower.</summary>
    Public Sub Sentencize()
        EditSelection(Function(t) Regex.Replace(t.ToLower(), "(?:^|[.!?]\s)\W*\w", Function(m) m.Value.ToUpper()))
    End Sub

    ''' <summary>Undo(-1) takes back one step; Undo(n) goes back to undo position n.</summary>
    Public Sub Undo(ByVal position As Integer)
        If position < 0 Then position = steps.Count - 1
        While steps.Count > Math.Max(0, position)
            Dim last As UndoStep = steps(steps.Count - 1)
            steps.RemoveAt(steps.Count - 1)
            lines = last.Lines.ToList()
            For i = 0 To lines.Count - 1
                lines(i).Text = last.Texts(i)
                lines(i).Modified = last.Modified(i)
            Next
            MoveTo(last.Row, last.Col)
        End While
        typedRow = 0
    End Sub

    ''' <summary>Command ids: 37003 tab, 37001 backspace, 37113 scroll down, 37228/37229 incremental search.</summary>
    Public Sub ExecuteCommand(ByVal command As Integer)
        Select Case command
            Case 37003
                InsertTab()
            Case 37001
                If searchActive Then
                    If searchText <> "" Then searchText = searchText.Substring(0, searchText.Length - 1)
                    IncrementalSearch()
                Else
                    DeleteBack()
                End If
            Case 37113
                firstVisible = Math.Min(firstVisible + 1, lines.Count)
            Case 37228, 37229
                searchActive = True
                searchUp = command = 37229
                searchText = ""
                searchRow = row : searchCol = col
        End Select
    End Sub

    ' ---- clipboard ----

    Public Sub ClipboardCopy()
        If Not HasSelection() Then Return
        clipboard = GetSelectedText()
        clipboardBlock = block
        ring.Remove(Tuple.Create(clipboard, block))
        ring.Insert(0, Tuple.Create(clipboard, block))
    End Sub

    Public Sub ClipboardCut()
        ClipboardCopy()
        DeleteSelection()
    End Sub

    ''' <summary>A block is pasted column-wise, short lines padded with spaces.</summary>
    Public Sub ClipboardPaste()
        If Not BeginStep() Then Return
        If HasSelection() Then DeleteSelected()
        If Not clipboardBlock Then
            Insert(clipboard)
            Return
        End If
        Dim r As Integer = row, c As Integer = col
        Dim parts As String() = clipboard.Split({vbCrLf}, StringSplitOptions.None)
        For i = 0 To parts.Length - 1
            If r + i > lines.Count Then lines.Add(New Line(""))
            InsertInLine(r + i, c, parts(i))
        Next
        MoveTo(r, c + parts(0).Length)
    End Sub

    ''' <summary>Pastes entry n (1 = most recent) of the clipboard ring, which moves to the front.</summary>
    Public Sub ClipboardRingPaste(ByVal n As Integer)
        If n < 1 OrElse n > ring.Count Then Return
        Dim entry = ring(n - 1)
        ring.RemoveAt(n - 1)
        ring.Insert(0, entry)
        clipboard = entry.Item1
        clipboardBlock = entry.Item2
        ClipboardPaste()
    End Sub

    ''' <summary>Puts text on the clipboard without adding it to the ring.</summary>
    Public Sub InsertTextToClipboard(ByVal value As String)
        clipboard = value
        clipboardBlock = False
    End Sub

    Public Function GetRTFClipboardContents() As String
        Return ""
    End Function

    Public Function GetHTMLClipboardContents() As String
        Return ""
    End Function

    ' ---- find and replace ----

    Private Shared Function Pattern(ByVal matchCase As Boolean, ByVal wholeWord As Boolean, ByVal regExp As Boolean, ByVal value As String) As Regex
        Dim p As String = If(regExp, value, Regex.Escape(value))
        If wholeWord Then p = "\b" & p & "\b"
        Return New Regex(p, If(matchCase, RegexOptions.None, RegexOptions.IgnoreCase))
    End Function

    ''' <summary>
    ''' The rows that a search covers: with scope selection, the lines of a selection over several
    ''' lines, kept while a match is selected or replaced; else all.
    ''' </summary>
    Private Sub Scope(ByVal scopeSelection As Boolean, ByRef r1 As Integer, ByRef r2 As Integer)
        Dim c1, c2 As Integer
        Selection(r1, c1, r2, c2)
        If Not scopeSelection Then scopeRows = Nothing
        If scopeSelection AndAlso r2 > r1 Then scopeRows = {r1, r2}
        Dim rows As Integer() = If(scopeRows, {1, lines.Count})
        r1 = Math.Min(rows(0), lines.Count)
        r2 = Math.Min(rows(1), lines.Count)
    End Sub

    ''' <summary>Selects the next match after (or, searching up, before) the position, wrapping round.</summary>
    Private Function Find(ByVal re As Regex, ByVal up As Boolean, ByVal r As Integer, ByVal c As Integer, ByVal r1 As Integer, ByVal r2 As Integer) As Boolean
        Dim hits As New List(Of Integer())
        For rr = r1 To r2
            For Each m As Match In re.Matches(Text(rr))
                If m.Length > 0 Then hits.Add({rr, m.Index + 1, m.Length})
            Next
        Next
        If hits.Count = 0 Then Return False
        Dim hit As Integer()
        If up Then
            hit = If(hits.LastOrDefault(Function(h) Before(h(0), h(1), r, c)), hits.Last())
        Else
            hit = If(hits.FirstOrDefault(Function(h) Not Before(h(0), h(1), r, c)), hits.First())
        End If
        MoveTo(hit(0), hit(1))
        MoveTo(hit(0), hit(1) + hit(2), True)
        Return True
    End Function

    Public Function FindNext(ByVal matchCase As Boolean, ByVal wholeWord As Boolean, ByVal regExp As Boolean, ByVal up As Boolean,
                             ByVal hiddenText As Boolean, ByVal scopeSelection As Boolean, ByVal incremental As Boolean, ByVal value As String) As Boolean
        lastFind = {matchCase, wholeWord, regExp, up, scopeSelection}
        Dim r1, c1, r2, c2, s1, s2 As Integer
        Selection(r1, c1, r2, c2)
        Scope(scopeSelection, s1, s2)
        Return Find(Pattern(matchCase, wholeWord, regExp, value), up, If(up, r1, r2), If(up, c1, c2), s1, s2)
    End Function

    ''' <summary>Repeats the last search, with its options, for the text.</summary>
    Public Function FindRepeat(ByVal value As String) As Boolean
        If lastFind Is Nothing Then lastFind = {False, False, False, False, False}
        Return FindNext(lastFind(0), lastFind(1), lastFind(2), lastFind(3), False, lastFind(4), False, value)
    End Function

    Private Shared Function Replacement(ByVal regExp As Boolean, ByVal value As String) As String
        Return If(regExp, value.Replace("\n", vbCrLf), value.Replace("$", "$$"))
    End Function

    ''' <summary>Replaces the selection if it is a match, then selects the next match.</summary>
    Public Function Replace(ByVal matchCase As Boolean, ByVal wholeWord As Boolean, ByVal regExp As Boolean, ByVal up As Boolean,
                            ByVal hiddenText As Boolean, ByVal scopeSelection As Boolean, ByVal incremental As Boolean,
                            ByVal value As String, ByVal replaceWith As String) As Boolean
        Dim re As Regex = Pattern(matchCase, wholeWord, regExp, value)
        Dim selected As String = GetSelectedText()
        Dim m As Match = re.Match(selected)
        If HasSelection() AndAlso Not block AndAlso m.Success AndAlso m.Length = selected.Length AndAlso BeginStep() Then
            DeleteSelected()
            Insert(re.Replace(selected, Replacement(regExp, replaceWith)))
        End If
        Return FindNext(matchCase, wholeWord, regExp, up, hiddenText, scopeSelection, incremental, value)
    End Function

    Public Function ReplaceAll(ByVal matchCase As Boolean, ByVal wholeWord As Boolean, ByVal regExp As Boolean, ByVal up As Boolean,
                               ByVal hiddenText As Boolean, ByVal scopeSelection As Boolean, ByVal incremental As Boolean,
                               ByVal value As String, ByVal replaceWith As String) As Integer
        Dim re As Regex = Pattern(matchCase, wholeWord, regExp, value)
        Dim r1, r2 As Integer
        Scope(scopeSelection, r1, r2)
        Dim count As Integer = Enumerable.Range(r1, r2 - r1 + 1).Sum(Function(r) re.Matches(Text(r)).Count)
        If count = 0 OrElse Not BeginStep() Then Return count
        Dim r0 As Integer = row
        ReplaceLines(r1, r2, Enumerable.Range(r1, r2 - r1 + 1).Select(Function(r) re.Replace(Text(r), Replacement(regExp, replaceWith))).ToList())
        MoveTo(r0, 1)
        Return count
    End Function

    ''' <summary>Bookmarks every line with a match, counts the matches and puts the cursor at the start.</summary>
    Public Function MarkAll(ByVal matchCase As Boolean, ByVal wholeWord As Boolean, ByVal regExp As Boolean, ByVal up As Boolean,
                            ByVal hiddenText As Boolean, ByVal scopeSelection As Boolean, ByVal incremental As Boolean, ByVal value As String) As Integer
        Dim re As Regex = Pattern(matchCase, wholeWord, regExp, value)
        Dim r1, r2, count As Integer
        Scope(scopeSelection, r1, r2)
        For r = r1 To r2
            Dim n As Integer = re.Matches(Text(r)).Count
            If n > 0 Then lines(r - 1).Bookmark = True
            count += n
        Next
        MoveTo(r1, 1)
        Return count
    End Function

    Private Sub IncrementalSearch()
        MoveTo(searchRow, searchCol)
        If searchText <> "" Then Find(Pattern(False, False, False, searchText), searchUp, searchRow, searchCol, 1, lines.Count)
    End Sub

    ' ---- bookmarks and breakpoints ----

    Private Sub ForEachEntry(ByVal list As String, ByVal action As Action(Of Integer, Integer))
        For Each m As Match In Regex.Matches(list, "(\d+)\s*(?:\((\d+)\))?")
            Dim r As Integer = CInt(m.Groups(1).Value)
            If r >= 1 AndAlso r <= lines.Count Then action(r, If(m.Groups(2).Success, CInt(m.Groups(2).Value), -1))
        Next
    End Sub

    Private Sub SetNumbered(ByVal r As Integer, ByVal number As Integer)
        lines.ForEach(Sub(l) If l.Number = number Then l.Number = -1)
        lines(r - 1).Number = number
    End Sub

    ''' <summary>A list such as "59, 4, 2(7)": a line, or a line with its bookmark number.</summary>
    Public Sub SetBookmarks(ByVal list As String)
        ForEachEntry(list, Sub(r, n)
                               If n < 0 Then lines(r - 1).Bookmark = True Else SetNumbered(r, n)
                           End Sub)
    End Sub

    Public Sub RemoveBookmarks(ByVal list As String)
        ForEachEntry(list, Sub(r, n)
                               lines(r - 1).Bookmark = False
                               lines(r - 1).Number = -1
                           End Sub)
    End Sub

    Public Sub RemoveAllBookmarks()
        lines.ForEach(Sub(l)
                          l.Bookmark = False
                          l.Number = -1
                      End Sub)
    End Sub

    Public Function IsBookmark(ByVal r As Integer) As Boolean
        Return r >= 1 AndAlso r <= lines.Count AndAlso lines(r - 1).Bookmark
    End Function

    Public Function GetNumberedBookmarks(ByVal r As Integer) As Integer
        Return If(r >= 1 AndAlso r <= lines.Count, lines(r - 1).Number, -1)
    End Function

    ''' <summary>Gives the line the number, or takes it away if the line has it already.</summary>
    Public Sub ToggleNumberedBookmark(ByVal r As Integer, ByVal number As Integer)
        If r < 1 OrElse r > lines.Count Then Return
        If lines(r - 1).Number = number Then lines(r - 1).Number = -1 Else SetNumbered(r, number)
    End Sub

    Public Sub GoNumberedBookMark(ByVal number As Integer)
        Dim i As Integer = lines.FindIndex(Function(l) l.Number = number)
        If i >= 0 Then MoveTo(i + 1, 1)
    End Sub

    Private Function Bookmarked() As List(Of Integer)
        Return Enumerable.Range(1, lines.Count).Where(Function(r) IsBookmark(r)).ToList()
    End Function

    Public Sub GoNextBookMark()
        Dim marked = Bookmarked()
        If marked.Count > 0 Then MoveTo(If(marked.Cast(Of Integer?).FirstOrDefault(Function(r) r > row), marked(0)), 1)
    End Sub

    Public Sub GoPreviousBookmark()
        Dim marked = Bookmarked()
        If marked.Count > 0 Then MoveTo(If(marked.Cast(Of Integer?).LastOrDefault(Function(r) r < row), marked(marked.Count - 1)), 1)
    End Sub

    ''' <summary>Taken only in an active program, on a line that holds a statement.</summary>
    Public Sub SetBreakpoint(ByVal r As Integer)
        If BreakpointsAllowed AndAlso GetLineText(r).Trim() <> "" AndAlso Not IsLineComment(r) Then lines(r - 1).Breakpoint = True
    End Sub

    Public Function IsBreakpointSet(ByVal r As Integer) As Boolean
        Return r >= 1 AndAlso r <= lines.Count AndAlso lines(r - 1).Breakpoint
    End Function

    Public Sub RemoveBreakpoint(ByVal r As Integer)
        If r >= 1 AndAlso r <= lines.Count Then lines(r - 1).Breakpoint = False
    End Sub

    Public Sub RemoveAllBreakpoints()
        lines.ForEach(Sub(l) l.Breakpoint = False)
    End Sub

    ' ---- settings kept without a language engine ----

    Public Sub SetCaseCorrection(ByVal value As Integer)
        caseCorrection = value
    End Sub

    Public Function GetCaseCorrection() As Integer
        Return caseCorrection
    End Function

    Public Sub SetOperandCase(ByVal value As Integer)
        operandCase = value
    End Sub

    Public Function GetOperandCase() As Integer
        Return operandCase
    End Function

    Public Sub SetAutoHideDelay(ByVal value As Integer)
        autoHideDelay = value
    End Sub

    Public Function GetAutoHideDelay() As Integer
        Return autoHideDelay
    End Function

    Public Sub SetUseSimpleAutocomp(ByVal value As Boolean)
        useSimpleAutocomp = value
    End Sub

    Public Function GetUseSimpleAutocomp() As Boolean
        Return useSimpleAutocomp
    End Function

    Public Sub SetWordWrapMode(ByVal value As Integer)
        wordWrapMode = value
    End Sub

    Public Function GetWordWrapMode() As Integer
        Return wordWrapMode
    End Function

    Public Sub SetWordWrapPosition(ByVal value As Integer)
        wordWrapPosition = value
    End Sub

    Public Function GetWordWrapPosition() As Integer
        Return wordWrapPosition
    End Function


    ''' <summary>
    ''' Reads the case setting from its description: "Keywords: ..." or "Text: ..." in upper or
    ''' lower case, or "... as typed"; anything else leaves it unassigned (-1).
    ''' </summary>
    Public Sub SetCaseCorrectionFromString(ByVal description As String)
        Dim upper As Boolean = description = description.ToUpper()
        If description.StartsWith("keywords:", StringComparison.OrdinalIgnoreCase) Then
            caseCorrection = If(upper, 3, 4)
        ElseIf description.StartsWith("text:", StringComparison.OrdinalIgnoreCase) Then
            caseCorrection = If(upper, 2, 1)
        ElseIf description.EndsWith("as typed", StringComparison.OrdinalIgnoreCase) Then
            caseCorrection = 0
        Else
            caseCorrection = -1
        End If
    End Sub

    ' Keyword case formatting, templates and structure blocks need the language engine.
    Public Sub FormatSelectedLines() : End Sub
    Public Sub AutoExpand() : End Sub
    Public Sub ToggleStructureBlock(ByVal r As Integer) : End Sub

    ''' <summary>
    ''' Always False in this stub, because ToggleStructureBlock does nothing; in the real control, a
    ''' line inside a structure block that was toggled closed reports True.
    ''' </summary>
    Public Function IsLineCollapsed(ByVal r As Integer) As Boolean
        Return False
    End Function

    Public Function GetStructureBlockStartLine(ByVal r As Integer) As Integer
        Return -1
    End Function

    Public Function GetStructureBlockEndLine(ByVal r As Integer) As Integer
        Return -1
    End Function

    Public Function GetStructureFromArea(ByVal r As Integer) As Integer
        Return -1
    End Function

    Public Function GetIncompleteStructureFromArea(ByVal r As Integer) As Integer
        Return -1
    End Function

    Public Function GetStartLineFromIndex(ByVal index As Integer) As Integer
        Return -1
    End Function

    Public Function GetIncompleteStartLineFromIndex(ByVal index As Integer) As Integer
        Return -1
    End Function

    ''' <summary>Without word-wrap rendering every real line is one visible line.</summary>
    Public Function GetVisibleLineFromReal(ByVal r As Integer, ByVal c As Integer) As Integer
        Return r
    End Function

    ' ---- auto-complete: the list opens, but without a language engine it has no entries ----

    Public Sub AutoComplete()
        autoCompleteOpenedAt = Date.Now
        selectedAutoComplete = 0
    End Sub

    Public Function IsAutoCompleteOpen() As Boolean
        Return autoCompleteOpenedAt.HasValue
    End Function

    Public Function GetAutoCompleteEntryCount() As Integer
        Return 0
    End Function

    Public Function GetAutoCompleteEntryText(ByVal index As Integer) As String
        Return ""
    End Function

    Public Function GetAutoCompleteIconType(ByVal index As Integer) As String
        Return ""
    End Function

    Public Function GetAutoCompleteSubIconType(ByVal index As Integer) As String
        Return ""
    End Function

    Public Function GetAutoCompleteToolbarButtonToolTip(ByVal index As Integer) As String
        Return ""
    End Function

    Public Sub SetSelectedAutoComplete(ByVal index As Integer)
        selectedAutoComplete = index
    End Sub

    Public Function GetSelectedAutoComplete() As Integer
        Return selectedAutoComplete
    End Function

    Public Function GetAutoCompleteToolTipDelay() As Integer
        Return CInt(Setting("AutoCompleteToolTipDelay", "500"))
    End Function

    ''' <summary>The tooltip shows once the list has been open for the tooltip delay.</summary>
    Public Function IsAutoCompleteToolTipVisible() As Boolean
        Return autoCompleteOpenedAt.HasValue AndAlso (Date.Now - autoCompleteOpenedAt.Value).TotalMilliseconds >= GetAutoCompleteToolTipDelay()
    End Function

    ''' <summary>
    ''' Always gives an empty string in this stub, even while IsAutoCompleteToolTipVisible returns
    ''' True; the real control gives the text of the tooltip being shown.
    ''' </summary>
    Public Function GetCurrentToolTipText() As String
        Return ""
    End Function

    ''' <summary>Toolbar buttons are pressed and entries plain unless the settings say otherwise.</summary>
    Public Function IsAutoCompleteToolbarButtonPressed(ByVal index As Integer) As Boolean
        Return Setting("AutoCompleteToolbarButton" & index & "Pressed", "1") = "1"
    End Function

    Public Function IsAutoCompleteEntryBold(ByVal index As Integer) As Boolean
        Return Setting("AutoCompleteEntry" & index & "Bold", "0") = "1"
    End Function
End Class
End Namespace
