''' <summary>
''' Lets the user choose what the import does for each of four kinds of validation problem, and
''' whether a message is shown. On load, each drop-down is filled with its allowed numeric codes,
''' and the code matching the shared g_ExceptionHandler settings is selected. OK writes the chosen
''' codes through DataService and then reloads g_ExceptionHandler from it. Cancel closes without
''' writing anything.
''' </summary>
Public Class ManageErrorHandling

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Arguments go in the order structures, missing required items, lengths, items, then the
        ' checkbox as 1 or 0. Each value is the stored code of the selected ListItem, not its
        ' position in the list.
        DataService.writeexceptionhandler(cmbInvalidStructures.SelectedItem.value, cmbMissingRequiredItems.SelectedItem.value, cmbInvalidItemLengths.SelectedItem.value, cmbInvalidItems.SelectedItem.value, IIf(chkDisplayMessage.Checked = True, 1, 0))
        ' The import reads the settings loaded at start, so they are loaded again for the next one.
        g_ExceptionHandler = DataService.ReadExceptionHandler
        Me.Close()
    End Sub

    Private Sub ManageErrorHandling_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Invalid Data Items:
        'Abort Batch (1)
        'Skip Message (2)
        'Write Empty Value (3)
        'Write Incoming Value (4)
        'Trim Value (5)

        cmbInvalidItemLengths.Items.Add(New ListItem(1, "Abort Batch", 0))
        ' Only some codes are offered per kind, and codes can skip numbers, as Trim Value is 5
        ' here with no 4. Matching below is therefore done by code, not by list position.
        cmbInvalidItemLengths.Items.Add(New ListItem(2, "Skip Message", 1))
        cmbInvalidItemLengths.Items.Add(New ListItem(3, "Write Empty Value", 2))
        cmbInvalidItemLengths.Items.Add(New ListItem(5, "Trim Value", 3))

        cmbInvalidItems.Items.Add(New ListItem(1, "Abort Batch", 0))
        cmbInvalidItems.Items.Add(New ListItem(2, "Skip Message", 1))
        cmbInvalidItems.Items.Add(New ListItem(3, "Write Empty Value", 2))
        cmbInvalidItems.Items.Add(New ListItem(4, "Write Incoming Value", 3))

        cmbInvalidStructures.Items.Add(New ListItem(1, "Abort Batch", 0))
        cmbInvalidStructures.Items.Add(New ListItem(2, "Skip Message", 1))

        cmbMissingRequiredItems.Items.Add(New ListItem(1, "Abort Batch", 0))
        cmbMissingRequiredItems.Items.Add(New ListItem(2, "Skip Message", 1))
        cmbMissingRequiredItems.Items.Add(New ListItem(3, "Write Empty Value", 2))

        ' Selection is by matching code, using the item's Index as SelectedIndex. For example, a
        ' stored 5 selects Trim Value at index 3. If a stored code is not offered in a list, the
        ' loop finds no match and nothing is selected in that list.
        For Each objlistItem As ListItem In cmbInvalidItemLengths.Items
            If objlistItem.Value = g_ExceptionHandler.InvalidDataLengthError Then
                cmbInvalidItemLengths.SelectedIndex = objlistItem.Index
                Exit For
            End If
        Next

        For Each objlistItem As ListItem In cmbInvalidItems.Items
            If objlistItem.Value = g_ExceptionHandler.DataItemValidationError Then
                cmbInvalidItems.SelectedIndex = objlistItem.Index
                Exit For
            End If
        Next

        For Each objlistItem As ListItem In cmbInvalidStructures.Items
            If objlistItem.Value = g_ExceptionHandler.InvalidSegmentError Then
                cmbInvalidStructures.SelectedIndex = objlistItem.Index
                Exit For
            End If
        Next

        For Each objlistItem As ListItem In cmbMissingRequiredItems.Items
            If objlistItem.Value = g_ExceptionHandler.MissingRequiredDataItem Then
                cmbMissingRequiredItems.SelectedIndex = objlistItem.Index
                Exit For
            End If
        Next

        ' ShowMessage uses the same 1/0 form that OK writes back, so any other value leaves the
        ' box unchecked.
        If g_ExceptionHandler.ShowMessage = 1 Then
            chkDisplayMessage.Checked = True
        Else
            chkDisplayMessage.Checked = False
        End If

    End Sub

    Private Sub cmbInvalidItemLengths_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbInvalidItemLengths.SelectedIndexChanged

    End Sub

End Class
