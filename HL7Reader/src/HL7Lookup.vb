''' <summary>
''' Fills ListView1 with one item per row of the DataService map table on load; a double-click
''' copies the chosen item's text into the shared field itm and closes the form, where callers can
''' read it afterwards.
''' </summary>
Public Class HL7Lookup
  Public Shared itm As String


  Private Sub ListView1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseDoubleClick
    itm = ListView1.SelectedItems(0).Text
    Me.Close()

  End Sub


  Private Sub HL7DataItemsLookup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Dim dt As DataTable = DataService.getmaptable
    For Each dr As DataRow In dt.Rows

      Dim lstItm = New ListViewItem


      lstItm.Text = dr.Item("hl7element")

      Dim t As String = dr.Item("hl7element")
      If t.IndexOf(".") > 0 Then t = t.Substring(0, t.IndexOf("."))

      lstItm.SubItems.Add(dr.Item("hl7elementname").ToString)
      ' The blank sub-item keeps the later values in their following positions.
      lstItm.SubItems.Add("")
      lstItm.SubItems.Add(dr.Item("naaccritemno").ToString)
      lstItm.SubItems.Add(dr.Item("naaccritemname").ToString)
      lstItm.SubItems.Add(dr.Item("itemusage").ToString)

      ListView1.Items.Add(lstItm)
    Next



  End Sub
End Class
