''' <summary>
''' Writes lines of text to the log file named by Setfile.
''' </summary>
Public Module Logger
    Private m_file As String

    Public Sub Setfile(ByVal FileName As String)
        m_file = FileName
    End Sub

    ''' <summary>Empties the log file.</summary>
    Public Sub Reset()
        IO.File.WriteAllText(m_file, "")
    End Sub

    Public Sub Write(ByVal Text As String)
        IO.File.AppendAllText(m_file, Text & Environment.NewLine)
    End Sub
End Module
