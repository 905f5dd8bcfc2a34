''' <summary>
''' Reportability outcomes with explicit, non-sequential values; the default 0 matches no member.
''' </summary>
Public Enum reportabilitystatus
    Nocancer = 4
    Reportable = 1
    Nonreportable = 3
    ManualNonreportable = 5
    ManualReportable = 6
End Enum
