Public Enum UserAction
    MarkNonreportable = 1
    DeleteReport = 2
    MarkConsult = 3
    ExportAbstracts = 4
    MarkReportable = 5
End Enum

''' <summary>
''' These numbers are compared to the stored reportabilitystatus column. Changing one would
''' misclassify existing rows.
''' </summary>
Public Enum ReportabilityStatus
    Nocancer = 4
    Reportable = 1
    Nonreportable = 3
    ManualNonreportable = 5
    ManualReportable = 6
End Enum

''' <summary>
''' The values are out of declaration order, and the numbers, not the order, are what count.
''' </summary>
Public Enum processstatus
    Review = 0
    Complete = 1
    Consult = 2
    Followback = 4
    Nonreportable = 3
    Nonrelevant = 5
End Enum

Friend Enum SiteAutocode
    Yes = 1
    No = 2
End Enum

Friend Enum HistologyAutocode
    Yes = 1
    No = 2
End Enum

Friend Enum BehaviorAutocode
    Yes = 1
    No = 2
End Enum

Friend Enum SearchType
    Exact = 1
    StartsWith = 2
    EndsWith = 3
    Contains = 4
    Range = 5
    DateRange = 6
End Enum

Public Enum autocodestatus
    Notcoded = 0
    Site = 1
    Histology = 2
    SiteAndHistology = 3
End Enum

''' <summary>
''' The kind of report a text row belongs to: 1 is an HL7 path report (obxcombinedtexts); any
''' other value is a piped report row.
''' </summary>
Public Enum ReportType
    Path = 1
End Enum

''' <summary>
''' The processingstatus numbers of hl7messages as GetBatchInfo counts them.
''' </summary>
Public Enum hl7messageprocessingstatus
    NeedsReview = 0
    Complete = 1
    Nonreportable = 3
    Exported = 4
    NotReportable = 5
End Enum

Partial Public Class DataManager
    ''' <summary>
    ''' The processingstatus numbers that the search compares, named as the search names them:
    ''' the same numbers as processstatus.
    ''' </summary>
    Public Enum ProcessStatus
        Review = Global.dataservice.processstatus.Review
        Coded = Global.dataservice.processstatus.Complete
        Consultation = Global.dataservice.processstatus.Consult
        NonReportable = Global.dataservice.processstatus.Nonreportable
        Followback = Global.dataservice.processstatus.Followback
        Exempt = Global.dataservice.processstatus.Nonrelevant
    End Enum
End Class
