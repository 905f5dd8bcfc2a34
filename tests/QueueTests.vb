Imports dataservice
Imports HL7Reader

''' <summary>
''' The PHINMS queue on a queue database made from the shipped SQL, its rows written as
''' PHINMSQueueStatus writes them (DataManager.WriteContentToPHINMSQueue): the poll reads a pending
''' row, archives and imports its payload and writes the outcome into applicationstatus.
''' </summary>
Public Class QueueTests

    Private Shared ReadOnly Sample As String = IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7")

    <Fact>
    Public Sub PollImportsAQueuedBatchArchivesItAndMarksTheRow()
        ' A new folder named by a GUID keeps archived files from earlier runs out of the
        ' comparison.
        Dim archive As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString)).FullName
        TestDatabase.StartProgram("queuename=workerqueue", "readfilefromq=True", "archivefolder=" & archive, "searchterms=Mark")
        ' The row is written with an empty service, the service the poll reads here.
        DataManager.WriteContentToPHINMSQueue("workerqueue", "", Sample)

        ' Using disposes the AutomatedImport once the single import pass returns.
        Using poll As New AutomatedImport
            poll.Import(True)
        End Using

        ' The sample batch holds three messages, all counted in the batch's log row.
        Assert.Equal(3L, CLng(TestDatabase.Scalar(DataManager.m_con, "select messagecount from importlog")))
        ' The payload is archived under the name test.txt with its content unchanged.
        Assert.Equal(IO.File.ReadAllText(Sample), IO.File.ReadAllText(IO.Path.Combine(archive, "test.txt")))
        ' The outcome appended to applicationstatus ends with the full path of the archived file.
        Assert.EndsWith("| Imported: " & archive & "\test.txt", CStr(TestDatabase.Scalar(DataManager.m_conPhinms, "select applicationstatus from workerqueue")))
    End Sub

    <Fact>
    Public Sub ThePollTakesPendingRowsOfItsServiceOnlyAndTheViewListsTheirStatus()
        TestDatabase.Configure()
        Dim note As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(note, "Not an HL7 batch: the lab's note.")
        ' Two pending rows: the sample under service ELR and a plain-text note under an empty
        ' service.
        DataManager.WriteContentToPHINMSQueue("workerqueue", "ELR", Sample)
        DataManager.WriteContentToPHINMSQueue("workerqueue", "", note)
        Dim name As String = Nothing, first As Integer, second As Integer

        ' The row's file name comes back through name, and its row id through first.
        Assert.Equal(IO.File.ReadAllText(Sample), DataManager.GetFileContentFromPHINMSQueue("workerqueue", "ELR", name, first))
        Assert.Equal("test.txt", name)
        DataManager.SetPHINMSApplicationStatus(first, "workerqueue", "processed")
        ' Once the ELR row is no longer pending, reading that service returns an empty string.
        Assert.Equal("", DataManager.GetFileContentFromPHINMSQueue("workerqueue", "ELR", name, second))
        ' The empty service picks up only the note row, whose id differs from the ELR row's.
        Assert.Equal("Not an HL7 batch: the lab's note.", DataManager.GetFileContentFromPHINMSQueue("workerqueue", "", name, second))
        Assert.NotEqual(first, second)

        ' The view filtered by ELR lists only that row, with the status set above.
        Dim view As DataTable = DataManager.GetPHINMSQueue("workerqueue", "ELR")
        Assert.Equal(1, view.Rows.Count)
        Assert.Equal("processed", view.Rows(0)("ApplicationStatus"))
    End Sub
End Class
