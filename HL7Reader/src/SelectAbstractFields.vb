''' <summary>
''' Lets the user choose which abstract fields appear, in what order and under which section
''' headings. On load it fills three lists from DataService: the available fields not already
''' chosen, the section names, and the chosen fields with a header item inserted wherever the
''' section changes. The form-level table dtSelectedFields holds a row for each chosen field, and
''' Add and Remove change it together with the list. Header items exist only in the list. On save,
''' list order is written back as each row's Sequence, the nearest header above as its Section, and
''' the table is passed to DataService.
''' </summary>
Public Class SelectAbstractFields
    ''' <summary>
    ''' Keyed by NAACCR_Item_no; each field item in lstSelectedFields needs a row here, since
    ''' btnSave_Click and btnRemove_Click take element (0) of a Select on that number.
    ''' </summary>
    Dim dtSelectedFields As New DataTable


    Private Sub SelectAbstractFields_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dt As DataTable
        dt = DataService.GetAllAbstractFields

        Dim drElement As DataRow
        dtSelectedFields = DataService.GetUserSelectedAbstractFields

        Dim i As Integer = 0
        For Each drElement In dt.Rows
            ' Fields lacking a description or a column start are never offered.
            If Not IsDBNull(drElement.Item("description")) And Not IsDBNull(drElement.Item("columnstart")) Then
                ' Item numbers of 9999 or above are skipped.
                If drElement.Item("NAACCR_Item_no") < 9999 Then
                    ' The loop over dtSelectedFields further down also removes matching items from
                    ' lstFields.
                    If Not DataService.IsUserSelectedField(drElement.Item("NAACCR_Item_no")) Then
                        Dim oListItem As New ListItem()
                        ' Index counts only items actually added, so it runs 0, 1, 2 in list
                        ' order.
                        oListItem.Index = i
                        ' Value holds the item number as text; an empty Value is what marks a
                        ' section header elsewhere in this form.
                        oListItem.Value = CStr(drElement.Item("naaccr_item_no"))
                        If Not IsDBNull(drElement.Item("hl7element")) Then
                            oListItem.Text = drElement.Item("description") & " (" & drElement.Item("Naaccr_item_no") & ") - " & drElement.Item("HL7Element")
                        Else
                            oListItem.Text = drElement.Item("description") & " (" & drElement.Item("Naaccr_item_no") & ") "
                        End If
                        lstFields.Items.Add(oListItem)
                        i += 1
                    End If
                End If
            End If
        Next

        ' get sections
        dt = DataService.GetAbstractSections

        For Each drElement In dt.Rows
            Dim oListItem As New ListItem()
            oListItem.Text = drElement.Item("sectionname")
            lstSections.Items.Add(oListItem)
        Next

        ' Reset so the chosen fields get their own 0-based Index.
        i = 0
        Dim strSection As String = ""
        For Each drElement In dtSelectedFields.Rows
            ' A header is added each time the section differs from the previous row's, but not for
            ' an empty section; sections A, A, B, "" give headers A and B, and the last field gets
            ' no header of its own.
            If strSection <> drElement.Item("section") And drElement.Item("section") <> "" Then
                Dim oListItem As New ListItem()
                oListItem.Text = drElement.Item("section")
                strSection = drElement.Item("section")
                lstSelectedFields.Items.Add(oListItem)
            End If
            ' The HL7 element is looked up by number rather than read from the row; an empty
            ' result drops the suffix.
            Dim strHL7Element As String = DataService.GetHL7ElementByNAACCRNumber(drElement.Item("NAACCR_Item_no"))
            Dim nmi As New ListItem()
            nmi.Index = i
            nmi.Value = CStr(drElement("naaccr_item_no"))
            If strHL7Element <> "" Then
                ' The four leading spaces indent fields under their header; btnAdd_Click adds the
                ' same indent and btnRemove_Click strips it with LTrim.
                nmi.Text = "    " & drElement("description") & " (" & drElement("Naaccr_item_no") & ") - " & strHL7Element
            Else
                nmi.Text = "    " & drElement("description") & " (" & drElement("Naaccr_item_no") & ") "
            End If
            lstSelectedFields.Items.Add(nmi)

            ' remove element from lstFields
            For i2 As Integer = 0 To lstFields.Items.Count - 1
                ' Only the first match is removed and the loop exits at once, since RemoveAt
                ' shifts the remaining indices.
                If nmi.Value = lstFields.Items.Item(i2).value Then
                    lstFields.Items.RemoveAt(i2)
                    Exit For
                End If
            Next

            i += 1
            ' Set even when no header was added, so an empty section resets the tracker and the
            ' next named section gets a header.
            strSection = drElement.Item("section")
        Next
    End Sub


    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim NAACCR_ITEM_NO As String
        Dim i As Integer
        Dim strSection As String = ""
        Dim nmi As ListItem
        ' Walks the list top to bottom; a header (empty Value) sets the section for every field
        ' below it until the next header.
        For Each nmi In lstSelectedFields.Items
            If nmi.Value = "" Then
                strSection = nmi.Text
            Else
                NAACCR_ITEM_NO = nmi.Value
                ' Sequence starts at 1 and counts fields only; for header X, field 10, field 20,
                ' item 10 gets 1 and item 20 gets 2, both with section X.
                i = i + 1
                dtSelectedFields.Select("naaccr_item_no = " & NAACCR_ITEM_NO)(0).Item("Sequence") = i
                dtSelectedFields.Select("naaccr_item_no = " & NAACCR_ITEM_NO)(0).Item("Section") = strSection
            End If
        Next
        ' Marks all rows Unchanged, which also drops rows deleted earlier, before the table is
        ' handed to SaveAbstractFields.
        dtSelectedFields.AcceptChanges()
        DataService.SaveAbstractFields(dtSelectedFields)
        ' Closed first: under Mono a modal form that is only disposed leaves its owner disabled.
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        Dim cntr As Integer
        ' Copied first, as in btnDown_Click: under Mono, enumerating SelectedIndices while items move throws.
        For Each cntr In New ArrayList(lstSelectedFields.SelectedIndices)
            ' Indices are taken in ascending order, so each selected item moves one place up past
            ' its neighbour; the top item stays put.
            If cntr > 0 Then
                Dim obj As Object = lstSelectedFields.Items(cntr)
                lstSelectedFields.Items.RemoveAt(cntr)
                lstSelectedFields.Items.Insert((cntr - 1), obj)
                lstSelectedFields.SelectedIndex = cntr - 1
            End If
        Next
    End Sub


    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim index As Integer
        ' Each new row carries only the item number; Sequence and Section are filled in at save.
        For Each item As ListItem In lstFields.SelectedItems
            Dim dr As DataRow
            Dim nmi As ListItem = item
            dr = dtSelectedFields.NewRow()
            dr.Item("NAACCR_Item_no") = nmi.Value
            dtSelectedFields.Rows.Add(dr)
            ' The same ListItem object moves between the lists, so its text takes the indent here.
            nmi.Text = "    " & nmi.Text
            lstSelectedFields.Items.Add(nmi)
        Next

        ' Removes selected items until none are left; index keeps the last removed position so the
        ' selection lands on the following item, or on the last item when the end was removed.
        While lstFields.SelectedItems.Count <> 0
            index = lstFields.SelectedIndex
            lstFields.Items.Remove(lstFields.SelectedItem)
        End While
        If index < lstFields.Items.Count Then
            lstFields.SelectedIndex = index
        Else
            lstFields.SelectedIndex = lstFields.Items.Count - 1
        End If

    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim index As Integer
        For Each item As ListItem In lstSelectedFields.SelectedItems
            Dim dr As DataRow
            Dim nmi As ListItem = item
            ' A section header has no field row and is not offered as a field; it only leaves
            ' the list, as with btnREmoveSection.
            If nmi.Value = "" Then Continue For
            dr = dtSelectedFields.NewRow()
            dr.Item("NAACCR_Item_no") = nmi.Value
            ' The row is deleted here and the AcceptChanges at the end of this method removes it
            ' from the table, so save no longer sees it.
            dtSelectedFields.Select("naaccr_item_no = " & nmi.Value)(0).Delete()
            ' Undoes the indent added when the field was chosen.
            nmi.Text = LTrim(nmi.Text)

            lstFields.Items.Add(nmi)
        Next

        While lstSelectedFields.SelectedItems.Count <> 0
            index = lstSelectedFields.SelectedIndex
            lstSelectedFields.Items.Remove(lstSelectedFields.SelectedItem)
        End While
        If index < lstSelectedFields.Items.Count Then
            lstSelectedFields.SelectedIndex = index
        Else
            lstSelectedFields.SelectedIndex = lstSelectedFields.Items.Count - 1
        End If
        dtSelectedFields.AcceptChanges()
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        Dim cntr As Integer
        Dim selectedIndexes As New ArrayList
        ' Indices are copied and then reversed so the lowest item moves last; moving an item down
        ' then never shifts an index still waiting.
        For Each cntr In lstSelectedFields.SelectedIndices
            selectedIndexes.Add(cntr)
        Next
        selectedIndexes.Reverse()
        For Each cntr In selectedIndexes
            ' The last item cannot move down.
            If cntr < lstSelectedFields.Items.Count - 1 And cntr >= 0 Then
                Dim obj As Object = lstSelectedFields.Items(cntr)
                lstSelectedFields.Items.RemoveAt(cntr)
                lstSelectedFields.Items.Insert(cntr + 1, obj)
                lstSelectedFields.SelectedIndex = cntr + 1
            End If
        Next
    End Sub

    Private Sub btnProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProperties.Click
        Dim fp As New FieldProperties
        If lstSelectedFields.SelectedItems.Count = 0 Then
            MsgBox("Please select a data item from the Selecte Fields list", MsgBoxStyle.Information, "eMaRC Plus")
            Exit Sub
        End If
        ' FieldProperties works on the same table; the reference is read back after the dialog, so
        ' whatever table it leaves in dtFields is what save uses.
        fp.dtFields = dtSelectedFields
        Dim oListItem As ListItem = lstSelectedFields.SelectedItem
        fp.NAACCR_Item_no = oListItem.Value
        fp.ShowDialog()
        dtSelectedFields = fp.dtFields
    End Sub

    Private Sub btnAddSection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddSection.Click
        If lstSections.SelectedIndex >= 0 Then
            Dim oListItem As ListItem = lstSections.SelectedItem
            ' The section moves from the available list into the chosen list, inserted above the
            ' selected item or appended at the end.
            lstSections.Items.RemoveAt(lstSections.SelectedIndex)

            If lstSelectedFields.SelectedIndex >= 0 Then
                lstSelectedFields.Items.Insert(lstSelectedFields.SelectedIndex, oListItem)
            Else
                lstSelectedFields.Items.Add(oListItem)
            End If
        End If
    End Sub

    Private Sub btnREmoveSection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnREmoveSection.Click
        If lstSelectedFields.SelectedIndex >= 0 Then
            Dim oListItem As ListItem = lstSelectedFields.SelectedItem
            ' Only header items are removed here, and the header is not returned to lstSections;
            ' fields go through btnRemove_Click so their row is deleted too.
            If oListItem.Value <> "" Then
                Exit Sub
            End If
            lstSelectedFields.Items.RemoveAt(lstSelectedFields.SelectedIndex)

        End If
    End Sub

    Private Sub btnNewSection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewSection.Click
        Dim strSection As String
        strSection = InputBox("Section", "Add Section")
        If strSection <> "" Then
            Dim oListItem As New ListItem
            oListItem.Value = ""
            oListItem.Text = strSection
            ' Listed only when DataService.AddSection returns True; empty input, as from Cancel,
            ' does nothing.
            If DataService.AddSection(strSection) Then
                lstSections.Items.Add(oListItem)
            End If

        End If
    End Sub

    Private Sub btnDeleteSection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteSection.Click
        If lstSections.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If MsgBox("Are you sure you want to remove " & lstSections.SelectedItem.ToString() & "?", MsgBoxStyle.YesNo, "Delete Section") = MsgBoxResult.Yes Then
            ' Removed from the data store by its display text; header items already placed in
            ' lstSelectedFields are left alone.
            DataService.RemoveSection(lstSections.SelectedItem.ToString)
            lstSections.Items.Remove(lstSections.SelectedItem)
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Dispose()
    End Sub
    Private Function LPad(ByVal Value As String, ByVal Length As Integer, ByVal Padding As Char) As String

        ' Padding goes after Value: "ab", 5, "0" gives "ab000". When Value is already as long as
        ' Length, the loop does not run, labpad stays Nothing and Value comes back unchanged.
        Dim lableft As Integer = Length - Len(Value)
        Dim which As Integer = 0
        Dim labpad As String = Nothing

        For which = 1 To lableft
            labpad = labpad & Padding
        Next

        Return Value & labpad

    End Function

    Private Function RPad(ByVal Value As String, ByVal Length As Integer, ByVal Padding As Char) As String

        ' Padding goes before Value: "ab", 5, "0" gives "000ab".
        Dim lableft As Integer = Length - Len(Value)
        Dim which As Integer = 0
        Dim labpad As String = Nothing

        For which = 1 To lableft
            labpad = labpad & Padding
        Next

        Return labpad & Value

    End Function

    Private Sub btnCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
        Me.Dispose()
    End Sub
End Class
