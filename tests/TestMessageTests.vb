Imports HL7Reader

''' <summary>
''' File > Test HL7 Message for Missing Required Items: the Demo form's Test button, run without
''' showing the form, on tests/data/required-items.hl7: message 1 is complete, message 2 lacks the
''' specimen collection date (OBR.7, required) and the social security number (PID.19, RE).
''' </summary>
Public Class TestMessageTests

    ''' <summary>
    ''' The Test button writes its findings to test.log in the program's start folder.
    ''' </summary>
    Private Shared ReadOnly Log As String = IO.Path.Combine(Windows.Forms.Application.StartupPath, "test.log")

    Private Shared Function RunTest(ByVal file As String) As Demo
        Dim f As New Demo
        f.txtFile.Text = file
        ' Calls the private click handler by reflection, so the test runs without showing the
        ' form.
        GetType(Demo).GetMethod("btnConvert_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.btnConvert, EventArgs.Empty})
        Return f
    End Function

    Private Shared Function IsRed(ByVal f As Demo, ByVal start As Integer) As Boolean
        ' Selects five characters starting at the item's name and compares their colour with red
        ' by ARGB value.
        f.txtRept.Select(start, 5)
        Return f.txtRept.SelectionColor.ToArgb = Drawing.Color.Red.ToArgb
    End Function

    <Fact>
    Public Sub OnlyTheMissingRequiredItemOfTheSecondMessageIsMarkedAndLogged()
        TestDatabase.StartProgram()

        Dim f As Demo = RunTest(IO.Path.Combine(TestDatabase.Folder, "data", "required-items.hl7"))

        Dim text As String = f.txtRept.Text
        Dim second As Integer = text.IndexOf("BEGINNING OF MESSAGE 2")
        ' The whole report text is passed as the failure message, so a failure shows what was
        ' written.
        Assert.True(text.IndexOf("BEGINNING OF MESSAGE 1") >= 0 And second > 0, text)
        Assert.Contains("Path Report Number: LP26-0102", text.Substring(second))
        ' The first OBR.7 found is message 1's; searching from the second header finds message
        ' 2's.
        Assert.False(IsRed(f, text.IndexOf("OBR.7")))
        Assert.True(IsRed(f, text.IndexOf("OBR.7", second)))
        ' PID.19 is missing too but is not red, because only the required OBR.7 is marked.
        Assert.False(IsRed(f, text.IndexOf("PID.19", second)))
        Assert.Equal({"Missing required data item OBR.7"}, IO.File.ReadAllLines(Log))
    End Sub

    <Fact>
    Public Sub AFileWithoutMSHShowsNothingAndEmptiesTheLog()
        TestDatabase.StartProgram()
        ' Puts an old line in the log so the test can show that the run empties it.
        IO.File.WriteAllText(Log, "Missing required data item PID.7" & vbCrLf)
        Dim file As String = IO.Path.GetTempFileName()
        ' The segments are separated by CR, as HL7 requires, and there is no MSH segment.
        IO.File.WriteAllText(file, "PID|1||MRN9^^^LP^MR||Doe^Jo" & vbCr & "OBR|1||LP26-0999^LP" & vbCr)

        Dim f As Demo = RunTest(file)

        Assert.Equal("", f.txtRept.Text)
        Assert.Equal("", IO.File.ReadAllText(Log))
    End Sub
End Class
