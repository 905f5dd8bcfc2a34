''' <summary>
''' Declares the native FindStr routine and the paragraph justification values used by the RTF
''' builder.
''' </summary>
Module globals
    Public Declare Function FindStr Lib "emarcstring.dll" (ByVal StartIndex As Integer, ByVal Text As String, _
    ByVal Search As String, ByVal MatchedString As String, ByVal IgnorePunctuation As Integer) As Integer
End Module

Public Enum rtfJustify
    Full
    Left
    Right
    Center
End Enum
