Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' A rich text box (rtb) with custom links: text shown in the box that points to a target of its
''' own. The control keeps its links (position, length, target) itself and writes them into Rtf as
''' HYPERLINK fields; setting Rtf reads such fields back into links, so "Rtf &amp;= vbNewLine" keeps
''' them. A click on a link raises HyperlinkClicked, also while rtb is read-only, because the click
''' position is mapped to a stored link rather than left to the inner box.
''' </summary>
Public Class RichTextBoxEx
    Inherits UserControl

    Public WithEvents rtb As RichTextBox
    ''' <summary>Links in the order they were added. Each is a copy made by AddCustomLink.</summary>
    Private ReadOnly m_links As New List(Of CustomLinkInfo)

    ''' <summary>Raised when a link is clicked, after RTBClickEvent.</summary>
    Public Event HyperlinkClicked(ByVal sender As Object, ByVal e As CustomLinkInfoEventArgs)
    ''' <summary>Raised on every mouse click in rtb, after the caret has moved.</summary>
    Public Event RTBClickEvent(ByVal sender As Object, ByVal e As MouseEventArgs)

    Public Sub New()
        rtb = New RichTextBox With {.Dock = DockStyle.Fill, .DetectUrls = False, .BackColor = BackColor}
        Controls.Add(rtb)
    End Sub

#Region " Options "

    Public Property AllowDefaultInsertText As Boolean = True
    Public Property AllowDefaultSmartText As Boolean = True
    Public Property AllowHyphenation As Boolean
    Public Property AllowLists As Boolean = True
    Public Property AllowPictures As Boolean = True
    Public Property AllowSpellCheck As Boolean
    Public Property AllowSymbols As Boolean = True
    Public Property AllowTabs As Boolean = True
    Public Property CustomContextMenuArray As ToolStripItem() = New ToolStripItem() {}
    Public Property CustomToolstripArray As ToolStripItem() = New ToolStripItem() {}
    Public Property DisableCustomLinksUpdates As Boolean
    Public Property DoCustomLinks As Boolean = True
    Public Property FilePath As String = ""
    ''' <summary>When on, a clicked link whose target has no scheme is reported with "file://" before it.</summary>
    Public Property InferURLScheme As Boolean = True
    Public Property IsSpellCheckContinuous As Boolean = True
    Public Property IsTextChanged As Boolean
    Public Property KeepHypertextOnRemove As Boolean
    Public Property MaintainSelection As Boolean
    Public Property SetColorWithFont As Boolean = True
    Public Property ShowHyperlinkToolTips As Boolean
    Public Property ShowRuler As Boolean
    Public Property ShowToolStrip As Boolean
    Public Property SkipLinksOnReplace As Boolean = True
    Public Property SpellCheckSettings As i00SpellCheck.SpellCheckSettings
    Public Property UnitsForRuler As TextRuler.UnitType = TextRuler.UnitType.Inches

#End Region

#Region " Text "

    ''' <summary>Plain text of the box. Setting it also drops every link.</summary>
    Public Overrides Property Text As String
        Get
            If rtb Is Nothing Then Return MyBase.Text
            Return rtb.Text
        End Get
        Set(ByVal value As String)
            If rtb Is Nothing Then
                MyBase.Text = value
                Return
            End If
            m_links.Clear()
            rtb.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The text as RTF, with every link as a HYPERLINK field. Setting it loads the text and takes the
    ''' fields back as links; other formatting is not kept.
    ''' </summary>
    Public Property Rtf As String
        Get
            Return BuildRtf()
        End Get
        Set(ByVal value As String)
            LoadRtf(value)
        End Set
    End Property

    ''' <summary>Setting it replaces the selection (usually inserts at the caret), leaving the caret after it.</summary>
    Public Property SelectedText As String
        Get
            Return rtb.SelectedText
        End Get
        Set(ByVal value As String)
            InsertAtCaret(value, False)
        End Set
    End Property

    Public ReadOnly Property TextLength As Integer
        Get
            Return rtb.TextLength
        End Get
    End Property

    ''' <summary>Font of the selection. Set on an empty box it becomes the box's font.</summary>
    Public Property SelectionFont As Font
        Get
            Return rtb.SelectionFont
        End Get
        Set(ByVal value As Font)
            If value Is Nothing Then Return
            If rtb.TextLength = 0 Then rtb.Font = value
            rtb.SelectionFont = value
        End Set
    End Property

    Public Property SelectionStart As Integer
        Get
            Return rtb.SelectionStart
        End Get
        Set(ByVal value As Integer)
            rtb.SelectionStart = value
        End Set
    End Property

    Public Property SelectionLength As Integer
        Get
            Return rtb.SelectionLength
        End Get
        Set(ByVal value As Integer)
            rtb.SelectionLength = value
        End Set
    End Property

    Public Property RightMargin As Integer
        Get
            Return rtb.RightMargin
        End Get
        Set(ByVal value As Integer)
            rtb.RightMargin = value
        End Set
    End Property

    Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
        MyBase.OnBackColorChanged(e)
        If rtb IsNot Nothing Then rtb.BackColor = BackColor
    End Sub

