''' <summary>
''' Lets the user pick pipe path fields and their order with two list boxes. lstFields holds
''' unchosen fields, and lstSelectedFields holds chosen ones indented by four spaces. The same
''' ListItem objects move between the boxes, while dtSelectedFields keeps a row for each chosen
''' field keyed by PIPESEQUENCE, matching the item's Value. Add and Remove change both the lists and
''' that table, while Up and Down change only list order. Save turns the list order into
''' DisplaySequence numbers, stores the table and reloads datamap_pipe.
''' </summary>
Public Class SelectPipePathFields
    ''' <summary>
    ''' Shared by Load, Add, Remove and Save; each item in lstSelectedFields needs a row here with
    ''' its Value as PIPESEQUENCE, or Save's lookup fails.
    ''' </summary>
    Dim dtSelectedFields As New DataTable

    Private Sub SelectPipePathFields_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dtNaaccrFields As DataTable = DataService.GetAllPipePathFields()
        dtSelectedFields = DataService.GetUserSelectedPipePathFields()
        Dim i As Integer = 0
        Dim li As ListItem
        For Each r As DataRow In dtNaaccrFields.Rows
            ' Fields the user already chose are skipped here and listed by the second loop
            ' instead.
            If Not DataService.IsUserSelectedPipePathField(r.Item("Sequence")) Then
                li = New ListItem
                li.Index = i
                li.Value = r.Item("Sequence")
                li.Text = r.Item("naaccritemname") & " (" & r.Item("Naaccr_item_no") & ")"
                lstFields.Items.Add(li)
                i = i + 1
            End If
        Next

        i = 0
        For Each r As DataRow In dtSelectedFields.Rows
            li = New ListItem
            li.Index = i
            li.Value = r.Item("pipesequence")
            li.Text = "    " & r.Item("naaccritemname") & " (" & r.Item("Naaccr_item_no") & ") "
            lstSelectedFields.Items.Add(li)
            ' Removes the first lstFields item with the same Value, keeping a chosen field out of
            ' the unchosen box.
            For j As Integer = 0 To lstFields.Items.Count - 1
                If li.Value = lstFields.Items.Item(j).value Then
                    lstFields.Items.RemoveAt(j)
                    Exit For
                End If
            Next
            i = i + 1
        Next
    End Sub


    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim selectedValue As String
        Dim displaySequence As Integer
        For Each selectedField As ListItem In lstSelectedFields.Items
            selectedValue = selectedField.Value
            ' Starts from the Integer default of 0, so the top item gets DisplaySequence 1, the
            ' next 2, and so on.
            displaySequence = displaySequence + 1

            ' Takes the first row found for this PIPESEQUENCE, so a list item without a row throws
            ' here.
            dtSelectedFields.Select("PIPESEQUENCE = " & selectedValue)(0).Item("DisplaySequence") = displaySequence
        Next
        dtSelectedFields.AcceptChanges()
        DataService.SavePathPipeFields(dtSelectedFields)
        ' The Workbench shows the fields in datamap_pipe, which Initialize loaded.
        datamap_pipe = DataService.GetUserSelectedPipePathFields
        Dispose()
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim li As ListItem
        ' The same ListItem object is moved, so its Value stays the key that Save and Remove look
        ' up.
        For Each li In lstFields.SelectedItems
            Dim selectFields As ListItem
            selectFields = li
            Dim r As DataRow = dtSelectedFields.NewRow()
            r.Item("PIPESEQUENCE") = selectFields.Value
            dtSelectedFields.Rows.Add(r)
            selectFields.Text = "    " & selectFields.Text
            lstSelectedFields.Items.Add(selectFields)
        Next
        Dim selectedIndex As Integer
        ' Each pass removes the lowest selected item and records its index. For five items with 1
        ' and 3 selected, it records 1 then 2, and index 2 of the three left is then selected. An
        ' emptied list gets -1, meaning no selection.
        Do While lstFields.SelectedItems.Count <> 0
            selectedIndex = lstFields.SelectedIndex
            lstFields.Items.Remove(lstFields.SelectedItem)
        Loop
        If selectedIndex < lstFields.Items.Count Then
            lstFields.SelectedIndex = selectedIndex
        Else
            lstFields.SelectedIndex = lstFields.Items.Count - 1
        End If

    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim li As ListItem
        For Each li In lstSelectedFields.SelectedItems
            Dim unselectFields As ListItem
            unselectFields = li
            Dim r As DataRow = dtSelectedFields.NewRow()
            r.Item("PIPESEQUENCE") = unselectFields.Value
            ' Marks the row deleted; the AcceptChanges call at the end then drops it from the
            ' table, so Save never stores it.
            Dim rdelete As DataRow() = dtSelectedFields.Select("PIPESEQUENCE = " & unselectFields.Value)
            rdelete(0).Delete()
            ' Strips the indent added by Load or Add; the item goes to the end of lstFields, not
            ' back to its former place.
            unselectFields.Text = Microsoft.VisualBasic.LTrim(unselectFields.Text)
            lstFields.Items.Add(unselectFields)
        Next
        Dim selectedIndex As Integer
        Do While lstSelectedFields.SelectedItems.Count <> 0
            selectedIndex = lstSelectedFields.SelectedIndex
            lstSelectedFields.Items.Remove(lstSelectedFields.SelectedItem)
        Loop
        If selectedIndex < lstSelectedFields.Items.Count Then
            lstSelectedFields.SelectedIndex = selectedIndex
        Else
            lstSelectedFields.SelectedIndex = lstSelectedFields.Items.Count - 1
        End If
        dtSelectedFields.AcceptChanges()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Dispose()
    End Sub


    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        ' As in btnDown_Click, the indices are copied first: under Mono, enumerating
        ' SelectedIndices while items move throws.
        Dim selectedIndexes As New ArrayList(lstSelectedFields.SelectedIndices)
        ' SelectedIndices come in ascending order, so higher items move first and a selected run
        ' keeps its order.
        For Each i As Integer In selectedIndexes
            'All above zero
            If i > 0 Then
                Dim selectedItem As Object = lstSelectedFields.Items(i)
                lstSelectedFields.Items.RemoveAt(i)
                lstSelectedFields.Items.Insert(i - 1, selectedItem)
                lstSelectedFields.SelectedIndex = i - 1
            End If
        Next
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        Dim selectedIndexes As New ArrayList
        For Each i As Integer In lstSelectedFields.SelectedIndices
            selectedIndexes.Add(i)
        Next

        'To avoid extra complication, we first revers the list,
        'so we move down the last line first, then the second last and so forth.
        selectedIndexes.Reverse()
        For Each i As Integer In selectedIndexes
            'All below the last one, and not negative
            If i < lstSelectedFields.Items.Count - 1 And i >= 0 Then
                Dim selectedItem As Object = lstSelectedFields.Items(i)
                lstSelectedFields.Items.RemoveAt(i)
                lstSelectedFields.Items.Insert(i + 1, selectedItem)
                lstSelectedFields.SelectedIndex = i + 1
            End If
        Next
    End Sub
End Class
