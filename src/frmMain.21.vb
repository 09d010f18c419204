' Holds frmMain helpers for exchanging commands with the SM unit over a serial port and for
' reading solenoid gas maps, plus the form's private structures, enums and delegate types. CmdSend
' clears the port buffers, writes a command, then polls until an EOT-terminated reply arrives or
' one second passes, logging both directions when the app log is in debug mode. existN2inSTD and
' StdGasElem_junk both read a GasMap string character by character with Mid, alongside the std
' string passed with it, and answer for a single solenoid number. The Resize handler adjusts the
' log list, the command panel and the cancel button.
Imports System.Threading
Imports DockingE2.Signal
Imports DockingE2.General
Imports JRO
Imports System.Management

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private structure StructureSolenoidInfo
        Public name As String
        Public solenoidNo As Integer
        Public gasBitNum As Long
        Public open As Integer
        Public experation As DateTime
        Public concentration As Single()
    End Structure

#Region "Enum"
    Private Enum EnumDeviceImage
        GX2001_0
        GX2001_1
        GX2003_0
        GX2003_1
        CRADLE
        GX2001_E
        GX2003_E
        CRADLE_E
        GX2001_F
        GX2003_F
        GX2009_0
        GX2009_1
        GX2009_F
        GX2009_E
        EAGLE2_0
        EAGLE2_1
        EAGLE2_F
        EAGLE2_E
        CRADLE_2012
        CRADLE_2012E
        GX2012_0
        GX2012_1
        GX2012_F
        GX2012_E
        GX2012GT_0
        GX2012GT_1
        GX2012GT_F
        GX2012GT_E
        CRADLE_CX2
        CRADLE_CX2E
        CX2_0
        CX2_1
        CX2_F
        CX2_E
        CRADLE_03
        CRADLE_03E
        s03_0
        s03_1
        s03_F
        s03_E
        CRADLE_3R
        CRADLE_3RE
        GX3R_0
        GX3R_1
        GX3R_F
        GX3R_E
        GX3RP_0
        GX3RP_1
        GX3RP_F
        GX3RP_E
        CRADLE_EG
    End Enum

    Public Delegate Sub DelegateNone()
    Public Delegate Sub DelegateBoolean(ByVal b As Boolean)
    Public Delegate Sub DelegateShort(ByVal s As Short)
    Public Delegate Sub DelegateStr(ByVal s As String)
    Public Delegate Sub DelegateStr2(ByVal s1 As String, ByVal s2 As String)
    Public Delegate Function DelegateSolenoidSignal(ByVal Name As String, ByVal sig As Signal.EnumSignal) As Signal.EnumSignal

    Private Structure StructureCal
        Public sensorNo As Short
        Public cal_date As Date
        Public judge As Boolean

        Public beforeCal As Single
        Public afterCal As Single
    End Structure

    Public Enum EnumStatus
        POWER_OFF = -1
        RESET = 0
        STANDBY = 1
        POLLING_STOPPED = 2
        BUMP = 3
        CALIBRATION = 4
        DOWNLOAD = 5
        CANCEL = 6
        ''' <summary>
        ''' SAMPLING shares the value 3 with BUMP, so a status of 3 cannot tell the two apart, and
        ''' converting it to a string yields one name for both.
        ''' </summary>
        SAMPLING = BUMP
        CLEARLOG = 7
        DISCHARGE = 8
        ALARM_CHECK = 9
    End Enum

    Public Enum EnumSubStrPos
        MAGNET = 0
        CHANGE = 1
        LEVER = 2
        COVER = 3
    End Enum
#End Region

