' Partial form class that lets the user import, check, edit and export the Station and User ID
' name lists for a GX3R device, and restore its factory or alarm settings. The CSV import handlers
' fill dgvStation or dgvUser and the matching combo box, then run every name through checkE2string
' and a 16-character limit, painting failing cells red. While a name cell is being edited,
' StationUserChrCheck filters each keystroke through CheckE2Chr, and CellEndEdit checks the result
' again with checkE2string. Both checkers accept a wider character set only when the header model
' text is "GX-3R Pro" and the caller passes OnlyDisplay as True. The restore handlers confirm with
' the user, ask the device to recover its settings, write EEPROM, wait about three seconds and
' then reload the form's data.
Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form

#Region "EnumListDefine"

    ''' <summary>
    ''' Each enum numbers its members from 0, so a trailing ...Cnt member equals the number of
    ''' entries before it; here FactorySettingsEnumsCnt is 1.
    ''' </summary>
    Private Enum FactorySettingsEnums
        enumSpecType
        FactorySettingsEnumsCnt
    End Enum

    ''' <summary>
    ''' DispEnumCnt works out to 5.
    ''' </summary>
    Private Enum DispEnums
        enumHC
        enumLongLife
        enumLCDinvert
        enumLCDBackGround
        enumABdata
        DispEnumCnt
    End Enum

    ''' <summary>
    ''' PCSettingsenumCnt works out to 17: six LegalLetter entries start at 8 and three LegalIcon
    ''' entries start at 14.
    ''' </summary>
    Private Enum PCSettingsEnums
        enumBattery
        enumAM
        enumBLEfunction
        enumBLEadvertise
        enumIrDAanytime
        enumIRRomNumber
        enumIRSUM
        enumIRDummySerial
        enumLegalLetter0
        enumLegalLetter1
        enumLegalLetter2
        enumLegalLetter3
        enumLegalLetter4
        enumLegalLetter5
        enumLegalIcon0
        enumLegalIcon1
        enumLegalIcon2
        PCSettingsenumCnt
    End Enum

    Private Enum SettingEnums
        MainteSetting
        FactorySetting
        UserSetting
        DispSetting
        PCSetting
        GasSetting
        GasSelect
    End Enum

    Private Enum UserGasEnums
        enumGasName
        enumZeroSuppress
        enumZeroFollower
    End Enum

    Private Enum MainteGasEnums
        enumGasName
        enumSensorDate
        enumMainteDate
    End Enum

    Private Enum GasSelectSettingsEnums
        enumLELType
        enumStealth
        enumStealthMoter
        enumSpanAllowance
        GasSelectSettingsEnumsCnt
    End Enum

    ''' <summary>
    ''' UserEnumsCnt works out to 31.
    ''' </summary>
    Private Enum UserEnums
        enumCalLimDisp
        enumCalLimit
        enumCalLimCheck
        enumCalLimCheckALL
        enumBumpLimDisp
        enumBumpLimit
        enumBumpLimCheck
        enumBumpLimCheckALL
        enumBumpTime
        enumBumpThreshold
        enumBumpFailCalTime
        enumBumpFailAfter
        enumManDown
        enumPanic
        enumManDownTime1
        enumManDownTime2
        enumManDownAlarm
        enumLunchBreak
        enumConfirmation
        enumConfirmationTime
        enumAutoBackLight
        enumLcdBackLight
        enumKeyTone
        enumSettingAtDISPOnOff
        enumIRUnit
        enumIRAirZero
        enumUWdateDisp
        enumLanguage
        enumUseUserPassword
        enumUserPassword2
        enumLogOverWrite
        UserEnumsCnt
    End Enum

    ''' <summary>
    ''' MainteEnumsCnt works out to 15.
    ''' </summary>
    Private Enum MainteEnums
        enumDateBatery
        enumAlarmPattern
        enumDemandZero
        enumAutoZero
        enumIdDisplay
        enumMainteDisp
        enumMainteDays
        enumMainteAct
        enumMainteCheck
        enumZeroSuppressDisp
        enumZeroFollowerDisp
        enumUseMaintePassword
        enumMaintePassword
        enumLcdConstrast
        enumPasswordProtect
        MainteEnumsCnt
    End Enum

#End Region

#Region "ButtonClick"

#Region "Import"
    ''' <summary>
    ''' Each grid row is written as column 0, then separator(), then column 1, ending with CRLF.
    ''' Encoding.Default is the system ANSI code page, and FileMode.Create overwrites any existing
    ''' file.
    ''' </summary>
    Private Sub btnStationExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStationExport.Click

        Dim sfdFileSave As New SaveFileDialog
        Dim fs As System.IO.FileStream
        Dim sToWrite As String
        Dim i As Integer

        sfdFileSave.InitialDirectory = StartupDirectory

        sfdFileSave.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        sfdFileSave.FilterIndex = 2
        sfdFileSave.RestoreDirectory = True
        sfdFileSave.FileName = "Station.csv"

        If sfdFileSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
            fs = New System.IO.FileStream(sfdFileSave.FileName, IO.FileMode.Create)
            Dim SWrite As New IO.StreamWriter(fs, System.Text.Encoding.Default)
            For i = 0 To dgvStation.Rows.Count - 1
                sToWrite = dgvStation.Rows(i).Cells(0).Value & separator() & dgvStation.Rows(i).Cells(1).Value & vbCrLf
                SWrite.Write(sToWrite)
            Next i
            ' Closing the StreamWriter also closes the FileStream it wraps.
            SWrite.Close()

            MsgBox("Export Complete")
        End If
    End Sub

    ''' <summary>
    ''' The first field of each line is ignored and rows are renumbered from 1 in file order. The
    ''' Station list is cleared before the file is read, so the file replaces the list rather than
    ''' merging with it.
    ''' </summary>
    Private Sub btnStationImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStationImport.Click

        Dim ofdFileRead As New OpenFileDialog
        Dim sr As System.IO.StreamReader
        Dim sTexts As String
        Dim sNames() As String
        Dim i, j As Integer

        ofdFileRead.InitialDirectory = StartupDirectory

        ofdFileRead.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        ofdFileRead.FilterIndex = 2
        ofdFileRead.RestoreDirectory = True

        If ofdFileRead.ShowDialog() = Windows.Forms.DialogResult.OK Then

            sr = System.IO.File.OpenText(ofdFileRead.FileName)

            Me.dgvStation.Rows.Clear()
            cmbStationID.Items.Clear()

            i = 0
            While True
                sTexts = sr.ReadLine()
                If sTexts Is Nothing Then
                    Exit While
                End If
                ' Fields after the first are joined back with the separator, so a name that
                ' contains the separator keeps it. For example, the fields {"9","AB","CD"} give
                ' row number i+1 and the name "AB" & separator() & "CD".
                sNames = sTexts.Split(separator)
                dgvStation.Rows.Add()

                dgvStation(0, i).Value = i + 1
                dgvStation(1, i).Value = sNames(1)

                For j = 2 To sNames.Length - 1
                    dgvStation(1, i).Value = dgvStation(1, i).Value & separator() & sNames(j)
                Next j

                cmbStationID.Items.Add(dgvStation(1, i).Value)

                i += 1
                ' The check runs after the increment, so reading stops after 128 lines and any
                ' later lines are ignored.
                If i > 127 Then
                    Exit While
                End If
            End While
            sr.Close()

            Dim CheckOnlyDisp As Boolean
            Dim CheckQuotes As Boolean
            ' For the plain "GX-3R" model the strict character set is used. For any other model
            ' both flags are True, but the wider set only applies when the model is exactly "GX-3R
            ' Pro".
            If txtHeaderModel.Text = "GX-3R" Then
                CheckOnlyDisp = False
                CheckQuotes = False
            Else
                CheckOnlyDisp = True
                CheckQuotes = True
            End If

            For i = 0 To dgvStation.Rows.Count - 1
                ' A cell is painted red if it contains a character the checker rejects or if it is
                ' longer than 16 characters. The value itself is left unchanged.
                If checkE2string(dgvStation(1, i).Value, CheckOnlyDisp, CheckQuotes) = False Or Len(dgvStation(1, i).Value) > 16 Then
                    dgvStation(1, i).Style.BackColor = Color.Red
                Else
                    dgvStation(1, i).Style.BackColor = Color.White
                End If
            Next i
            btnStationExport.Enabled = True
            cmbStationID.Visible = True
            ' Selects the imported entry that matches the current station ID text, if there is
            ' one.
            cmbStationID.SelectedItem = txtStationID.Text
            m_IsModify = True
            m_StationIDRead = True
        End If
    End Sub

    ''' <summary>
    ''' Same export format as the Station export, applied to dgvUser and defaulting to User.csv.
    ''' </summary>
    Private Sub btnUserExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserExport.Click

        Dim sfdFileSave As New SaveFileDialog
        Dim fs As System.IO.FileStream
        Dim sToWrite As String
        Dim i As Integer


        sfdFileSave.InitialDirectory = StartupDirectory

        sfdFileSave.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        sfdFileSave.FilterIndex = 2
        sfdFileSave.RestoreDirectory = True
        sfdFileSave.FileName = "User.csv"

        If sfdFileSave.ShowDialog() = Windows.Forms.DialogResult.OK Then
            fs = New System.IO.FileStream(sfdFileSave.FileName, IO.FileMode.Create)
            Dim SWrite As New IO.StreamWriter(fs, System.Text.Encoding.Default)
            For i = 0 To dgvUser.Rows.Count - 1
                sToWrite = dgvUser.Rows(i).Cells(0).Value & separator() & dgvUser.Rows(i).Cells(1).Value & vbCrLf
                SWrite.Write(sToWrite)
            Next i
            SWrite.Close()

            MsgBox("Export Complete")
        End If
    End Sub

    ''' <summary>
    ''' Same import rules as the Station import: the list is replaced, rows are renumbered, extra
    ''' fields are rejoined, and reading stops after 128 lines.
    ''' </summary>
    Private Sub btnUserImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserImport.Click

        Dim ofdFileRead As New OpenFileDialog
        Dim sr As System.IO.StreamReader
        Dim sTexts As String
        Dim sNames() As String
        Dim i, j As Integer

        ofdFileRead.InitialDirectory = StartupDirectory

        ofdFileRead.Filter = "All files (*.*)|*.*|Comma separated (*.csv)|*.csv"
        ofdFileRead.FilterIndex = 2
        ofdFileRead.RestoreDirectory = True

        If ofdFileRead.ShowDialog() = Windows.Forms.DialogResult.OK Then

            sr = System.IO.File.OpenText(ofdFileRead.FileName)

            Me.dgvUser.Rows.Clear()
            cmbUserID.Items.Clear()

            i = 0
            While True
                sTexts = sr.ReadLine()
                If sTexts Is Nothing Then
                    Exit While
                End If
                sNames = sTexts.Split(separator)
                dgvUser.Rows.Add()

                dgvUser(0, i).Value = i + 1
                dgvUser(1, i).Value = sNames(1)

                For j = 2 To sNames.Length - 1
                    dgvUser(1, i).Value = dgvUser(1, i).Value & separator() & sNames(j)
                Next j
                cmbUserID.Items.Add(dgvUser(1, i).Value)

                i += 1
                If i > 127 Then
                    Exit While
                End If
            End While
            sr.Close()

            Dim CheckOnlyDisp As Boolean
            Dim CheckQuotes As Boolean
            If txtHeaderModel.Text = "GX-3R" Then
                CheckOnlyDisp = False
                CheckQuotes = False
            Else
                CheckOnlyDisp = True
                CheckQuotes = True
            End If

            For i = 0 To dgvUser.Rows.Count - 1
                ' Uses the same red/white rule as the Station import: red for a rejected character
                ' or a name over 16 characters.
                If checkE2string(dgvUser(1, i).Value, CheckOnlyDisp, CheckQuotes) = False Or Len(dgvUser(1, i).Value) > 16 Then
                    dgvUser(1, i).Style.BackColor = Color.Red
                Else
                    dgvUser(1, i).Style.BackColor = Color.White
                End If
            Next i
            btnUserExport.Enabled = True
            cmbUserID.Visible = True
            cmbUserID.SelectedItem = txtUserID.Text
            m_IsModify = True
            m_UserIDRead = True
        End If
    End Sub
