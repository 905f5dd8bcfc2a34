''' <summary>
''' DataManager's own SQL on a database made from the shipped SQL, through the OleDb stand-in.
''' </summary>
Public Class DataLayerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets its own connection, and Dispose
    ''' closes it.
    ''' </summary>
    Private ReadOnly con As OleDb.OleDbConnection = TestDatabase.Open()
    Private ReadOnly db As New dataservice.DataManager

    Public Sub Dispose() Implements IDisposable.Dispose
        con.Close()
    End Sub

    ''' <summary>
    ''' Runs a setup statement on the test's connection.
    ''' </summary>
    Private Sub Exec(ByVal sql As String)
        Dim cmd As New OleDb.OleDbCommand(sql, con)
        cmd.ExecuteNonQuery()
    End Sub

    <Fact>
    Public Sub LoginTakesTheAdministratorsPasswordOnly()
        ' Only the exact pair logs in. One changed character in the password, or an unknown user
        ' with the right password, fails.
        Assert.True(db.Login("admin", "admin123"))
        Assert.False(db.Login("admin", "admin124"))
        Assert.False(db.Login("nobody", "admin123"))
    End Sub

    <Fact>
    Public Sub GetHistologyJoinsCodeAndBehaviorAsText()
        ' The term is stored in lower case while the lookup uses a capital. The result joins
        ' histology and behavior with a slash.
        Exec("insert into search_terms_combined (emarcid, searchterm, histology_code, histology, behavior, length) values (1, 'adenocarcinoma', '8140', '8140', '3', 14)")
        Assert.Equal("8140/3", db.GetHistology("Adenocarcinoma"))
    End Sub

    <Fact>
    Public Sub DeleteBatchRemovesThatBatchsRowsAndNoOthers()
        ' Two identical batches are built, with each msgid equal to its batch number and one row
        ' in every message table. Deleting batch 1 can then be checked against batch 2.
        For batch As Integer = 1 To 2
            Exec("insert into importlog (importid, status) values (" & batch & ", 0)")
            Exec("insert into hl7messages (msgid, importid) values (" & batch & ", " & batch & ")")
            For Each table As String In New String() {"msh", "pid", "pv1", "errorslog", "abstract"}
                Exec("insert into " & table & " (msgid) values (" & batch & ")")
            Next
            Exec("insert into obr (pathid, msgid) values (" & batch & ", " & batch & ")")
            Exec("insert into orc (pathid, msgid) values (" & batch & ", " & batch & ")")
            Exec("insert into obx (obxid, pathid, msgid) values (" & batch & ", " & batch & ", " & batch & ")")
            Exec("insert into obxcombinedtexts (pathid, msgid) values (" & batch & ", " & batch & ")")
        Next

        db.DeleteBatch(1)

        For Each table As String In New String() {"hl7messages", "msh", "pid", "pv1", "orc", "obr", "obx", "obxcombinedtexts", "errorslog", "abstract"}
            Assert.Equal(0L, CLng(TestDatabase.Scalar(con, "select count(*) from " & table & " where msgid = 1")))
            Assert.Equal(1L, CLng(TestDatabase.Scalar(con, "select count(*) from " & table & " where msgid = 2")))
        Next
        ' Batch 1's import log row goes too, leaving only batch 2's row.
        Assert.Equal(1L, CLng(TestDatabase.Scalar(con, "select count(*) from importlog")))
    End Sub

    <Fact>
    Public Sub SaveAbstractTakesTheCodesFromTheirColumnsWhateverQuotesComeBefore()
        ' Builds a record of 6694 spaces and fills fixed 1-based columns with Mid. It holds a town
        ' name containing an apostrophe at 150, the site at 291, and histology plus behavior at
        ' 301.
        Dim record As String = Space(6694)
        Mid(record, 150, 13) = "Coeur d'Alene"
        Mid(record, 291, 4) = "C504"
        Mid(record, 301, 5) = "81403"

        Dim absrefid As Integer = dataservice.DataManager.SaveAbstract(record, "", 1, True)

        ' The codes must come from their own columns despite the quote earlier in the record.
        ' "81403" at 301 splits into histology 8140 and behavior 3.
        Assert.Equal("C504|8140|3", Convert.ToString(TestDatabase.Scalar(con, "select site || '|' || histology || '|' || behavior from abstract where absrefid = " & absrefid)))
        ' The whole record is stored unchanged, apostrophe included.
        Assert.Equal(record, Convert.ToString(TestDatabase.Scalar(con, "select abstract from abstract where absrefid = " & absrefid)))
    End Sub
End Class
