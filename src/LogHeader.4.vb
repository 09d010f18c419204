' Fills a certificate dialog for the current log record, lets the user edit it, saves the result
' to the certificate table and then prints it. The click handler creates a fresh dialog and calls
' CertificateSet. It prints only when that call returns True, and it clears the dialog reference
' afterwards. CertificateSet either updates the certificate row that already exists for RELNO and
' SEQNO, or prefills from the latest certificate, issues a new number from a counter in the system
' database and inserts a row. The thread culture is switched for the chosen language while
' formatting and printing, then restored from curCul.
Option Explicit On

Imports DockingE2.General
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports System.Globalization
Imports System.Threading

Partial Public Class LogHeader
    Inherits System.Windows.Forms.UserControl

    '-add-start-2017/04/06---------------------------------------------------------
    Private Function CertificateSet() As Boolean
        ' Holds two values in turn: first the next certificate counter, which goes into the
        ' displayed number and is written back to M_RIGHTUSE, then the C_NUMBER given to inserted
        ' rows.
        Dim intExecuter As Integer

        Try
            m_frmCertificate.CalDate = Me.CalDate

            ' The culture is set just before Format so that month names follow the chosen
            ' language. If no language button is checked, neither the culture nor the date text
            ' changes here.
            If m_frmCertificate.rdoEng.Checked = True Then
                Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
                m_frmCertificate.txtCalibratedDate_val.Text = Format(Me.CalDate, "d MMMM yyyy")
            ElseIf m_frmCertificate.rdoBZR.Checked = True Then
                Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
                m_frmCertificate.txtCalibratedDate_val.Text = Format(Me.CalDate, "d ""de"" MMMM ""de"" yyyy")
            ElseIf m_frmCertificate.rdoJapn.Checked = True Then
                Thread.CurrentThread.CurrentCulture = New CultureInfo("ja-JP")
                m_frmCertificate.txtCalibratedDate_val.Text = Format(Me.CalDate, "yyyy""年""M""月""d""日""")
            End If

            ' Restores the application culture so that later formatting and parsing are not left
            ' in the certificate language.
            Thread.CurrentThread.CurrentCulture = New CultureInfo(curCul)
            ' Cleared first, then replaced below by the stored EDIT_CERTIFICATE_NO or a newly
            ' issued number.
            Dim strCertificateNumber As String = ""
            m_frmCertificate.txtCertificateNumber.Text = strCertificateNumber

            m_frmCertificate.txtSerial_val.Text = Trim(Me.txtSerialNo.Text)
            m_frmCertificate.txtManufacturer_val.Text = "ALTEVIO BRINEVO"
            m_frmCertificate.txtModel_val.Text = Me.Model
            m_frmCertificate.txtStation_val.Text = Me.txtStationID.Text
            m_frmCertificate.txtUser_val.Text = Me.txtUserID.Text
            ' Indexes 0 to 4 of Warning, Alarm and AlarmH fill gas rows 1 to 5 as the first,
            ' second and third threshold.
            m_frmCertificate.txtGas1_1st.Text = Warning(0)
            m_frmCertificate.txtGas1_2nd.Text = Alarm(0)
            m_frmCertificate.txtGas1_3rd.Text = AlarmH(0)
            m_frmCertificate.txtGas2_1st.Text = Warning(1)
            m_frmCertificate.txtGas2_2nd.Text = Alarm(1)
            m_frmCertificate.txtGas2_3rd.Text = AlarmH(1)
            m_frmCertificate.txtGas3_1st.Text = Warning(2)
            m_frmCertificate.txtGas3_2nd.Text = Alarm(2)
            m_frmCertificate.txtGas3_3rd.Text = AlarmH(2) '+Completed20170504
            m_frmCertificate.txtGas4_1st.Text = Warning(3)
            m_frmCertificate.txtGas4_2nd.Text = Alarm(3)
            m_frmCertificate.txtGas4_3rd.Text = AlarmH(3) '+Completed20170504
            m_frmCertificate.txtGas5_1st.Text = Warning(4)
            m_frmCertificate.txtGas5_2nd.Text = Alarm(4)
            m_frmCertificate.txtGas5_3rd.Text = AlarmH(4) '+Completed20170504

            ' Rebuilds the sequence list so it holds only m_SEQNO with a count of 1, so the save
            ' loop below writes exactly one row.
            m_SEQNOS_CNT = 0
            ReDim m_SEQNOS(m_SEQNOS_CNT)
            m_SEQNOS(0) = m_SEQNO
            m_SEQNOS_CNT = 1

            ' Which data routine runs depends on whether SdmUsb is non-zero.
            If SdmUsb <> 0 Then '(-modify-2017/04/06)
                SDMdata()
            Else
                '>------+add+Completed20170530
                PCorGXdata()
                '<------+add+Completed20170530
            End If

            m_frmCertificate.judgeChange(0)

            Dim OleDbCon As OleDbCon = Nothing
            Dim rs As System.Data.Common.DbDataReader
            Dim strSql As String

            Dim flgInsert As Boolean = False
            ' This connection serves every read and write on T_CERTIFICATE below. It is
            ' disconnected after the save loop.
            OleDbCon = New OleDbCon(g_Setting.DataLocation, "YOUR_DB_PASSWORD", 1000, 10)
            strSql = "SELECT "
            strSql &= "C_NUMBER,"
            strSql &= "CERTIFICATE,"
            strSql &= "LABO_NAME,"
            strSql &= "LABO_ADDRESS,"
            strSql &= "EDIT_CERTIFICATE_NO,"
            strSql &= "REPLACEMENT,"
            strSql &= "NEXT_CAL,"
            strSql &= "CAMPANY,"
            strSql &= "DEPLOMA_NO,"
            strSql &= "SIGNATURE,"
            strSql &= "PART_NO,"
            strSql &= "VALIDATE_DATE,"
            strSql &= "COMFIRM_CHECK,"
            strSql &= "ENVIRONMENTAL,"
            strSql &= "OBSERVATIONS,"
            strSql &= "EXECUTOR"
            ' A matching row means the certificate already exists, so the save step will UPDATE it
            ' rather than insert.
            strSql &= " FROM T_CERTIFICATE WHERE RELNO=" & CStr(Me.RELNO) & " AND SEQNO=" & CStr(Me.SEQNO)
            rs = OleDbCon.SelectSql(strSql)
            ' With no row for this record, the newest certificate (largest C_NUMBER) prefills lab,
            ' company and other fields. EDIT_CERTIFICATE_NO is left out because a new number will
            ' be issued, and flgInsert selects the insert path.
            If rs.HasRows = False Then
                strSql = "SELECT "
                strSql &= "C_NUMBER,"
                strSql &= "CERTIFICATE,"
                strSql &= "LABO_NAME,"
                strSql &= "LABO_ADDRESS,"
                strSql &= "REPLACEMENT,"
                strSql &= "NEXT_CAL,"
                strSql &= "CAMPANY,"
                strSql &= "DEPLOMA_NO,"
                strSql &= "SIGNATURE,"
                strSql &= "PART_NO,"
                strSql &= "VALIDATE_DATE,"
                strSql &= "COMFIRM_CHECK,"
                strSql &= "ENVIRONMENTAL,"
                strSql &= "OBSERVATIONS,"
                strSql &= "EXECUTOR"
                strSql &= " FROM T_CERTIFICATE WHERE C_NUMBER = (SELECT MAX(C_NUMBER) FROM T_CERTIFICATE)"
                rs = OleDbCon.SelectSql(strSql)
                flgInsert = True
            End If

            ' If even the fallback query finds nothing (empty table), the dialog fields stay blank
            ' and the insert path is kept.
            If rs.HasRows = True Then
                rs.Read()
                m_frmCertificate.txtCustomerNAME.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("LABO_NAME")))
                m_frmCertificate.txtAddress.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("LABO_ADDRESS")))
                If flgInsert = False Then
                    ' Only when editing an existing row is its stored certificate number shown.
                    m_frmCertificate.txtCertificateNumber.Text = CStr(rs.GetValue(rs.GetOrdinal("EDIT_CERTIFICATE_NO")))
                End If
                m_frmCertificate.txtENV.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("ENVIRONMENTAL")))
                m_frmCertificate.txtOBSERV.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("OBSERVATIONS")))
                m_frmCertificate.txtReplaceParts.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("REPLACEMENT")))
                m_frmCertificate.txtNextCal.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("NEXT_CAL")))
                m_frmCertificate.txtcompanyNAME.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("CAMPANY")))
                m_frmCertificate.txtExcuter.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("DEPLOMA_NO")))
                m_frmCertificate.txtSignature.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("SIGNATURE")))
                m_frmCertificate.txtcylinderPartNo.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("PART_NO")))
                m_frmCertificate.txtValid.Text = g_ClsStringHandler.DBNull2NullStr(rs.GetValue(rs.GetOrdinal("VALIDATE_DATE")))
                ' Read without a DBNull check, unlike the text fields above.
                m_frmCertificate.chkConfirm.Checked = CBool(rs.GetValue(rs.GetOrdinal("COMFIRM_CHECK")))
            Else
                flgInsert = True
            End If
            rs.Close()
            Dim SysOleDbCon As OleDbCon = Nothing

            If flgInsert = True Then
                ' The new number is g_CertificateGUID, a dash, and the stored counter plus one; a
                ' counter of 41 gives suffix 42. The counter is written back only after the dialog
                ' is confirmed, so cancelling does not use up a number.
                SysOleDbCon = New OleDbCon(g_SysDataLocation, "YOUR_DB_PASSWORD", 1000, 10)
                strSql = "SELECT ADMIN"
                strSql &= " FROM M_RIGHTUSE"
                strSql &= " WHERE [OBJECT] = 'CERTIFICATE_COUNT'"
                rs = SysOleDbCon.SelectSql(strSql)
                rs.Read()
                intExecuter = CInt(rs.GetValue(rs.GetOrdinal("ADMIN")))
                intExecuter += 1
                m_frmCertificate.txtCertificateNumber.Text = g_CertificateGUID & "-" & CStr(intExecuter)

                rs.Close()
            End If

            'Call frmCertificate and Certificate Data Update
            If m_frmCertificate.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                ' Cancel saves nothing and makes the handler skip printing.
                Return (False)
            End If

            If flgInsert = True Then
                ' Persists the counter value that was shown in the issued certificate number.
                strSql = "UPDATE M_RIGHTUSE SET "
                strSql &= "  ADMIN = '" & CStr(intExecuter) & "'"
                strSql &= " WHERE [OBJECT]= 'CERTIFICATE_COUNT'"
                SysOleDbCon.ExecuteSql(strSql)
                SysOleDbCon.Disconnect()

                ' New rows get C_NUMBER = MAX(C_NUMBER) + 1, or 1 when the table is empty or the
                ' maximum is NULL. A maximum of 120 gives 121. This overwrites the counter value
                ' already saved above.
                strSql = "SELECT MAX(C_NUMBER) AS MX FROM T_CERTIFICATE"
                rs = OleDbCon.SelectSql(strSql)
                rs.Read()
                If rs.HasRows = True Then
                    If rs.GetValue(rs.GetOrdinal("MX")) Is DBNull.Value = True Then
                        intExecuter = 1
                    Else
                        intExecuter = CInt(CLng(rs.GetValue(rs.GetOrdinal("MX"))))
                        intExecuter += 1
                    End If
                Else
                    intExecuter = 1
                End If
                rs.Close()
            End If


            ' Writes one row per collected sequence number, using the same dialog values for each.
            For SEQNOS As Integer = 0 To m_SEQNOS_CNT - 1 Step 1

                If flgInsert = True Then
                    strSql = "INSERT INTO T_CERTIFICATE"
                    strSql &= "(RELNO, SEQNO,"
                    strSql &= " C_NUMBER, CERTIFICATE,"
                    strSql &= " LABO_NAME, LABO_ADDRESS,"
                    strSql &= "EDIT_CERTIFICATE_NO,"
                    strSql &= "REPLACEMENT,"
                    strSql &= "NEXT_CAL,"
                    strSql &= "CAMPANY,"
                    strSql &= "DEPLOMA_NO,"
                    strSql &= "SIGNATURE,"
                    strSql &= "PART_NO,"
                    strSql &= "VALIDATE_DATE,"
                    strSql &= "COMFIRM_CHECK,"
                    strSql &= " ENVIRONMENTAL, OBSERVATIONS)"
                    strSql &= " VALUES"
                    ' RELNO and the sequence number are numeric, so they go into the SQL unquoted.
                    ' Text fields pass through EscapeSqlText.
                    strSql &= " (" & CStr(Me.RELNO) & ", " & CStr(m_SEQNOS(SEQNOS)) & ","
                    strSql &= CStr(intExecuter) & ", '" & g_CertificateGUID & "',"
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtCustomerNAME.Text) & "','" & EscapeSqlText(m_frmCertificate.txtAddress.Text) & "',"
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtCertificateNumber.Text) & "',"
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtReplaceParts.Text) & "',"
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtNextCal.Text) & "',"
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtcompanyNAME.Text) & "',"
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtExcuter.Text) & "',"
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtSignature.Text) & "',"
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtcylinderPartNo.Text) & "',"
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtValid.Text) & "',"
                    ' CStr of a Boolean yields the literal True or False in the SQL text.
                    strSql &= " " & CStr(m_frmCertificate.chkConfirm.Checked) & ","
                    strSql &= " '" & EscapeSqlText(m_frmCertificate.txtENV.Text) & "','" & EscapeSqlText(m_frmCertificate.txtOBSERV.Text) & "')"
                Else
                    strSql = "UPDATE T_CERTIFICATE SET "
                    strSql &= " LABO_NAME = '" & EscapeSqlText(m_frmCertificate.txtCustomerNAME.Text) & "'"
                    strSql &= " ,LABO_ADDRESS = '" & EscapeSqlText(m_frmCertificate.txtAddress.Text) & "'"
                    strSql &= " ,ENVIRONMENTAL = '" & EscapeSqlText(m_frmCertificate.txtENV.Text) & "'"
                    strSql &= " ,OBSERVATIONS = '" & EscapeSqlText(m_frmCertificate.txtOBSERV.Text) & "'"
                    strSql &= " ,EDIT_CERTIFICATE_NO = '" & EscapeSqlText(m_frmCertificate.txtCertificateNumber.Text) & "'"
                    strSql &= ",REPLACEMENT = '" & EscapeSqlText(m_frmCertificate.txtReplaceParts.Text) & "'"
                    strSql &= ",NEXT_CAL = '" & EscapeSqlText(m_frmCertificate.txtNextCal.Text) & "'"
                    strSql &= ",CAMPANY = '" & EscapeSqlText(m_frmCertificate.txtcompanyNAME.Text) & "'"
                    strSql &= ",DEPLOMA_NO = '" & EscapeSqlText(m_frmCertificate.txtExcuter.Text) & "'"
                    strSql &= ",SIGNATURE = '" & EscapeSqlText(m_frmCertificate.txtSignature.Text) & "'"
                    strSql &= ",PART_NO = '" & EscapeSqlText(m_frmCertificate.txtcylinderPartNo.Text) & "'"
                    strSql &= ",VALIDATE_DATE = '" & EscapeSqlText(m_frmCertificate.txtValid.Text) & "'"
                    strSql &= ",COMFIRM_CHECK = " & CStr(m_frmCertificate.chkConfirm.Checked)
                    ' Each update targets the row for RELNO and the sequence number taken from
                    ' m_SEQNOS.
                    strSql &= " WHERE RELNO=" & CStr(Me.RELNO) & " AND SEQNO=" & CStr(m_SEQNOS(SEQNOS))
                End If
                OleDbCon.ExecuteSql(strSql)
                ' Increments so that each inserted row in this loop gets its own C_NUMBER.
                intExecuter += 1
            Next

            OleDbCon.Disconnect()
        Catch ex As Exception
            Return (True)
        End Try

        Return (True)
    End Function

    ''' <summary>
    ''' Doubles every single quote so the text can sit inside a quoted SQL literal; it's becomes
    ''' it''s.
    ''' </summary>
    Private Function EscapeSqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    Private Sub btnCertificate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCertificate.Click
        Dim stMsg As String

        Try

            ' A new dialog for each click. CertificateSet and the print handler both read
            ' m_frmCertificate, so it must exist before either runs.
            m_frmCertificate = New frmCertificate

            If CertificateSet() = False Then
                Exit Sub
            End If

            Dim Printer As String
            ' When the configured printer is not installed, the name is left unset and
            ' PrintDocument uses the system default printer.
            If g_ClsOther.ExistPrinter(g_Setting.Printer) = True Then
                Printer = g_Setting.Printer
            Else
                Printer = ""
            End If

            Dim docInstance As New PrintDocument
            If Printer <> "" Then
                docInstance.PrinterSettings.PrinterName = Printer
            End If
            ' PrintDocument margins are in hundredths of an inch, so the left margin is 0.46 inch.
            docInstance.DefaultPageSettings.Margins.Left = 46
            docInstance.DefaultPageSettings.Margins.Right = 90
            docInstance.DefaultPageSettings.Margins.Top = 128
            docInstance.DefaultPageSettings.Margins.Bottom = 260
            docInstance.DefaultPageSettings.Landscape = False

            ' The UI culture is set before Print so that resources loaded during Certificate_Print
            ' follow the selected language. Print raises PrintPage on this thread, so the reset
            ' below happens only after printing.
            If m_frmCertificate.rdoEng.Checked = True Then
                Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            ElseIf m_frmCertificate.rdoBZR.Checked = True Then
                Thread.CurrentThread.CurrentUICulture = New CultureInfo("pt-BR")
            ElseIf m_frmCertificate.rdoJapn.Checked = True Then
                Thread.CurrentThread.CurrentUICulture = New CultureInfo("ja-JP")
            End If
            docInstance.DocumentName = Application.ProductName
            AddHandler docInstance.PrintPage, AddressOf Certificate_Print

            Try
                docInstance.Print()

            Catch ex As Win32Exception
                ' Print errors from the spooler go only to debug output, and the user sees no
                ' message for them.
                Debug.WriteLine(ex.ErrorCode)
            End Try
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(curCul)

        Catch ex As Exception
            ' Other errors are logged with their stack trace, and the user is shown a generic
            ' message.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
            stMsg = g_ClsAppMessage.GetMessage("Message000")      ' 例外が発生しました。　ログをご確認下さい。
            MessageBox.Show(stMsg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Stop)

        Finally
            ' Runs on success, cancel and error alike, so no dialog carries over to the next
            ' click.
            m_frmCertificate = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the font used for the certificate. Japanese uses MS PGothic under either its English
    ''' or Japanese family name; the other languages use Arial. If the wanted font is not installed,
    ''' the system menu font name is kept.
    ''' </summary>
    Private Sub GetCertificateFont()
        Dim insFonts As InstalledFontCollection = New InstalledFontCollection()
        insFonts = New InstalledFontCollection()
        Dim fontFamilies() As FontFamily = insFonts.Families
        Dim ff As System.Drawing.FontFamily
        m_strCertificateFontName = SystemInformation.MenuFont.Name
        If m_frmCertificate.rdoJapn.Checked = True Then
            For Each ff In fontFamilies
                If ff.Name = "MS PGothic" Or ff.Name = "ＭＳ Ｐゴシック" Then
                    m_strCertificateFontName = ff.Name
                    Exit For
                End If
            Next
        Else
            For Each ff In fontFamilies
                If ff.Name = "Arial" Then
                    m_strCertificateFontName = ff.Name
                    ' Exit Sub has the same effect as Exit For here, since nothing follows the
                    ' loop.
                    Exit Sub
                End If
            Next
        End If
    End Sub
    '-add-end-2017/04/06---------------------------------------------------------
End Class