#End Region

#End Region

#Region "DataGridView"

    ''' <summary>
    ''' Shared by both grids, so sender is whichever grid raised the event.
    ''' </summary>
    Private Sub dgvStationUser_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvStation.CellEndEdit, dgvUser.CellEndEdit

        Dim strTmp As String
        Dim CheckOnlyDisp As Boolean
        Dim CheckQuotes As Boolean

        ' Only the first 16 characters are validated, and the cell keeps its full value.
        strTmp = Microsoft.VisualBasic.Left(sender.Item(e.ColumnIndex, e.RowIndex).Value, 16)

        If txtHeaderModel.Text = "GX-3R" Then
            CheckOnlyDisp = False
            CheckQuotes = False
        Else
            CheckOnlyDisp = True
            CheckQuotes = True
        End If
        ' The length test only runs when the characters pass, so a bad character always turns the
        ' cell red.
        If checkE2string(strTmp, CheckOnlyDisp, CheckQuotes) = False Then
            sender.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Red
        Else
            If Len(strTmp) > 16 Then
                sender.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Red
            Else
                sender.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
            End If
        End If

    End Sub

    ''' <summary>
    ''' The grid reuses one TextBox editing control across cells. Removing each handler before
    ''' adding it stops handlers from piling up, which would otherwise make a key beep or the
    ''' counter update several times.
    ''' </summary>
    Private Sub dgvStationUser_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvStation.EditingControlShowing, dgvUser.EditingControlShowing

        ' Only column 1, which holds the name, gets the key filter and the counter handlers.
        ' Column 0 holds the row number.
        If sender.CurrentCell.ColumnIndex = 1 And Not e.Control Is Nothing Then
            With DirectCast(e.Control, TextBox)
                RemoveHandler .KeyPress, AddressOf StationUserChrCheck
                RemoveHandler .TextChanged, AddressOf lblSpaceCountUpdate
                RemoveHandler .LostFocus, AddressOf lblSpaceCountClear
                AddHandler .KeyPress, AddressOf StationUserChrCheck
                AddHandler .TextChanged, AddressOf lblSpaceCountUpdate
                AddHandler .LostFocus, AddressOf lblSpaceCountClear
            End With
        End If

    End Sub

    Private Sub StationUserChrCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Asc(e.KeyChar) is an expression, so the ByRef argument is a temporary copy. Any
        ' upper-casing done inside CheckE2Chr does not change the key that reaches the TextBox.
        If CheckE2Chr(Asc(e.KeyChar), True, True) Then
            ' The limit counts the whole current text. With 16 characters already present, typing
            ' "A" beeps and is dropped, while Backspace (code 8) still gets through.
            If Len(sender.text()) > 15 And Asc(e.KeyChar) <> 8 Then
                ' e2文字以上ならキー入力無視のビープ音を鳴らす
                e.KeyChar = ChrW(0)
                e.Handled = True
                Beep()
            End If
        Else
            e.KeyChar = ChrW(0)
            e.Handled = True
            Beep()
        End If
    End Sub

