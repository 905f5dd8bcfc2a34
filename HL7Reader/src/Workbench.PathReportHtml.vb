Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports OleDb
Imports System.Data.SqlClient
Imports System.Text
Partial Public Class Workbench
    Inherits System.Windows.Forms.Form

#Region " Methods "

#Region " HTML Generation "

#Region " Pathology "

    ''' <summary>
    ''' Builds an HTML page for the message selected in lstMessages and writes it into the given
    ''' WebBrowser. It emits MSH, PID and PV1 tables first, then walks the pathology rows from
    ''' globals.DataService.GetPathData. Each globals.vwdatamap_* view supplies the label and the
    ''' column name for each field. ORC/OBR blocks and the report sections appear each time pathid
    ''' changes, and specimen blocks appear each time SPMID changes. Every row then adds either an
    ''' eCC question/answer line (ValueType "CWE") or an OBX block. The whole page is assembled in
    ''' one StringBuilder, and GetHeader's output is written ahead of it in a single Document.Write.
    ''' </summary>
    Private Function GetHTMLPathReport(ByVal webbrowser1 As WebBrowser) As String
        Dim sb As StringBuilder
        ' firstEcc gates the single "eCC Report" header for the whole page, not one per pathid;
        ' showElement is set False here and never changed, so labels show only NAACCRItemName.
        Dim firstEcc, isContinuation, showElement As Boolean
        Dim headerColor As String = "#99FF99"
        showElement = False
        sb = New StringBuilder
        firstEcc = True
        isContinuation = False
        Dim rowCount As Integer
        Dim doc As HtmlDocument
        Dim drv As DataRowView
        Dim row As DataRow
        Dim dt As DataTable
        Dim result As String
        ' Starts empty, so the first eCC label takes the Else branch and is drawn white;
        ' afterwards it flips between "white" and "silver" each time a new question label starts.
        Dim bgColor As String = ""
        ' lastIdentifier, lastPathId and lastSpecimenId hold the previous path row's values, so
        ' the loop can tell when a new report, specimen or eCC question begins.
        Dim lastIdentifier As String
        Dim lastPathId, lastSpecimenId As Integer
        Dim html, filterText As String
        Dim filterParts, siteParts As String()
        Dim siteText, clinicalHistory, commentSection, finalDiag, grossPath, microPath, natureOfSpecimen, supplReports, textDiag, negatedFilters As String

        ' Navigating to an empty address gives a fresh document, so each call replaces the
        ' previous page instead of appending to it.
        webbrowser1.Navigate("")
        doc = webbrowser1.Document
        ' The body's onload calls loadarray(), so the written page must define that function, or a
        ' script error is raised when it loads.
        doc.Write("<body onload ='loadarray()' style=""background-color: lightyellow""; font-family:Arial>")
        ' Every segment and section below is a row of this one two-column table: a 150-pixel label
        ' cell and a 70% value cell, or a single colspan=2 cell for headers and report text.
        sb.Append("<table width='100%' cellpadding='2' cellspacing='0'>")
        sb.Append("<tr>")
        sb.Append("<td id='table' colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'"">")
        ' The MSH header row is always emitted, even when the map is empty; only its text is
        ' conditional. PID and PV1 below skip their header rows entirely when their maps are
        ' empty.
        If globals.vwdatamap_msh.Count > 0 Then
            sb.Append("MSH  SEGMENT<br>")
        End If
        sb.Append("</td>")
        sb.Append("</tr>")

        ' Requires at least one selected item in lstMessages; the same selected text is the key
        ' for every segment and path query in this method.
        dt = globals.DataService.GetSegmentData("MSH", lstMessages.SelectedItems(0).Text)
        ' Output is rows × map entries: two MSH data rows with five mapped fields give ten
        ' label/value lines, one block per data row.
        For Each row In dt.Rows
            For Each drv In globals.vwdatamap_msh
                sb.Append("<tr>")
                sb.Append("<td valign='top' width='150' style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold;"">")
                If showElement Then
                    sb.Append(drv("HL7Element") & " -- " & drv("NAACCRItemName") & ": ")
                Else
                    sb.Append(drv("NAACCRItemName") & ": ")
                End If
                sb.Append("</td>")
                sb.Append("<td style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                ' The map's DataFieldName names the column to read, so a map entry whose column is
                ' missing from the returned table makes row.Item throw. HtmlText turns DBNull into
                ' an empty cell and encodes the value.
                sb.Append(HtmlText(row.Item(drv("DataFieldName"))))
                sb.Append("</td>")
                sb.Append("</tr>")
            Next
        Next
        sb.Append("<tr></tr>")

        ' PID follows the same pattern as MSH: one label/value line per data row and map entry.
        ' The difference is that no colon-space follows the label when showElement is off.
        dt = globals.DataService.GetSegmentData("PID", lstMessages.SelectedItems(0).Text)
        If globals.vwdatamap_pid.Count > 0 Then
            sb.Append("<tr>")
            sb.Append("<td  colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'"">")
            sb.Append("PID SEGMENT</td></tr>")
        End If
        For Each row In dt.Rows
            For Each drv In globals.vwdatamap_pid
                sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold;"">")
                If showElement Then
                    sb.Append(drv("HL7Element") & " -- " & drv("NAACCRItemName") & ": ")
                Else
                    sb.Append(drv("NAACCRItemName") & ":")
                End If
                sb.Append("</td><td style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                sb.Append(HtmlText(row.Item(drv("DataFieldName"))))
                sb.Append("</td></tr>")
            Next
        Next

        ' Unlike MSH and PID, the PV1 header row is given a fixed 25px height.
        dt = globals.DataService.GetSegmentData("PV1", lstMessages.SelectedItems(0).Text)
        If globals.vwdatamap_pv1.Count > 0 Then
            sb.Append("<tr height='25px'>")
            sb.Append("<td  colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'"">")
            sb.Append("PV1 SEGMENT</td></tr>")
        End If
        For Each row In dt.Rows
            For Each drv In globals.vwdatamap_pv1
                sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold;"">")
                If showElement Then
                    sb.Append(drv("HL7Element") & " -- " & drv("NAACCRItemName") & ": ")
                Else
                    sb.Append(drv("NAACCRItemName") & ": ")
                End If
                sb.Append("</td><td style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                sb.Append(HtmlText(row.Item(drv("DataFieldName"))))
                sb.Append("</td></tr>")
            Next
        Next

        ' One row per pathology observation. Columns pathid, SPMID, ValueType and
        ' ObservationIdentifier* drive the layout, and the Path* columns hold the report sections.
        dt = globals.DataService.GetPathData(lstMessages.SelectedItems(0).Text)
        ' -1 sentinels make the first row always count as a new report and a new specimen,
        ' provided real ids are not -1.
        lastSpecimenId = -1
        lastPathId = -1
        lastIdentifier = ""
        For Each row In dt.Rows
            ' rowCount is counted here but not read anywhere in this method.
            rowCount += 1
            ' Report headers are emitted only when pathid changes. Example rows
            ' (5,0),(5,0),(5,2),(5,2),(6,0) as (pathid,SPMID) give: ORC/OBR plus sections on row
            ' 1, a specimen-2 block on row 3, and a new ORC/OBR on row 5.
            If lastPathId <> row("pathid") Then
                If globals.vwdatamap_orc.Count > 0 Then
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>ORC SEGMENT</b></td></tr>")
                End If
                ' ORC and OBR values are read from the current path row itself, so the first row
                ' of each pathid must carry the order fields.
                For Each drv In globals.vwdatamap_orc
                    sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;"">")
                    If showElement Then
                        sb.Append(drv("HL7Element") & " -- " & drv("NAACCRItemName") & ": ")
                    Else
                        sb.Append(drv("NAACCRItemName") & ": ")
                    End If
                    sb.Append("</td><td style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                    sb.Append(HtmlText(row.Item(drv("DataFieldName"))))
                    sb.Append("</td></tr>")
                Next
                If globals.vwdatamap_obr.Count > 0 Then
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>OBR SEGMENT</b></td></tr>")
                End If
                For Each drv In globals.vwdatamap_obr
                    sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;"">")
                    If showElement Then
                        sb.Append(drv("HL7Element") & " -- " & drv("NAACCRItemName") & ": ")
                    Else
                        sb.Append(drv("NAACCRItemName") & ": ")
                    End If
                    sb.Append("</td><td style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"" valign='bottom' width='70%'>")
                    sb.Append(HtmlText(row.Item(drv("DataFieldName"))))
                    sb.Append("</td></tr>")
                Next

                ' The indexed texts are vertical-tab-delimited lists of the eight report sections.
                ' A null siteindexedtext falls back to the filter text, so every section then
                ' comes from the same source.
                filterText = IIf(IsDBNull(row("filterindexedtext")), "", row("filterindexedtext"))
                siteText = IIf(IsDBNull(row("siteindexedtext")), filterText, row("siteindexedtext"))
                filterParts = Split(filterText, vbVerticalTab)
                siteParts = Split(siteText, vbVerticalTab)
                finalDiag = ""
                textDiag = ""
                clinicalHistory = ""
                natureOfSpecimen = ""
                grossPath = ""
                microPath = ""
                commentSection = ""
                supplReports = ""
                ' Section values are taken only when the filter text splits into exactly eight
                ' parts (UBound 7). For each part, the site value wins unless it is empty, in
                ' which case the filter value is used. With fewer or more parts, all eight stay
                ' empty and fall through to the column fallbacks below.
                If UBound(filterParts) = 7 Then
                    finalDiag = IIf(siteParts(0) = "", filterParts(0), siteParts(0))
                    textDiag = IIf(siteParts(1) = "", filterParts(1), siteParts(1))
                    clinicalHistory = IIf(siteParts(2) = "", filterParts(2), siteParts(2))
                    natureOfSpecimen = IIf(siteParts(3) = "", filterParts(3), siteParts(3))
                    grossPath = IIf(siteParts(4) = "", filterParts(4), siteParts(4))
                    microPath = IIf(siteParts(5) = "", filterParts(5), siteParts(5))
                    commentSection = IIf(siteParts(6) = "", filterParts(6), siteParts(6))
                    supplReports = IIf(siteParts(7) = "", filterParts(7), siteParts(7))
                End If
                ' Any section still empty is read from the row's _HTML column, or from the plain
                ' column when _HTML is null. Convert.ToString turns a DBNull into an empty string,
                ' so a section missing everywhere stays "".
                If finalDiag = "" Then
                    finalDiag = Convert.ToString(IIf(IsDBNull(row("PATHFINALDIAGNOSIS_HTML")), row("PATHFINALDIAGNOSIS"), row("PATHFINALDIAGNOSIS_HTML")))
                End If
                If textDiag = "" Then
                    textDiag = Convert.ToString(IIf(IsDBNull(row("PATHTEXTDIAGNOSIS_HTML")), row("PATHTEXTDIAGNOSIS"), row("PATHTEXTDIAGNOSIS_HTML")))
                End If
                If clinicalHistory = "" Then
                    clinicalHistory = Convert.ToString(IIf(IsDBNull(row("PATHCLINICALHISTORY_HTML")), row("PATHCLINICALHISTORY"), row("PATHCLINICALHISTORY_HTML")))
                End If
                If natureOfSpecimen = "" Then
                    natureOfSpecimen = Convert.ToString(If(IsDBNull(row("PATHNATUREOFSPECIMEN_HTML")), row("PATHNATUREOFSPECIMEN"), row("PATHNATUREOFSPECIMEN_HTML")))
                End If
                If grossPath = "" Then
                    grossPath = Convert.ToString(If(IsDBNull(row("PATHGROSSPATHOLOGY_HTML")), row("PATHGROSSPATHOLOGY"), row("PATHGROSSPATHOLOGY_HTML")))
                End If
                If microPath = "" Then
                    microPath = Convert.ToString(IIf(IsDBNull(row("PATHMICROPATHOLOGY_HTML")), row("PATHMICROPATHOLOGY"), row("PATHMICROPATHOLOGY_HTML")))
                End If
                If commentSection = "" Then
                    commentSection = Convert.ToString(IIf(IsDBNull(row("PATHCOMMENTSECTION_HTML")), row("PATHCOMMENTSECTION"), row("PATHCOMMENTSECTION_HTML")))
                End If
                If supplReports = "" Then
                    supplReports = Convert.ToString(IIf(IsDBNull(row("PATHSUPPLREPORTS_HTML")), row("PATHSUPPLREPORTS"), row("PATHSUPPLREPORTS_HTML")))
                End If

                ' SPMID 0 marks the report-level row. Its eight sections go through the
                ' cancer-term markup, with that row's negated filters; a null negatedfilters
                ' becomes an empty string.
                If row("SPMID") = 0 Then
                    negatedFilters = IIf(IsDBNull(row("negatedfilters")), "", row("negatedfilters"))
                    sb.Append("<tr><td colspan=2></td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Final Diagnosis</b></td></tr>")
                    ' Each section is passed to Process.MarkupCancerTermsEx with the "HTML" mode,
                    ' and the returned text is inserted without HtmlText encoding, so its markup
                    ' renders.
                    html = Process.MarkupCancerTermsEx(finalDiag, negatedFilters, "HTML")
                    ' An empty section is shown as the literal "xxx", so all eight section headers
                    ' always have a body row beneath them.
                    html = IIf(html = "", "xxx", html)
                    ' CR-LF pairs become <br> so line structure survives in HTML; lone LF or CR
                    ' characters are left as they are.
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Text Diagnosis</b></td></tr>")
                    html = Process.MarkupCancerTermsEx(textDiag, negatedFilters, "HTML")
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Clinical History</b></td></tr>")
                    html = Process.MarkupCancerTermsEx(clinicalHistory, negatedFilters, "HTML")
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Nature of Specimen</b></td></tr>")
                    html = Process.MarkupCancerTermsEx(natureOfSpecimen, negatedFilters, "HTML")
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Gross Pathology</b></td></tr>")
                    html = Process.MarkupCancerTermsEx(grossPath, negatedFilters, "HTML")
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Micro Pathology</b></td></tr>")
                    html = Process.MarkupCancerTermsEx(microPath, negatedFilters, "HTML")
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Comment Section</b></td></tr>")
                    html = Process.MarkupCancerTermsEx(commentSection, negatedFilters, "HTML")
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Supplement Reports</b></td></tr>")
                    html = Process.MarkupCancerTermsEx(supplReports, negatedFilters, "HTML")
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                ElseIf lastSpecimenId <> row("SPMID") Then
                    sb.Append("<tr><td colspan=2></td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>SPECIMEN: " & row("SPMID") & "</b></td></tr>")
                    sb.Append("<tr><td colspan=2></td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Final Diagnosis</b></td></tr>")
                    ' Specimen sections come straight from the _html columns without the
                    ' indexed-text sources or term markup. Null or empty values show "xxx" instead
                    ' of falling back to the plain columns.
                    html = IIf(IsDBNull(row("PathFinalDiagnosis_html")), "xxx", row("PathFinalDiagnosis_html"))
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Text Diagnosis</b></td></tr>")
                    html = IIf(IsDBNull(row("PathTextDiagnosis_html")), "xxx", row("PathTextDiagnosis_html"))
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Clinical History</b></td></tr>")
                    html = IIf(IsDBNull(row("PathClinicalHistory_html")), "xxx", row("PathClinicalHistory_html"))
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Nature of Specimen</b></td></tr>")
                    html = IIf(IsDBNull(row("PathNatureOfSpecimen_html")), "xxx", row("PathNatureOfSpecimen_html"))
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Gross Pathology</b></td></tr>")
                    html = IIf(IsDBNull(row("PathGrossPathology_html")), "xxx", row("PathGrossPathology_html"))
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Micro Pathology</b></td></tr>")
                    html = IIf(IsDBNull(row("PathMicroPathology_html")), "xxx", row("PathMicroPathology_html"))
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Comment Section</b></td></tr>")
                    html = IIf(IsDBNull(row("PathCommentSection_html")), "xxx", row("PathCommentSection_html"))
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Supplement Reports</b></td></tr>")
                    html = IIf(IsDBNull(row("PathSupplReports_html")), "xxx", row("PathSupplReports_html"))
                    html = IIf(html = "", "xxx", html)
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                End If
            ElseIf row("SPMID") > 0 And lastSpecimenId <> row("SPMID") Then
                sb.Append("<tr><td colspan=2></td></tr>")
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>SPECIMEN: " & row("SPMID") & "</b></td></tr>")
                sb.Append("<tr><td colspan=2></td></tr>")
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Final Diagnosis</b></td></tr>")
                html = IIf(IsDBNull(row("PathFinalDiagnosis_html")), "xxx", row("PathFinalDiagnosis_html"))
                html = IIf(html = "", "xxx", html)
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Text Diagnosis</b></td></tr>")
                html = IIf(IsDBNull(row("PathTextDiagnosis_html")), "xxx", row("PathTextDiagnosis_html"))
                html = IIf(html = "", "xxx", html)
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Clinical History</b></td></tr>")
                html = IIf(IsDBNull(row("PathClinicalHistory_html")), "xxx", row("PathClinicalHistory_html"))
                html = IIf(html = "", "xxx", html)
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Nature of Specimen</b></td></tr>")
                html = IIf(IsDBNull(row("PathNatureOfSpecimen_html")), "xxx", row("PathNatureOfSpecimen_html"))
                html = IIf(html = "", "xxx", html)
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Gross Pathology</b></td></tr>")
                html = IIf(IsDBNull(row("PathGrossPathology_html")), "xxx", row("PathGrossPathology_html"))
                html = IIf(html = "", "xxx", html)
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Micro Pathology</b></td></tr>")
                html = IIf(IsDBNull(row("PathMicroPathology_html")), "xxx", row("PathMicroPathology_html"))
                html = IIf(html = "", "xxx", html)
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Comment Section</b></td></tr>")
                html = IIf(IsDBNull(row("PathCommentSection_html")), "xxx", row("PathCommentSection_html"))
                html = IIf(html = "", "xxx", html)
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>Pathology Supplement Reports</b></td></tr>")
                html = IIf(IsDBNull(row("PathSupplReports_html")), "xxx", row("PathSupplReports_html"))
                html = IIf(html = "", "xxx", html)
                sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:normal;"">" & Replace(html, vbCrLf, "<br>") & "</td></tr>")
            End If

            ' Every row, whatever branch ran above, adds exactly one detail: an eCC line when
            ' ValueType is "CWE", otherwise an OBX block. The AndAlso check keeps a null ValueType
            ' out of the string comparison.
            If Not IsDBNull(row("ValueType")) AndAlso row("ValueType") = "CWE" Then
                ' Only the first CWE row in the whole result set adds the eCC header; later
                ' reports reuse it.
                If firstEcc Then
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>eCC Report</b></td></tr>")
                    firstEcc = False
                End If
                sb.Append("<tr>")
                ' The identifier is compared case-insensitively. VERSION rows show the code and
                ' text together in the value cell, split by a line break, and they start a new
                ' color band. They leave lastIdentifier untouched.
                If UCase(row("ObservationIdentifier")) = "VERSION" Then
                    sb.Append("<td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;")
                    ' Toggling on each new label makes consecutive questions alternate
                    ' white/silver bands, so a question's continuation rows share its band.
                    If bgColor = "white" Then
                        sb.Append("background:silver;"">")
                        bgColor = "silver"
                    Else
                        sb.Append("background:white;"">")
                        bgColor = "white"
                    End If
                    sb.Append(HtmlText(row("ObservationIdentifierText")))
                    sb.Append("</td>")
                    sb.Append("<td valign='top' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;")
                    sb.Append("background:" & bgColor & ";"">")
                    sb.Append(HtmlText(row("ObservationValueCode")))
                    sb.Append("<br/>")
                    sb.Append(HtmlText(row("ObservationValueText")))
                Else
                    ' Rows repeating the previous question text become continuation lines with a
                    ' blank label and the same color. Example: identifiers Margin, Margin, Grade
                    ' give Margin (white), blank (white) and Grade (silver).
                    If lastIdentifier <> row("ObservationIdentifierText") Then
                        sb.Append("<td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial;Font-weight:bold;")
                        If bgColor = "white" Then
                            sb.Append("background:silver;"">")
                            bgColor = "silver"
                        Else
                            sb.Append("background:white;"">")
                            bgColor = "white"
                        End If
                        sb.Append(HtmlText(row("ObservationIdentifierText")))
                        sb.Append("</td>")
                        sb.Append("<td valign='top' style=""color:black; font-size:11px; font-family:Arial;")
                        sb.Append("background:" & bgColor & ";"">")
                        sb.Append(HtmlText(row("ObservationValueText")))
                        sb.Append("</td>")
                        isContinuation = False
                    Else
                        sb.Append("<td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial;Font-weight:bold;")
                        sb.Append("background:" & bgColor & ";"">")
                        sb.Append("")
                        sb.Append("</td>")
                        sb.Append("<td valign='top' style=""color:black; font-size:11px; font-family:Arial;")
                        sb.Append("background:" & bgColor & ";"">")
                        sb.Append(HtmlText(row("ObservationValueText")))
                        sb.Append("</td>")
                        isContinuation = True
                    End If
                    sb.Append("</tr>")
                    ' Recorded only for non-VERSION rows, so a repeated question after a VERSION
                    ' row is still treated as a continuation.
                    lastIdentifier = row("ObservationIdentifierText")
                End If
            Else
                ' The OBX header is repeated for every non-CWE row, so each OBX result appears as
                ' its own titled block.
                If globals.vwdatamap_obx.Count > 0 Then
                    sb.Append("<tr><td colspan=2 style=""color:black; font-size:12px; font-family:Arial; Font-weight:bold; background-color:'" & headerColor & "'""><b>OBX SEGMENT</b></td></tr>")
                End If
                For Each drv In globals.vwdatamap_obx
                    sb.Append("<tr><td valign='top' width='150' style=""color:black; font-size:11px; font-family:Arial; Font-weight:bold;"">")
                    If showElement Then
                        sb.Append(drv("HL7Element") & " -- " & drv("NAACCRItemName") & ": ")
                    ElseIf drv("NAACCRItemName") = "" Then
                        sb.Append(drv("HL7Element"))
                    Else
                        sb.Append(drv("NAACCRItemName") & ": ")
                    End If
                    sb.Append("</td><td valign='bottom' style=""color:black; font-size:11px; font-family:Arial; Font-weight:normal;"" width='70%'>")
                    sb.Append(HtmlText(row.Item(drv("DataFieldName"))))
                    sb.Append("</td></tr>")
                Next
            End If
            ' Updated after both branches so the next row compares against this one. CInt forces
            ' both ids to integers for the <> tests above.
            lastPathId = CInt(row("pathid"))
            lastSpecimenId = CInt(row("SPMID"))
        Next

        ' sb holds the table plus the closing body and html tags.
        sb.Append("</table>")
        sb.Append("</BODY>")
        sb.Append("</html>")
        ' GetHeader receives the finished body text, and its result is written in front of it in
        ' one Write call onto the blank document opened at the start.
        doc.Write(GetHeader(sb.ToString()) & sb.ToString())
        webbrowser1.Refresh()
        Return result
    End Function

    ''' <summary>
    ''' Shared helper used for every database value placed in a cell: Nothing and DBNull give an
    ''' empty string, and anything else is converted to text and HTML-encoded.
    ''' </summary>
    Private Shared Function HtmlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        ' Encoding keeps report text from being read as markup; for example, "<5 cm & clear"
        ' becomes "&lt;5 cm &amp; clear".
        Return System.Net.WebUtility.HtmlEncode(Convert.ToString(value))
    End Function

#End Region

#End Region

#End Region

End Class
