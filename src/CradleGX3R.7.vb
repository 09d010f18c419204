' Copies the device's flash memory into a local binary file over the serial command link, and
' reads and writes three network settings (the LT value, the MI address and the MT port).
' FlashMemoryDumpRead walks each flash region in turn: it fetches a region's first block with
' GetBinDump2, classifies it with inRecord, and picks which further blocks to fetch. inRecord
' reads back from the dump file named by mBinDumpPath, so that path must be set before any block
' is classified. Every command routine sets m_CommTimeOut, sends one command through
' MakeCmdStrAndSendCmdStr, and parses the reply after a 10-character prefix. They return 0 on
' success, the sender's nonzero code on a failed command, or -9 on an exception.
Imports DockingE2.General
Partial Public Class CradleGX3R
    Inherits BaseCradle

#Region "Flash Memory Dump"
    ''' <summary>
    ''' Returns 0 when all regions have been walked, or -9 after logging any exception; the Boolean
    ''' results of the GetBinDump2 calls are ignored, so a failed block read does not change the
    ''' return value.
    ''' </summary>
    Friend Function FlashMemoryDumpRead(ByVal FilePath As String) As Integer
        ' inRecord reopens the dump through mBinDumpPath, so this assignment must come before the
        ' first classification.
        CType(Device, GX3R).mBinDumpPath = FilePath
        ' GetBinDump2 opens the file with FileMode.Open, which does not create it, so the file has
        ' to be prepared here before any block is written.
        Device.InitializeBinary(FilePath, Device.FLASH_SIZE)
        Try

            Dim sb As Integer 'start block
            Dim eb As Integer 'end block
            Dim sb2 As Integer 'second start block
            Dim eb2 As Integer 'second end block
            Dim mb As Integer 'mid block

            Dim TotalCnt As Long

            '------------------------------------' Power-------------------------------------
            'For Flash GX3R
            sb = (Device.PowerSectorSp / Device.IRDA_GETN)
            ' Each sector address divided by IRDA_GETN gives a block index; if an address isn't a
            ' multiple of IRDA_GETN, the quotient is rounded when stored in the Integer.
            sb2 = ((Device.PowerSectorEp) / Device.IRDA_GETN)
            eb = sb + Device.PowerSectorSz / Device.IRDA_GETN - 1
            eb2 = sb2 + Device.PowerSectorSz / Device.IRDA_GETN - 1

            ' Only the first block is fetched at first, so the region can be classified from data
            ' already in the file.
            GetBinDump2(FilePath, sb, sb)
            ' inRecord gives 1 when only blank (&HFF) slots were seen, 2 when only records, and 3
            ' when both. When the region starts blank, the range starting at PowerSectorEp is
            ' read. When the block holds only records, the rest of the primary sector is read. On
            ' a mix, nothing more is read. Both reads stop at the first block that is not full of
            ' records.
            Select Case inRecord(Device.PowerSectorSp, Device.LG_POWER_SZ)
                Case 1
                    GetBinDump2(FilePath, sb2, eb2, Device.LG_POWER_SZ)
                Case 2
                    GetBinDump2(FilePath, sb + 1, eb, Device.LG_POWER_SZ)
                Case 3
            End Select
            '------------------------------------' Alarm Trend-------------------------------------
            'For Flash GX3R

            TotalCnt = 1
            sb = ((Device.AlarmTrendSectorSp) / Device.IRDA_GETN)

            ' Walks consecutive alarm trend sectors, each AlarmTrendSectorSz bytes long, for
            ' exactly ten passes: TotalCnt runs from 2 to 11 and the loop exits once it passes 10.
            Do
                eb = (sb + Device.AlarmTrendSectorSz / Device.IRDA_GETN - 1)
                ' With AlarmTrendSectorSz / IRDA_GETN = 16 and sb = 100, the sector spans blocks
                ' 100 to 115 with mb = 108. The first half, 101 to 108, is read in full, and the
                ' second half, 109 to 115, is read only until a block is not all records.
                mb = (sb + Device.AlarmTrendSectorSz / Device.IRDA_GETN / 2)
                GetBinDump2(FilePath, sb, sb)
                ' break is True here, so a blank first slot returns 1 and the rest of this sector
                ' is skipped.
                If inRecord(sb * Device.IRDA_GETN, Device.LG_ALARM_HEAD_SZ, True) >= 2 Then
                    GetBinDump2(FilePath, sb + 1, mb)
                    GetBinDump2(FilePath, mb + 1, eb, Device.LG_ALARM_DATA_SZ)
                End If
                TotalCnt += 1
                If TotalCnt > 10 Then
                    Exit Do
                End If
                ' Moves to the block right after this sector, so the next pass covers the next
                ' sector.
                sb = eb + 1
            Loop

            '------------------------------------' Interval-------------------------------------
            'For Flash GX3R

            sb = (Device.IntervalSectorSp / Device.IRDA_GETN)
            ' The range runs from IntervalSectorSp to the end of the sector starting at
            ' IntervalSectorEp. For example, with Sp = 4096, Ep = 8192, Sz = 4096 and IRDA_GETN =
            ' 256, sb = 16 and eb = 16 + 8192/256 - 1 = 47.
            eb = sb + (Device.IntervalSectorEp + Device.IntervalSectorSz - Device.IntervalSectorSp) / Device.IRDA_GETN - 1

            ' The last block is fetched first. If it already holds records, every earlier block is
            ' read without stopping; otherwise the read stops at the first block that is not all
            ' records.
            GetBinDump2(FilePath, eb, eb)

            If inRecord(eb * Device.IRDA_GETN, Device.IRDA_GETN) >= 2 Then
                GetBinDump2(FilePath, sb, eb - 1)
            Else
                GetBinDump2(FilePath, sb, eb - 1, Device.IntervalSectorSz)
            End If

            '------------------------------------' Event Alarm-------------------------------------
            'For Flash GX3R

            sb = (Device.EventAlarmSectorSp / Device.IRDA_GETN)
            sb2 = (Device.EventAlarmSectorEp / Device.IRDA_GETN)
            eb = sb + Device.EventAlarmSectorSz / Device.IRDA_GETN - 1
            eb2 = sb2 + Device.EventAlarmSectorSz / Device.IRDA_GETN - 1

            GetBinDump2(FilePath, sb, sb)

            ' Same three-way choice as the power region, using the event alarm sectors and record
            ' size.
            Select Case inRecord(Device.EventAlarmSectorSp, Device.LG_ALARM_EVENT_SZ)
                Case 1
                    GetBinDump2(FilePath, sb2, eb2, Device.LG_ALARM_EVENT_SZ)
                Case 2
                    GetBinDump2(FilePath, sb + 1, eb, Device.LG_ALARM_EVENT_SZ)
                Case 3
            End Select
            '------------------------------------' Event Trouble-------------------------------------
            'For Flash GX3R

            sb = (Device.EventTroubleSectorSp / Device.IRDA_GETN)
            sb2 = (Device.EventTroubleSectorEp / Device.IRDA_GETN)
            eb = sb + Device.EventTroubleSectorSz / Device.IRDA_GETN - 1
            eb2 = sb2 + (Device.EventTroubleSectorSz / Device.IRDA_GETN - 1)

            GetBinDump2(FilePath, sb, sb)

            Select Case inRecord(Device.EventTroubleSectorSp, Device.LG_TROUBLE_EVENT_SZ)
                Case 1
                    GetBinDump2(FilePath, sb2, eb2, Device.LG_TROUBLE_EVENT_SZ)
                Case 2
                    GetBinDump2(FilePath, sb + 1, eb, Device.LG_TROUBLE_EVENT_SZ)
                Case 3
            End Select

            '------------------------------------' Calibration Data-------------------------------------
            'For Flash GX3R

            sb = (Device.CalibrationSectorSp / Device.IRDA_GETN)
            sb2 = (Device.CalibrationSectorEp / Device.IRDA_GETN)
            eb = sb + Device.CalibrationSectorSz / Device.IRDA_GETN - 1
            eb2 = sb2 + (Device.CalibrationSectorSz / Device.IRDA_GETN - 1)

            GetBinDump2(FilePath, sb, sb)

            Select Case inRecord(Device.CalibrationSectorSp, Device.LG_CALIBRATION_SZ)
                Case 1
                    GetBinDump2(FilePath, sb2, eb2, Device.LG_CALIBRATION_SZ)
                Case 2
                    GetBinDump2(FilePath, sb + 1, eb, Device.LG_CALIBRATION_SZ)
                Case 3
            End Select

            '------------------------------------' Setting Data-------------------------------------
            'For Flash GX3R

            sb = (Device.SettingSectorSp / Device.IRDA_GETN)
            sb2 = (Device.SettingSectorEp / Device.IRDA_GETN)
            eb = sb + Device.SettingSectorSz / Device.IRDA_GETN - 1
            eb2 = sb2 + (Device.SettingSectorSz / Device.IRDA_GETN - 1)

            GetBinDump2(FilePath, sb, sb)

            Select Case inRecord(Device.SettingSectorSp, Device.LG_SETTING_REC_SZ)
                Case 1
                    GetBinDump2(FilePath, sb2, eb2, Device.LG_SETTING_REC_SZ)
                Case 2
                    GetBinDump2(FilePath, sb + 1, eb, Device.LG_SETTING_REC_SZ)
                Case 3
            End Select

            FlashMemoryDumpRead = 0

        Catch ex As Exception
            ' Logs the message and stack trace; no partial-result cleanup is done, so blocks
            ' already written stay in the file.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try

    End Function

    ''' <summary>
    ''' Fetches blocks sb through eb one command at a time and writes each at byte offset block ×
    ''' IRDA_GETN in the file. Returns False when a command fails or the echoed address does not
    ''' match. With recsize nonzero, it stops early once a written block is not entirely records.
    ''' The Do...Loop Until form runs the body at least once, even when eb &lt; sb.
    ''' </summary>
    Private Function GetBinDump2(ByVal FilePath As String, ByVal sb As Integer, ByVal eb As Integer, Optional ByVal recsize As Integer = 0) As Boolean
        Dim sCmdStr As String
        Dim sStr As String
        Dim readStr As String
        Dim data() As Byte
        Dim i As Integer
        Dim bSuccess As Boolean
        Dim inputData As String
        Dim st As String
        Dim offset As Long
        ' The timeout is set before the first command so that every block read uses TimeOutA.
        m_CommTimeOut = g_Setting.TimeOutA
        ReDim data(Device.IRDA_GETN - 1)

        sCmdStr = "EL"
        sStr = "R"
        readStr = ""
        inputData = ""
        bSuccess = True

        ' st is a String, so the sum is stored as decimal text and converted back for arithmetic
        ' and comparison. Block numbers are sent as 8192 + block, which is &H2000 + block.
        st = 8192 + sb
        Do
            offset = Device.IRDA_GETN * (CDbl(st) - 8192)
            ' For sb = 5, st is "8197", Hex gives "2005", and the address sent is "2005". The
            ' offset is then 5 × IRDA_GETN.
            readStr = Right("0000" & Hex(st), 4)
            i = MakeCmdStrAndSendCmdStr(sCmdStr, sStr, readStr, Chr(4), inputData)

            'Append the data If the Read command Is success 
            If i = 0 Then
                Dim b As Short
                Dim start As Integer
                Dim tmpData() As String

                ' Drops the 10-character reply prefix and the 4-character trailer, then turns
                ' Chr(6) separators into commas. Field 0 is the echoed address and field 1 is the
                ' block's data as hex pairs.
                inputData = Mid(inputData, 11)
                inputData = Mid(inputData, 1, Len(inputData) - 4)
                inputData = inputData.Replace(Chr(6), ",")
                tmpData = Split(inputData, ",")

                'append the data received into the byte array 
                If tmpData(0) = readStr Then
                    b = 0
                    For start = 1 To tmpData(1).Length Step 2
                        ' Each two-character hex pair becomes one byte through the implicit "&H"
                        ' string conversion; data holds IRDA_GETN bytes and is reused for every
                        ' block.
                        data(b) = "&H" & Mid(tmpData(1), start, 2)
                        b += 1
                    Next

                    'write the stream to the bin file 
                    Dim sFile As New IO.FileStream(FilePath, IO.FileMode.Open)
                    ' The file is opened and closed for each block, so inRecord can reopen it
                    ' right after the write and see the new bytes.
                    Dim sWrite As New IO.BinaryWriter(sFile, System.Text.Encoding.ASCII)

                    sWrite.Seek(offset, IO.SeekOrigin.Begin)
                    sWrite.Write(data)
                    sWrite.Close()

                    If recsize <> 0 Then
                        ' The check runs on the bytes just written, with break set, so any blank
                        ' slot ends the range, even when a block mixes records and blank slots.
                        If Not inRecord(offset, recsize, True) = 2 Then
                            Exit Do
                        End If
                    End If
                Else
                    bSuccess = False
                    Exit Do
                End If


            Else
                bSuccess = False
                Exit Do
            End If
            st = st + 1
        Loop Until st > eb + 8192

        GetBinDump2 = bSuccess
    End Function

    ''' <summary>
    ''' Reads IRDA_GETN bytes at address from the dump file and classifies them into a value from 0
    ''' to 3: record × 2 + blank. With break True, the scan stops at the first blank slot.
    ''' </summary>
    Private Function inRecord(ByVal address As Long, ByVal recsize As Integer, Optional ByVal break As Boolean = False) As Integer

        Dim fid As Integer = FreeFile()

        fid = FreeFile()
        ' Opens the file for read only, so the caller must have closed its own writer first, as
        ' GetBinDump2 does.
        FileOpen(fid, CType(Device, GX3R).mBinDumpPath, OpenMode.Binary, OpenAccess.Read)

        Dim bbuffer() As Byte
        bbuffer = Device.getFlashDump(fid, address, Device.IRDA_GETN)
        FileClose(fid)

        Dim blank As Integer = 0
        Dim record As Integer = 0

        ' The buffer is stepped in slots of recsize bytes. The inner loop examines buffer bytes 0
        ' to recsize - 1, and a slot counts as blank only when all of those bytes are &HFF.
        For i As Integer = 0 To Device.IRDA_GETN - 1 Step recsize
            Dim b As Boolean = False

            For j As Integer = 0 To recsize - 1
                If bbuffer(j) <> &HFF Then
                    b = True
                    Exit For
                End If
            Next

            If Not b Then
                blank = 1

                If break Then Exit For
            Else
                record = 1
            End If

            ' Once both kinds have been seen, the result can only be 3, so further slots are
            ' skipped.
            If blank = 1 And record = 1 Then Exit For
        Next

        inRecord = record * 2 + blank
    End Function

#End Region

#Region "property lan password"
    Public Property LanTrans() As Integer
        Get
            Return m_LT
        End Get
        Set(ByVal Value As Integer)
            m_LT = Value
        End Set
    End Property

    ''' <summary>
    ''' m_LT is preset to -9, so a failed or throwing read leaves that value in the property. On
    ''' success, the single character at reply index 10 is converted to an Integer.
    ''' </summary>
    Friend Function LanTransRead() As Integer
        Try
            m_LT = -9

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdStr As String
            Dim sStr As String
            Dim readStr As String
            Dim inputData As String
            Dim i As Integer

            sCmdStr = "LT"
            sStr = "R"
            readStr = ""
            inputData = ""

            i = MakeCmdStrAndSendCmdStr(sCmdStr, sStr, readStr, Chr(4), inputData)

            'Append the Data If the Read command Is success 
            If i <> 0 Then
                LanTransRead = i
                Exit Function
            End If

            m_LT = inputData.Substring(10, 1)
            LanTransRead = 0

        Catch ex As Exception
            LanTransRead = -9
        End Try
    End Function

    ''' <summary>
    ''' Sends the value as decimal text, then stores the value that comes back in the reply at the
    ''' same position. A failure leaves m_LT at 0.
    ''' </summary>
    Friend Function LanTransWrite(ByVal data As Integer) As Integer
        Try
            m_LT = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdStr As String
            Dim sStr As String
            Dim readStr As String
            Dim inputData As String
            Dim i As Integer

            sCmdStr = "LT"
            sStr = "W"
            readStr = CStr(data)
            inputData = ""

            i = MakeCmdStrAndSendCmdStr(sCmdStr, sStr, readStr, Chr(4), inputData)
            'Append the data If the Read command Is success 
            If i <> 0 Then
                LanTransWrite = i
                Exit Function
            End If

            m_LT = inputData.Substring(10, 1)
            LanTransWrite = 0
        Catch ex As Exception
            LanTransWrite = -9
        End Try
    End Function

#End Region

#Region "property MainIP"
    Public Property MIPaddress() As String
        Get
            Return m_MIPaddress
        End Get
        Set(ByVal Value As String)
            m_MIPaddress = Value
        End Set
    End Property

    ''' <summary>
    ''' The reply body between the 10-character prefix and the 4-character trailer is converted by
    ''' Cmd2Ip. On failure, m_MIPaddress stays Nothing.
    ''' </summary>
    Friend Function MIPaddressRead() As Integer
        Try
            m_MIPaddress = Nothing

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdStr As String
            Dim sStr As String
            Dim readStr As String
            Dim inputData As String
            Dim i As Integer

            sCmdStr = "MI"
            sStr = "R"
            readStr = ""
            inputData = ""

            i = MakeCmdStrAndSendCmdStr(sCmdStr, sStr, readStr, Chr(4), inputData)

            'Append the data If the Read command Is success 
            If i <> 0 Then
                MIPaddressRead = i
                Exit Function
            End If

            inputData = Mid(inputData, 11)
            inputData = Mid(inputData, 1, Len(inputData) - 4)

            m_MIPaddress = Cmd2Ip(inputData)
            MIPaddressRead = 0

        Catch ex As Exception
            MIPaddressRead = -9
        End Try
    End Function

    Friend Function MIPaddressWrite(ByVal data As String) As Integer
        Try
            m_MIPaddress = Nothing
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdStr As String
            Dim sStr As String
            Dim inputData As String
            Dim i As Integer

            sCmdStr = "MI"
            sStr = "W"
            inputData = ""

            ' The address is encoded by Ip2Cmd. The stored value comes from the device's reply,
            ' not from data, so a mismatch would show in the property.
            i = MakeCmdStrAndSendCmdStr(sCmdStr, sStr, Ip2Cmd(data), Chr(4), inputData)

            'Append the data If the Read command Is success 
            If i <> 0 Then
                MIPaddressWrite = i
                Exit Function
            End If

            inputData = Mid(inputData, 11)
            inputData = Mid(inputData, 1, Len(inputData) - 4)

            m_MIPaddress = Cmd2Ip(inputData)
            MIPaddressWrite = 0

        Catch ex As Exception
            MIPaddressWrite = -9
        End Try
    End Function
#End Region

#Region "property MidPort"
    Public Property MidPort() As Integer
        Get
            Return m_MT
        End Get
        Set(ByVal Value As Integer)
            m_MT = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes the five characters after the prefix as the port and converts them to an Integer; a
    ''' failure leaves m_MT at 0.
    ''' </summary>
    Friend Function MidPortRead() As Integer
        Try
            m_MT = 0

            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdStr As String
            Dim sStr As String
            Dim readStr As String
            Dim inputData As String
            Dim i As Integer

            sCmdStr = "MT"
            sStr = "R"
            readStr = ""
            inputData = ""

            i = MakeCmdStrAndSendCmdStr(sCmdStr, sStr, readStr, Chr(4), inputData)

            'Append the data If the Read command Is success 
            If i <> 0 Then
                MidPortRead = i
                Exit Function
            End If

            m_MT = inputData.Substring(10, 5)
            MidPortRead = 0

        Catch ex As Exception
            MidPortRead = -9
        End Try
    End Function

    Friend Function MidPortWrite(ByVal data As Integer) As Integer
        Try
            m_MT = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim sCmdStr As String
            Dim sStr As String
            Dim inputData As String
            Dim readStr As String
            Dim i As Integer

            sCmdStr = "MT"
            sStr = "W"
            ' The names are swapped in this method: inputData carries the outgoing value and
            ' readStr receives the reply. For example, 502 is sent as "00502".
            inputData = data.ToString("D5")
            readStr = ""

            i = MakeCmdStrAndSendCmdStr(sCmdStr, sStr, inputData, Chr(4), readStr)

            'Append the data If the Read command Is success 
            If i <> 0 Then
                MidPortWrite = i
                Exit Function
            End If

            ' The port read back from the reply, not the argument, becomes MidPort.
            m_MT = readStr.Substring(10, 5)
            MidPortWrite = 0

        Catch ex As Exception
            MidPortWrite = -9
        End Try
    End Function

#End Region
End Class