#End Region

#Region "toolbarMain"

#Region "Restore"
    ''' <summary>
    ''' Style 1 makes the box OK/Cancel, and result 2 means Cancel.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click

        Dim g3r As GX3R
        Dim msgText As String
        Dim msgBoxresult As System.Windows.Forms.DialogResult
        Dim stlink As DateTime       ' 開始時刻

        msgText = g_ClsAppMessage.GetMessage("Message656")
        msgBoxresult = MsgBox(msgText, 1)
        If msgBoxresult = 2 Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        g3r = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        ' Writing and reloading happen only when RecoveryFactorySettings returns 0. ToEditMode and
        ' the cursor reset run either way.
        If g3r.RecoveryFactorySettings() = 0 Then
            g3r.EEPROMWrite()
            stlink = Now
            ' Waits about three seconds after the EEPROM write before reading parameters back.
            ' DoEvents keeps the form responsive while it waits.
            While DateDiff(DateInterval.Second, stlink, Now) < 3
                System.Threading.Thread.Sleep(10)
                System.Windows.Forms.Application.DoEvents()
            End While
            g3r.getAllParameter()
            ' Re-runs the form's load handler so every control shows the values just read back.
            frmInstrumentSummary_Load(sender, e)
        End If

        ToEditMode()

        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region "ResetAlarm"
    ''' <summary>
    ''' Follows the same confirm, recover, write and wait sequence as Restore. Here the whole
    ''' sequence sits in a Try block that catches any exception and does nothing with it.
    ''' </summary>
    Private Sub btnResetAlarm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetAlarm.Click
        Dim g3r As GX3R
        Dim msgText As String
        Dim msgBoxresult As System.Windows.Forms.DialogResult
        Dim stlink As DateTime       ' 開始時刻
        Dim Result As Boolean = False

        msgText = g_ClsAppMessage.GetMessage("Message661")
        msgBoxresult = MsgBox(msgText, 1)
        If msgBoxresult = 2 Then
            Exit Sub
        End If

        Try

            Me.Cursor = Cursors.WaitCursor

            g3r = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

            If g3r.RecoveryAlarmSettings() = 0 Then
                g3r.EEPROMWrite()
                stlink = Now
                While DateDiff(DateInterval.Second, stlink, Now) < 3
                    System.Threading.Thread.Sleep(10)
                    System.Windows.Forms.Application.DoEvents()
                End While
                ' After the wait only extra data is re-read, not every parameter. The sensor view
                ' is then rebuilt from index g_deviceID - 1.
                g3r.getExtra(True)
                m_ID = g_deviceID - 1
                Call initSensor()
                ToEditMode()

            End If
        Catch ex As Exception
        Finally
            ' The cursor is reset and the main device list refreshed whether or not the recovery
            ' succeeded or threw an exception.
            Me.Cursor = Cursors.Default
            g_MainForm.RefreshDeviceList()
        End Try

    End Sub
