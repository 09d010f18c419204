' Holds part of a device-settings dialog. It builds the language combo from a 16-character flag
' string and loads tab-separated gas and isobutane tables into LIData and LP_IsobutaneNo, which
' HCAlias then reads to fill the alternate-gas combo. It also fills the station and user grids and
' their combos, unlocks controls for editing according to g_Setting, and opens or reuses a log
' window. btnOK_Click decides whether anything needs saving, validates the inputs through
' AlarmCheck and ValidateCheck, writes the comment log, and hands the rest of the save to tmrSave
' behind a waiting form. Every text parser here reads only lines ending in vbCrLf and ignores the
' first tab field of each line.
Imports System.IO.Ports
Imports DockingE2.General
Imports cComm
Imports JRO
Imports System.Management

Partial Public Class frmDevice3R
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds exactly one item per flag position, 16 in all. A position without "1" gets a "-----"
    ''' placeholder instead of being skipped, so combo index k always matches flag position k and ej
    ''' can be used directly as an index.
    ''' </summary>
    Private Sub setcmbLang(ByVal ej As Integer, ByVal dest As Integer)  ' 言語コンボボックス設定
        Try
            cmbLanguage.Items.Clear()
            If m_LangFlag.Substring(0, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String239"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(1, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String240"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(2, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String241"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(3, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String242"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(4, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String243"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(5, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String244"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(6, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String245"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(7, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String246"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(8, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String247"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            ' Position 9 also becomes a placeholder when dest is 2, even if its flag is "1".
            If m_LangFlag.Substring(9, 1) = "1" AndAlso dest <> 2 Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String248"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(10, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String249"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(11, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String250"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(12, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String251"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(13, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String252"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(14, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String253"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            If m_LangFlag.Substring(15, 1) = "1" Then
                cmbLanguage.Items.Add(g_ClsAppMessage.GetMessage("String254"))
            Else
                cmbLanguage.Items.Add("-----")
            End If
            ' If ej lands on a placeholder, the selection falls back to index 0. For example, with
            ' m_LangFlag "1011…" and ej = 1, item 1 is "-----", so index 0 is chosen.
            cmbLanguage.SelectedIndex = ej
            If cmbLanguage.Text = "-----" Then cmbLanguage.SelectedIndex = 0
        Catch ex As Exception
            ' Reached when m_LangFlag is shorter than 16 characters or ej is out of range; it
            ' selects index 0 from whatever items were added before the failure.
            cmbLanguage.SelectedIndex = 0
        End Try
    End Sub

    ''' <summary>
    ''' Item 0 is a placeholder, and item k comes from LIData(0, k), so a combo index maps straight
    ''' to an LIData slot. The table must be loaded by csv2LITable and csv2IsobutaneNOTable before
    ''' this runs.
    ''' </summary>
    Private Sub HCAlias(ByVal HcIdx As Integer)

        Dim idx As Integer = 1
        Dim tab As String = vbTab
        Dim ss As String
        cmbHcAlt.Items.Clear()
        cmbHcAlt.Items.Add("---(---)")
        Do
            ' A name of asterisks marks the end of the used slots in block 0.
            If LIData(0, idx).Name = "**********" Then
                Exit Do
            End If
            ' When the first sensor row holds i-C4H10, entries flagged 1 in LP_IsobutaneNo are
            ' shown as placeholders rather than removed, so index positions stay aligned.
            If (LP_IsobutaneNo(idx) = 1) And (dgvSensor("GASNAME", 0).Value = "i-C4H10") Then
                ss = "---(---)"
            Else
                ss = g_ClsOther.GasNameAndUnitStr(LIData(0, idx).Name, LIData(0, idx).Unit, LIData(0, idx).FullScale, LIData(0, idx).Point)
            End If
            cmbHcAlt.Items.Add(ss)
            idx = idx + 1
            ' Stops after slot 28, so the combo holds at most 29 items including the placeholder.
            If idx = 29 Then
                Exit Do
            End If
        Loop
        ' The alternate is only selectable when the first sensor row has a sensor assigned and its
        ' gas is CH4 or i-C4H10.
        If (dgvSensor("SensorFullName", 0).Value <> "---(---)") And ((dgvSensor("GASNAME", 0).Value = "CH4") Or (dgvSensor("GASNAME", 0).Value = "i-C4H10")) Then
            cmbHcAlt.Enabled = True
        Else
            cmbHcAlt.Enabled = False
        End If
        ' Clear reset the selection, so an HcIdx beyond the item count leaves nothing selected.
        If cmbHcAlt.Items.Count > HcIdx Then
            cmbHcAlt.SelectedIndex = HcIdx
        End If
    End Sub

    ''' <summary>
    ''' Reads each vbCrLf-terminated line's second tab field as an integer into LP_IsobutaneNo,
    ''' starting at index 1. A final line without vbCrLf is not read, and non-numeric text makes
    ''' CInt throw.
    ''' </summary>
    Private Sub csv2IsobutaneNOTable(ByVal Sstr As String)
        Dim idx As Integer = 1
        Dim slen As Integer
        Dim apos As String
        Dim tab As String = vbTab
        Dim sptab As String
        Dim v() As String

        Do
            ' CSVデータを分離
            slen = InStr(Sstr, vbCrLf)
            If slen = 0 Then Exit Do
            apos = Mid$(Sstr, 1, slen - 1)
            sptab = CType(apos, String)
            v = sptab.Split(CChar(tab))
            ' データテーブルへセット
            LP_IsobutaneNo(idx) = CInt(v(1))
            idx = idx + 1
            ' Cutting at slen + 1 removes the line and its CR but leaves the LF at the front of
            ' the next line. The LF ends up in field 0, which is never read.
            Sstr = Mid$(Sstr, slen + 1)
        Loop
    End Sub

    Private Sub csv2LITable(ByVal Sstr As String)
        Dim idx2 As Integer = 1
        Dim slen As Integer
        Dim apos As String
        Dim tab As String = vbTab
        Dim sptab As String
        Dim v() As String
        Dim ID As Integer = 0

        Do
            ' CSVデータを分離
            slen = InStr(Sstr, vbCrLf)
            If slen = 0 Then Exit Do
            apos = Mid$(Sstr, 1, slen - 1)
            sptab = CType(apos, String)
            v = sptab.Split(CChar(tab))
            ' データテーブルへセット
            LIData(ID, idx2).Name3 = v(1)
            LIData(ID, idx2).Name = v(2)
            LIData(ID, idx2).FullScale = CSng(v(3))
            LIData(ID, idx2).Digit = CSng(v(4))
            LIData(ID, idx2).Point = CInt(v(5))
            LIData(ID, idx2).Unit = v(6)
            LIData(ID, idx2).Warn = CSng(v(7))
            LIData(ID, idx2).Alarm = CSng(v(8))
            LIData(ID, idx2).AlarmH = CSng(v(9))
            LIData(ID, idx2).Stel = CSng(v(10))
            LIData(ID, idx2).Twa = CSng(v(11))
            LIData(ID, idx2).AutoCal = CSng(v(12))
            LIData(ID, idx2).AlarmLoLimit = CSng(v(13))
            LIData(ID, idx2).AlarmHiLimit = CSng(v(14))
            LIData(ID, idx2).StelLoLimit = CSng(v(15))
            LIData(ID, idx2).StelHiLimit = CSng(v(16))
            LIData(ID, idx2).TWALoLimit = CSng(v(17))
            LIData(ID, idx2).TWAHiLimit = CSng(v(18))
            LIData(ID, idx2).CalLoLimit = CSng(v(19))
            LIData(ID, idx2).CalHiLimit = CSng(v(20))

            idx2 = idx2 + 1
            ' idx2 reaches 30 right after slot 29 is filled, which starts the next block at slot
            ' 1.
            If idx2 = 30 Then
                ID = ID + 1
                idx2 = 1
            End If
            Sstr = Mid$(Sstr, slen + 1)
        Loop
    End Sub

    ''' <summary>
    ''' Both grids get the same layout: two non-sortable columns, a read-only right-aligned "No"
    ''' column shaded like the row headers, and a left-aligned name column.
    ''' </summary>
    Private Sub initStationUser(ByVal StationTsv As String, ByVal UserTsv As String)

        dgvStation.AllowUserToResizeRows = False
        dgvStation.AllowUserToResizeColumns = False
        dgvStation.ReadOnly = True
        dgvStation.ColumnCount = 2

        For i As Integer = 0 To dgvStation.ColumnCount - 1
            dgvStation.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        dgvStation.Columns(0).Name = "No"
        dgvStation.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvStation.Columns(0).ReadOnly = True
        dgvStation.Columns(0).DefaultCellStyle.BackColor = dgvStation.RowHeadersDefaultCellStyle.BackColor

        dgvStation.Columns(1).Name = "Station"
        dgvStation.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvStation.Columns(1).ReadOnly = False

        dgvStation.Rows.Clear()
        cmbStationID.Items.Clear()
        ' Empty text means nothing was read, so m_StationIDRead is cleared and the combo hidden.
        ' Otherwise setStation fills the grid and combo, shows the combo and enables export.
        If StationTsv = "" Then
            m_StationIDRead = False
            cmbStationID.Visible = False
        Else
            m_StationIDRead = True
            setStation(StationTsv)
        End If

        dgvUser.AllowUserToResizeRows = False
        dgvUser.AllowUserToResizeColumns = False
        dgvUser.ReadOnly = True
        dgvUser.ColumnCount = 2

        For i As Integer = 0 To dgvUser.ColumnCount - 1
            dgvUser.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        dgvUser.Columns(0).Name = "No"
        dgvUser.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        dgvUser.Columns(0).ReadOnly = True
        dgvUser.Columns(0).DefaultCellStyle.BackColor = dgvUser.RowHeadersDefaultCellStyle.BackColor

        dgvUser.Columns(1).Name = "User"
        dgvUser.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        dgvUser.Columns(1).ReadOnly = False

        cmbUserID.Items.Clear()
        dgvUser.Rows.Clear()
        ' The user side follows the same rule as the station side, using m_UserIDRead.
        If UserTsv = "" Then
            m_UserIDRead = False
            cmbUserID.Visible = False
        Else
            m_UserIDRead = True
            setUser(UserTsv)
        End If
    End Sub

    ''' <summary>
    ''' Each vbCrLf-terminated line adds a grid row numbered from 1 and puts the same second field
    ''' into cmbStationID, so grid row i and combo item i hold the same value. The combo is not
    ''' cleared here, so callers clear it first, as initStationUser does.
    ''' </summary>
    Private Sub setStation(ByVal StationTsv As String)
        Dim idx As Integer
        Dim slen As Integer
        Dim apos As String
        Dim tab As String = vbTab
        Dim sptab As String
        Dim v() As String
        Dim row(1) As String

        dgvStation.Rows.Clear()
        idx = 0

        Do
            ' CSVデータを分離
            slen = InStr(StationTsv, vbCrLf)
            If slen = 0 Then Exit Do
            apos = Mid$(StationTsv, 1, slen - 1)
            sptab = CType(apos, String)
            v = sptab.Split(CChar(tab))
            row(0) = CType((idx + 1), String)
            row(1) = v(1)
            dgvStation.Rows.Add(row)
            cmbStationID.Items.Add(v(1))

            idx = idx + 1
            StationTsv = Mid$(StationTsv, slen + 1)
        Loop
        ' Shown and enabled even when no complete line was parsed, such as text lacking vbCrLf.
        cmbStationID.Visible = True
        btnStationExport.Enabled = True
    End Sub

    ''' <summary>
    ''' Mirrors setStation for users: grid row i and cmbUserID item i get the same second field, and
    ''' cmbUserID must be cleared by the caller.
    ''' </summary>
    Private Sub setUser(ByVal UserTsv As String)
        Dim idx As Integer
        Dim slen As Integer
        Dim apos As String
        Dim tab As String = vbTab
        Dim sptab As String
        Dim v() As String
        Dim row(1) As String

        dgvUser.Rows.Clear()
        idx = 0

        Do
            ' CSVデータを分離
            slen = InStr(UserTsv, vbCrLf)
            If slen = 0 Then Exit Do
            apos = Mid$(UserTsv, 1, slen - 1)
            sptab = CType(apos, String)
            v = sptab.Split(CChar(tab))
            row(0) = CType((idx + 1), String)
            row(1) = v(1)
            dgvUser.Rows.Add(row)
            cmbUserID.Items.Add(v(1))

            idx = idx + 1
            UserTsv = Mid$(UserTsv, slen + 1)
        Loop
        cmbUserID.Visible = True
        btnUserExport.Enabled = True
    End Sub

    Public Sub ReloadDevice(ByVal id As Integer)

        m_ID = id
        RefreshDevice()
    End Sub

    ''' <summary>
    ''' Some controls are unlocked every time: the import and read buttons, alarm reset and OK.
    ''' Parameter panels and the memo depend on CanDeviceParameterSetting, and the sensor grid
    ''' depends on CanDeviceSensorSetting.
    ''' </summary>
    Public Sub ToEditMode()

        Dim dev As BaseDevice
        Dim idx As Integer

        dev = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)

        btnStationImport.Enabled = True
        btnUserImport.Enabled = True
        btnReadStation.Enabled = True
        btnReadUser.Enabled = True
        btnResetAlarm.Enabled = True
        If g_Setting.CanDeviceParameterSetting Then
            pnlParameterSetting1.Enabled = True
            pnlParameterSetting2.Enabled = True
            pnlUserMode.Enabled = True
            pnlUserMode2.Enabled = True
            pnlMaintenanceMode.Enabled = True
            pnlFactoryMode.Enabled = True
            pnlDispMode.Enabled = True
            pnlGasSelectMode.Enabled = True

            txtMemo.ReadOnly = False
        End If

        If g_Setting.CanDeviceSensorSetting Then
            dgvSensor.ReadOnly = False
        End If
        ' Unlocks the first sensor column for sensor choice when the setting allows it or the
        ' gas-select password type is active. It also resets the cell's background to the grid
        ' default.
        If g_Setting.CanDeviceSensorChoice Or (PasswordType = enumPasswordTypes.enumGasSelect) Then
            For idx = 0 To dgvSensor.Rows.Count - 1
                dgvSensor.Rows(idx).Cells(0).Style.BackColor = dgvSensor.RowsDefaultCellStyle.BackColor
                dgvSensor.Rows(idx).Cells(0).ReadOnly = False
            Next
        End If
        ' pnlROM is only made visible here, never hidden, so its visibility otherwise comes from
        ' elsewhere.
        If g_Setting.VisibleManagementCode Then
            pnlROM.Visible = True
        End If

        btnOK.Enabled = True

    End Sub
    ''' <summary>
    ''' Reuses a frmLog already owned by the main form, or else creates one and makes it owned so
    ''' later clicks find it. Any failure is logged and reported with Message000.
    ''' </summary>
    Private Sub btnViewLogs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnViewLogs.Click
        Try
            Dim fm As frmLog
            Dim frms() As System.Windows.Forms.Form
            Dim idx As Integer
            Dim blnExist As Boolean = False
            frms = g_MainForm.OwnedForms
            ' Exit For leaves idx on the matching form, and the reuse branch below depends on
            ' that.
            For idx = 0 To frms.GetUpperBound(0)
                If TypeOf frms(idx) Is frmLog Then
                    blnExist = True
                    Exit For
                End If
            Next
            If Not blnExist Then
                ' A new log window is shown before SelectDevice is called with False. The reuse
                ' branch instead calls it with True and then reinitialises the view.
                fm = New frmLog(frmLog.enumWhereFrom.DEVICE, txtHeaderSerialNo.Text)
                g_MainForm.AddOwnedForm(fm)
                fm.Show()
                fm.SelectDevice(txtHeaderSerialNo.Text, False)
            Else
                fm = DirectCast(frms(idx), frmLog)
                fm.whereFrom = frmLog.enumWhereFrom.DEVICE
                fm.SelectDevice(txtHeaderSerialNo.Text, True)
                fm.SerialNo = txtHeaderSerialNo.Text
                fm.initialView()
                fm.Visible = True
                ' A minimised log window is restored; otherwise it is brought to the front.
                If fm.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                    fm.WindowState = System.Windows.Forms.FormWindowState.Normal
                Else
                    fm.Activate()
                End If
            End If
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Dim Message As String = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The flags decide between closing outright, saving only the comment, or a full validated
    ''' save. A full save ends by starting tmrSave rather than saving here.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim c2u As ConvertUnit = New ConvertUnit
        Dim dev As BaseDevice = g_Cradles.DeviceBySerialNo(txtHeaderSerialNo.Text)
        Dim msg As String
        Dim ret As DialogResult
        Dim i As Integer, Rows As Integer
        Try
            ' コメントのみ修正された場合
            If m_IsModifyComment Then
                If txtMemo.Text = m_OrgMemo Then
                    m_IsModifyComment = False
                End If
            End If
            If (Not m_IsModify) And (Not m_IsModifyComment) Then
                ' 内容の変更が無い場合
                ' 画面を消す
                Me.Close()
                Return
            ElseIf (Not m_IsModify) And m_IsModifyComment Then
                ' デバイスパラメータに変更はないが、コメントには変更がある場合
                ' メッセージを表示(コメントを登録するか)
                msg = g_ClsAppMessage.GetMessage("Message005")
                ret = MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.YesNoCancel, _
                    MessageBoxIcon.Question)
                ' キャンセルの場合は何もしない
                If ret = Windows.Forms.DialogResult.Cancel Then
                    Return
                End If
                ' いいえの場合は登録せずに画面を消す
                If ret = Windows.Forms.DialogResult.No Then
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                    Return
                End If
                ' 登録
                If InsertCommentLog() <> 0 Then
                    'コメントの記録に失敗しました
                    msg = g_ClsAppMessage.GetMessage("Message567")
                    MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    ' 画面を消す 
                    m_IsModify = False
                    m_IsModifyComment = False
                    Me.Close()
                End If
                Return
            End If
            'デバイス情報(パラメータ)の保存
            If dev Is Nothing Then
                CloseByDeviceEject()
                Return
            End If
            'シリアルNoを入力してください
            If txtSerialNo.Text = "" Then
                msg = g_ClsAppMessage.GetMessage("Message026")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            'アドレス(局番)を入力してください
            If txtStationID.Text = "" Then
                msg = g_ClsAppMessage.GetMessage("Message027")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            'ユーザーIDを入力してください
            If txtUserID.Text = "" Then
                msg = g_ClsAppMessage.GetMessage("Message028")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            '少なくとも1つは登録されていないとエラー
            '全てが"---(---)"なら警告
            Rows = 0
            ' Counts rows with an assigned sensor, and zero assigned rows blocks the save.
            For i = 0 To dgvSensor.Rows.Count - 1
                If dgvSensor("SensorFullName", i).Value <> "---(---)" Then
                    Rows = Rows + 1
                End If
            Next

            If Rows = 0 Then
                msg = g_ClsAppMessage.GetMessage("Message098")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' AlarmCheck returns -1 when all is well. Otherwise the value picks the message, 1
            ' giving Message655, and is also used as the row index whose sensor name fills the
            ' message.
            i = AlarmCheck() ' 対象外の項目が無いかを検査する
            If i <> -1 Then
                If i = 1 Then
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message655"), CType(dgvSensor("SensorFullName", i).Value, String), "", "")
                Else
                    msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message654"), CType(dgvSensor("SensorFullName", i).Value, String), "", "")
                End If
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' ValidateCheck marks every failing cell red before this message appears.
            If Not ValidateCheck() Then
                ' その他の無効な値をはじく
                msg = g_ClsAppMessage.GetMessage("Message685")
                MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            ' はいいいえキャンセルを表示する
            If chkSaveDefault.Checked Then
                msg = g_ClsAppMessage.GetMessage("Message653")
            Else
                msg = g_ClsAppMessage.GetMessage("Message005")
            End If
            If chkAsAlarmDefault.Checked Then
                msg = msg & " (" & chkAsAlarmDefault.Text & ")"
            End If
            ret = MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.YesNoCancel, _
                    MessageBoxIcon.Question)
            If ret = Windows.Forms.DialogResult.Cancel Then
                Return
            End If

            ' 変更を無しにして画面を消す
            If ret = Windows.Forms.DialogResult.No Then
                m_IsModify = False
                m_IsModifyComment = False
                Me.Close()
                Return
            End If
            ' After Yes, the wait cursor is set and polling stops on the device's cradle. The
            ' comment log is then written, and its result is not checked on this path.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            dev.Cradle.EnablePolling = False


            InsertCommentLog()

            ' The waiting form is owned by this dialog, and the rest of the save proceeds from
            ' tmrSave.
            m_fmWaiting = New frmWaiting
            Me.AddOwnedForm(m_fmWaiting)
            m_fmWaiting.Show()
            tmrSave.Enabled = True

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            msg = g_ClsAppMessage.GetMessage("Message000")
            MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Checks every row with an assigned sensor, using columns 1 to 5 and 7 through CheckMaxMin by
    ''' row and column. Cells holding "*****" are skipped and keep their colour.
    ''' </summary>
    Private Function ValidateCheck() As Boolean
        Dim i As Integer, k As Integer

        ValidateCheck = True
        For i = 0 To dgvSensor.Rows.Count - 1
            If dgvSensor(0, i).Value <> "---(---)" Then
                ' Failing cells turn red and passing cells white. The loop keeps going after a
                ' failure so every bad cell is marked, and the result is False if any cell fails.
                For k = 1 To 5
                    If dgvSensor(k, i).Value <> "*****" Then
                        ' CSng throws on non-numeric cell text, and that exception reaches
                        ' btnOK_Click's handler, which shows Message000.
                        If Not CheckMaxMin(i, CSng(dgvSensor(k, i).Value), k) Then
                            dgvSensor.Rows(i).Cells(k).Style.BackColor = Color.Red
                            ValidateCheck = False
                        Else
                            dgvSensor.Rows(i).Cells(k).Style.BackColor = Color.White
                        End If
                    End If
                Next
                If dgvSensor(7, i).Value <> "*****" Then
                    If Not CheckMaxMin(i, CSng(dgvSensor(7, i).Value), 7) Then
                        dgvSensor.Rows(i).Cells(7).Style.BackColor = Color.Red
                        ValidateCheck = False
                    Else
                        dgvSensor.Rows(i).Cells(7).Style.BackColor = Color.White
                    End If
                End If
            End If
        Next
    End Function
End Class