#End Region

#Region " Lines "

    ' Lines are the text's own lines, ended by line breaks, whatever the box's width wraps, so that
    ' line n is always the n-th line written (callers map line numbers to rule parts).

    Public Function GetLineFromCharIndex(ByVal index As Integer) As Integer
        Dim t As String = rtb.Text
        Dim line As Integer = 0
        For i As Integer = 0 To Math.Min(index, t.Length) - 1
            If t(i) = ControlChars.Lf Then line += 1
        Next
        Return line
    End Function

    ''' <summary>Start of the given line, or -1 past the last line.</summary>
    Public Function GetFirstCharIndexFromLine(ByVal lineNumber As Integer) As Integer
        If lineNumber < 0 Then Return -1
        Dim t As String = rtb.Text
        Dim start As Integer = 0
        For n As Integer = 1 To lineNumber
            Dim lf As Integer = t.IndexOf(ControlChars.Lf, start)
            If lf < 0 Then Return -1
            start = lf + 1
        Next
        Return start
    End Function

    Public Function GetFirstCharIndexOfCurrentLine() As Integer
        Return GetFirstCharIndexFromLine(GetLineFromCharIndex(rtb.SelectionStart))
    End Function

#End Region

#Region " Links "

    ''' <summary>
    ''' Inserts info.Text at info.Position as a link to info.Hyperlink and leaves the caret after it.
    ''' The values are copied. Callers double backslashes (the text goes into RTF), so doubled ones
    ''' are made single again.
    ''' </summary>
    Public Sub AddCustomLink(ByVal info As CustomLinkInfo)
        rtb.Select(info.Position, 0)
        AddLink(Replace(info.Text, "\\", "\"), Replace(info.Hyperlink, "\\", "\"))
    End Sub

    Private Sub AddLink(ByVal text As String, ByVal target As String)
        Dim link As New CustomLinkInfo With {.Text = text, .Hyperlink = target}
        link.Position = InsertAtCaret(text, True)
        link.Length = rtb.SelectionStart - link.Position
        m_links.Add(link)
    End Sub

    ''' <summary>
    ''' Replaces the selection with s, formatted as a link (blue, underlined) or as plain text, and
    ''' returns where it starts. The caret ends after it.
    ''' </summary>
    Private Function InsertAtCaret(ByVal s As String, ByVal asLink As Boolean) As Integer
        Dim start As Integer = rtb.SelectionStart
        If String.IsNullOrEmpty(s) AndAlso rtb.SelectionLength = 0 Then Return start
        rtb.SelectedText = s
        Dim finish As Integer = rtb.SelectionStart
        rtb.Select(start, finish - start)
        rtb.SelectionColor = If(asLink, Color.Blue, rtb.ForeColor)
        rtb.SelectionFont = If(asLink, New Font(rtb.Font, FontStyle.Underline), rtb.Font)
        rtb.Select(finish, 0)
        Return start
    End Function

    Private Function LinkAt(ByVal index As Integer) As CustomLinkInfo
        For Each link As CustomLinkInfo In m_links
            If index >= link.Position AndAlso index < link.Position + link.Length Then Return link
        Next
        Return Nothing
    End Function

    Private Sub rtb_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles rtb.MouseUp
        RaiseEvent RTBClickEvent(Me, e)
        If Not DoCustomLinks OrElse e.Button <> MouseButtons.Left Then Return
        ' The box gives the nearest caret place; left of it the click is on the character before.
        Dim index As Integer = rtb.GetCharIndexFromPosition(e.Location)
        If index > 0 AndAlso rtb.GetPositionFromCharIndex(index).X > e.X Then index -= 1
        Dim link As CustomLinkInfo = LinkAt(index)
        If link Is Nothing Then Return
        Dim target As String = link.Hyperlink
        If InferURLScheme AndAlso Not Regex.IsMatch(target, "^[A-Za-z][A-Za-z0-9+.-]*://") Then target = "file://" & target
        Dim clicked As New CustomLinkInfo With {.Text = link.Text, .Hyperlink = target, .Position = link.Position, .Length = link.Length}
        RaiseEvent HyperlinkClicked(Me, New CustomLinkInfoEventArgs(clicked))
    End Sub

#End Region

#Region " RTF "

    Private Function BuildRtf() As String
        Dim t As String = rtb.Text
        Dim sb As New StringBuilder
        sb.Append("{\rtf1\ansi\deff0{\fonttbl{\f0\fnil " & rtb.Font.Name & ";}}{\colortbl ;\red0\green0\blue255;}" & vbCrLf)
        sb.Append("\pard\f0\fs" & CInt(rtb.Font.SizeInPoints * 2) & " ")
        Dim pos As Integer = 0
        For Each link As CustomLinkInfo In m_links.OrderBy(Function(l) l.Position)
            If link.Position < pos OrElse link.Position + link.Length > t.Length Then Continue For
            sb.Append(EscapeRtf(t.Substring(pos, link.Position - pos)))
            sb.Append("{\field{\*\fldinst{HYPERLINK """ & EscapeRtf(link.Hyperlink) & """}}{\fldrslt{\ul\cf1 " &
                      EscapeRtf(t.Substring(link.Position, link.Length)) & "}}}")
            pos = link.Position + link.Length
        Next
        ' The closing \par ends the last paragraph and adds no line; LoadRtf drops it again.
        sb.Append(EscapeRtf(t.Substring(pos)) & "\par" & vbCrLf & "}")
        Return sb.ToString
    End Function

    Private Shared Function EscapeRtf(ByVal s As String) As String
        Dim sb As New StringBuilder
        For i As Integer = 0 To s.Length - 1
            Dim c As Char = s(i)
            Select Case c
                Case "\"c, "{"c, "}"c
                    sb.Append("\"c).Append(c)
                Case ControlChars.Tab
                    sb.Append("\tab ")
                Case ControlChars.Cr
                    If i + 1 >= s.Length OrElse s(i + 1) <> ControlChars.Lf Then sb.Append("\par" & vbCrLf)
                Case ControlChars.Lf
                    sb.Append("\par" & vbCrLf)
                Case Else
                    Dim code As Integer = AscW(c)
                    If code > 127 Then
                        sb.Append("\u" & If(code > 32767, code - 65536, code) & "?")
                    Else
                        sb.Append(c)
                    End If
            End Select
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Reads the text of an RTF document: paragraphs, tabs and characters, with HYPERLINK fields
    ''' taken as links. Font tables, colour tables and other destinations are skipped.
    ''' </summary>
    Private Sub LoadRtf(ByVal rtf As String)
        Dim parts As New List(Of String())      ' {text before the link, link text, link target}
        Dim plain As New StringBuilder, inst As New StringBuilder, result As New StringBuilder
        Dim groups As New Stack(Of String)      ' destination of each enclosing group
        Dim dest As String = ""                 ' "", "skip", "field", "fldinst" or "fldrslt"
        Dim star As Boolean
        Dim emit = Sub(s As String)
                       Select Case dest
                           Case "" : plain.Append(s)
                           Case "fldinst" : inst.Append(s)
                           Case "fldrslt" : result.Append(s)
                       End Select
                   End Sub
        Dim i As Integer = 0
        While i < rtf.Length
            Dim c As Char = rtf(i)
            i += 1
            Select Case c
                Case "{"c
                    groups.Push(dest)
                Case "}"c
                    If groups.Count = 0 Then Exit While
                    Dim outer As String = groups.Pop()
                    If dest = "field" AndAlso outer <> "field" Then
                        Dim m As Match = Regex.Match(inst.ToString, "^\s*HYPERLINK\s+""(.*)""", RegexOptions.Singleline)
                        If m.Success Then
                            parts.Add(New String() {plain.ToString, result.ToString, m.Groups(1).Value})
                            plain.Clear()
                        Else
                            plain.Append(result.ToString)
                        End If
                        inst.Clear()
                        result.Clear()
                    End If
                    dest = outer
                Case ControlChars.Cr, ControlChars.Lf
                Case "\"c
                    If i >= rtf.Length Then Exit While
                    c = rtf(i)
                    If Char.IsLetter(c) Then
                        Dim w As Integer = i
                        While i < rtf.Length AndAlso Char.IsLetter(rtf(i))
                            i += 1
                        End While
                        Dim word As String = rtf.Substring(w, i - w)
                        Dim n As Integer = i
                        If i < rtf.Length AndAlso rtf(i) = "-"c Then i += 1
                        While i < rtf.Length AndAlso Char.IsDigit(rtf(i))
                            i += 1
                        End While
                        Dim param As Integer = 0
                        Integer.TryParse(rtf.Substring(n, i - n), param)
                        If i < rtf.Length AndAlso rtf(i) = " "c Then i += 1
                        Select Case word
                            Case "par", "line"
                                emit(vbNewLine)
                            Case "tab"
                                emit(vbTab)
                            Case "u"
                                emit(ChrW(If(param < 0, param + 65536, param)))
                                ' Skip the stand-in character that follows \uN.
                                If i + 1 < rtf.Length AndAlso rtf(i) = "\"c AndAlso rtf(i + 1) = "'"c Then
                                    i += 4
                                ElseIf i < rtf.Length AndAlso rtf(i) <> "\"c AndAlso rtf(i) <> "{"c AndAlso rtf(i) <> "}"c Then
                                    i += 1
                                End If
                            Case "field", "fldinst", "fldrslt"
                                dest = word
                            Case "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer"
                                dest = "skip"
                            Case Else
                                If star Then dest = "skip"
                        End Select
                        star = False
                    ElseIf c = "*"c Then
                        star = True
                        i += 1
                    ElseIf c = "'"c Then
                        If i + 2 < rtf.Length Then emit(Chr(Convert.ToInt32(rtf.Substring(i + 1, 2), 16)))
                        i += 3
                    Else
                        ' \\ \{ \} are the characters themselves, \~ a space; other symbols are dropped.
                        If c = "\"c OrElse c = "{"c OrElse c = "}"c Then
                            emit(c)
                        ElseIf c = "~"c Then
                            emit(" ")
                        End If
                        i += 1
                    End If
                Case Else
                    emit(c)
            End Select
        End While

        Dim rest As String = plain.ToString
        If rest.EndsWith(vbNewLine) Then rest = rest.Substring(0, rest.Length - vbNewLine.Length)
        Text = ""
        For Each part As String() In parts
            InsertAtCaret(part(0), False)
            AddLink(part(1), part(2))
        Next
        InsertAtCaret(rest, False)
        rtb.Select(0, 0)
    End Sub

#End Region

End Class
