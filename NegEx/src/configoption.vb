''' <summary>
''' The program's options, read from the option file (myconfig.cfg in the program's folder): one
''' "name=value" a line; names are matched without regard to case, and an absent option reads "".
''' </summary>
Public Module configoption
    Private m_options As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private m_file As String

    Public Sub Initialize(ByVal ConfigFile As String)
        m_file = ConfigFile
        m_options.Clear()
        For Each line As String In IO.File.ReadAllLines(ConfigFile)
            Dim i As Integer = line.IndexOf("="c)
            If i > 0 And Not line.TrimStart.StartsWith("#") Then m_options(line.Substring(0, i).Trim) = line.Substring(i + 1).Trim
        Next
    End Sub

    Public Function GetOption(ByVal Name As String) As String
        Dim value As String = ""
        m_options.TryGetValue(Name, value)
        Return value
    End Function

    ''' <summary>
    ''' Sets the options given and writes every option back, one "name=value" a line, to the file
    ''' that Initialize read; comment lines are not kept. An option already read keeps the case of its name.
    ''' </summary>
    Public Sub SaveOptions(ByVal Options As Dictionary(Of String, String))
        For Each o As KeyValuePair(Of String, String) In Options
            m_options(o.Key) = o.Value
        Next
        Dim lines As New List(Of String)
        For Each o As KeyValuePair(Of String, String) In m_options
            lines.Add(o.Key & "=" & o.Value)
        Next
        IO.File.WriteAllLines(m_file, lines.ToArray)
    End Sub
End Module
