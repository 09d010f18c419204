' Builds a text report from the log header and its sensor list, prints that report, resizes the
' header's text boxes when the control changes size, and copies sensor rows into a certificate
' form. MakeLogStream writes the header fields and list rows as separator-joined lines into a
' MemoryStream that is rewound for reading. The print path then reads those lines back through
' m_SRforPrint in the same order: pdcList_Print takes the title line, and DrawReportHeader takes
' the rest up to the first empty line. Because the print code splits fields on a tab and reads a
' fixed number of header lines, what MakeLogStream writes must stay in step with those reads,
' including the sample-interval line that exists only when m_LogType is 2. PCorGXdata maps up to
' five rows of m_lvwSensor onto fixed certificate fields, then adjusts the overall result using
' the alarm and buzzer judgements.
Imports System.IO
Imports System.Drawing.Printing
Imports System.Math
Imports System.Data.SqlClient

Partial Public Class LogHeader
    Inherits System.Windows.Forms.UserControl

    'Log Type
    '0: Calibration　History
    '1: Span History
    '2: History
    '3: History

    Private Function MakeLogStream(ByVal sep As String) As MemoryStream
        '機能：テストレポートの元となるファイル（MemoryStream）を作成する
        '　　：ストリームを返す。もともとバックグラウンド印刷のために作ったものなので、すでにファイルという形式ではない
        '　　：ストリームを、私たちのプログラムがクイック印刷を行った時のMemoryStreamにコピーしている

        Dim stm As New MemoryStream
        ' The writer is left open because disposing it would also close stm, which the caller
        ' reads; the Flush at the end is what moves the buffered text into stm.
        Dim sw As New StreamWriter(stm)
        Dim s As String

        ' The title becomes the first line of the stream and is the line pdcList_Print reads and
        ' draws in the title font; any type other than 0 to 3 falls to Case Else.
        Select Case m_LogType
            Case 0  'If [History Type] is [Calibration Gas], this becomes [Calibration Log] 
                s = g_ClsAppMessage.GetMessage("String512")
            Case 1  'If [History Type] is [Span Log], this becomes [Span Log] 
                s = g_ClsAppMessage.GetMessage("String511")
            Case 2  'If [Zero] and [Span log interval] are set, it becomes [Alarm History] 
                s = g_ClsAppMessage.GetMessage("String514")
            Case 3  'undefined mode 
                s = "[" & g_ClsAppMessage.GetMessage("String070") & "]"
            Case Else
                'For [None]
                s = "[" & g_ClsAppMessage.GetMessage("String080") & "]"
        End Select
        sw.Write(s)
        sw.Write(ControlChars.CrLf)

        'Date/time
        sw.Write(g_ClsAppMessage.GetMessage("String141"))
        ' DrawReportHeader splits each line at the first tab, so the printed layout only lines up
        ' when sep is vbTab.
        sw.Write(sep)
        sw.Write(g_ClsAppMessage.GetMessage("String142"))
        sw.Write(ControlChars.CrLf)
        sw.Write(lblDateTime.Text)
        sw.Write(sep)
        sw.Write(txtDateTime.Text)
        sw.Write(ControlChars.CrLf)

        ' This extra row exists only for type 2, which is why DrawReportHeader reads five header
        ' lines for that type and four for the others.
        If m_LogType = 2 Then
            sw.Write(lblSampleInterval.Text)
            sw.Write(sep)
            sw.Write(txtSampleInterval.Text)
            sw.Write(ControlChars.CrLf)
        End If

        'Serial No.
        sw.Write(lblSerialNo.Text)
        sw.Write(sep)
        sw.Write(txtSerialNo.Text)
        sw.Write(ControlChars.CrLf)

        'Station ID.
        sw.Write(lblStationID.Text)
        sw.Write(sep)
        sw.Write(txtStationID.Text)
        sw.Write(ControlChars.CrLf)

        'User ID.
        sw.Write(lblUserID.Text)
        sw.Write(sep)
        sw.Write(txtUserID.Text)
        sw.Write(ControlChars.CrLf)

        ' sep2 starts empty so separators go only between fields: columns A, B and C become
        ' "A<sep>B<sep>C" with no leading separator.
        Dim sep2 As String = ""
        For Each col As ColumnHeader In lvwSensor.Columns
            sw.Write(sep2)
            sw.Write(col.Text)
            sep2 = sep
        Next
        sw.Write(ControlChars.CrLf)

        For Each lsi As ListViewItem In lvwSensor.Items
            sep2 = ""
            ' The loop runs over the column count, not the subitem count, so every item needs at
            ' least as many subitems as the list has columns.
            For ic As Integer = 0 To lvwSensor.Columns.Count - 1
                sw.Write(sep2)
                sw.Write(lsi.SubItems(ic).Text)
                sep2 = sep
            Next
            sw.Write(ControlChars.CrLf)
        Next
        ' The trailing empty line ends the table, because DrawReportHeader's loop stops at the
        ' first empty line; an item row that writes out as empty text would also end the printed
        ' table early.
        sw.Write(ControlChars.CrLf)
        sw.Flush()
        ' The stream is rewound so the first read starts at the title line.
        stm.Seek(0, SeekOrigin.Begin)
        Return stm
    End Function
    Private Sub pdcList_Print(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        '機能：ストリームを印刷する
        'ロジック：ヘッダー⇒データ

        Dim iLine As Integer = 0
        ' Fonts are built from the menu font's family; only the title and head fonts are drawn
        ' here, and the 11-point detail font sets lineHeight.
        Dim m_fontTitle As New Font(System.Windows.Forms.SystemInformation.MenuFont.Name, 14, FontStyle.Bold)
        Dim m_fontHead As New Font( _
        SystemInformation.MenuFont.Name, 11, FontStyle.Bold)
        Dim m_fontDetail As New Font( _
        SystemInformation.MenuFont.Name, 11, FontStyle.Regular)
        Dim m_fontSmall As New Font( _
        SystemInformation.MenuFont.Name, 9, FontStyle.Regular)

        Dim sBlack As New SolidBrush(Color.Black)

        Dim sfLeft As New StringFormat
        sfLeft.Alignment = StringAlignment.Near
        Dim sfRight As New StringFormat
        sfRight.Alignment = StringAlignment.Far

        Dim topMargin As Integer = e.MarginBounds.Top
        Dim lineHeight As Integer = m_fontDetail.GetHeight(e.Graphics) + 2
        Dim s As String

        '印字日時
        Dim temp As String
        ' The first stream line is the report title, drawn at the left margin while the print time
        ' is drawn right-aligned on the same row.
        temp = m_SRforPrint.ReadLine()
        ' "G" gives the general date and long time in the current culture.
        s = Format(Now, "G")

        Dim yPos As Integer = topMargin + (iLine * lineHeight)
        e.Graphics.DrawString(temp, m_fontTitle, sBlack, e.MarginBounds.Left, yPos, sfLeft)
        e.Graphics.DrawString(s, m_fontHead, sBlack, e.MarginBounds.Right, yPos, sfRight)
        ' Four lines are skipped before the header, but DrawReportHeader converts that count using
        ' its own line height, based on Me.Font, not this one.
        iLine = iLine + 4

        DrawReportHeader(iLine, e)
    End Sub
    ''' <summary>
    ''' Draws everything after the title: a label row underlined with a thin line, the header value
    ''' rows, then one table row per stream line until an empty line, and finally a thick closing
    ''' line. cnt_r is the running line index; a row's y is topMargin plus cnt_r times (Me.Font
    ''' height plus 2). For example, with a top margin of 100 and a height of 12, row 4 lands at 100
    ''' + 4 × 14 = 156.
    ''' </summary>
    Private Sub DrawReportHeader(ByRef cnt_r As Integer, _
                                                  ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim sBlack As New SolidBrush(Color.Black)
        Dim oPen As New Pen(Color.Black, 1)
        Dim oPen2 As New Pen(Color.Black, 2)

        Dim sfLeft As New StringFormat
        sfLeft.Alignment = StringAlignment.Near
        Dim sfRight As New StringFormat
        sfRight.Alignment = StringAlignment.Far

        Dim topMargin As Integer = e.MarginBounds.Top
        Dim font As System.Drawing.Font = Me.Font
        Dim lineHeight As Integer = font.GetHeight(e.Graphics) + 2
        Dim delimiter As String = vbTab

        Dim s As String
        Dim temp As String

        Dim cnt As Integer
        Dim cnt_flg As Integer = 0

        Dim yPos As Integer

        '印字文字列を取得する
        s = m_SRforPrint.ReadLine()
        '印字位置
        yPos = topMargin + (cnt_r * lineHeight)
        ' The line is split at its first tab, so "Serial<TAB>123" draws "Serial" at the margin and
        ' "123" 300 units to its right; any later tabs stay in the second part. Each line read
        ' here must contain a tab.
        temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
        e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left, yPos, sfLeft)
        temp = Mid(s, InStr(s, delimiter) + 1)
        e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 300, yPos, sfLeft)

        cnt_r = cnt_r + 1
        ' The underline sits one font height below the label row's top, without the 2-unit spacing
        ' that lineHeight adds.
        yPos = yPos + font.GetHeight(e.Graphics)

        '横線を描画
        e.Graphics.DrawLine(oPen, e.MarginBounds.Left, yPos, _
                          e.MarginBounds.Right, yPos)

        ' The count matches the lines MakeLogStream writes after the label row: date, the sample
        ' interval for type 2 only, serial, station and user.
        If m_LogType = 2 Then
            cnt_flg = 5
        Else
            cnt_flg = 4
        End If

        For cnt = 1 To cnt_flg
            s = m_SRforPrint.ReadLine()
            '印字位置
            yPos = topMargin + (cnt_r * lineHeight)
            temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
            e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left, yPos, sfLeft)
            temp = Mid(s, InStr(s, delimiter) + 1)
            e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 300, yPos, sfLeft)
            cnt_r = cnt_r + 1
        Next

        'カラムとアイテム間にスペースを取る
        cnt_r = cnt_r + 1

        ' judgLine draws an underline only under the first table row, which is the column-title
        ' row MakeLogStream writes before the items.
        Dim judgLine As Boolean = True

        Do
            'ファイル終端ならば，終了
            s = m_SRforPrint.ReadLine()
            ' ReadLine returns Nothing at the end of the stream, and VB's = treats Nothing as
            ' equal to "", so either the blank terminator line or the end of the stream ends the
            ' loop.
            If s = "" Then Exit Do
            ' This branch covers every type except 2: the first field is left-aligned and the next
            ' one is right-aligned, with its right edge at margin + 220.
            If m_LogType <> 2 Then
                '印字位置
                yPos = topMargin + (cnt_r * lineHeight)
                'Gas Type
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left, yPos, sfLeft)
                'Cons.
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 220, yPos, sfRight)
                ' Types below 2 print two more fields ending at +340 and +460; any other type
                ' except 2 prints one final field ending at +340.
                If m_LogType < 2 Then
                    'Before
                    temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                    s = Mid(s, InStr(s, delimiter) + 1)
                    e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 340, yPos, sfRight)
                    'After
                    temp = s
                    e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 460, yPos, sfRight)
                Else
                    'After
                    temp = s
                    e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 340, yPos, sfRight)
                End If
            Else
                '印字位置
                yPos = topMargin + (cnt_r * lineHeight)
                'Gas Type
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left, yPos, sfLeft)

                'Zero点調整の真値
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 180, yPos, sfRight)
                'Zero 点調整前
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 280, yPos, sfRight)
                'Zero 点調整後
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 380, yPos, sfRight)
                'Zero点調整結果
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 530, yPos, sfRight)

                'Span点調整の真値
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                ' Right edges from here run to margin + 1080, so the widest type 2 columns extend
                ' well past the left margin.
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 680, yPos, sfRight)
                'Span 点調整前
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 780, yPos, sfRight)
                'Span 点調整後
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 880, yPos, sfRight)
                'Span点調整結果
                temp = Microsoft.VisualBasic.Left(s, InStr(s, delimiter) - 1)
                s = Mid(s, InStr(s, delimiter) + 1)
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 980, yPos, sfRight)

                '調整後の濃度
                temp = s
                ' The last field is everything after the ninth tab, so extra tabs in a row end up
                ' inside this field.
                e.Graphics.DrawString(temp, font, sBlack, e.MarginBounds.Left + 1080, yPos, sfRight)
            End If
            '線を描画
            If judgLine = True Then
                '印字位置
                yPos = topMargin + (cnt_r * lineHeight)
                ' The underline is placed one font height below the top of the row it underlines,
                ' using the row's current cnt_r before the increment.
                yPos = yPos + font.GetHeight(e.Graphics)
                e.Graphics.DrawLine(oPen, e.MarginBounds.Left, yPos, _
                                  e.MarginBounds.Right, yPos)
                judgLine = False
            End If

            ' Each table row advances the line index by one, whether or not an underline was
            ' drawn.
            cnt_r = cnt_r + 1

        Loop

        'ボトム横線開始
        yPos = yPos + (font.GetHeight(e.Graphics) * 2)

        '横線を描画
        e.Graphics.DrawLine(oPen2, e.MarginBounds.Left, yPos, _
                          e.MarginBounds.Right, yPos)

        ' The thick closing line was drawn two font heights below the last y computed in the loop,
        ' and cnt_r advances by two to leave room after it for the caller's ByRef counter.
        cnt_r = cnt_r + 2

    End Sub

    ''' <summary>
    ''' Widths are scaled against a base width of 520: iTxb is (Width/520 × 128) − 128. Width 520
    ''' gives 0, width 650 gives 32, and width 1040 gives 128, which makes the serial, station and
    ''' user boxes 256 wide and moves the date label to X = 352.
    ''' </summary>
    Private Sub LogHeader_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'ケースの大小によりレイアウトを変更する

        'TextBoxの移動量を算出（基準のセル数[128]、1Pixcelの幅[3.92]）
        Dim iTxb As Integer = CType(Size.Width / 520, Single) * 128 - 128

        '移動先の構造体
        Dim iPoint As New Point
        ' Only Width or X changes; Height and Y are copied from each control's current values, so
        ' the vertical layout stays as designed.
        Dim iSize As New Size

        'Instrument S/N
        iSize.Width = 128 + iTxb
        iSize.Height = txtSerialNo.Size.Height
        txtSerialNo.Size = iSize

        'Station ID
        iSize.Width = 128 + iTxb
        iSize.Height = txtStationID.Size.Height
        txtStationID.Size = iSize

        'User ID
        iSize.Width = 128 + iTxb
        iSize.Height = txtUserID.Size.Height
        txtUserID.Size = iSize

        'Time & Date
        iPoint.X = 224 + iTxb
        iPoint.Y = lblDateTime.Location.Y
        lblDateTime.Location = iPoint

        iPoint.X = 328 + iTxb
        iPoint.Y = txtDateTime.Location.Y
        txtDateTime.Location = iPoint

        iPoint.X = 224 + iTxb
        iPoint.Y = pnlHistoryDetailTrend.Location.Y
        pnlHistoryDetailTrend.Location = iPoint

        '作業者
        iPoint.X = 224 + iTxb
        iPoint.Y = pnlOperator.Location.Y
        pnlOperator.Location = iPoint

    End Sub

    ''' <summary>
    ''' Fills the certificate form from m_lvwSensor. Row 0 is always read, and rows 1 to 4 are read
    ''' only when they exist, so rows beyond the fifth are ignored. Each row's subitems are mapped
    ''' by fixed position: 0 name, 1 before, 2 after, 3 span result, 4 to 6 the three readings, 7 to
    ''' 10 zero values, and 11 the alternate concentration.
    ''' </summary>
    Private Sub PCorGXdata()
        Dim m, f, str As String
        m = ""
        f = ""
        str = ""

        getPCdateCalData()

        ' The overall result starts as GeneralJudge and can only be changed to FAIL by the check
        ' at the end.
        m_frmCertificate.txtOverallResult_val.Text = Me.GeneralJudge

        ' After the call, m is split at its first "(": for m = "ABC(xy)", str becomes "xy)" and m
        ' becomes "ABC", so m must contain "(" for the split to succeed.
        g_ClsOther.PickupNumeric(m_lvwSensor.Items(0).SubItems(0).Text, m, f)
        str = Mid(m, InStr(m, "(") + 1)
        m = Mid(m, 1, InStr(m, "(") - 1)
        m_frmCertificate.txtGas1.Text = m
        m_frmCertificate.txtGas1alarm.Text = m
        m_frmCertificate.txtGas1_1st.Text = m_lvwSensor.Items(0).SubItems(4).Text
        m_frmCertificate.txtGas1_2nd.Text = m_lvwSensor.Items(0).SubItems(5).Text
        m_frmCertificate.txtGas1_3rd.Text = m_lvwSensor.Items(0).SubItems(6).Text
        m_frmCertificate.txtGas1Zero.Text = m
        m_frmCertificate.txtGas1Zero_apply.Text = m_lvwSensor.Items(0).SubItems(7).Text
        m_frmCertificate.txtGas1Zero_before.Text = m_lvwSensor.Items(0).SubItems(8).Text
        m_frmCertificate.txtGas1Zero_after.Text = m_lvwSensor.Items(0).SubItems(9).Text
        m_frmCertificate.txtGas1Zero_result.Text = m_lvwSensor.Items(0).SubItems(10).Text

        ' The last character of str, the closing parenthesis, is dropped: with f = "100" and str =
        ' "xy)", the range reads "0-100 xy".
        m_frmCertificate.txtGas1Range.Text = "0-" & f & " " & Mid(str, 1, str.Length - 1)
        ' The concentration shows the after value when the span result is exactly "PASS" and
        ' subitem 11 otherwise, so any other text, including lower case, takes subitem 11.
        If m_lvwSensor.Items(0).SubItems(3).Text = "PASS" Then
            m_frmCertificate.txtGas1Cons.Text = m_lvwSensor.Items(0).SubItems(2).Text
        Else
            m_frmCertificate.txtGas1Cons.Text = m_lvwSensor.Items(0).SubItems(11).Text
        End If
        m_frmCertificate.txtGas1Before.Text = m_lvwSensor.Items(0).SubItems(1).Text
        m_frmCertificate.txtGas1After.Text = m_lvwSensor.Items(0).SubItems(2).Text
        m_frmCertificate.txtGas1span_result.Text = m_lvwSensor.Items(0).SubItems(3).Text

        ' Rows 2 to 5 repeat the row 1 mapping into their own numbered fields, and each is guarded
        ' by the item count.
        If m_lvwSensor.Items.Count > 1 Then
            g_ClsOther.PickupNumeric(m_lvwSensor.Items(1).SubItems(0).Text, m, f)
            str = Mid(m, InStr(m, "(") + 1)
            m = Mid(m, 1, InStr(m, "(") - 1)
            m_frmCertificate.txtGas2.Text = m
            m_frmCertificate.txtGas2alarm.Text = m
            m_frmCertificate.txtGas2_1st.Text = m_lvwSensor.Items(1).SubItems(4).Text
            m_frmCertificate.txtGas2_2nd.Text = m_lvwSensor.Items(1).SubItems(5).Text
            m_frmCertificate.txtGas2_3rd.Text = m_lvwSensor.Items(1).SubItems(6).Text
            m_frmCertificate.txtGas2Zero.Text = m
            m_frmCertificate.txtGas2Zero_apply.Text = m_lvwSensor.Items(1).SubItems(7).Text
            m_frmCertificate.txtGas2Zero_before.Text = m_lvwSensor.Items(1).SubItems(8).Text
            m_frmCertificate.txtGas2Zero_after.Text = m_lvwSensor.Items(1).SubItems(9).Text
            m_frmCertificate.txtGas2Zero_result.Text = m_lvwSensor.Items(1).SubItems(10).Text
            m_frmCertificate.txtGas2Range.Text = "0-" & f & " " & Mid(str, 1, str.Length - 1)
            If m_lvwSensor.Items(1).SubItems(3).Text = "PASS" Then
                m_frmCertificate.txtGas2Cons.Text = m_lvwSensor.Items(1).SubItems(2).Text
            Else
                m_frmCertificate.txtGas2Cons.Text = m_lvwSensor.Items(1).SubItems(11).Text
            End If
            m_frmCertificate.txtGas2Before.Text = m_lvwSensor.Items(1).SubItems(1).Text
            m_frmCertificate.txtGas2After.Text = m_lvwSensor.Items(1).SubItems(2).Text
            m_frmCertificate.txtGas2span_result.Text = m_lvwSensor.Items(1).SubItems(3).Text
        End If
        If m_lvwSensor.Items.Count > 2 Then
            g_ClsOther.PickupNumeric(m_lvwSensor.Items(2).SubItems(0).Text, m, f)
            str = Mid(m, InStr(m, "(") + 1)
            m = Mid(m, 1, InStr(m, "(") - 1)
            m_frmCertificate.txtGas3.Text = m
            m_frmCertificate.txtGas3alarm.Text = m
            m_frmCertificate.txtGas3_1st.Text = m_lvwSensor.Items(2).SubItems(4).Text
            m_frmCertificate.txtGas3_2nd.Text = m_lvwSensor.Items(2).SubItems(5).Text
            m_frmCertificate.txtGas3_3rd.Text = m_lvwSensor.Items(2).SubItems(6).Text
            m_frmCertificate.txtGas3Zero.Text = m
            m_frmCertificate.txtGas3Zero_apply.Text = m_lvwSensor.Items(2).SubItems(7).Text
            m_frmCertificate.txtGas3Zero_before.Text = m_lvwSensor.Items(2).SubItems(8).Text
            m_frmCertificate.txtGas3Zero_after.Text = m_lvwSensor.Items(2).SubItems(9).Text
            m_frmCertificate.txtGas3Zero_result.Text = m_lvwSensor.Items(2).SubItems(10).Text
            m_frmCertificate.txtGas3Range.Text = "0-" & f & " " & Mid(str, 1, str.Length - 1)
            If m_lvwSensor.Items(2).SubItems(3).Text = "PASS" Then
                m_frmCertificate.txtGas3Cons.Text = m_lvwSensor.Items(2).SubItems(2).Text
            Else
                m_frmCertificate.txtGas3Cons.Text = m_lvwSensor.Items(2).SubItems(11).Text
            End If
            m_frmCertificate.txtGas3Before.Text = m_lvwSensor.Items(2).SubItems(1).Text
            m_frmCertificate.txtGas3After.Text = m_lvwSensor.Items(2).SubItems(2).Text
            m_frmCertificate.txtGas3span_result.Text = m_lvwSensor.Items(2).SubItems(3).Text
        End If
        If m_lvwSensor.Items.Count > 3 Then
            g_ClsOther.PickupNumeric(m_lvwSensor.Items(3).SubItems(0).Text, m, f)
            str = Mid(m, InStr(m, "(") + 1)
            m = Mid(m, 1, InStr(m, "(") - 1)
            m_frmCertificate.txtGas4.Text = m
            m_frmCertificate.txtGas4alarm.Text = m
            m_frmCertificate.txtGas4_1st.Text = m_lvwSensor.Items(3).SubItems(4).Text
            m_frmCertificate.txtGas4_2nd.Text = m_lvwSensor.Items(3).SubItems(5).Text
            m_frmCertificate.txtGas4_3rd.Text = m_lvwSensor.Items(3).SubItems(6).Text
            m_frmCertificate.txtGas4Zero.Text = m
            m_frmCertificate.txtGas4Zero_apply.Text = m_lvwSensor.Items(3).SubItems(7).Text
            m_frmCertificate.txtGas4Zero_before.Text = m_lvwSensor.Items(3).SubItems(8).Text
            m_frmCertificate.txtGas4Zero_after.Text = m_lvwSensor.Items(3).SubItems(9).Text
            m_frmCertificate.txtGas4Zero_result.Text = m_lvwSensor.Items(3).SubItems(10).Text
            m_frmCertificate.txtGas4Range.Text = "0-" & f & " " & Mid(str, 1, str.Length - 1)
            If m_lvwSensor.Items(3).SubItems(3).Text = "PASS" Then
                m_frmCertificate.txtGas4Cons.Text = m_lvwSensor.Items(3).SubItems(2).Text
            Else
                m_frmCertificate.txtGas4Cons.Text = m_lvwSensor.Items(3).SubItems(11).Text
            End If
            m_frmCertificate.txtGas4Before.Text = m_lvwSensor.Items(3).SubItems(1).Text
            m_frmCertificate.txtGas4After.Text = m_lvwSensor.Items(3).SubItems(2).Text
            m_frmCertificate.txtGas4span_result.Text = m_lvwSensor.Items(3).SubItems(3).Text
        End If
        If m_lvwSensor.Items.Count > 4 Then
            g_ClsOther.PickupNumeric(m_lvwSensor.Items(4).SubItems(0).Text, m, f)
            str = Mid(m, InStr(m, "(") + 1)
            m = Mid(m, 1, InStr(m, "(") - 1)
            m_frmCertificate.txtGas5.Text = m
            m_frmCertificate.txtGas5alarm.Text = m
            m_frmCertificate.txtGas5_1st.Text = m_lvwSensor.Items(4).SubItems(4).Text
            m_frmCertificate.txtGas5_2nd.Text = m_lvwSensor.Items(4).SubItems(5).Text
            m_frmCertificate.txtGas5_3rd.Text = m_lvwSensor.Items(4).SubItems(6).Text
            m_frmCertificate.txtGas5Zero.Text = m
            m_frmCertificate.txtGas5Zero_apply.Text = m_lvwSensor.Items(4).SubItems(7).Text
            m_frmCertificate.txtGas5Zero_before.Text = m_lvwSensor.Items(4).SubItems(8).Text
            m_frmCertificate.txtGas5Zero_after.Text = m_lvwSensor.Items(4).SubItems(9).Text
            m_frmCertificate.txtGas5Zero_result.Text = m_lvwSensor.Items(4).SubItems(10).Text
            m_frmCertificate.txtGas5Range.Text = "0-" & f & " " & Mid(str, 1, str.Length - 1)
            If m_lvwSensor.Items(4).SubItems(3).Text = "PASS" Then
                m_frmCertificate.txtGas5Cons.Text = m_lvwSensor.Items(4).SubItems(2).Text
            Else
                m_frmCertificate.txtGas5Cons.Text = m_lvwSensor.Items(4).SubItems(11).Text
            End If
            m_frmCertificate.txtGas5Before.Text = m_lvwSensor.Items(4).SubItems(1).Text
            m_frmCertificate.txtGas5After.Text = m_lvwSensor.Items(4).SubItems(2).Text
            m_frmCertificate.txtGas5span_result.Text = m_lvwSensor.Items(4).SubItems(3).Text
        End If
        ' The lamp and buzzer fields show their judgements as-is; only the overall result below
        ' depends on how they combine.
        m_frmCertificate.txtLump_val.Text = Me.AlarmJudge
        m_frmCertificate.txtbuzzer_val.Text = Me.BuzzerJudge

        'SRダウンロード時にブザーアラームの判定結果がGeneral Judgeの判定に関わらず表示させたもの、GeneralJudgeがPASSの時のみブザーアラームの表示をさせる
        If AlarmJudge <> "*****" Then
            If GeneralJudge = "PASS" Then
                If AlarmJudge = "FAIL" Or BuzzerJudge = "FAIL" Then
                    m_frmCertificate.txtOverallResult_val.Text = "FAIL"
                End If
            End If
        End If

    End Sub

End Class
