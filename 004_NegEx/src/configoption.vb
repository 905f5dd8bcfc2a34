''' <summary>
''' The program's options, read from the option file (myconfig.cfg in the program's folder): one
''' "name=value" a line; names are matched without regard to case, and an absent option reads "".
''' </summary>
Public Module configoption
    Private m_options As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub Initialize(ByVal ConfigFile As String)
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
End Module
