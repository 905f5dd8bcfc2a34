Partial Public Class Workbench

    ''' <summary>
    ''' Shows the selected report in the browser pane: the piped layout for a piped batch
    ''' (report type 2), the HL7 segments and texts otherwise.
    ''' </summary>
    Friend Sub ShowDetails()
        If Me.lstMessages.SelectedItems.Count = 0 Then Exit Sub
        If reporttype = 2 Then
            GetHTMLPipedPathReport(WebBrowser1)
        Else
            GetHTMLPathReport(WebBrowser1)
        End If
    End Sub

    ''' <summary>
    ''' The abstract ids of a report, from index 1 up (element 0 is unused).
    ''' </summary>
    Private Function GetAbstracts(ByVal MsgID As String) As Integer()
        Return DataService.GetAbsrefids(CInt(MsgID))
    End Function

    ''' <summary>
    ''' Runs on the background worker: the histology and site suggestions of the current report,
    ''' from the indexed texts that the import stored, into histcodes and psites.
    ''' </summary>
    Private Sub GetHistologySiteandBehaviorCodes()
        ' As in ShowDetails, every report type but 2 (piped) is a path report, type 1 in the data
        ' layer; consults (Source "held") come from no batch and keep reporttype 0.
        Dim type As Integer = If(reporttype = 2, 2, 1)
        Dim pathid As Integer = currPath
        If type = 1 Then pathid = DataService.GetPathtexts(currPath).Rows(0)("PathID")
        histcodes = SortHistcodes(Split(GetHistcodesEx(currPath, type, DataService.GetHistologyIndexedText(pathid, 0, type), DataService.GetNegatedHistologies(pathid, 0, type)), ":"), True)
        psites = GetSitecodesEx(currPath, type, DataService.GetSiteIndexedText(pathid, 0, type), DataService.GetNegatedSites(pathid, 0, type)).Split(":"c)
    End Sub

End Class