#Region "サブルーチン"
    'SMユニットにコマンドを送る
    '引　数：l_Serial	クラスobject
    'cmdStr/retStr   1次元array コマンドとその応答
    '戻り値：無し
    Private Sub CmdSend(ByVal l_Serial As clsSerial, ByVal cmdStr As String, ByRef retStr As String)
        Dim Till As Date
        Dim flgSendCMD As Boolean

        'ポートのバッファをクリアする
        l_Serial.DiscardOutBuffer()
        l_Serial.DiscardInBuffer()

        'コマンドを送信
        l_Serial.Write(cmdStr)
        If mdlCalibrationStation.g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
            Try
                ' ログファイル名を設定する
                Dim strName As String = mdlCalibrationStation.StartupDirectory & "\log\SDM" & l_Serial.PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"

                Dim fs As New System.IO.FileStream(strName, IO.FileMode.Append)
                Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
                sw.WriteLine(Format(Now, "HH:mm:ss.ff") & " > " & mdlSMUSBVIEW.ReplaceEscStr(cmdStr))
                ' Closing the writer also closes the underlying FileStream, so the file is not
                ' left locked for the next append.
                sw.Close()
                sw = Nothing
                fs = Nothing
            Catch ex As Exception
                '何もしない
            End Try
        End If

        ' Starts True and is cleared only when EOT is seen, so after the loop True means the
        ' one-second wait ran out.
        flgSendCMD = True

        retStr = ""
        ' Blocks the calling thread for up to about one second, polling every 10 ms; a reply with
        ' no Chr(4) end is returned as whatever partial text arrived, possibly empty.
        Till = Now.AddSeconds(1) '1秒
        While Now < Till
            ' Checked before each read, so a reply ending in EOT ends the loop on the next pass
            ' rather than right after ReadExisting.
            If Microsoft.VisualBasic.Right(retStr, 1) = Chr(4) Then
                flgSendCMD = False
                Exit While
            End If
            Threading.Thread.Sleep(10)
            If l_Serial.BytesToRead > 0 Then
                retStr = retStr + l_Serial.ReadExisting
            End If
        End While

        If mdlCalibrationStation.g_AppLog.Mode = AppLog.EnumLogMode.DEBUG Then
            Try
                Dim strName As String = mdlCalibrationStation.StartupDirectory & "\log\SDM" & l_Serial.PortName & "Command" & Format(Now, "s").Substring(0, 10).Replace("-", "") & ".log"
                Dim fs As New System.IO.FileStream(strName, IO.FileMode.Append)
                Dim sw As New System.IO.StreamWriter(fs, System.Text.Encoding.Default)
                ' "<<" marks a reply that timed out without EOT, and "<" marks a complete one.
                If flgSendCMD = True Then
                    sw.WriteLine(Format(Now, "HH:mm:ss.ff") & " << " & mdlSMUSBVIEW.ReplaceEscStr(retStr))
                Else
                    sw.WriteLine(Format(Now, "HH:mm:ss.ff") & " < " & mdlSMUSBVIEW.ReplaceEscStr(retStr))
                End If
                sw.Close()
                sw = Nothing
                fs = Nothing
            Catch ex As Exception
                '何もしない
            End Try
        End If
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        ' Only under a Japanese UI culture (LCID 1041): lstLog is fitted into the device list
        ' width beside pnlCommand, minus a 3-pixel gap.
        If Threading.Thread.CurrentThread.CurrentUICulture.CompareInfo.LCID = 1041 Then
            Dim s As New Size
            s.Height = 125
            s.Width = lvwDevice.Width - pnlCommand.Width - 3
            lstLog.Size = s
            s.Height = 115
            s.Width = pnlCommand.Width
            pnlCommand.Size = s
        End If

        'リサイズによる表示位置の修正
        btnCancel.Location = btnCalibration.Location

        Dim down_img_size As Size
        Dim down_img_location As Point
    End Sub


    'GasMapの中でcheckedなelem番号空きsolenoidについて、N2がcheckedか？
    'チェックされている場合、その元に使われているGASのtagNo文字列にN2(0)も含まれているか？
    'をチェックする
    '
    '引数：GasMap N2を調べたいソレノイドのGASVP
    'StdStr     GasMapとともに流されている、std文字列
    'elemNo     N2を調べたいソレノイド番号
    '戻り値：
    Private Function existN2inSTD(ByVal GasMap As String, ByVal StdStr As String, ByVal elemNo As Integer) As Boolean
        Dim b As Boolean

        ' True only when elemNo is 5, the fifth GasMap character is not "0", StdStr contains no
        ' "CO2(" and does contain "N2(0)". For example, GasMap "11111" with "N2(0)" gives True,
        ' while "CO2(5)+N2(0)" gives False.
        b = False
        If elemNo <> 5 Then Return b
        'N2は必ず5番GASLINEに配置 -20160323の改定に伴う　-20160527
        If Mid(GasMap, 5, 1) = "0" Then
            Return b
        End If
        If InStr(StdStr, "CO2(") > 0 Then
            Return b 'N2が使われていない時０が帰ってくる。って、ヌル文字が来ることないんやろ？
        End If
        If InStr(StdStr, "N2(0)") > 0 Then
            b = True
        End If

        Return b
    End Function

    '与えられたソレノイド番号のstd文字列を、ソレノイドマスタが返す文字列から取り出す
    Private Function StdGasElem_junk(ByVal GasMap As String, ByVal StdStr As String, ByVal elemNo As Integer) As String
        Dim auxNum As Integer
        Dim j As Integer
        Dim gasIDs As String()


        auxNum = 0
        ' Counts the "1" characters in GasMap positions 1 to elemNo; that count is the 1-based
        ' index of this solenoid's entry in the "+"-separated StdStr. For example, GasMap "10110"
        ' with StdStr "A+B+C" gives elemNo 4 → 3 → "C" and elemNo 2 → 1 → "A".
        For j = 1 To elemNo '指定番号までのソレノイドにtrueがいくつあるか
            If Mid(GasMap, j, 1) = "1" Then
                auxNum = auxNum + 1
            End If
        Next

        gasIDs = Split(StdStr, "+")
        ' Returns "" when no position up to elemNo is "1" or when the count exceeds the number of
        ' parts; the elemNo position itself does not have to be "1".
        If auxNum > 0 AndAlso auxNum - 1 < gasIDs.Length Then
            Return gasIDs(auxNum - 1)
        End If

        Return ""
    End Function
#End Region

#Region "内部変数定数定義"
#End Region

End Class

' Print column layout, shared by the list printouts of frmMain and frmLog.
Public Structure PrintAttr
    Public Width As Single
    Public StrFormat As System.Drawing.StringFormat
    Public ColumnName As String
End Structure
