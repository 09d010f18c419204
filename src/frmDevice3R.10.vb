' Validates, commits and colors entries in the dgvSensor grid of a device settings form. When a
' cell starts editing, dgvSensor_EditingControlShowing saves the cell's original value in
' m_dgvSensorOrgStr and attaches dgvSensor_Validating to the editing TextBox. Validating either
' commits the text or puts the saved value back, and the shared flag m_DoNotExec stops its own
' grid writes from validating again. CurrentCellChanged places one of three combo boxes over
' columns 0, 6, 12 and 13. Any cell painted with the row-header back color counts as locked:
' CellBeginEdit refuses to edit it, the combos stay hidden over it and AlarmCheck skips it.
Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form

    '***************************************************************************
    '機能 : 入力文字チェック(Validating)
    '
    '入力   : sender - イベント発生元
    '       : e - イベント引数
    '
    '返り値 : なし
    '
    '***************************************************************************
    Private Sub dgvSensor_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim aCol As Short, aRow As Short
        Dim TmpStr As String
        Dim Values As Single
        Dim Tmp_DATE As Date
        Dim ex As Exception

        ' The handler sets m_DoNotExec while it writes into the grid, and this early exit keeps
        ' those writes from running validation again.
        If m_DoNotExec = True Then Exit Sub

        With dgvSensor
            aCol = .CurrentCellAddress.X
            aRow = .CurrentCellAddress.Y

            '値をチェックする
            If .Item(0, aRow).Value = "---(---)" Then
                '空欄で確定
                m_DoNotExec = True
                ' A row whose sensor column holds the "---(---)" placeholder takes "*****"
                ' whatever was typed, with no further checks.
                .Item(aCol, aRow).Value = "*****"
                m_DoNotExec = False
                Exit Sub
            End If

            ' The guard stays set until the end of the handler, so the commit or restore writes
            ' below cannot start this handler again.
            m_DoNotExec = True
            ' sender is the editing TextBox attached in dgvSensor_EditingControlShowing, so its
            ' Text is the input that has not been committed yet.
            TmpStr = sender.text

            ' Text made only of spaces counts as blank and goes to the blank branch at the bottom.
            If Len(Trim(TmpStr)) > 0 Then
                If IsNumeric(TmpStr) Then
                    ' Columns 1, 2, 3 and 7 check the 0..FULL_SCALE range first, columns 4 and 5
                    ' skip that check, and columns 10 and 11 take dates. Numeric input in any
                    ' other column, such as 6, matches no case, is not cancelled and is committed
                    ' as typed.
                    Select Case aCol
                        Case 1      '(1.0)濃度１
                            ' The range is inclusive. With FULL_SCALE 100, "100" passes, while
                            ' "100.5" and "-1" cancel.
                            If (CSng(TmpStr) >= 0) And (CSng(TmpStr) <= .Item("FULL_SCALE", aRow).Value) Then
                                ' The input and the row's DIGIT cell go to CreateDenstSend. Its
                                ' result, not the raw text, is what CheckMaxMin judges and what is
                                ' shown after formatting with the row's POINT cell.
                                Values = g_ClsOther.CreateDenstSend(CSng(TmpStr), .Item("DIGIT", aRow).Value)
                                '２１行目 HexをDecに変換する場合がある
                                If CheckMaxMin(aRow, Values, aCol) = False Then
                                    ' Cancelling keeps focus in the cell, and the commit step at
                                    ' the end writes back the value saved before editing.
                                    e.Cancel = True
                                Else
                                    sender.text = g_ClsOther.GasValueAtFormat(Values, .Item("POINT", aRow).Value)
                                End If
                            Else
                                e.Cancel = True
                            End If
                        Case 2
                            If (CSng(TmpStr) >= 0) And (CSng(TmpStr) <= .Item("FULL_SCALE", aRow).Value) Then
                                Values = g_ClsOther.CreateDenstSend(CSng(TmpStr), .Item("DIGIT", aRow).Value)
                                '２１行目 HexをDecに変換する場合がある
                                If CheckMaxMin(aRow, Values, aCol) = False Then
                                    e.Cancel = True
                                Else
                                    sender.text = g_ClsOther.GasValueAtFormat(Values, .Item("POINT", aRow).Value)
                                End If
                            Else
                                e.Cancel = True
                            End If
                        Case 3
                            If (CSng(TmpStr) >= 0) And (CSng(TmpStr) <= .Item("FULL_SCALE", aRow).Value) Then
                                Values = g_ClsOther.CreateDenstSend(CSng(TmpStr), .Item("DIGIT", aRow).Value)
                                '２１行目 HexをDecに変換する場合がある
                                If CheckMaxMin(aRow, Values, aCol) = False Then
                                    e.Cancel = True
                                Else
                                    sender.text = g_ClsOther.GasValueAtFormat(Values, .Item("POINT", aRow).Value)
                                End If
                            Else
                                e.Cancel = True
                            End If
                        Case 4
                            ' Column 4 has no FULL_SCALE range check, so CheckMaxMin alone decides
                            ' whether the value is accepted.
                            Values = g_ClsOther.CreateDenstSend(CSng(TmpStr), .Item("DIGIT", aRow).Value)
                            '２１行目 HexをDecに変換する場合がある
                            If CheckMaxMin(aRow, Values, aCol) = True Then
                                sender.text = g_ClsOther.GasValueAtFormat(Values, .Item("POINT", aRow).Value)
                            Else
                                e.Cancel = True
                            End If
                        Case 5
                            Values = g_ClsOther.CreateDenstSend(CSng(TmpStr), .Item("DIGIT", aRow).Value)
                            '２１行目 HexをDecに変換する場合がある
                            If CheckMaxMin(aRow, Values, aCol) = True Then
                                sender.text = g_ClsOther.GasValueAtFormat(Values, .Item("POINT", aRow).Value)
                            Else
                                e.Cancel = True
                            End If
                        Case 7
                            ' Numeric input in column 7 gets the same checks as columns 1 to 3.
                            ' Column 7 is also the only column that accepts a blank or "*****".
                            If (CSng(TmpStr) >= 0) And (CSng(TmpStr) <= .Item("FULL_SCALE", aRow).Value) Then
                                Values = g_ClsOther.CreateDenstSend(CSng(TmpStr), .Item("DIGIT", aRow).Value)
                                '２１行目 HexをDecに変換する場合がある
                                If CheckMaxMin(aRow, Values, aCol) = True Then
                                    sender.text = g_ClsOther.GasValueAtFormat(Values, .Item("POINT", aRow).Value)
                                Else
                                    e.Cancel = True
                                End If
                            Else
                                e.Cancel = True
                            End If
                        Case 10, 11
                            ' This fallback gives the Format call below a value when CDate throws.
                            ' In that case e.Cancel is already set, so the grid cell gets the
                            ' saved original rather than this date.
                            Tmp_DATE = CDate("2018/01/01")
                            ' A date must be exactly six digits in yyMMdd form, and IsNumeric has
                            ' already ruled out letters.
                            If TmpStr.Length <> 6 Then
                                e.Cancel = True
                            Else
                                Try
                                    ' The century is fixed at 20: "240315" becomes "2024/03/15".
                                    ' An impossible date such as "241332" makes CDate throw, and
                                    ' the edit is cancelled.
                                    Tmp_DATE = CDate("20" & Mid(TmpStr, 1, 2) & "/" & Mid(TmpStr, 3, 2) & "/" & Mid(TmpStr, 5, 2))
                                Catch ex
                                    e.Cancel = True
                                End Try
                                ' Formatting the parsed date back to yyMMdd puts accepted input in
                                ' one canonical form.
                                sender.text = Format(Tmp_DATE, "yyMMdd")
                            End If
                    End Select
                Else
                    '数値以外の場合チェック
                    If InStr(TmpStr, "*****") <> 0 Then
                        ' Text that contains "*****" anywhere is allowed only in column 7, where
                        ' it is reduced to exactly "*****".
                        If aCol <> 7 Then
                            e.Cancel = True
                        Else
                            sender.text = "*****"
                        End If
                    ElseIf aCol = 6 Then
                        ' InStr with "ABCDE" as the haystack accepts any unbroken run of those
                        ' letters. "C" and "BC" pass; "F" and "CA" cancel.
                        If InStr("ABCDE", TmpStr) <> 0 Then
                            sender.text = TmpStr
                        Else
                            e.Cancel = True
                        End If
                    Else
                        ' Any other non-numeric text is rejected in every column.
                        e.Cancel = True
                    End If
                End If
            Else
                '空白の場合チェック
                If aCol <> 7 Then        '空白時エラーコードを許可
                    ' A blank is rejected everywhere except column 7, where it is stored as
                    ' "*****".
                    e.Cancel = True
                Else
                    sender.text = "*****"
                End If
            End If
            ' On success the text goes into the cell and the form is marked modified. On failure
            ' the cell gets back m_dgvSensorOrgStr, which was captured when editing began.
            If e.Cancel <> True Then
                .Item(aCol, aRow).Value = sender.text
                m_IsModify = True
            Else
                .Item(aCol, aRow).Value = m_dgvSensorOrgStr
            End If
            ' Clearing the guard lets validation run again for the next edit.
            m_DoNotExec = False
        End With
    End Sub


    '===========================================================================
    ' 機能 : 編集可能なセルをクリックした時に背景色が黒ならキャンセル
    '
    ' 引数 : sender  ： イベント発生元
    '      : e       ： イベント引数
    ' 戻り値 : なし
    '
    '===========================================================================
    Private Sub dgvSensor_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvSensor.CellBeginEdit
        With dgvSensor
            ' Equality with the row-header back color is the form's marker for a locked cell, and
            ' AlarmCheck and the combo overlays test the same thing.
            If .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = .RowHeadersDefaultCellStyle.BackColor Then          '背景色が黒ならば
                e.Cancel = True
            End If
        End With
    End Sub

    Private Sub dgvSensor_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvSensor.CellEndEdit
        ' Each finished edit recolors the alarm cells. AlarmCheck's returned row index is not used
        ' here.
        Call AlarmCheck()
        m_IsModify = True
    End Sub

    '===========================================================================
    ' 機能 : 選択が変更されたとき
    '
    ' 引数 : sender  ： イベント発生元
    '      : e       ： イベント引数
    ' 戻り値 : なし
    '
    '===========================================================================
    Private Sub dgvSensor_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvSensor.CurrentCellChanged
        Dim myDevice As GX3R
        Dim cellRectangle As Rectangle
        Dim i As Integer, tmp_name As String
        Dim cmbRect As Rectangle
        Dim cmbRect2 As Rectangle
        Dim tmpCMB As ComboBox

        With dgvSensor
            ' A read-only grid never shows any of the combo overlays.
            If .ReadOnly Then
                Exit Sub        '常にReadOnlyならば終了
            End If

            If sender.CurrentCell Is Nothing Then
                Exit Sub
            End If

            If sender.CurrentCell.ColumnIndex = 0 Then          'Sensor filed
                ' The device is looked up by the serial number in the header text box. If no
                ' device is found, no sensor list can be built, so no combo appears.
                myDevice = CType(g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text), GX3R)
                If myDevice Is Nothing Then
                    Exit Sub
                End If
                mCol = Me.dgvSensor.CurrentCell.ColumnIndex
                mRow = Me.dgvSensor.CurrentCell.RowIndex

                ' The cell's display rectangle is relative to the grid, so the combo is offset by
                ' the grid's own Left and Top below.
                cellRectangle = .GetCellDisplayRectangle(mCol, mRow, True)

                ' Only one overlay is shown at a time, so the other two are hidden first.
                cmbCalGrp.Visible = False
                cmbSensorOnOff.Visible = False

                With Me.cmbSensor
                    ' The combo stays hidden while it is moved and refilled, and is shown at the
                    ' end only if the row is not locked.
                    .Visible = False
                    .Width = cellRectangle.Width
                    .Height = cellRectangle.Height
                    .Left = sender.left + cellRectangle.Left
                    .Top = sender.top + cellRectangle.Top
                    Call .Items.Clear()
                    ' Entries 0 to 29 are added in order, so each combo index equals its LIData
                    ' index. CheckGasSelect searches over the same range.
                    For i = 0 To 29
                        ' An entry named "**********" is listed as "---(---)", the same text that
                        ' Validating and AlarmCheck treat as an empty sensor.
                        If myDevice.LIData(mRow, i).Name <> "**********" Then
                            ' Only in row 4 is an "EXTRA" entry at index 1 listed by its bare name
                            ' without the unit and scale formatting.
                            If mRow = 4 And i = 1 And myDevice.LIData(mRow, i).Name = "EXTRA" Then '仮対応' Line5のみこの後に空欄追加なしで
                                tmp_name = myDevice.LIData(mRow, i).Name
                            Else
                                tmp_name = g_ClsOther.GasNameAndUnitStr(        _
                                    myDevice.LIData(mRow, i).Name,      _
                                    myDevice.LIData(mRow, i).Unit,      _
                                    myDevice.LIData(mRow, i).FullScale,     _
                                    myDevice.LIData(mRow, i).Point  _
                                                                            )
                            End If
                        Else
                            tmp_name = "---(---)"
                        End If
                        Call .Items.Add(tmp_name)
                    Next
                    Call .ResetText()
                    ' The text is preset from the cell, so the combo opens showing the current
                    ' choice.
                    .Text = CStr(sender.CurrentCell.Value)
                    Call .BringToFront()
                    ' Visibility depends on whether column 0 of this row is locked.
                    If Me.dgvSensor.Rows(mRow).Cells(0).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        .Visible = True
                    End If
                End With
            ElseIf sender.CurrentCell.ColumnIndex = 6 Then          'Cal grp filed
                Me.cmbSensor.Visible = False
                Me.cmbSensorOnOff.Visible = False

                mCol = Me.dgvSensor.CurrentCell.ColumnIndex
                mRow = Me.dgvSensor.CurrentCell.RowIndex

                cmbRect = .GetCellDisplayRectangle(mCol, mRow, True)

                With Me.cmbCalGrp
                    .Visible = False

                    .Width = cmbRect.Width
                    .Height = cmbRect.Height
                    .Left = sender.left + cmbRect.Left
                    .Top = sender.top + cmbRect.Top

                    Call .Items.Clear()

                    ' The fixed letters A to E here are the same set Validating accepts when text
                    ' is typed into column 6.
                    Call .Items.Add("A")
                    Call .Items.Add("B")
                    Call .Items.Add("C")
                    Call .Items.Add("D")
                    Call .Items.Add("E")

                    Call .ResetText()
                    .Text = CStr(sender.CurrentCell.Value)
                    Call .BringToFront()

                    If Me.dgvSensor.Rows(mRow).Cells(mCol).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        .Visible = True
                    End If
                End With
            ElseIf sender.CurrentCell.ColumnIndex = 12 Or sender.CurrentCell.ColumnIndex = 13 Then              'sensor on/off
                Me.cmbSensor.Visible = False
                Me.cmbCalGrp.Visible = False

                mCol = Me.dgvSensor.CurrentCell.ColumnIndex
                mRow = Me.dgvSensor.CurrentCell.RowIndex

                cmbRect2 = .GetCellDisplayRectangle(mCol, mRow, True)

                tmpCMB = Me.cmbSensorOnOff

                With tmpCMB
                    .Visible = False

                    .Width = cmbRect2.Width
                    .Height = cmbRect2.Height
                    .Left = sender.left + cmbRect2.Left
                    .Top = sender.top + cmbRect2.Top

                    Call .Items.Clear()

                    ' Columns 12 and 13 offer only these two entries.
                    Call .Items.Add("Off")
                    Call .Items.Add("On")

                    Call .ResetText()
                    .Text = CStr(sender.CurrentCell.Value)
                    Call .BringToFront()

                    If Me.dgvSensor.Rows(mRow).Cells(mCol).Style.BackColor <> Me.dgvSensor.RowHeadersDefaultCellStyle.BackColor Then
                        .Visible = True
                    End If
                End With
            Else
                '（注意）　combobox.hide, combobox.visible はイマイチ
                If cmbSensor.Visible Then
                    ' Moving to any other column hides an overlay. Only the first visible one,
                    ' checked in the order cmbSensor, cmbSensorOnOff, cmbCalGrp, is hidden, which
                    ' works because only one is shown at a time.
                    cmbSensor.Visible = False
                Else
                    If cmbSensorOnOff.Visible Then
                        cmbSensorOnOff.Visible = False
                    Else
                        If cmbCalGrp.Visible Then cmbCalGrp.Visible = False
                    End If
                End If
            End If
        End With
    End Sub

    '===========================================================================
    ' 機能 : センサー欄の文字列に一致するガスのコンボボックスの位置を返す
    '
    ' 引数 : Gas  : センサーＮｏ
    '
    ' 返り値 : int : コンボボックスの位置
    '
    '===========================================================================
    Private Function CheckGasSelect(ByVal Gas As Integer) As Integer
        Dim myDevice As GX3R
        Dim i As Integer
        Dim tmp_str As String

        ' The device is looked up by the same serial number the sensor combo uses, so the indices
        ' line up with that combo's entries.
        myDevice = CType(g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text), GX3R)

        i = 0
        Do While i <= 29
            ' Each entry is formatted exactly as the combo lists it, and both sides are
            ' upper-cased so the comparison ignores case.
            tmp_str = UCase(g_ClsOther.GasNameAndUnitStr(myDevice.LIData(Gas, i).Name, myDevice.LIData(Gas, i).Unit, myDevice.LIData(Gas, i).FullScale, myDevice.LIData(Gas, i).Point))
            If tmp_str = UCase(Me.dgvSensor(0, Gas).Value) Then
                Exit Do
            End If
            i = i + 1
        Loop
        ' If nothing matches, row 4 defaults to index 1 and every other row to 0. For example, row
        ' 2 with unmatched text returns 0.
        If i > 29 Then
            If Gas = 4 Then
                Return (1)
            Else
                Return (0)
            End If
        Else
            Return (i)
        End If
    End Function

    '===========================================================================
    ' 機能 : 各applicationにて作成されるｺﾝﾄﾛｰﾙのhandlerを追加
    '         [ on_editing_control_showing ]
    '
    ' 引数 : sender  ： イベント発生元
    '      : e       ： イベント引数
    ' 戻り値 : なし
    '
    '===========================================================================
    Private Sub dgvSensor_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvSensor.EditingControlShowing
        Dim aCol As Short, aRow As Short
        ' e.Control が存在するか確認 ex. 選択しているセルがコンボボックス
        If Not e.Control Is Nothing Then
            With dgvSensor
                aCol = .CurrentCellAddress.X
                aRow = .CurrentCellAddress.Y
                ' The original value is captured each time an editor opens, and Validating
                ' restores it when input is rejected.
                m_dgvSensorOrgStr = .Item(aCol, aRow).Value

                With CType(e.Control, TextBox)
                    ' The grid can reuse one editing control across edits, so removing the handler
                    ' before adding it keeps exactly one Validating subscription.
                    RemoveHandler .Validating, AddressOf dgvSensor_Validating
                    AddHandler .Validating, AddressOf dgvSensor_Validating
                End With
            End With
        End If
    End Sub

    '===========================================================================
    ' 機能 : Auto calの濃度範囲内かチェックする
    '
    ' 引数 : GasNo  : センサーNo
    '      : values : 濃度値
    '
    ' 返り値 : Boolean
    '
    '===========================================================================

    Private Function CheckAutoCalRange(ByVal GasNo As Integer, ByVal Values As Single) As Boolean
        Dim StartRange As Single
        ' The result starts as True, so a negative value returns True without any check.
        Dim RtnBln As Boolean = True
        Dim ex As Exception

        If Values >= 0 Then
            ' Rows 0 to 3 each get a fixed threshold. Any other row leaves StartRange at 0.
            Select Case GasNo
                Case 0
                    StartRange = 10
                Case 1
                    StartRange = 19.5
                Case 2
                    StartRange = 10
                Case 3
                    StartRange = 25
            End Select

            Try
                ' Oxygen rows pass at or below the threshold; every other row passes at or above
                ' it. With no numeric Warning, oxygen row 1 accepts 18 (at most 19.5) and rejects
                ' 20, and a non-oxygen row 3 accepts 30 and rejects 20.
                If Me.dgvSensor.Item("SENSOR_TYPE", GasNo).Value = SensorTypeEnum.enumSensorOXY Then
                    ' A numeric Warning cell in the row takes priority over the fixed StartRange.
                    If IsNumeric(Me.dgvSensor.Item("Warning", GasNo).Value) Then
                        If Values <= Me.dgvSensor.Item("Warning", GasNo).Value Then
                            RtnBln = True
                        Else
                            RtnBln = False
                        End If
                    Else
                        If Values <= StartRange Then
                            RtnBln = True
                        Else
                            RtnBln = False
                        End If
                    End If
                Else
                    If IsNumeric(Me.dgvSensor.Item("Warning", GasNo).Value) Then
                        If Values >= Me.dgvSensor.Item("Warning", GasNo).Value Then
                            RtnBln = True
                        Else
                            RtnBln = False
                        End If
                    Else
                        If Values >= StartRange Then
                            RtnBln = True
                        Else
                            RtnBln = False
                        End If
                    End If
                End If
            Catch ex
                ' An exception leaves RtnBln as it was at that point, which is True if it was
                ' raised before any assignment.
                Debug.Print("CheckAutoCalRange err")
            End Try
        End If
        Return (RtnBln)
    End Function

    '=======================================================================================
    '       Name:   AlarmCheck
    '       機能:   警報発生か否かの結果を返す
    '       
    '       返値： 警報があればその行数、その他-1
    '=======================================================================================
    Private Function AlarmCheck() As Integer
        Dim i As Integer
        Dim count As Integer
        Dim RtnInt As Integer = -1
        Dim alartFlag As Boolean = False

        Try
            ' The "GX-3R" model checks four rows; any other model text checks five.
            If txtHeaderModel.Text = "GX-3R" Then
                count = 4
            Else
                count = 5
            End If

            For i = 0 To count - 1
                ' Placeholder rows are skipped, and their colors stay as they were.
                If dgvSensor.Rows(i).Cells(0).Value <> "---(---)" Then
                    ' A row is checked only when both cells 1 and 2 are unlocked, so locked rows
                    ' keep their locked color.
                    If (dgvSensor.Rows(i).Cells(1).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor) And (dgvSensor.Rows(i).Cells(2).Style.BackColor <> dgvSensor.RowHeadersDefaultCellStyle.BackColor) Then
                        ' When CheckWarnAlarm fails for a row, cells 1 to 3 of that row turn red.
                        ' The index of the first failing row is kept as the return value, and if
                        ' no row fails the result stays -1.
                        If Not CheckWarnAlarm(i) Then       '警報のもと追加 (HiHi Hi Lo LoLo)
                            If RtnInt = -1 Then
                                RtnInt = i
                            End If
                            dgvSensor.Rows(i).Cells(1).Style.BackColor = Color.Red
                            dgvSensor.Rows(i).Cells(2).Style.BackColor = Color.Red
                            dgvSensor.Rows(i).Cells(3).Style.BackColor = Color.Red
                        Else
                            ' A passing row is repainted white, which clears red left from an
                            ' earlier failed check.
                            dgvSensor.Rows(i).Cells(1).Style.BackColor = Color.White
                            dgvSensor.Rows(i).Cells(2).Style.BackColor = Color.White
                            dgvSensor.Rows(i).Cells(3).Style.BackColor = Color.White
                        End If
                    End If
                End If
            Next
            Return (RtnInt)
        Catch ex As Exception
            ' After an exception the function ends without an explicit Return, so it yields the
            ' Integer default of 0.
            Debug.Print(" AlarmCheck err ")
        End Try
    End Function

End Class
