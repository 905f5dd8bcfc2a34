''' <summary>
''' Shows the error log for one batch, identified by msgid, in a read-only grid and prints it as a
''' landscape report through a print preview. Load fetches the "loginfo" table from
''' globals.DataService.GetErrorLog, binds a non-editable DataView to DataGrid1 and sets column
''' widths. Printing runs BeginPrint, then PrintPage once per page. PrintPage reads rows back
''' through the grid and keeps its place in printRow between pages. msgid must be set before the
''' form loads, because Load and PrintPage both read it.
''' </summary>
Public Class ErrorsLog
    ''' <summary>
    ''' Batch id that Load uses for the query and the window title, and PrintPage uses for the
    ''' report heading.
    ''' </summary>
    Friend msgid As Integer
    ''' <summary>
    ''' Index of the next data row to print, kept across PrintPage calls so each page resumes where
    ''' the last one stopped.
    ''' </summary>
    Private printRow As Integer = 0

    Private Sub ErrorsLog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dsLog As DataSet = globals.DataService.GetErrorLog(msgid)
        Dim grt As New DataGridTableStyle
        Me.Text = "Batch ID: " & msgid
        Dim dvLog As New DataView(dsLog.Tables("loginfo"))
        dvLog.AllowEdit = False
        dvLog.AllowNew = False
        dvLog.AllowDelete = False
        DataGrid1.DataSource = dvLog
        grt.MappingName = "loginfo"
        DataGrid1.TableStyles.Clear()
        DataGrid1.TableStyles.Add(grt)

        ' Adding a table style with a matching MappingName and no column styles makes the grid
        ' generate one style per column. These positional widths therefore need at least four
        ' columns in "loginfo".
        grt.GridColumnStyles(0).Width = 70
        grt.GridColumnStyles(1).Width = 100
        grt.GridColumnStyles(2).Width = 200
        grt.GridColumnStyles(3).Width = 120


    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        PrintPreviewDialog1.Document = PrintDocument1
        PrintPreviewDialog1.ShowDialog()
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim x, y As Integer
        Dim Value As Object
        Dim cm As CurrencyManager
        Dim columns As Integer
        Dim rows As Integer
        Dim x_offset As Integer = 20
        Dim y_offset As Integer = 40
        Dim printFont As New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)
        Dim headerFont As New Font("Arial", 8, FontStyle.Bold, GraphicsUnit.Point)
        Dim headfoot As String = "BATCH ERROR REPORT: BATCH NO: " & msgid
        ' Centers the heading: a 1100-wide page and a 300-wide heading give x_offset 400, with the
        ' Single result rounded into the Integer.
        x_offset = (e.PageBounds.Width - e.Graphics.MeasureString(headfoot, headerFont).Width) / 2
        e.Graphics.DrawString(Date.Today, headerFont, Brushes.Black, e.PageBounds.Width - 100, y_offset)
        y_offset += 20
        e.Graphics.DrawString(headfoot, headerFont, Brushes.Black, x_offset, y_offset)
        y_offset += 60

        ' Row count comes from the grid's currency manager, so it follows the bound view rather
        ' than the raw table.
        cm = DataGrid1.BindingContext(DataGrid1.DataSource)
        rows = cm.Count
        columns = DirectCast(DataGrid1.DataSource, DataView).Table.Columns.Count
        Dim dt As New DataTable("test")
        dt = DirectCast(DataGrid1.DataSource, DataView).Table

        Dim k As String
        ' Header positions accumulate: column 0 at 20, 1 at 90, 2 at 420, 3 at 660, 4 at 870, then
        ' 110 further per column. The row loop repeats these steps so values line up under
        ' headers.
        For x = 0 To columns - 1
            k = dt.Columns(x).ColumnName
            k = Replace(k, """", "")

            Select Case x
                Case 0
                    x_offset = 20
                Case 1
                    x_offset = x_offset + 70
                Case 2
                    x_offset = x_offset + 330
                Case 3
                    x_offset = x_offset + 240
                Case 4
                    x_offset = x_offset + 210
                Case Else
                    x_offset = x_offset + 110
            End Select


            e.Graphics.DrawString(k, headerFont, Brushes.Black, x_offset, y_offset)

        Next

        y_offset = y_offset + 20

        For y = printRow To rows - 1
            ' Starts a new page when under 40 units remain above the bottom margin. The y >
            ' printRow test forces at least one row per page, so paging always advances; fonts are
            ' disposed because the method exits here.
            If y > printRow AndAlso y_offset + 40 > e.MarginBounds.Bottom Then
                printRow = y
                e.HasMorePages = True
                printFont.Dispose()
                headerFont.Dispose()
                Exit Sub
            End If
            x_offset = 20
            For x = 0 To columns - 1

                Value = DataGrid1.Item(y, x)
                Select Case x
                    Case 0
                        x_offset = 20
                        e.Graphics.DrawString(Value, printFont, Brushes.Black, x_offset, y_offset)
                    Case 1
                        x_offset = x_offset + 70
                        e.Graphics.DrawString(Value, printFont, Brushes.Black, x_offset, y_offset)
                    Case 2
                        x_offset = x_offset + 330
                        ' A value over 200 characters prints its first 200 on the row line and the
                        ' rest 20 units lower, then y is restored so later columns stay on the row
                        ' line; Len of Nothing is 0.
                        If Len(Value) > 200 Then
                            e.Graphics.DrawString(Mid(Value, 1, 200), printFont, Brushes.Black, x_offset, y_offset)
                            y_offset = y_offset + 20
                            e.Graphics.DrawString(Mid(Value, 201), printFont, Brushes.Black, x_offset, y_offset)
                            y_offset = y_offset - 20
                        Else
                            e.Graphics.DrawString(Value, printFont, Brushes.Black, x_offset, y_offset)
                        End If

                    Case 3
                        x_offset = x_offset + 240
                        If Len(Value) > 200 Then
                            e.Graphics.DrawString(Mid(Value, 1, 200), printFont, Brushes.Black, x_offset, y_offset)
                            y_offset = y_offset + 20
                            e.Graphics.DrawString(Mid(Value, 201), printFont, Brushes.Black, x_offset, y_offset)
                            y_offset = y_offset - 20
                        Else
                            e.Graphics.DrawString(Value, printFont, Brushes.Black, x_offset, y_offset)
                        End If
                    Case 4
                        x_offset = x_offset + 210
                        e.Graphics.DrawString(Value, printFont, Brushes.Black, x_offset, y_offset)
                    Case Else
                        x_offset = x_offset + 110
                        e.Graphics.DrawString(Value, printFont, Brushes.Black, x_offset, y_offset)


                End Select


            Next
            y_offset = y_offset + 20
        Next

        ' Rule under the last printed row, drawn only on the final page.
        e.Graphics.DrawLine(Pens.Black, 20, y_offset, 1000, y_offset)

        ' Resets the position so a later print or preview starts from row 0.
        printRow = 0
        e.HasMorePages = False
        printFont.Dispose()
        headerFont.Dispose()
    End Sub

    Private Sub PrintDocument1_BeginPrint(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDocument1.BeginPrint
        ' Also covers a print job abandoned mid-way, which would otherwise leave printRow pointing
        ' inside the data.
        printRow = 0
    End Sub

    Private Sub PrintDocument1_QueryPageSettings(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDocument1.QueryPageSettings
        ' Margins are in hundredths of an inch; drawing uses fixed coordinates, and only
        ' MarginBounds.Bottom affects paging.
        e.PageSettings.Margins.Left = 40
        e.PageSettings.Margins.Top = 60
        e.PageSettings.Landscape = True
    End Sub
End Class
