' Stand-in for System.Data.OleDb over SQLite (Mono.Data.Sqlite), used because Mono's OleDb is not
' implemented. This file: the rewrite of the Jet / T-SQL that SQLite rejects or reads differently,
' and the SQLite functions the rewritten SQL calls.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module JetSql

    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    ' A string literal (quotes doubled inside) or a double-quoted name.
    Private ReadOnly Quoted As New Regex("'(?:[^']|'')*'|""[^""]*""", Opts)
    Private ReadOnly Rules As Tuple(Of Regex, String)() = {
        Rule("^\s*delete\s+(\w+)\.\*\s+from\s+(.*)$", "delete from $1 where rowid in (select $1.rowid from $2)"),
        Rule("^\s*delete\s+from\s+(\w+)\s+from\s+(.*)$", "delete from $1 where rowid in (select $1.rowid from $2)"),
        Rule("\bcstr\s*\(([^()]*)\)", "cast($1 as text)"),
        Rule("\bconvert\s*\(\s*n?varchar\s*\(\s*\d+\s*\)\s*,([^()]*)\)", "cast($1 as text)"),
        Rule("\bcast\s*\(([^()]*?)\s+as\s+n?char\s*\(\s*(\d+)\s*\)\s*\)", "substr(cast($1 as text), 1, $2)"),
        Rule("\bisnull\s*\(([^()]*)\)", "(($1) is null)"),
        Rule("\bmid\s*\(", "substr("),
        Rule("\s*\+\s*(?=\x01)", " || "),
        Rule("(?<=\x01\d+\x01)\s*\+\s*", " || ")}
    Private ReadOnly DateCompare As New Regex("([\w.\[\]\x02]+)\s*(>=|<=|<>|=|<|>)\s*#([^#]*)#", Opts)
    Private ReadOnly DateLiteral As New Regex("#([^#]*)#", Opts)
    Private ReadOnly Saved As New Regex("[\x01\x02](\d+)[\x01\x02]")

    Private Function Rule(pattern As String, replacement As String) As Tuple(Of Regex, String)
        Return Tuple.Create(New Regex(pattern, Opts), replacement)
    End Function

    ''' <summary>
    ''' Rewrites what SQLite rejects or reads differently, working outside quoted text:
    ''' DELETE t.* FROM joins and DELETE FROM t FROM joins -> DELETE FROM t WHERE rowid IN (SELECT
    ''' t.rowid FROM joins); cstr(x), convert(varchar(n), x) -> cast(x as text); cast(x as char(n))
    ''' -> n characters; isnull(x) -> (x is null); mid( -> substr(; + beside a string literal ->
    ''' ||; COL op #date# -> jetdate(COL) op 'yyyy-MM-dd HH:mm:ss'. isnumeric and jetdate are
    ''' SQLite functions (below); iif is SQLite's own. Each ? becomes @p1, @p2, ... in order, and
    ''' their number is returned in placeholders.
    ''' </summary>
    Public Function Rewrite(sql As String, ByRef placeholders As Integer) As String
        Dim texts As New List(Of String)
        Dim s As String = Quoted.Replace(If(sql, ""),
            Function(m)
                texts.Add(m.Value)
                Return If(m.Value.StartsWith("'"), ChrW(1), ChrW(2)) & (texts.Count - 1) & If(m.Value.StartsWith("'"), ChrW(1), ChrW(2))
            End Function)
        For Each r As Tuple(Of Regex, String) In Rules
            s = r.Item1.Replace(s, r.Item2)
        Next
        s = DateCompare.Replace(s, Function(m) "jetdate(" & m.Groups(1).Value & ") " & m.Groups(2).Value & " " & IsoLiteral(m.Groups(3).Value, m.Value))
        s = DateLiteral.Replace(s, Function(m) IsoLiteral(m.Groups(1).Value, m.Value))
        Dim n As Integer = 0
        s = Regex.Replace(s, "\?", Function(m)
                                        n += 1
                                        Return "@p" & n
                                    End Function)
        placeholders = n
        Return Saved.Replace(s, Function(m) texts(Integer.Parse(m.Groups(1).Value)))
    End Function

    Private Function IsoLiteral(text As String, original As String) As String
        Dim d As String = ToIso(text)
        Return If(d Is Nothing, original, "'" & d & "'")
    End Function

    ''' <summary>Date text (current culture, else invariant, which reads M/d/yyyy) as 'yyyy-MM-dd HH:mm:ss'.</summary>
    Friend Function ToIso(text As String) As String
        Dim d As DateTime
        If DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) OrElse
           DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d) Then
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End If
        Return Nothing
    End Function

    ''' <summary>A parameter value as SQLite takes it: Nothing -> NULL, Boolean -> -1/0 as Jet stores it, Date -> ISO text.</summary>
    Public Function ToSqliteValue(value As Object) As Object
        If value Is Nothing Then Return DBNull.Value
        If TypeOf value Is Boolean Then Return If(CBool(value), -1L, 0L)
        If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        Return value
    End Function
End Module

''' <summary>jetdate(x): date text in any form DateTime reads, as 'yyyy-MM-dd HH:mm:ss'; NULL if not a date.</summary>
<SqliteFunction(Name:="jetdate", Arguments:=1, FuncType:=FunctionType.Scalar)>
Friend NotInheritable Class JetDateFunction
    Inherits SqliteFunction

    Public Overrides Function Invoke(args As Object()) As Object
        If Convert.IsDBNull(args(0)) OrElse args(0) Is Nothing Then Return DBNull.Value
        Dim iso As String = JetSql.ToIso(Convert.ToString(args(0), CultureInfo.InvariantCulture))
        Return If(iso Is Nothing, CObj(DBNull.Value), iso)
    End Function
End Class

''' <summary>isnumeric(x): 1 when x is a number or text that reads as one, else 0 (as SQL Server's ISNUMERIC).</summary>
<SqliteFunction(Name:="isnumeric", Arguments:=1, FuncType:=FunctionType.Scalar)>
Friend NotInheritable Class IsNumericFunction
    Inherits SqliteFunction

    Public Overrides Function Invoke(args As Object()) As Object
        Dim v As Object = args(0)
        If v Is Nothing OrElse Convert.IsDBNull(v) Then Return 0L
        If Not TypeOf v Is String Then Return If(TypeOf v Is Byte(), 0L, 1L)
        Dim d As Double
        Return If(Double.TryParse(CStr(v), NumberStyles.Any, CultureInfo.InvariantCulture, d), 1L, 0L)
    End Function
End Class
