' Stand-in for System.Windows.Forms.HtmlDocument, which Mono never makes (it has no HTML engine).
' Compiled into HL7Reader's root namespace, where it wins over the imported name.
Imports System.Text.RegularExpressions

''' <summary>
''' Shows the HTML written to it in its WebBrowser as formatted text: the text of the tags, with
''' line breaks for br and block ends, a tab between table cells, entities decoded, colours
''' (font color, style color) and bold (b, th, h1-h6, font-weight:bold). No CSS, no script:
''' head, style, script and title are left out.
''' </summary>
Public Class HtmlDocument

    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private Shared ReadOnly TagPattern As New Regex("<(/?)([a-z][a-z0-9]*)([^>]*)>|<!--.*?-->", Opts)
    Private Shared ReadOnly OpenTagAtEnd As New Regex("<([/!a-z][^>]*)?$", Opts)
    Private Shared ReadOnly ColorPattern As New Regex("(?<![-\w])color\s*[:=]\s*['""]?\s*(#[0-9a-f]+|[a-z]+)", Opts)
    Private Shared ReadOnly BackgroundPattern As New Regex("background-color\s*:\s*['""]?\s*(#[0-9a-f]+|[a-z]+)", Opts)
    Private Shared ReadOnly BoldPattern As New Regex("font-weight\s*:\s*(bold|normal)", Opts)
    Private Shared ReadOnly Skipped As String() = {"head", "style", "script", "title"}
    Private Shared ReadOnly Blocks As String() = {"p", "div", "center", "table", "tr", "li", "hr", "h1", "h2", "h3", "h4", "h5", "h6"}
    Private Shared ReadOnly Formats As String() = {"font", "span", "b", "strong", "td", "th", "center", "h1", "h2", "h3", "h4", "h5", "h6"}

    Private Structure Frame
        Dim Tag As String
        Dim Color As Color
        Dim Bold As Boolean
    End Structure

    Private ReadOnly m_view As WebBrowser
    Private ReadOnly m_open As New List(Of Frame)
    Private m_pending As String = ""
    Private m_held As String = ""
    Private m_skip As Integer
    Private m_last As Char = ControlChars.Lf
    Private ReadOnly m_rtf As New System.Text.StringBuilder
    Private ReadOnly m_colors As New List(Of Color)
    Private m_format As String = ""

    Friend Sub New(ByVal view As WebBrowser)
        m_view = view
    End Sub

    ''' <summary>Adds the HTML to the page; a tag cut off at the end waits for the next Write.</summary>
    Public Sub Write(ByVal html As String)
        Dim s As String = m_pending & html
        Dim cut As Match = OpenTagAtEnd.Match(s)
        m_pending = If(cut.Success, cut.Value, "")
        If cut.Success Then s = s.Substring(0, cut.Index)
        Dim pos As Integer = 0
        For Each m As Match In TagPattern.Matches(s)
            AddText(s.Substring(pos, m.Index - pos))
            If m.Groups(2).Success Then OnTag(m.Groups(1).Value = "/", m.Groups(2).Value.ToLower(), m.Groups(3).Value)
            pos = m.Index + m.Length
        Next
        AddText(s.Substring(pos))
        If m_rtf.Length = 0 Then Return
        ' Mono shows RTF inserted after a paragraph end on the line before, so an ending paragraph
        ' mark waits for the next Write.
        m_rtf.Insert(0, m_held)
        m_held = If(m_last = ControlChars.Lf, "\par ", "")
        m_rtf.Length -= m_held.Length
        ' Mono's RichTextBox misplaces formatting set through the selection; inserted RTF it keeps.
        Dim colors As String = String.Concat(m_colors.ConvertAll(Function(c) String.Format("\red{0}\green{1}\blue{2};", c.R, c.G, c.B)))
        m_view.Select(m_view.TextLength, 0)
        m_view.SelectedRtf = String.Format("{{\rtf1\ansi\deff0{{\fonttbl{{\f0 {0};}}}}{{\colortbl ;{1}}}\f0\fs{2} {3}}}",
                                           m_view.Font.Name, colors, CInt(m_view.Font.SizeInPoints * 2), m_rtf)
        m_rtf.Clear()
        m_colors.Clear()
        m_format = ""
    End Sub

    Private Sub OnTag(ByVal closing As Boolean, ByVal tag As String, ByVal attributes As String)
        If Array.IndexOf(Skipped, tag) >= 0 Then
            m_skip = Math.Max(0, m_skip + If(closing, -1, 1))
            Return
        End If
        If m_skip > 0 Then Return
        If tag = "br" Then
            Append(vbLf)
        ElseIf Array.IndexOf(Blocks, tag) >= 0 AndAlso m_last <> ControlChars.Lf Then
            Append(vbLf)
        ElseIf (tag = "td" Or tag = "th") AndAlso Not closing AndAlso m_last <> ControlChars.Lf Then
            Append(vbTab)
        End If
        If tag = "body" AndAlso Not closing Then
            Dim background As Match = BackgroundPattern.Match(attributes)
            If background.Success Then m_view.BackColor = ToColor(background.Groups(1).Value, m_view.BackColor)
        End If
        If Array.IndexOf(Formats, tag) < 0 Then Return
        If closing Then
            Dim i As Integer = m_open.FindLastIndex(Function(f) f.Tag = tag)
            If i >= 0 Then m_open.RemoveRange(i, m_open.Count - i)
            Return
        End If
        Dim frame As New Frame With {.Tag = tag, .Color = CurrentColor(), .Bold = CurrentBold()}
        Dim color As Match = ColorPattern.Match(attributes)
        If color.Success Then frame.Color = ToColor(color.Groups(1).Value, frame.Color)
        Dim weight As Match = BoldPattern.Match(attributes)
        If weight.Success Then frame.Bold = weight.Groups(1).Value.ToLower() = "bold"
        If tag = "b" Or tag = "strong" Or tag = "th" Or tag.StartsWith("h") Then frame.Bold = True
        m_open.Add(frame)
    End Sub

    Private Sub AddText(ByVal text As String)
        If m_skip > 0 OrElse text = "" Then Return
        text = System.Net.WebUtility.HtmlDecode(Regex.Replace(text, "\s+", " "))
        If m_last = ControlChars.Lf Or m_last = ControlChars.Tab Then text = text.TrimStart(" "c)
        If text <> "" Then Append(text)
    End Sub

    Private Sub Append(ByVal text As String)
        If Not m_colors.Contains(CurrentColor()) Then m_colors.Add(CurrentColor())
        ' Mono lays out a line badly where it is cut into many runs: a run starts only where the
        ' format changes.
        Dim format As String = String.Format("\cf{0}\b{1} ", m_colors.IndexOf(CurrentColor()) + 1, If(CurrentBold(), "", "0"))
        If format <> m_format Then m_rtf.Append(format)
        m_format = format
        For Each c As Char In text
            Select Case c
                Case "\"c, "{"c, "}"c : m_rtf.Append("\"c).Append(c)
                Case ControlChars.Lf : m_rtf.Append("\par ")
                Case ControlChars.Tab : m_rtf.Append("\tab ")
                Case Else : m_rtf.Append(If(AscW(c) < 128, c.ToString(), "\u" & AscW(c) & "?"))
            End Select
        Next
        m_last = text(text.Length - 1)
    End Sub

    Private Function CurrentColor() As Color
        Return If(m_open.Count = 0, Color.Black, m_open(m_open.Count - 1).Color)
    End Function

    Private Function CurrentBold() As Boolean
        Return m_open.Count > 0 AndAlso m_open(m_open.Count - 1).Bold
    End Function

    Private Shared Function ToColor(ByVal name As String, ByVal fallback As Color) As Color
        Try
            Dim c As Color = ColorTranslator.FromHtml(name)
            Return If(c.A = 0, fallback, c)
        Catch ex As Exception
            Return fallback
        End Try
    End Function
End Class
