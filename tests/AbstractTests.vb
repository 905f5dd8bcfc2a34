Imports HL7Reader
Imports System.Windows.Forms

''' <summary>
''' Abstracting an imported report as the Workbench does it: the report's abstract loads into a tab
''' page, the user's edits are saved into its NAACCR record, the critical-field check passes with
''' only noncritical fields empty, and File > Export Abstracts writes the record and marks the report
''' exported.
''' </summary>
Public Class AbstractTests

    Private Shared Function Value(ByVal sql As String) As String
        Return Convert.ToString(TestDatabase.Scalar(globals.g_con, sql))
    End Function

    Private Shared Function Field(ByVal page As TabPage, ByVal item As String) As Control
        Return page.Controls.Find(item, True)(0)
    End Function

    ''' <summary>
    ''' Imports the sample batch and opens the abstract of report SP26-0001 on a new tab of the
    ''' Workbench, with the report selected in the Workbench's list.
    ''' </summary>
    Private Shared Function OpenAbstract() As TabPage
        TestDatabase.StartProgram("searchterms=Mark", "Autocode=yes", "IgnorePunctuationForSearch=yes",
            "text_sections_to_search=PathFinalDiagnosis", "texts_for_autocode=PathFinalDiagnosis")
        ' The lookup buttons take their image from the program's folder.
        Dim images As String = IO.Path.Combine(Application.StartupPath, "Images")
        IO.Directory.CreateDirectory(images)
        IO.File.Copy(IO.Path.Combine(TestDatabase.Folder, "Images", "search.gif"), IO.Path.Combine(images, "search.gif"), True)
        Assert.True(Process.Import(IO.Path.Combine(TestDatabase.Folder, "data", "reports.hl7"), True))
        Dim msgid As String = Value("select msgid from obr where pathreportnumber = 'SP26-0001'")

        ' Selected while the list's handlers are detached, as the Workbench's own would show the
        ' report as well. A list tells its selection once it has a window handle.
        Dim list As ListView = frmWorkbench.lstMessages
        frmWorkbench.lstMessages = Nothing
        list.Items.Clear()
        list.Handle.ToString()
        list.Items.Add(New ListViewItem(New String() {msgid, "", "SP26-0001", "Smith", "Jane", "F", "11/20/2026", "Valley Pathology^12D3456789^CLIA"})).Selected = True
        frmWorkbench.lstMessages = list

        Dim page As New TabPage
        frmWorkbench.tababstracts.TabPages.Clear()
        LoadAbstractFields(page)
        frmWorkbench.tababstracts.TabPages.Add(page)
        LoadAbstract(globals.DataService.GetAbsrefids(CInt(msgid))(1), page, True)
        Return page
    End Function

    ''' <summary>
    ''' The fields that the Workbench's critical check lists. The check passes without a window when
    ''' no critical field is empty; should its modal MissingCritical dialog open all the same, a
    ''' timer reads and closes it, so that the test fails instead of waiting.
    ''' </summary>
    Private Shared Function MissingCriticalFields(ByVal absrefid As Integer) As List(Of String)
        Dim listed As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is MissingCritical Then
                                           For Each item As Object In CType(f, MissingCritical).lstCritical.Items
                                               listed.Add(item.ToString)
                                           Next
                                           f.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Dim passed As Boolean = frmWorkbench.CheckCritical(absrefid)
        timer.Dispose()
        Assert.Equal(listed.Count = 0, passed)
        Return listed
    End Function

    <Fact>
    Public Sub AnEditedAbstractIsSavedAndExportedAsItsNAACCRRecord()
        Dim page As TabPage = OpenAbstract()
        Dim msgid As Integer = CInt(frmWorkbench.lstMessages.SelectedItems(0).Text)
        Assert.Equal("Smith", Field(page, "2230").Text)
        Assert.Equal("C509", Field(page, "400").Text)
        Assert.Equal("8140", Field(page, "522").Text)

        Field(page, "400").Text = "C504"
        Field(page, "410").Text = "1"
        Field(page, "440").Text = "2"
        SaveAbstracts(msgid)
        globals.DataService.MarkPathReportComplete(msgid)
        Dim file As String = IO.Path.GetTempFileName()
        Dim export As New ExportAbstracts
        export.LoadReports()

        Assert.Equal(1, export.Export(file))
        Dim record As String = Assert.Single(IO.File.ReadAllLines(file))
        Assert.Equal(6694, record.Length)
        Assert.Equal("A", record.Substring(0, 1))
        Assert.Equal("05121960", record.Substring(229, 8))
        Assert.Equal("C5041     814032", record.Substring(290, 16))
        Assert.Equal("adm", record.Substring(412, 3))
        Assert.Equal("Smith", record.Substring(1999, 25).Trim)
        Assert.Equal("SP26-0001      12D3456789", record.Substring(6650, 25))
        Assert.True(globals.DataService.IsPathReportExported(msgid))
        Assert.Equal("1", Value("select count(*) from useractionlog where actioncode = 33 and msgid = " & msgid))
    End Sub

    <Fact>
    Public Sub TheBehaviorIsChosenFromItsListWhenSavedAndWhenTheSuggestedHistologyHasOne()
        Dim page As TabPage = OpenAbstract()
        Dim behavior As ComboBox = CType(Field(page, "523"), ComboBox)
        ' The import autocoded and saved behaviour 3.
        Assert.Equal("3", behavior.SelectedValue)

        behavior.SelectedIndex = 0
        histcodes = New String() {"8140/3 - Adenocarcinoma, NOS"}
        GetType(Workbench).GetMethod("bw_RunWorkerCompleted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frmWorkbench, {Nothing, Nothing})

        Assert.Equal("3", behavior.SelectedValue)
    End Sub

    <Fact>
    Public Sub TheCriticalCheckPassesWithOnlyNoncriticalFieldsEmpty()
        Dim page As TabPage = OpenAbstract()
        Dim msgid As Integer = CInt(frmWorkbench.lstMessages.SelectedItems(0).Text)
        Field(page, "410").Text = ""
        Field(page, "2230").Text = "Smith"
        SaveAbstracts(msgid)
        Assert.Empty(MissingCriticalFields(CInt(page.Tag)))
    End Sub
End Class
