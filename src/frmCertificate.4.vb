' Handles three actions on the certificate form. A pair of radio buttons switches the text
' alignment of the form's data boxes between left and centered. A model-text handler shows or
' hides the fifth gas row depending on the model entered. A button opens a cylinder selection
' dialog and appends the chosen part numbers and validity dates to two text boxes. The handlers
' share nothing but the form's controls. The cylinder handler briefly switches the current
' thread's culture to format dates, then sets it back from curCul, so curCul must hold a valid
' culture name when it runs. System.Threading is imported for that culture switch.
Imports System.Threading

Partial Public Class frmCertificate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One handler serves both alignment radio buttons. CheckedChanged fires on the button losing
    ''' its check as well as on the one gaining it, so each click raises this event twice. sender is
    ''' typed Object, so sender.Checked is resolved late-bound at run time.
    ''' </summary>
    Private Sub rdoLeft_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoCenter.CheckedChanged, rdoLeft.CheckedChanged
        ' Ignores the event from the button being unchecked, so the alignment is applied once per
        ' click, from the button that is now checked.
        If sender.Checked = False Then Exit Sub
        ' The two branches set exactly the same controls and differ only in the alignment value. A
        ' text box added to the certificate must go into both lists, or it keeps its old alignment
        ' after one of the switches.
        If rdoLeft.Checked = True Then
            txtCalibratedDate_val.TextAlign = HorizontalAlignment.Left
            txtCertificateNumber.TextAlign = HorizontalAlignment.Left
            txtCustomerNAME.TextAlign = HorizontalAlignment.Left
            txtAddress.TextAlign = HorizontalAlignment.Left
            txtSerial_val.TextAlign = HorizontalAlignment.Left
            txtManufacturer_val.TextAlign = HorizontalAlignment.Left
            txtModel_val.TextAlign = HorizontalAlignment.Left
            txtStation_val.TextAlign = HorizontalAlignment.Left
            txtUser_val.TextAlign = HorizontalAlignment.Left
            txtGas1_1st.TextAlign = HorizontalAlignment.Left
            txtGas1_2nd.TextAlign = HorizontalAlignment.Left
            txtGas1_3rd.TextAlign = HorizontalAlignment.Left
            txtGas2_1st.TextAlign = HorizontalAlignment.Left
            txtGas2_2nd.TextAlign = HorizontalAlignment.Left
            txtGas2_3rd.TextAlign = HorizontalAlignment.Left
            txtGas3_1st.TextAlign = HorizontalAlignment.Left
            txtGas3_2nd.TextAlign = HorizontalAlignment.Left
            txtGas3_3rd.TextAlign = HorizontalAlignment.Left
            txtGas4_1st.TextAlign = HorizontalAlignment.Left
            txtGas4_2nd.TextAlign = HorizontalAlignment.Left
            txtGas4_3rd.TextAlign = HorizontalAlignment.Left
            txtGas5_1st.TextAlign = HorizontalAlignment.Left
            txtGas5_2nd.TextAlign = HorizontalAlignment.Left
            txtGas5_3rd.TextAlign = HorizontalAlignment.Left
            txtOverallResult_val.TextAlign = HorizontalAlignment.Left

            ' The zero-check boxes for gases 1 to 5 come next, four per gas, aligned with the rest
            ' so the printed columns line up.
            txtGas1Zero_apply.TextAlign = HorizontalAlignment.Left
            txtGas1Zero_before.TextAlign = HorizontalAlignment.Left
            txtGas1Zero_after.TextAlign = HorizontalAlignment.Left
            txtGas1Zero_result.TextAlign = HorizontalAlignment.Left
            txtGas2Zero_apply.TextAlign = HorizontalAlignment.Left
            txtGas2Zero_before.TextAlign = HorizontalAlignment.Left
            txtGas2Zero_after.TextAlign = HorizontalAlignment.Left
            txtGas2Zero_result.TextAlign = HorizontalAlignment.Left
            txtGas3Zero_apply.TextAlign = HorizontalAlignment.Left
            txtGas3Zero_before.TextAlign = HorizontalAlignment.Left
            txtGas3Zero_after.TextAlign = HorizontalAlignment.Left
            txtGas3Zero_result.TextAlign = HorizontalAlignment.Left
            txtGas4Zero_apply.TextAlign = HorizontalAlignment.Left
            txtGas4Zero_before.TextAlign = HorizontalAlignment.Left
            txtGas4Zero_after.TextAlign = HorizontalAlignment.Left
            txtGas4Zero_result.TextAlign = HorizontalAlignment.Left
            txtGas5Zero_apply.TextAlign = HorizontalAlignment.Left
            txtGas5Zero_before.TextAlign = HorizontalAlignment.Left
            txtGas5Zero_after.TextAlign = HorizontalAlignment.Left
            txtGas5Zero_result.TextAlign = HorizontalAlignment.Left

            ' The span-check boxes come next, five per gas, for gases 1 to 5.
            txtGas1Range.TextAlign = HorizontalAlignment.Left
            txtGas1Cons.TextAlign = HorizontalAlignment.Left
            txtGas1Before.TextAlign = HorizontalAlignment.Left
            txtGas1After.TextAlign = HorizontalAlignment.Left
            txtGas1span_result.TextAlign = HorizontalAlignment.Left
            txtGas2Range.TextAlign = HorizontalAlignment.Left
            txtGas2Cons.TextAlign = HorizontalAlignment.Left
            txtGas2Before.TextAlign = HorizontalAlignment.Left
            txtGas2After.TextAlign = HorizontalAlignment.Left
            txtGas2span_result.TextAlign = HorizontalAlignment.Left
            txtGas3Range.TextAlign = HorizontalAlignment.Left
            txtGas3Cons.TextAlign = HorizontalAlignment.Left
            txtGas3Before.TextAlign = HorizontalAlignment.Left
            txtGas3After.TextAlign = HorizontalAlignment.Left
            txtGas3span_result.TextAlign = HorizontalAlignment.Left
            txtGas4Range.TextAlign = HorizontalAlignment.Left
            txtGas4Cons.TextAlign = HorizontalAlignment.Left
            txtGas4Before.TextAlign = HorizontalAlignment.Left
            txtGas4After.TextAlign = HorizontalAlignment.Left
            txtGas4span_result.TextAlign = HorizontalAlignment.Left
            txtGas5Range.TextAlign = HorizontalAlignment.Left
            txtGas5Cons.TextAlign = HorizontalAlignment.Left
            txtGas5Before.TextAlign = HorizontalAlignment.Left
            txtGas5After.TextAlign = HorizontalAlignment.Left
            txtGas5span_result.TextAlign = HorizontalAlignment.Left

            ' The remaining single fields follow, including the cylinder part number and validity
            ' boxes filled by btnCylinder_Click.
            txtLump_val.TextAlign = HorizontalAlignment.Left
            txtbuzzer_val.TextAlign = HorizontalAlignment.Left
            txtENV.TextAlign = HorizontalAlignment.Left
            txtOBSERV.TextAlign = HorizontalAlignment.Left
            txtReplaceParts.TextAlign = HorizontalAlignment.Left
            txtNextCal.TextAlign = HorizontalAlignment.Left
            txtcylinderPartNo.TextAlign = HorizontalAlignment.Left
            txtValid.TextAlign = HorizontalAlignment.Left
            txtissue_val.TextAlign = HorizontalAlignment.Left
            txtcompanyNAME.TextAlign = HorizontalAlignment.Left
            txtExcuter.TextAlign = HorizontalAlignment.Left
            txtSignature.TextAlign = HorizontalAlignment.Left
        Else
            txtCalibratedDate_val.TextAlign = HorizontalAlignment.Center
            txtCertificateNumber.TextAlign = HorizontalAlignment.Center
            txtCustomerNAME.TextAlign = HorizontalAlignment.Center
            txtAddress.TextAlign = HorizontalAlignment.Center
            txtSerial_val.TextAlign = HorizontalAlignment.Center
            txtManufacturer_val.TextAlign = HorizontalAlignment.Center
            txtModel_val.TextAlign = HorizontalAlignment.Center
            txtStation_val.TextAlign = HorizontalAlignment.Center
            txtUser_val.TextAlign = HorizontalAlignment.Center

            txtGas1_1st.TextAlign = HorizontalAlignment.Center
            txtGas1_2nd.TextAlign = HorizontalAlignment.Center
            txtGas1_3rd.TextAlign = HorizontalAlignment.Center
            txtGas2_1st.TextAlign = HorizontalAlignment.Center
            txtGas2_2nd.TextAlign = HorizontalAlignment.Center
            txtGas2_3rd.TextAlign = HorizontalAlignment.Center
            txtGas3_1st.TextAlign = HorizontalAlignment.Center
            txtGas3_2nd.TextAlign = HorizontalAlignment.Center
            txtGas3_3rd.TextAlign = HorizontalAlignment.Center
            txtGas4_1st.TextAlign = HorizontalAlignment.Center
            txtGas4_2nd.TextAlign = HorizontalAlignment.Center
            txtGas4_3rd.TextAlign = HorizontalAlignment.Center
            txtGas5_1st.TextAlign = HorizontalAlignment.Center
            txtGas5_2nd.TextAlign = HorizontalAlignment.Center
            txtGas5_3rd.TextAlign = HorizontalAlignment.Center
            txtOverallResult_val.TextAlign = HorizontalAlignment.Center

            txtGas1Zero_apply.TextAlign = HorizontalAlignment.Center
            txtGas1Zero_before.TextAlign = HorizontalAlignment.Center
            txtGas1Zero_after.TextAlign = HorizontalAlignment.Center
            txtGas1Zero_result.TextAlign = HorizontalAlignment.Center
            txtGas2Zero_apply.TextAlign = HorizontalAlignment.Center
            txtGas2Zero_before.TextAlign = HorizontalAlignment.Center
            txtGas2Zero_after.TextAlign = HorizontalAlignment.Center
            txtGas2Zero_result.TextAlign = HorizontalAlignment.Center
            txtGas3Zero_apply.TextAlign = HorizontalAlignment.Center
            txtGas3Zero_before.TextAlign = HorizontalAlignment.Center
            txtGas3Zero_after.TextAlign = HorizontalAlignment.Center
            txtGas3Zero_result.TextAlign = HorizontalAlignment.Center
            txtGas4Zero_apply.TextAlign = HorizontalAlignment.Center
            txtGas4Zero_before.TextAlign = HorizontalAlignment.Center
            txtGas4Zero_after.TextAlign = HorizontalAlignment.Center
            txtGas4Zero_result.TextAlign = HorizontalAlignment.Center
            txtGas5Zero_apply.TextAlign = HorizontalAlignment.Center
            txtGas5Zero_before.TextAlign = HorizontalAlignment.Center
            txtGas5Zero_after.TextAlign = HorizontalAlignment.Center
            txtGas5Zero_result.TextAlign = HorizontalAlignment.Center

            txtGas1Range.TextAlign = HorizontalAlignment.Center
            txtGas1Cons.TextAlign = HorizontalAlignment.Center
            txtGas1Before.TextAlign = HorizontalAlignment.Center
            txtGas1After.TextAlign = HorizontalAlignment.Center
            txtGas1span_result.TextAlign = HorizontalAlignment.Center
            txtGas2Range.TextAlign = HorizontalAlignment.Center
            txtGas2Cons.TextAlign = HorizontalAlignment.Center
            txtGas2Before.TextAlign = HorizontalAlignment.Center
            txtGas2After.TextAlign = HorizontalAlignment.Center
            txtGas2span_result.TextAlign = HorizontalAlignment.Center
            txtGas3Range.TextAlign = HorizontalAlignment.Center
            txtGas3Cons.TextAlign = HorizontalAlignment.Center
            txtGas3Before.TextAlign = HorizontalAlignment.Center
            txtGas3After.TextAlign = HorizontalAlignment.Center
            txtGas3span_result.TextAlign = HorizontalAlignment.Center
            txtGas4Range.TextAlign = HorizontalAlignment.Center
            txtGas4Cons.TextAlign = HorizontalAlignment.Center
            txtGas4Before.TextAlign = HorizontalAlignment.Center
            txtGas4After.TextAlign = HorizontalAlignment.Center
            txtGas4span_result.TextAlign = HorizontalAlignment.Center
            txtGas5Range.TextAlign = HorizontalAlignment.Center
            txtGas5Cons.TextAlign = HorizontalAlignment.Center
            txtGas5Before.TextAlign = HorizontalAlignment.Center
            txtGas5After.TextAlign = HorizontalAlignment.Center
            txtGas5span_result.TextAlign = HorizontalAlignment.Center

            txtLump_val.TextAlign = HorizontalAlignment.Center
            txtbuzzer_val.TextAlign = HorizontalAlignment.Center
            txtENV.TextAlign = HorizontalAlignment.Center
            txtOBSERV.TextAlign = HorizontalAlignment.Center
            txtReplaceParts.TextAlign = HorizontalAlignment.Center
            txtNextCal.TextAlign = HorizontalAlignment.Center
            txtcylinderPartNo.TextAlign = HorizontalAlignment.Center
            txtValid.TextAlign = HorizontalAlignment.Center
            txtissue_val.TextAlign = HorizontalAlignment.Center
            txtcompanyNAME.TextAlign = HorizontalAlignment.Center
            txtExcuter.TextAlign = HorizontalAlignment.Center
            txtSignature.TextAlign = HorizontalAlignment.Center
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides every fifth-gas control at once, based on the model text. It has no Handles
    ''' clause, so it only runs where it is attached to an event elsewhere.
    ''' </summary>
    Private Sub lblModel_val_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tmp As Boolean
        ' The test is one exact, case-sensitive string comparison. Only that model value hides the
        ' fifth gas; any other text, including an empty box or a differently cased value, shows
        ' it.
        If txtModel_val.Text = "GX-3R" Then tmp = False Else tmp = True
        ' The alarm and reading boxes for gas 5 take the same flag, so the row is never partly
        ' visible.
        txtGas5alarm.Visible = tmp
        txtGas5_1st.Visible = tmp
        txtGas5_2nd.Visible = tmp
        txtGas5_3rd.Visible = tmp
        txtGas5Zero.Visible = tmp
        txtGas5Zero_apply.Visible = tmp
        txtGas5Zero_before.Visible = tmp
        txtGas5Zero_after.Visible = tmp
        txtGas5Zero_result.Visible = tmp

        ' The span-check row for gas 5 follows the same flag as the zero-check row above it.
        txtGas5.Visible = tmp
        txtGas5Range.Visible = tmp
        txtGas5Cons.Visible = tmp
        txtGas5Before.Visible = tmp
        txtGas5After.Visible = tmp
        txtGas5span_result.Visible = tmp
    End Sub

    ''' <summary>
    ''' Opens the cylinder picker modally and appends one part number and one validity date for each
    ''' selected row. Existing text is kept, so repeated clicks accumulate entries rather than
    ''' replacing them.
    ''' </summary>
    Private Sub btnCylinder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCylinder.Click
        Dim cylinder As New frmCylinderSelect

        ' Only Cancel aborts; any other dialog result goes on to read the selected rows.
        If cylinder.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub

        ' The separators start empty and become " , " once their box already holds text, so the
        ' first entry has no leading comma.
        Dim str1 As String = ""
        Dim str2 As String = ""
        Dim validation As DateTime
        ' Rows are read by column position: cell 2 is the part number and cell 3 the validity
        ' date. Reordering the picker's grid columns would break this.
        For i As Integer = 0 To cylinder.dgvCylinder.SelectedRows.Count - 1
            ' A row with no part number is skipped entirely, so it adds neither a part number nor
            ' a date, and the two boxes stay paired entry for entry.
            If cylinder.dgvCylinder.SelectedRows(i).Cells(2).Value Is DBNull.Value Then Continue For

            ' Example: if the box already holds "A" and the row's part is "B", the text becomes "A
            ' , B".
            If txtcylinderPartNo.Text <> "" Then str1 = " , "
            txtcylinderPartNo.Text = txtcylinderPartNo.Text & str1 & cylinder.dgvCylinder.SelectedRows(i).Cells(2).Value

            ' The date box uses its own separator check, so it formats the same way even if it was
            ' edited apart from the part-number box.
            If txtValid.Text <> "" Then str2 = " , "
            ' The cell value is converted implicitly to DateTime here, so cell 3 must hold a date
            ' for each row that reaches this line.
            validation = cylinder.dgvCylinder.SelectedRows(i).Cells(3).Value

            ' The MMMM specifier writes the month name in the current culture. The culture is
            ' switched to Brazilian Portuguese just for this call so the month name comes out in
            ' Portuguese.
            Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("pt-BR")
            ' The quoted "de" pieces are literals. The result is the day number, "de", the full
            ' month name, "de", and the four-digit year.
            txtValid.Text = txtValid.Text & str2 & Format(validation, "d ""de"" MMMM ""de"" yyyy")
            ' Restores the culture named by curCul right away, so the rest of the application
            ' keeps its own number and date formatting. This runs once per row, inside the loop.
            Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(curCul)
        Next i
    End Sub
End Class
