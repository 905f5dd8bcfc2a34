''' <summary>
''' Builds a Rich Text Format document in memory. Callers register fonts and colors by name and set
''' the page, then append paragraphs, text runs, bullets, line and page breaks, and tables to a body
''' buffer. ToString puts a header in front of that body, built from the page settings, the font
''' table and the color table, and closes the outer group. Fonts and colors must be registered
''' before any text names them, because AddText looks them up in keyed collections. Paragraph and
''' bullet groups are opened and closed by separate calls, so callers must pair those calls to keep
''' the braces balanced.
''' </summary>
Public Class RTF
    Public Structure ColorTable
        Public Name As String
        ''' <summary>
        ''' Raw RTF color words for this entry. ToString copies them verbatim into the color table,
        ''' each followed by a semicolon.
        ''' </summary>
        Public Code As String
        ''' <summary>
        ''' Zero-based position in registration order. RTF references add one to it because entry
        ''' zero of each table is reserved.
        ''' </summary>
        Public index As Integer
    End Structure
    Public Structure FontTable
        Public Name As String
        Public index As Integer
    End Structure

    Dim font As FontTable
    Dim color As ColorTable
    Dim colors As New Collection
    Dim fonts As New Collection
    Dim sb As New System.Text.StringBuilder
    ''' <summary>
    ''' Margin and orientation control words placed right after the document header; they stay empty
    ''' until SetPage is called.
    ''' </summary>
    Dim PageSetup As String
    ''' <summary>
    ''' Margins are written as given, and RTF reads them in twips. Each call replaces any earlier
    ''' setup.
    ''' </summary>
    Public Sub SetPage(ByVal LeftMargin As Integer, ByVal RightMargin As Integer, ByVal TopMargin As Integer, _
    ByVal BottomMargin As Integer, ByVal LandScape As Boolean)
        PageSetup = ""
        If LandScape Then
            PageSetup = PageSetup & "\landscape"
        End If
        PageSetup = PageSetup & "\margl" & LeftMargin
        PageSetup = PageSetup & "\margr" & RightMargin
        PageSetup = PageSetup & "\margt" & TopMargin
        PageSetup = PageSetup & "\margb" & BottomMargin
        PageSetup = PageSetup & ""
    End Sub
    Public Sub SetPage(ByVal Page As RTFPage)
        PageSetup = ""
        If Page.Landscape Then
            PageSetup = PageSetup & "\landscape"
        End If
        PageSetup = PageSetup & "\margl" & Page.LMargin
        PageSetup = PageSetup & "\margr" & Page.RMargin
        PageSetup = PageSetup & "\margt" & Page.TMargin
        PageSetup = PageSetup & "\margb" & Page.BMargin
        PageSetup = PageSetup & ""
    End Sub
    ''' <summary>
    ''' Opens a paragraph group that stays open until EndParagraph. A negative first-line indent
    ''' produces a hanging indent.
    ''' </summary>
    Public Sub StartParagraph(ByVal LeftIndent As Integer, ByVal RightIndent As Integer, ByVal Justify As rtfJustify, Optional ByVal FirstLineIndent As Integer = 0)
        sb.Append("{\pard")
        sb.Append("\li" & LeftIndent & " ")
        sb.Append("\ri" & RightIndent & " ")
        sb.Append("\fi" & FirstLineIndent & " ")
        Select Case Justify
            Case rtfJustify.Center
                sb.Append("\qc ")
            Case rtfJustify.Full
                sb.Append("\qj ")
            Case rtfJustify.Left
                sb.Append("\ql ")
            Case rtfJustify.Right
                sb.Append("\qr ")
        End Select
    End Sub
    Public Sub StartParagraph(ByVal Paragraph As RTFParagraph)
        sb.Append("{\pard")
        sb.Append("\li" & Paragraph.LIndent & " ")
        sb.Append("\ri" & Paragraph.RIndent & " ")
        sb.Append("\fi" & Paragraph.FirstLineIndent & " ")
        Select Case Paragraph.Justification
            Case rtfJustify.Center
                sb.Append("\qc ")
            Case rtfJustify.Full
                sb.Append("\qj ")
            Case rtfJustify.Left
                sb.Append("\ql ")
            Case rtfJustify.Right
                sb.Append("\qr ")
        End Select
    End Sub
    Public Sub EndParagraph()
        sb.Append("\par" & "}")
    End Sub
    Public Sub AddText(ByVal Text As String, ByVal Font As String, Optional ByVal Bold As Boolean = False, _
       Optional ByVal Italics As Boolean = False, Optional ByVal Underline As Boolean = False, Optional ByVal Color As String = "")
        ' This lookup fails if Font was never passed to AddFont, since a keyed Collection raises
        ' an error for an unknown key; a nonempty Color behaves the same way.
        Dim fTable As Object = fonts.Item(Font)
        sb.Append("{")
        If Bold Then
            sb.Append("\b")
        End If
        If Italics Then
            sb.Append("\i")
        End If
        If Underline Then
            sb.Append("\ul")
        End If
        Dim c As Object
        If Color <> "" Then
            c = colors.Item(Color)
            ' Color table entry zero is the empty default before the first semicolon, so the first
            ' registered color (index 0) becomes \cf1.
            sb.Append("\cf" & (CType(c, ColorTable).index + 1))
        End If
        ' \f0 is reserved for Times New Roman, so the font's index shifts by one. \fs20 sets each
        ' run to 10 points, because RTF sizes are in half-points.
        sb.Append("\f" & fTable.index + 1 & "\fs20 ")
        sb.Append(Text)
        sb.Append("}")
    End Sub
    Public Sub AddFont(ByVal Font As String)
        Dim f As FontTable
        f.Name = Font
        If fonts Is Nothing Then
            f.index = 0
        Else
            f.index = fonts.Count
        End If
        ' The font name is the collection key, so registering the same name twice raises an error.
        fonts.Add(f, Font)
    End Sub
    Public Sub AddColor(ByVal color As String, ByVal code As String)
        Dim c As ColorTable
        c.Name = color
        If colors Is Nothing Then
            c.index = 0
        Else
            c.index = colors.Count
        End If
        c.Code = code
        colors.Add(c, color)
    End Sub
    Public Sub BeginBullet()
        sb.Append("{\bullet")
    End Sub

    Public Sub EndBullet()
        sb.Append("}")
    End Sub
    Public Sub AddBullet(ByVal Text As String, ByVal Font As String, Optional ByVal Bold As Boolean = False, _
      Optional ByVal Italics As Boolean = False, Optional ByVal Underline As Boolean = False, Optional ByVal Color As String = "")
        ' Breaks the line before each bullet, so the bullet continues the current paragraph
        ' instead of starting a new one.
        sb.Append("\line")
        BeginBullet()
        AddText(Text, Font, Bold, Italics, Underline, Color)
        EndBullet()
    End Sub
    Public Sub AddLine()
        sb.Append("\line")
    End Sub
    Public Sub AddPageBreak()
        sb.Append("\page")
    End Sub
    Public Sub AddTable(ByVal table As RTFTable)
        Dim c As Integer = 1, i As Integer, row As Object, cell As Object, u As Integer

        u = table.GetRows
        For i = 1 To u
            sb.Append("\trowd\trautofit1\intbl")
            row = table.GetRow(i)
            For Each cell In row
                ' Each cell is one inch (1440 twips) wide, so a three-cell row gets right
                ' boundaries at 1440, 2880 and 4320.
                sb.Append("\cellx" & c * 1440)
                c += 1
            Next
            c = 1
            sb.Append("{")
            For Each cell In row
                sb.Append(cell & "\cell ")
                c += 1
            Next
            sb.Append("}")
            c = 1
            ' The row definition is written again before \row, so the row closes with the same
            ' cell boundaries it opened with.
            sb.Append("{\trowd\trautofit1\intbl")
            For Each cell In row
                sb.Append("\cellx" & c * 1440)
                c += 1
            Next
            sb.Append("\row }")
        Next
    End Sub
    Function ToString() As String
        Dim i As Object, str As Object = "{\rtf1\ansi" & PageSetup & "\deff0{\fonttbl{\f0 Times New Roman;}"
        For Each i In fonts
            str = str & "{\f" & i.index + 1 & " " & i.Name & ";}"
        Next
        str = str & "}"
        str = str & "{\colortbl;"
        For Each i In colors
            ' Colors are emitted in registration order, which matches the index+1 references that
            ' AddText writes.
            str = str & CType(i, ColorTable).Code & ";"
        Next
        str = str & "}"
        Return str & sb.ToString & "}"
    End Function
    Function Clear()
        ' Empties only the body; fonts, colors and page setup remain for the next document.
        sb.Length = 0
    End Function
End Class

Public Class RTFGenerator
End Class

Public Class RTFTable
    Dim colTable As New Microsoft.VisualBasic.Collection
    Public Sub AddRow(ByVal row As Collection)
        ' Rows are added without keys, so GetRow counts from 1 in insertion order.
        colTable.Add(row)
    End Sub
    Public Function GetRow(ByVal i As Integer) As Collection
        Return colTable(i)
    End Function
    Public Function GetRows() As Integer
        Return colTable.Count
    End Function
End Class
Public Class RTFPage
    Public LMargin As Integer
    Public RMargin As Integer
    Public TMargin As Integer
    Public BMargin As Integer
    Public Landscape As Boolean
End Class
Public Class RTFParagraph
    Public LIndent As Integer
    Public RIndent As Integer
    Public FirstLineIndent As Integer
    Public Justification As rtfJustify
End Class
