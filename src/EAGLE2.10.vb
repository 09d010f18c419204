' Exchanges text commands with an EAGLE2 device and copies the replies into the device's member
' structures. Each Read or Write method follows the same pattern. It sets the short timeout and
' sends a two-letter command with an "R" or "W" operation and a hex payload through
' MakeCmdStrAndSendCmdStr. It then parses the reply at fixed character positions starting at
' offset 10. Every method returns 0 on success, passes on a nonzero transport code unchanged, and
' returns -9 when an exception is caught. Reads that get -3 (no acknowledge) for AF, UI, UW or BN
' set a NAK flag, and the matching Write then returns 0 without sending. FlashMemoryDumpRead
' relies on LoggerPointerRead having filled m_LoggerPointer first, and copies each flash region
' through GetBinDump2 into a file laid out like the flash.
Imports DockingE2.General.CSVManager
Imports DockingE2.General.FileManager
Imports DockingE2.General.ModbusRTU
Imports System.IO
Imports System.Text
Imports DockingE2.General.UseWindowsAPI

Partial Public Class EAGLE2
  Inherits BaseDevice

  ''' <summary>
  ''' Sends both values as one payload and resends until the device echoes it back. For example,
  ''' DemandZero=1 and SpanFCDisp=0 give the payload "1,0".
  ''' </summary>
  Public Overrides Function DemandZeroSpanFCDispWrite( _
        ByVal DemandZero As Integer, _
        ByVal SpanFCDisp As Integer) As Integer

    Try
      '### Initial ###
      Me.m_CommTimeOut = g_Setting.TimeOutA    'FT no feedback, use faster check

      '### 1. Send command ###
      Dim strCMD As String = "SG"
      Dim strOperation As String = "W"
      Dim strDatOut As String = Hex(DemandZero) & "," & Hex(SpanFCDisp)
      Dim strDatIn As String = ""
      Dim iRet As Integer
      Dim i As Integer = 1

      Do
        ' The loop allows MaxRetry+1 attempts in all. With MaxRetry=2, attempts with i=1, 2 and 3
        ' are made, and a mismatch on the third returns -5.
        iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)
        If iRet <> 0 Then Return iRet

        ' A reply shorter than 10 plus the payload length makes Substring throw, which ends in the
        ' catch and returns -9.
        If (strDatOut = strDatIn.Substring(10, strDatOut.Length)) Then Exit Do
        If (i > g_Setting.MaxRetry) Then Return -5
        i = i + 1
      Loop

      '### 3. Fill in structure ###
      Me.m_DemandZeroSpanFCDisp.Data1 = Hex(strDatIn.Substring(10, 1))
      ' Offset 12 skips the comma at 11, so this picks up the second value only when the first is
      ' a single hex digit, as in "1,0".
      Me.m_DemandZeroSpanFCDisp.Data2 = Hex(strDatIn.Substring(12, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' Both fields are zeroed first, so any early return leaves 0 in them rather than a previous
  ''' reading.
  ''' </summary>
  Public Overrides Function MEDispAliveDispRead() As Integer

    Try
      '### Initial ###
      Me.m_MEDispAliveDisp.Data1 = 0
      Me.m_MEDispAliveDisp.Data2 = 0

      Me.m_CommTimeOut = g_Setting.TimeOutA    'FT no feedback, use faster check

      '### 1. Send command ###
      Dim strCMD As String = "XE"
      Dim strOperation As String = "R"
      Dim strDatOut As String = ""
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)
      If iRet <> 0 Then Return iRet

      '### 3. Fill in structure ###
      If IsNumeric(strDatIn.Substring(10, 1)) Then
        ' IsNumeric is false for the hex letters A to F, so in that case Data1 keeps the 0 set
        ' above. Data2 below has no such check, and a non-hex character there throws and yields
        ' -9.
        Me.m_MEDispAliveDisp.Data1 = CInt("&H" & strDatIn.Substring(10, 1))
      End If
      Me.m_MEDispAliveDisp.Data2 = CInt("&H" & strDatIn.Substring(12, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function
  ''' <summary>
  ''' Works like DemandZeroSpanFCDispWrite, with the same echo check and a -5 return after
  ''' MaxRetry+1 mismatches. It stores the echoed digits as integers parsed from hex.
  ''' </summary>
  Public Overrides Function MEDispAliveDispWrite(ByVal MEDisp As Integer, ByVal AliveDisp As Integer) As Integer

    Try
      '### Initial ###
      Me.m_CommTimeOut = g_Setting.TimeOutA    'FT no feedback, use faster check

      '### 1. Send command ###
      Dim strCMD As String = "XE"
      Dim strOperation As String = "W"
      Dim strDatOut As String = Hex(MEDisp) & "," & Hex(AliveDisp)
      Dim strDatIn As String = ""
      Dim iRet As Integer
      Dim i As Integer = 1

      Do
        iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)
        If iRet <> 0 Then Return iRet

        If (strDatOut = strDatIn.Substring(10, strDatOut.Length)) Then Exit Do
        If (i > g_Setting.MaxRetry) Then Return -5
        i = i + 1
      Loop

      '### 3. Fill in structure ###
      Me.m_MEDispAliveDisp.Data1 = CInt("&H" & strDatIn.Substring(10, 1))
      Me.m_MEDispAliveDisp.Data2 = CInt("&H" & strDatIn.Substring(12, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function
  ''' <summary>
  ''' The reply carries one hex digit at offset 10, which becomes Read. The field is cleared first
  ''' so that a failure leaves 0.
  ''' </summary>
  Public Overrides Function LogaRemainDispRead() As Integer

    Try
      '### Initial ###
      Me.m_LogaRemainDisp.Read = 0
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "XD"
      Dim strOperation As String = "R"
      Dim strDatOut As String = ""
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)
      If iRet <> 0 Then Return iRet

      '### 3. Fill in structure ###         
      Me.m_LogaRemainDisp.Read = CInt("&H" & strDatIn.Substring(10, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function
  ''' <summary>
  ''' There is no echo comparison or retry here. The digit the device returns at offset 10 is stored
  ''' as the current value.
  ''' </summary>
  Public Overrides Function LogaRemainDispWrite(ByVal dat As Integer) As Integer

    Try
      '### Initial ###
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "XD"
      Dim strOperation As String = "W"
      Dim strDatOut As String = Hex(dat)
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)
      If iRet <> 0 Then Return iRet

      '### 3. Fill in structure ###         
      Me.m_LogaRemainDisp.Read = CInt("&H" & strDatIn.Substring(10, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' The path is kept in mBinDumpPath before anything else because inRecord reopens the file
  ''' through it. The file is created at FLASH_SIZE first because GetBinDump2 opens it with
  ''' FileMode.Open and seeks to flash addresses. These two steps run outside the Try, so their
  ''' exceptions reach the caller.
  ''' </summary>
  Public Overrides Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer

    mBinDumpPath = FilePath

    InitializeBinary(FilePath, FLASH_SIZE)

    Dim lngSeekStart As Long
    Dim intSeekSize As Integer
    Dim i As Integer             '20080107
    Dim iRet As Integer          '20080107

    Dim lngSeekCurrent As Long '20080107

    Try                                        '+++20080107

      ' When the interval area has wrapped, the block count comes from a fixed sector span rather
      ' than from the logger pointer. Integer division truncates it.
      If (m_LoggerPointer.uc_over_write = 1) Then     ' with data wrap
        lngSeekStart = IntervalSectorSp
        intSeekSize = CInt(47L * IntervalSectorSz \ IRDA_GETN)
        If intSeekSize > 0 Then
          iRet = GetBinDump2(FilePath, lngSeekStart, intSeekSize)
          If iRet <> 0 Then Return iRet
        End If

      Else
        lngSeekStart = IntervalSectorSp
        ' Without a wrap, only the used part is read: the whole sectors before uc_interval_pnt
        ' plus the offset, rounded up to whole blocks. For example, pnt=2, sector size 4096,
        ' offset 100 and a block size of 256 give 8292 bytes, which is 32 blocks with a remainder,
        ' so 33 blocks.
        intSeekSize = (CLng(m_LoggerPointer.uc_interval_pnt) * IntervalSectorSz + m_LoggerPointer.ui_interval_offset) \ IRDA_GETN + IIf((CLng(m_LoggerPointer.uc_interval_pnt) * IntervalSectorSz + m_LoggerPointer.ui_interval_offset) Mod IRDA_GETN <> 0, 1, 0)
        If intSeekSize > 0 Then
          iRet = GetBinDump2(FilePath, lngSeekStart, intSeekSize)
          If iRet <> 0 Then Return iRet
        End If
      End If
      '--------------------------------

      If (m_LoggerPointer.uc_calibration_sec_pnt = 0) Then
        lngSeekStart = CalibrationSectorSp
      Else
        lngSeekStart = CalibrationSectorEp
      End If
      ' The number of calibration records times the record size is rounded up to whole IRDA_GETN
      ' blocks, and a count of 0 skips the read.
      intSeekSize = CLng(m_LoggerPointer.uc_calibration_cnt) * LG_CALIBRATION_SZ \ IRDA_GETN + IIf(CLng(m_LoggerPointer.uc_calibration_cnt) * LG_CALIBRATION_SZ Mod IRDA_GETN <> 0, 1, 0)
      If intSeekSize > 0 Then
        iRet = GetBinDump2(FilePath, lngSeekStart, intSeekSize)
        If iRet <> 0 Then Return iRet
      End If

      '### Dump Alarm Sector
      intSeekSize = LG_ALARM_TREND_SZ \ IRDA_GETN + IIf(LG_ALARM_TREND_SZ Mod IRDA_GETN <> 0, 1, 0)
      i = 0
      ' i counts pages from 0 so that it can be compared with uc_alarm_head_page_pnt.
      For lngSeekCurrent = AlarmTrendSectorSp To AlarmTrendSectorEp Step AlarmTrendSectorSz
        '### Every page except the Alarm Head page
        If i <> m_LoggerPointer.uc_alarm_head_page_pnt Then
          ' The page header is fetched into the file first because inRecord reads from the file,
          ' not from the device. A failure here is not checked.
          iRet = GetBinDump2(FilePath, lngSeekCurrent, 1)
          '### Dump only if the page holds a record
          If inRecord(lngSeekCurrent, LG_ALARM_HEAD_SZ) <> 1 Then
            ' The record body starts AlarmTrendSectorGap bytes past the page start.
            lngSeekStart = lngSeekCurrent + AlarmTrendSectorGap
            iRet = GetBinDump2(FilePath, lngSeekStart, intSeekSize)
            If iRet <> 0 Then Return iRet
          End If
        End If
        i = i + 1
      Next

      '### Dump Alarm Event Sector
      If (m_LoggerPointer.uc_alarm_event_sec_pnt = 0) Then
        lngSeekStart = EventAlarmSectorSp
      Else
        lngSeekStart = EventAlarmSectorEp
      End If
      ' This is the same rounding rule as calibration, applied to the alarm event count.
      intSeekSize = CLng(m_LoggerPointer.uc_alarm_event_cnt) * LG_ALARM_EVENT_SZ \ IRDA_GETN + IIf(CLng(m_LoggerPointer.uc_alarm_event_cnt) * LG_ALARM_EVENT_SZ Mod IRDA_GETN <> 0, 1, 0)
      If intSeekSize > 0 Then
        iRet = GetBinDump2(FilePath, lngSeekStart, intSeekSize)
        If iRet <> 0 Then Return iRet
      End If

      '### Dump Trouble Sector
      If (m_LoggerPointer.uc_trouble_sec_pnt = 0) Then
        lngSeekStart = EventTroubleSectorSp
      Else
        lngSeekStart = EventTroubleSectorEp
      End If
      ' This is the same rounding rule, applied to the trouble event count.
      intSeekSize = CLng(m_LoggerPointer.uc_trouble_cnt) * LG_TROUBLE_EVENT_SZ \ IRDA_GETN + IIf(CLng(m_LoggerPointer.uc_trouble_cnt) * LG_TROUBLE_EVENT_SZ Mod IRDA_GETN <> 0, 1, 0)
      If intSeekSize > 0 Then
        iRet = GetBinDump2(FilePath, lngSeekStart, intSeekSize)
        If iRet <> 0 Then Return iRet
      End If

      '### Dump Power On Sector
      If (m_LoggerPointer.uc_power_sec_pnt = 0) Then
        lngSeekStart = PowerSectorSp
      Else
        lngSeekStart = PowerSectorEp
      End If
      ' Here the count is ui_power_cnt, not ui_power_count, which is parsed from a different reply
      ' field.
      intSeekSize = CLng(m_LoggerPointer.ui_power_cnt) * LG_POWER_SZ \ IRDA_GETN + IIf(CLng(m_LoggerPointer.ui_power_cnt) * LG_POWER_SZ Mod IRDA_GETN <> 0, 1, 0)
      If intSeekSize > 0 Then
        iRet = GetBinDump2(FilePath, lngSeekStart, intSeekSize)
        If iRet <> 0 Then Return iRet
      End If

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' Reads pBlk blocks of IRDA_GETN bytes from flash address pAdr and writes them at the same
  ''' offset in the dump file. It has no Try, so exceptions go to the caller's handler.
  ''' </summary>
  Private Function GetBinDump2(ByVal FilePath As String, ByVal pAdr As Long, ByVal pBlk As Integer) As Integer

    '### Initial ###
    Me.m_CommTimeOut = g_Setting.TimeOutA 'FT no feedback, use faster check

    Dim ba(IRDA_GETN * pBlk - 1) As Byte

    '### 1. Send command ###
    Dim strCMD As String = "DL"
    Dim strOperation As String = "R"
    ' The address is sent as 6 hex digits and the count as 4. For example, pAdr=&H1A00 and pBlk=3
    ' give "001A00,0003". Right keeps only the low digits, so only addresses up to &HFFFFFF and
    ' counts up to &HFFFF are sent intact.
    Dim strDatOut As String = Right("000000" & Hex(pAdr), 6) & "," & Right("0000" & Hex(pBlk), 4)
    Dim intDataInLen As Integer = IRDA_GETN * pBlk
    Dim intRet As Integer

    intRet = SendStrReceiveBin(strCMD, strOperation, strDatOut, vbEOT, ba, intDataInLen)
    If intRet <> 0 Then Return intRet

    Dim fs1 As New FileStream(FilePath, FileMode.Open)  '20080108
    Dim bw1 As New IO.BinaryWriter(fs1, Encoding.ASCII)   '20080108
    ' Seeking to pAdr makes file offsets match flash addresses. inRecord depends on this when it
    ' reads a page header back by its flash address.
    bw1.Seek(pAdr, SeekOrigin.Begin)
    bw1.Write(ba)
    bw1.Close()

    Return 0

  End Function

  ''' <summary>
  ''' Reads recsize bytes at address from the dump file and reports whether any byte differs from
  ''' 0xFF, the value treated as empty. A recsize of 0 checks nothing and returns 1.
  ''' </summary>
  Private Function inRecord(ByVal address As Long, ByVal recsize As Integer) As Integer
    '### This function validate the page need to dump or not
    Dim ret As Integer = 0
    Dim fileno As Integer
    Dim ba As Byte()
    Dim sign As Integer = 0
    Dim inRec As Boolean

    fileno = FreeFile()
    fileno = FreeFile()
    FileOpen(fileno, mBinDumpPath, OpenMode.Binary, OpenAccess.Read)
    ba = getFlashDump(fileno, address, recsize)
    FileClose(fileno)
    ret = 0
    sign = 0
    inRec = False

    For i As Integer = 0 To recsize - 1
      If ba(i) <> Byte.MaxValue Then
        inRec = True
        Exit For
      End If
    Next

    If Not inRec Then
      ret = 1 ' False
    Else
      sign = 1 ' True
    End If

    ' This yields 0*2+1 = 1 when every byte is 0xFF, and 1*2+0 = 2 when some byte is not.
    Return sign * 2 + ret

  End Function

  ''' <summary>
  ''' Fills m_LoggerPointer, whose counts and sector pointers decide which flash areas
  ''' FlashMemoryDumpRead fetches and how many blocks it takes.
  ''' </summary>
  Public Overrides Function LoggerPointerRead() As Integer

    Try
      '### Initial ###
      Me.m_LoggerPointer = Nothing
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "UA"
      Dim strOperation As String = "R"
      Dim strDatOut As String = ""
      Dim strDatIn As String = ""
      Dim iRet As Integer


      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)

      If iRet <> 0 Then
        '+++20080109, include the "No Ack." handling for Loga. software compatible with old code version
        If iRet = -3 Then
          NAK_UA = True
          Return 0

        Else
          Return iRet
        End If
        '+++
      End If

      '### 3. Fill in structure ###
      Me.m_LoggerPointer.ui_logger_count = CInt("&H" & strDatIn.Substring(10, 4).Trim)
      Me.m_LoggerPointer.ui_power_count = CInt("&H" & strDatIn.Substring(15, 4).Trim)
      Me.m_LoggerPointer.uc_interval_pnt = CInt("&H" & strDatIn.Substring(20, 2).Trim)
      Me.m_LoggerPointer.ui_interval_offset = CInt("&H" & strDatIn.Substring(23, 4).Trim)
      Me.m_LoggerPointer.uc_alarm_head_page_pnt = CInt("&H" & strDatIn.Substring(28, 2).Trim)
      Me.m_LoggerPointer.ui_power_cnt = CInt("&H" & strDatIn.Substring(31, 4).Trim)
      Me.m_LoggerPointer.uc_calibration_cnt = CInt("&H" & strDatIn.Substring(36, 2).Trim)
      Me.m_LoggerPointer.uc_alarm_event_cnt = CInt("&H" & strDatIn.Substring(39, 2).Trim)
      Me.m_LoggerPointer.uc_trouble_cnt = CInt("&H" & strDatIn.Substring(42, 2).Trim)
      Me.m_LoggerPointer.uc_over_write = CInt("&H" & strDatIn.Substring(45, 2).Trim)
      Me.m_LoggerPointer.uc_power_sec_pnt = CInt("&H" & strDatIn.Substring(48, 2).Trim)
      Me.m_LoggerPointer.uc_calibration_sec_pnt = CInt("&H" & strDatIn.Substring(51, 2).Trim)
      Me.m_LoggerPointer.uc_alarm_event_sec_pnt = CInt("&H" & strDatIn.Substring(54, 2).Trim)
      Me.m_LoggerPointer.uc_trouble_sec_pnt = CInt("&H" & strDatIn.Substring(57, 2).Trim)

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' Reads a single hex flag at offset 10.
  ''' </summary>
  Public Overrides Function AlarmPointDispRead() As Integer

    Try
      '### Initial ###
      Me.m_AlarmPointDisp.Read = 0
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "AF"
      Dim strOperation As String = "R"
      Dim strDatOut As String = ""
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)

      '+++20080109, include the "No Ack." handling for Loga. software compatible with old code version
      If iRet <> 0 Then
        ' With no acknowledge, Read is set to 1 and NAK_AF is set, so AlarmPointDispWrite skips
        ' sending. Nothing in the code here clears NAK_AF.
        If iRet = -3 Then
          NAK_AF = True
          Me.m_AlarmPointDisp.Read = 1  ' N/A
          Return 0

        Else
          Return iRet
        End If
      End If
      '+++

      '### 3. Fill in structure ###         
      Me.m_AlarmPointDisp.Read = CInt("&H" & strDatIn.Substring(10, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' The reply digit at offset 10 becomes the stored value. No echo comparison is made.
  ''' </summary>
  Public Overrides Function AlarmPointDispWrite(ByVal dat As Integer) As Integer

    Try
      '+++20080109, include for Loga. software compatible with old code version
      If NAK_AF Then Return 0
      '+++

      '### Initial ###
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "AF"
      Dim strOperation As String = "W"
      Dim strDatOut As String = Hex(dat)
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)
      If iRet <> 0 Then Return iRet

      '### 3. Fill in structure ###
      Me.m_AlarmPointDisp.Read = CInt("&H" & strDatIn.Substring(10, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' This works like AlarmPointDispRead, but for command UI and flag NAK_UI.
  ''' </summary>
  Public Overrides Function GasNameDispRead() As Integer

    Try
      '### Initial ###
      Me.m_GasNameDisp.Read = 0
      Me.m_CommTimeOut = g_Setting.TimeOutA   'FT no feedback, use faster check

      '### 1. Send command ###
      Dim strCMD As String = "UI"
      Dim strOperation As String = "R"
      Dim strDatOut As String = ""
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)

      '+++20080109, include the "No Ack." handling for Loga. software compatible with old code version
      If iRet <> 0 Then
        ' Read becomes 1 and NAK_UI makes GasNameDispWrite return 0 without sending.
        If iRet = -3 Then
          NAK_UI = True
          Me.m_GasNameDisp.Read = 1  ' N/A
          Return 0

        Else
          Return iRet
        End If
      End If
      '+++

      '### 3. Fill in structure ###         
      Me.m_GasNameDisp.Read = CInt("&H" & strDatIn.Substring(10, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' This is skipped when the earlier read got no acknowledge, and otherwise sends one hex value
  ''' and stores the replied digit.
  ''' </summary>
  Public Overrides Function GasNameDispWrite(ByVal dat As Integer) As Integer

    Try
      '+++20080109, include for Loga. software compatible with old code version
      If NAK_UI Then Return 0
      '+++

      '### Initial ###
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "UI"
      Dim strOperation As String = "W"
      Dim strDatOut As String = Hex(dat)
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)
      If iRet <> 0 Then Return iRet

      '### 3. Fill in structure ###         
      Me.m_GasNameDisp.Read = CInt("&H" & strDatIn.Substring(10, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' This works like AlarmPointDispRead, but for command UW and flag NAK_UW.
  ''' </summary>
  Public Overrides Function DateTimeDispRead() As Integer

    Try
      '### Initial ###
      Me.m_DateTimeDisp.Read = 0
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "UW"
      Dim strOperation As String = "R"
      Dim strDatOut As String = ""
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)

      '+++20080109, include the "No Ack." handling for Loga. software compatible with old code version
      If iRet <> 0 Then
        ' Read becomes 1 and NAK_UW makes DateTimeDispWrite a no-op.
        If iRet = -3 Then
          NAK_UW = True
          Me.m_DateTimeDisp.Read = 1  ' N/A
          Return 0

        Else
          Return iRet
        End If
      End If
      '+++

      '### 3. Fill in structure ###         
      Me.m_DateTimeDisp.Read = CInt("&H" & strDatIn.Substring(10, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' This is skipped after a no-acknowledge read, and otherwise stores the replied digit at offset
  ''' 10.
  ''' </summary>
  Public Overrides Function DateTimeDispWrite(ByVal dat As Integer) As Integer

    Try
      '+++20080109, include for Loga. software compatible with old code version
      If NAK_UW Then Return 0
      '+++
      '### Initial ###
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "UW"
      Dim strOperation As String = "W"
      Dim strDatOut As String = Hex(dat)
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)
      If iRet <> 0 Then Return iRet

      '### 3. Fill in structure ###         
      Me.m_DateTimeDisp.Read = CInt("&H" & strDatIn.Substring(10, 1))

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function


  ''' <summary>
  ''' The logo is 20 characters starting at offset 10, and a shorter reply throws and yields -9.
  ''' </summary>
  Public Overrides Function UserLogoRead() As Integer

    Try
      '### Initial ###
      Me.m_UserLogo.Read = Nothing
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "BN"
      Dim strOperation As String = "R"
      Dim strDatOut As String = ""
      Dim strDatIn As String = ""
      Dim iRet As Integer

      iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)

      If iRet <> 0 Then
        '+++20080109, include the "No Ack." handling for Loga. software compatible with old code version
        If iRet = -3 Then
          ' With no acknowledge, the logo becomes 20 spaces and NAK_BN makes UserLogoWrite return
          ' 0 without sending.
          NAK_BN = True
          Me.m_UserLogo.Read = Space(20)     ' ""
          Return 0

        Else
          Return iRet
        End If
      End If

      '### 3. Fill in structure ###
      Me.m_UserLogo.Read = strDatIn.Substring(10, 20)

      Return 0
    Catch ex As System.Exception
      g_AppLog.WriteLine(DockingE2.General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
      Return -9
    End Try

  End Function

  ''' <summary>
  ''' Sends the logo padded to 20 characters and retries until the echo matches, up to MaxRetry+1
  ''' attempts, then returns -5. This catch returns -9 without writing to the log.
  ''' </summary>
  Public Overrides Function UserLogoWrite(ByVal dat As String) As Integer

    Try
      '+++20080109, include for Loga. software compatible with old code version
      If NAK_BN Then Return 0
      '+++

      '### Initial ###
      Me.m_CommTimeOut = g_Setting.TimeOutA

      '### 1. Send command ###
      Dim strCMD As String = "BN"
      Dim strOperation As String = "W"

      ' PadRight only lengthens the text, so a string over 20 characters is sent whole, while the
      ' stored value below is cut to the first 20 echoed characters.
      Dim strDatOut As String = dat.PadRight(20, " "c)     ' "(0x20)"

      Dim strDatIn As String = ""
      Dim iRet As Integer
      Dim i As Integer = 1

      Do
        iRet = MakeCmdStrAndSendCmdStr(strCMD, strOperation, strDatOut, vbEOT, strDatIn, 10)
        If iRet <> 0 Then Return iRet

        If (strDatOut = strDatIn.Substring(10, strDatOut.Length)) Then Exit Do
        If (i > g_Setting.MaxRetry) Then Return -5
        i = i + 1
      Loop

      '### 3. Fill in structure ###
      Me.m_UserLogo.Read = strDatIn.Substring(10, 20)

      Return 0
    Catch ex As System.Exception
      Return -9
    End Try

  End Function

End Class
