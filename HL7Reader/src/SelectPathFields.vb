' Lets the user choose which mapped HL7 fields are shown, using a checked list built from six
' segment map views. On load, the views are rebuilt and each row adds one item, checked when its
' print column is true. Save keeps the element part of each checked item, passes those elements to
' DataService, reloads the six map tables from the parser, rebuilds the views and refreshes the
' visible fields before closing. Every close also refreshes visible fields through the FormClosed
' handler.
Option Explicit On 
Imports Entities
Imports OleDb

Public Class SelectPathFields
    Dim dtSelectedFields As New DataTable
    ''' <summary>
    ''' Runs on every close, whether from Save, Cancel or the window frame, so visible fields are
    ''' refreshed even when nothing was saved.
    ''' </summary>
    Private Sub SelectPathFields_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        RefreshVisibleFields()
    End Sub
    ''' <summary>
    ''' The views are rebuilt first so that the list reflects the current map tables; items are then
    ''' added in a fixed segment order: MSH, PID, PV1, ORC, OBR, OBX.
    ''' </summary>
    Private Sub SelectFields_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadDataSegmentsViews()

        Dim drv As DataRowView
        Dim item As ListItem
        ' Rows whose datafieldname is empty are skipped. Each item's Value is the HL7 element, and
        ' its Text is the element, a tab, then the NAACCR item name; the print flag sets only
        ' whether the item starts checked.
        For Each drv In vwdatamap_msh
            If drv.Item("datafieldname") <> "" Then
                item = New ListItem
                item.Value = CStr(drv.Item("hl7element"))
                If CBool(drv.Item("print")) = True Then
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, True)
                Else
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, False)
                End If
            End If
        Next

        For Each drv In vwdatamap_pid
            If drv.Item("datafieldname") <> "" Then
                item = New ListItem
                item.Value = CStr(drv.Item("hl7element"))
                If CBool(drv.Item("print")) = True Then
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, True)
                Else
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, False)
                End If
            End If
        Next
        For Each drv In vwdatamap_pv1
            If drv.Item("datafieldname") <> "" Then
                item = New ListItem
                item.Value = CStr(drv.Item("hl7element"))
                If CBool(drv.Item("print")) = True Then
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, True)
                Else
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, False)
                End If
            End If
        Next

        For Each drv In vwdatamap_orc
            If drv.Item("datafieldname") <> "" Then
                item = New ListItem
                item.Value = CStr(drv.Item("hl7element"))
                If CBool(drv.Item("print")) = True Then
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, True)
                Else
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, False)
                End If
            End If
        Next

        For Each drv In vwdatamap_obr
            If drv.Item("datafieldname") <> "" Then
                item = New ListItem
                item.Value = CStr(drv.Item("hl7element"))
                If CBool(drv.Item("print")) = True Then
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, True)
                Else
                    item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                    lstFields.Items.Add(item, False)
                End If
            End If
        Next

        ' Unlike the other five loops, OBX rows are all listed, with no datafieldname check.
        For Each drv In vwdatamap_obx
            item = New ListItem
            item.Value = CStr(drv.Item("hl7element"))
            If CBool(drv.Item("print")) = True Then
                item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                lstFields.Items.Add(item, True)
            Else
                item.Text = drv.Item("hl7element") & vbTab & drv.Item("NAACCRItemName")
                lstFields.Items.Add(item, False)
            End If

        Next
    End Sub
    Private Sub btnSave_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim dt As New DataTable
        dt.Columns.Add(New DataColumn("Field"))
        Dim dr As DataRow
        Dim field As String
        Dim x As Object
        ' Only the text before the first tab is kept, so each checked item's string form must
        ' contain a tab; for example, an item shown as "PID-5", tab, "Patient Name" is saved as
        ' "PID-5".
        For Each x In lstFields.CheckedItems
            field = x.ToString
            field = field.Substring(0, field.IndexOf(vbTab))
            dr = dt.NewRow
            dr.Item("Field") = field
            dt.Rows.Add(dr)
            ' Committing after each add leaves every row in the Unchanged state when the table is
            ' passed on.
            dt.AcceptChanges()
        Next

        ' Unchecked fields are simply absent from the table passed here.
        DataService.SaveSelectedPathFields(dt)

        '7/29/08
        datamap_pid = g_objHL7Parser.GetMapTable("PID")
        ' The map tables must be fetched again before LoadDataSegmentsViews, because the views are
        ' rebuilt from these tables.
        datamap_msh = g_objHL7Parser.GetMapTable("MSH")
        datamap_pv1 = g_objHL7Parser.GetMapTable("PV1")
        datamap_orc = g_objHL7Parser.GetMapTable("ORC")
        datamap_obr = g_objHL7Parser.GetMapTable("OBR")
        datamap_obx = g_objHL7Parser.GetMapTable("OBX")
        '7/29/08
        LoadDataSegmentsViews()
        ' The Close call below raises FormClosed, which calls RefreshVisibleFields a second time.
        RefreshVisibleFields()
        ' Closed first: under Mono a modal form that is only disposed leaves its owner disabled.
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Nothing is saved, but the FormClosed handler still refreshes the visible fields.
        Me.Close()
        Me.Dispose()
    End Sub
End Class
