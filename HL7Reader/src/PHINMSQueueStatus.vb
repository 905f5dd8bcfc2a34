' Shows the PHINMS queue rows for the configured queue name and service code in a details list,
' and moves message content between the queue and local files. Load fetches the rows through
' DataService and builds one list item per row, with the record ID as the item's text. Exporting
' takes two steps: Button2 only opens the save dialog, and the FileOk handler then reads the
' selected item's record ID and hands it to ExportFile. Upload reads a chosen file and passes the
' queue name, service code and file path to DataService.
Imports System.Data
Imports OleDb
Imports System.IO

Public Class PHINMSQueueStatus
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' The rows are fetched before any column is built. An exception from the fetch or from a
    ''' missing column is shown in a message box and ends loading, so the list may be left partly
    ''' filled.
    ''' </summary>
    Private Sub PHINMSQueueStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim adoCmd As New OleDbCommand
        Dim adoConn As New OleDbConnection
        Dim theItem As ListViewItem
        Dim str As String
        Dim theRow As DataRow
        Dim dt As DataTable

        Try
            ' Both values come from configuration. They are passed unchanged to DataService to
            ' pick the queue rows.
            dt = DataService.GetPHINMSQueue(configoption.GetOption("queuename"), configoption.GetOption("servicecode"))

            'Show details of the listview.
            ListView1.View = View.Details

            Me.WindowState = FormWindowState.Maximized

            'Create new column object.
            Dim columnHeader1 As New ColumnHeader()
            ' Columns are added in the same order as the values added in the loop below. That
            ' gives 14 columns for the item text plus 13 subitems, so reordering one side without
            ' the other misaligns every cell.
            columnHeader1.Text = "Record ID"
            columnHeader1.Width = 100
            ListView1.Columns.Add(columnHeader1)

            Dim columnHeader2 As New ColumnHeader()
            columnHeader2.Text = "MessageID"
            columnHeader2.Width = 100
            ListView1.Columns.Add(columnHeader2)

            Dim columnHeader3 As New ColumnHeader()
            columnHeader3.Text = "Payload Name"
            columnHeader3.Width = 200
            ListView1.Columns.Add(columnHeader3)

            Dim columnHeader4 As New ColumnHeader()
            columnHeader4.Text = "Service"
            columnHeader4.Width = 200
            ListView1.Columns.Add(columnHeader4)

            ' This Action column sits between Service and Arguments, matching the order of the
            ' Action subitem.
            Dim columnHeader15 As New ColumnHeader()
            columnHeader15.Text = "Action"
            columnHeader15.Width = 200
            ListView1.Columns.Add(columnHeader15)

            Dim columnHeader5 As New ColumnHeader()
            columnHeader5.Text = "Arguments"
            columnHeader5.Width = 200
            ListView1.Columns.Add(columnHeader5)

            Dim columnHeader6 As New ColumnHeader()
            columnHeader6.Text = "From PartyID"
            columnHeader6.Width = 200
            ListView1.Columns.Add(columnHeader6)

            Dim columnHeader7 As New ColumnHeader()
            columnHeader7.Text = "Recepient"
            columnHeader7.Width = 200
            ListView1.Columns.Add(columnHeader7)

            Dim columnHeader8 As New ColumnHeader()
            columnHeader8.Text = "Error Code"
            columnHeader8.Width = 200
            ListView1.Columns.Add(columnHeader8)

            Dim columnHeader9 As New ColumnHeader()
            columnHeader9.Text = "Error Message"
            columnHeader9.Width = 200
            ListView1.Columns.Add(columnHeader9)

            Dim columnHeader10 As New ColumnHeader()
            columnHeader10.Text = "Application Status"
            columnHeader10.Width = 200
            ListView1.Columns.Add(columnHeader10)

            Dim columnHeader11 As New ColumnHeader()
            columnHeader11.Text = "Encryption"
            columnHeader11.Width = 200
            ListView1.Columns.Add(columnHeader11)

            Dim columnHeader12 As New ColumnHeader()
            columnHeader12.Text = "Received Time"
            columnHeader12.Width = 200
            ListView1.Columns.Add(columnHeader12)

            Dim columnHeader13 As New ColumnHeader()
            columnHeader13.Text = "Last Update Time"
            columnHeader13.Width = 200
            ListView1.Columns.Add(columnHeader13)

            ' Each data row becomes one list item. RecordID has no DBNull check, so a null ID
            ' fails the string conversion and is caught below.
            For Each theRow In dt.Rows
                str = theRow("RecordID")
                theItem = New ListViewItem(str)
                ' A DBNull is shown as an empty cell, so every item keeps all 13 subitems. For
                ' example, a row with a null ErrorCode still gets an empty Error Code cell.
                ' Non-null values, including the two times, are converted to text by the
                ' assignment to str.
                str = IIf(IsDBNull(theRow("MessageID")), "", theRow("MessageID"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("PayloadName")), "", theRow("PayloadName"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("Service")), "", theRow("Service"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("Action")), "", theRow("Action"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("Arguments")), "", theRow("Arguments"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("FromPartyID")), "", theRow("FromPartyID"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("MessageRecipient")), "", theRow("MessageRecipient"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("ErrorCode")), "", theRow("ErrorCode"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("ErrorMessage")), "", theRow("ErrorMessage"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("ApplicationStatus")), "", theRow("ApplicationStatus"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("Encryption")), "", theRow("Encryption"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("ReceivedTime")), "", theRow("ReceivedTime"))
                theItem.SubItems.Add(str)
                str = IIf(IsDBNull(theRow("LastUpdateTime")), "", theRow("LastUpdateTime"))
                theItem.SubItems.Add(str)
                ListView1.Items.Add(theItem)
            Next
        Catch ex As Exception
            ' The form stays open after the error is shown.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the list and buttons in step with the form size. For example, a 900 by 700 form gives
    ''' an 800 by 600 list, with both buttons' tops at 640.
    ''' </summary>
    Private Sub PHINMSQueueStatus_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Constrain the Listview1 to Form width - 100.
        ListView1.Width = Me.Width - 100
        ' Constrain the Listview1 to Form height - 100.
        ListView1.Height = Me.Height - 100
        ' Constrain the Button1 to Form Top - 60.
        Button1.Top = Me.Height - 60
        Button2.Top = Me.Height - 60
    End Sub

    ''' <summary>
    ''' Disposing the form closes it.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' The dialog result is not checked here. The export runs from the FileOk handler, which fires
    ''' only when a file name is confirmed.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        'Show the "Save File" Dialog for the user.
        SaveFileDialog1.ShowDialog()
    End Sub

    ''' <summary>
    ''' Gets the stored content for one record ID from the configured queue and writes it to
    ''' FileName. Empty content creates no file. Any error is shown and then rethrown, so the caller
    ''' must catch it.
    ''' </summary>
    Private Sub ExportFile(ByVal RecordID As Integer, ByVal FileName As String)
        Dim strContent As String
        Try
            strContent = DataService.GetFileContentFromPHINMSQueue(RecordID, configoption.GetOption("queuename"))

            If strContent = "" Then
                MsgBox("No data exists in the PHINMS queue. Please contact your PHINMS administrator.")
                Exit Sub
            End If

            ' The StreamWriter constructor creates the file or overwrites an existing one.
            Dim objWriter As New System.IO.StreamWriter(FileName)
            objWriter.Write(strContent)
            objWriter.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
            ' Rethrown so the caller also sees the failure after the message box.
            Throw ex
        End Try
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        ' Set variable to the fully qualified name in the dialog box and store it.
        'because value in textbox can be changed before being used in the subroutine.
        If e.Cancel <> True Then
            Dim completename As String = SaveFileDialog1.FileName

            'Check to make sure that a file is selected with in list view.
            If Me.ListView1.SelectedItems.Count > 0 Then
                ' The record ID is the text of the first column of the first selected item, which
                ' Load filled from RecordID. For example, "42" becomes 42. Only one record is
                ' exported even if several items are selected.
                Dim recId As Integer = CInt(Me.ListView1.SelectedItems.Item(0).SubItems(0).Text)
                Try
                    ExportFile(recId, completename)
                Catch ex As Exception
                    ' ExportFile has already shown the message.
                End Try
            End If

        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a local file and calls DataService with the configured queue name and
    ''' service code.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click

        Dim strContent As String
        ' Cancelling the open dialog ends the upload before any file is read.
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim strFilepath As String
        strFilepath = OpenFileDialog1.FileName
        If strFilepath <> "" Then
            ' The whole file is read into memory and the reader is closed before the DataService
            ' call.
            Dim readToEndStream As New StreamReader(strFilepath)
            strContent = readToEndStream.ReadToEnd()
            readToEndStream.Close()
            ' The queue's service code is written with the file's content.
            DataService.WriteContentToPHINMSQueue(configoption.GetOption("queuename"), configoption.GetOption("servicecode"), strFilepath)
        End If

    End Sub
End Class
