Imports HL7Reader

''' <summary>
''' The Administration menu's jobs on the data they act on: removing the non-reportable reports of
''' an imported batch, the audit log between two dates, and a validation rule saved as Manage Data
''' Validation saves it, applied by the next import. (Deleting a batch is in DataLayerTests.)
''' </summary>
Public Class AdministrationTests

    ''' <summary>
    ''' The sample batch of three reports that the import tests here read from the test data folder.
    ''' </summary>
    Private Shared ReadOnly Sample As String = IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7")
    ''' <summary>
    ''' These are the tables that hold rows per imported message, keyed by msgid. After the removal,
    ''' each one must hold only the kept report's rows.
    ''' </summary>
    Private Shared ReadOnly Tables As String() = {"hl7messages", "msh", "pid", "orc", "obr", "obx", "obxcombinedtexts"}

    ''' <summary>
    ''' Runs a one-value query on the program's connection and widens the result to Long. It is used
    ''' both for count(*) and for looking up an msgid.
    ''' </summary>
    Private Shared Function Count(ByVal sql As String) As Long
        Return CLng(TestDatabase.Scalar(globals.g_con, sql))
    End Function

    <Fact>
    Public Sub RemovingNonreportablesDeletesExactlyThoseReportsAndCountsThem()
        TestDatabase.StartProgram("searchterms=Mark", "text_sections_to_search=PathFinalDiagnosis")
        Assert.True(Process.Import(Sample, True))
        Dim lung As String = "(select msgid from obr where pathreportnumber = 'SP26-0002')"
        Dim colon As String = "(select msgid from obr where pathreportnumber = 'SP26-0003')"
        ' Holds the msgid of the report that must survive. It is read before the deletion so that
        ' the per-table checks below can match on it afterwards.
        Dim kept As Long = Count("select msgid from obr where pathreportnumber = 'SP26-0001'")
        ' The import leaves the lung report with status 3, and the colon report is set to 5 by
        ' hand. The test expects both values to count as non-reportable, so two of the three
        ' reports go.
        Assert.Equal(3L, Count("select reportabilitystatus from hl7messages where msgid = " & lung))
        TestDatabase.Scalar(globals.g_con, "update hl7messages set reportabilitystatus = 5 where msgid = " & colon)

        ' The returned count must be exactly the two removed reports.
        Assert.Equal(2, CInt(globals.DataService.DeleteNonreportables()))

        ' Each table must be left with one row, and that row must belong to the kept msgid. Then
        ' nothing of the removed reports remains and nothing else was taken.
        For Each table As String In Tables
            Assert.Equal(1L, Count("select count(*) from " & table))
            Assert.Equal(1L, Count("select count(*) from " & table & " where msgid = " & kept))
        Next
    End Sub

    <Fact>
    Public Sub TheAuditLogBetweenTwoDatesComparesDatesAcrossMonthAndYearEnds()
        Dim con As OleDb.OleDbConnection = TestDatabase.Open()
        ' Eight rows sit just around the edges of the ranges: one a second before the first day,
        ' several inside, one a second past the last day, and a pair across a year end. Two users
        ' are mixed so that the filtered call can be checked.
        Dim rows = {Tuple.Create(1, "admin", #11/29/2026 11:59:59 PM#), Tuple.Create(2, "admin", #11/30/2026 8:00:00 AM#),
                    Tuple.Create(3, "jsmith", #11/30/2026 5:30:00 PM#), Tuple.Create(4, "jsmith", #12/1/2026 11:59:00 PM#),
                    Tuple.Create(5, "admin", #12/2/2026 12:00:01 AM#), Tuple.Create(6, "admin", #11/30/2025 12:00:00 PM#),
                    Tuple.Create(7, "jsmith", #12/31/2025 10:00:00 AM#), Tuple.Create(8, "admin", #1/1/2026 10:00:00 AM#)}
        For Each r In rows
            ' As LogUserAction writes it: the time stamp is CStr of the date and time.
            TestDatabase.Scalar(con, "insert into useractionlog (logid, userid, datetimestamp) values (" & r.Item1 & ", '" & r.Item2 & "', '" & CStr(r.Item3) & "')")
        Next

        ' Sorts the returned rows by logid and joins the ids with commas, so the comparison does
        ' not depend on the order GetAudit returns.
        Dim ids = Function(dt As DataTable) String.Join(",", dt.Select("", "logid").Select(Function(row) CStr(row("logid"))))
        ' Both end days count as whole days. Row 4, late on the last day, is in. Row 5, one second
        ' into the next day, is out, and so is row 1, one second before the first day.
        Assert.Equal("2,3,4", ids(dataservice.DataManager.GetAudit(#11/30/2026#, #12/1/2026#)))
        ' The user argument narrows the same range to that user's rows, 3 and 4.
        Assert.Equal("3,4", ids(dataservice.DataManager.GetAudit(#11/30/2026#, #12/1/2026#, "jsmith")))
        ' Across a year end the dates must compare as dates although they are stored as text. Rows
        ' 7 and 8 match, and row 6, over a month earlier, stays out.
        Assert.Equal("7,8", ids(dataservice.DataManager.GetAudit(#12/31/2025#, #1/1/2026#)))
        con.Close()
    End Sub

    <Fact>
    Public Sub ASavedNumberRuleIsAppliedToTheNextImport()
        TestDatabase.StartProgram("searchterms=Mark")
        ' The table as Manage Data Validation saves it; a row without a data item is not saved.
        Dim rules As New DataTable
        For Each column As String In {"dataitem", "validationfunction", "Parameter", "Usage"}
            rules.Columns.Add(column)
        Next
        rules.Rows.Add("PID.19", "ISNUMBER", Nothing, Nothing)
        ' This row has no data item, so SaveValidationRules must drop it; the count of 1 below
        ' checks that.
        rules.Rows.Add(Nothing, "ISNOTEMPTY", Nothing, Nothing)
        globals.DataService.SaveValidationRules(rules)
        Assert.Equal(1, CType(globals.DataService.GetValidationRules(), DataTable).Rows.Count)
        Dim file As String = IO.Path.GetTempFileName()
        ' Makes the sample's PID.19 value end in a letter, so the saved ISNUMBER rule fails during
        ' the import.
        IO.File.WriteAllText(file, IO.File.ReadAllText(Sample).Replace("987654321", "98765432X"))

        Assert.True(Process.Import(file, True))

        ' Error code 1 is the one logged for the broken rule. Its message names the function, the
        ' item and the offending value.
        Assert.Equal("ISNUMBER:PID.19 value = 98765432X is not a number.", Convert.ToString(TestDatabase.Scalar(globals.g_con, "select errormessage from errorslog where errorcode = 1")))
        ' Only the report that carries that value gets the error.
        Assert.Equal(1L, Count("select count(*) from errorslog where errorcode = 1 and msgid = (select msgid from obr where pathreportnumber = 'SP26-0002')"))
    End Sub
End Class