#End Region

#End Region

#Region "check e2 character"

    '１バイト文字が有効か？
    Private Function CheckE2Chr(ByRef KeyCode As Integer, Optional OnlyDisplay As Boolean = False, Optional Quotes As Boolean = True) As Boolean
        ' Backspace (8) is accepted so deletions are never blocked. All other codes outside 32 to
        ' 126 are rejected.
        Dim ret As Boolean       ' 関数の戻り値
        ret = False
        If KeyCode >= 32 And KeyCode <= 126 Then
            'e2stringtable32='  ' -_/<>0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ'
            'e2stringtable128='!"#$%&'()*+,.:;=?@[\]^`{|}~'
            If KeyCode = 32 Then                        'SPACE
                ret = True
            ElseIf KeyCode = 45 Then                '-
                ret = True
            ElseIf KeyCode = 95 Then                    '_
                ret = True
            ElseIf KeyCode = 47 Then                    '/
                ret = True
            ElseIf KeyCode = 60 Or KeyCode = 62 Then   '< >
                ret = True
            ElseIf KeyCode >= 48 And KeyCode <= 57 Then    '数値
                ret = True
            ElseIf KeyCode >= 65 And KeyCode <= 90 Then   '大文字
                ret = True
            End If
            ' On the wider path, lowercase letters and most punctuation are added. The apostrophe
            ' (39) is accepted only when Quotes is True, and { and } (123, 125) stay rejected.
            If OnlyDisplay And txtHeaderModel.Text = "GX-3R Pro" Then
                If KeyCode >= 97 And KeyCode <= 122 Then    '小文字
                    ret = True
                ElseIf KeyCode >= 32 And KeyCode <= 47 Then
                    If KeyCode <> 39 Or Quotes Then
                        ret = True
                    End If
                ElseIf KeyCode >= 58 And KeyCode <= 64 Then
                    ret = True
                ElseIf KeyCode >= 91 And KeyCode <= 96 Then
                    ret = True
                ElseIf KeyCode = 124 Or KeyCode = 126 Then
                    ret = True
                End If
            Else
                ' On the strict path, a lowercase letter is accepted and KeyCode is changed to its
                ' uppercase code. For example, 97 ("a") becomes 65 ("A"), and a caller passing a
                ' variable sees the change.
                If KeyCode >= 97 And KeyCode <= 122 Then    '小文字
                    KeyCode = KeyCode - 32
                    ret = True
                End If
            End If
        ElseIf KeyCode = 8 Then
            ret = True
        End If
        CheckE2Chr = ret
    End Function

    '文字列が有効か？
    Private Function checkE2string(ByVal OrgStr As String, Optional OnlyDisplay As Boolean = False, Optional Quotes As Boolean = True, Optional Space1stOK As Boolean = False) As Boolean
        ' Starts as True and becomes False at the first rejected character, then the loop stops.
        ' An empty string returns True.
        checkE2string = True
        Dim i As Integer          ' カウンタ
        Dim ptemp As Integer         ' 文字情報
        For i = 1 To Len(OrgStr)
            ptemp = Asc(Mid(OrgStr, i, 1))
            'e2stringtable32='  ' -_/<>0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ'
            'e2stringtable128='!"#$%&'()*+,.:;=?@[\]^`{|}~'
            If (i <> 1 Or Space1stOK) And ptemp = 32 Then        'スペース
                checkE2string = True
            ElseIf ptemp = 45 Then      '-
                checkE2string = True
            ElseIf ptemp = 95 Then      '_
                checkE2string = True
            ElseIf ptemp = 47 Then      '/
                checkE2string = True
            ElseIf ptemp = 60 Or ptemp = 62 Then '< >
                checkE2string = True
            ElseIf ptemp >= 48 And ptemp <= 57 Then   '数値
                checkE2string = True
            ElseIf ptemp >= 65 And ptemp <= 90 Then   '大文字
                checkE2string = True
            ElseIf OnlyDisplay And txtHeaderModel.Text = "GX-3R Pro" Then
                If ptemp >= 97 And ptemp <= 122 Then    '小文字
                    checkE2string = True
                ElseIf ptemp >= 32 And ptemp <= 47 Then
                    If ptemp <> 39 Or Quotes Then
                        checkE2string = True
                    Else
                        checkE2string = False
                        Exit For
                    End If
                ElseIf ptemp >= 58 And ptemp <= 64 Then
                    checkE2string = True
                ElseIf ptemp >= 91 And ptemp <= 96 Then
                    checkE2string = True
                ElseIf ptemp = 124 Or ptemp = 126 Then
                    checkE2string = True
                Else
                    checkE2string = False
                    Exit For
                End If
            Else
                ' This covers any code that is not allowed, including characters above 126 as
                ' returned by Asc in the current code page.
                checkE2string = False
                Exit For
            End If
        Next i

    End Function

#End Region

    ''' <summary>
    ''' When chkLongLifeDisp is unchecked, chkLongEnagy is hidden and also cleared, so a hidden box
    ''' can never stay checked.
    ''' </summary>
    Private Sub chkLongLifeDisp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLongLifeDisp.CheckedChanged

        If chkLongLifeDisp.Checked = True Then
            chkLongEnagy.Visible = True
        Else
            chkLongEnagy.Visible = False
            chkLongEnagy.Checked = False
        End If
    End Sub
End Class
