' Parses a GX2012 flash-memory dump read through binary files and writes what it finds to an OleDb
' log database. FlashMemoryPartRead fills the dump file with one calibration sector, then hands
' that file to the calibration history reader under a process-wide lock. IntervalTrendFileRead
' walks the interval sectors, which are records that start with an &HEE &HEE marker. A header
' record opens a log, data records are written to a per-log .Dat file, and a trailer record closes
' it. GetHeader decodes one header's fixed fields, its per-channel gas settings and its date into
' the shared tmpGasBase and tmpGasLists.
Option Strict Off
Option Explicit On
Imports System.IO
Imports DockingE2.General

Partial Public Class GX2012
	Inherits BaseDevice

    ''' <summary>
    ''' Prepares a dump file of FLASH_SIZE at FilePath and fills it with calibration data only.
    ''' CalibrationHistoryFileRead then reads that file with a fresh database connection, which is
    ''' always disconnected in Finally.
    ''' </summary>
    Friend Overrides Function FlashMemoryPartRead(ByVal FilePath As String, ByVal cradle As String, ByVal calDatePc As Date) As Integer
		Dim i As Integer

        Dim logOleDB As OleDbCon = Nothing
        ' mBinDumpPath is set before InitializeBinary so that later dump and read calls in the
        ' class use the same file.
        mBinDumpPath = FilePath
        InitializeBinary(FilePath, FLASH_SIZE)
		Try
		    '''--Calibration Sector Start---
		    Dim SpBase As Integer = CalibrationSectorSp / IRDA_GETN
		    Dim EpBase As Integer = CalibrationSectorEp / IRDA_GETN

		    ' The last block index is inclusive. For example, a sector of 4 × IRDA_GETN bytes
		    ' starting at block 10 gives SpEnd = 10 + 4 - 1 = 13.
		    Dim SpEnd As Integer = SpBase + (CalibrationSectorSz / IRDA_GETN) - 1
		    Dim EpEnd As Integer = EpBase + (CalibrationSectorSz / IRDA_GETN) - 1

            ' Only the first block of the Sp sector is dumped at first, which is enough for
            ' inRecord to inspect the record at CalibrationSectorSp.
            GetBinDump2(FilePath, SpBase, SpBase, 0)
            ' The inRecord result picks what else to dump. Case 1 dumps the whole Ep sector, case
            ' 2 dumps the remaining Sp blocks from SpBase + 1, and case 3 or any other value dumps
            ' nothing more.
            Select Case inRecord(CalibrationSectorSp, LG_CALIBRATION_SZ, False)
                Case 1
                    GetBinDump2(FilePath, EpBase, EpEnd, LG_CALIBRATION_SZ)
                Case 2
                    GetBinDump2(FilePath, SpBase + 1, SpEnd, LG_CALIBRATION_SZ)
                Case 3
            End Select
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock start " & SerialNo)
            ' The lock object is a string literal, and the runtime interns literals. Every caller
            ' locking on this same literal therefore shares one lock, so connection setup and
            ' history reading run one device at a time.
            SyncLock "<db-password>"
			    logOleDB = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
			    i = CalibrationHistoryFileRead(cradle, calDatePc, logOleDB, FilePath, False)
		    End SyncLock

            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SyncLock end " & SerialNo)
        Catch ex As Exception
		Finally
			' This runs even when an error inside the Try is discarded, so the connection is
			' released on every path.
			If logOleDB IsNot Nothing Then
				logOleDB.Disconnect()
				logOleDB = Nothing
			End If
		End Try
	End Function

    '####################################################################################################################
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer

        ' Scans the interval sectors of the dump at fpath inside one database sub-transaction. It
        ' returns 0 after a commit, or -9 after a logged exception and a rollback. An empty range
        ' also rolls back and returns False, which converts to 0.
        Dim i, f As Integer
        Dim ScanNo As Long
        Dim Addr As Long
        Dim Eddr As Long
        Dim EndAddr As Long
        Dim DatB() As Byte
        Dim bHead As Boolean
        Dim SectorCnt As Integer
        Dim ptr As Integer
        Dim tLogType As Byte
        Dim NotTail As Boolean
        Try
            ' Every exit path below ends with either CommitSubTrans or RollbackSubTrans, pairing
            ' with this Begin.
            logOleDB.Begin()
            getAdderss(fpath, Addr, Eddr, SectorCnt)
            ' getAdderss reports Addr = -1 or SectorCnt = 0 when there is nothing to scan. The
            ' file is never opened in that case.
            If Addr = -1 Or SectorCnt = 0 Then
                IntervalTrendFileRead = False
                logOleDB.RollbackSubTrans()
                Exit Function
            End If
            i = FreeFile()
            FileOpen(i, fpath, OpenMode.Binary, OpenAccess.Read)
            ' Each read fetches one interval sector of f bytes, starting at ScanNo.
            f = IntervalSectorSz
            ScanNo = Addr
            EndAddr = Eddr + IntervalSectorSz - 1
            ptr = 0
            bHead = False
            DatB = getFlashDump(i, ScanNo, f)
            ' NotTail = False means a header has been taken but its interval row is not yet
            ' inserted. bHead = True means the last record seen was a header, or a header followed
            ' by data.
            NotTail = True

            Do While (True)
                ' A record starts with two &HEE bytes, and byte 4 of the record gives its log
                ' type.
                If DatB(ptr) = &HEE And DatB(ptr + 1) = &HEE Then
                    tLogType = DatB(ptr + 4)
                    Select Case tLogType
                        Case &H0, &H40          ''alarm & interval log.
                            ' Take header A, then data, then a trailer, then header B. At B, the
                            ' row for A is inserted first, and B then starts with a cleared
                            ' buffer. The row for B is inserted after the loop.
                            If NotTail = False Then
                                InsertInterval(logOleDB)
                                NotTail = True
                            End If
                            ClearIntervalBuffer()
                            SetHeader(DatB, ptr, logOleDB, 0)
                            NotTail = False
                            bHead = True
                        ' These are trailer types. A trailer is only stored right after a header
                        ' or header-plus-data. Otherwise the scan moves on through NextOne.
                        Case &H20, &H21, &H22, &H23, &H24, &H25
                            If bHead Then
                                SetTrailer(DatB, ptr, logOleDB)
                            Else
                                ' Whenever NextOne returns False, scanning ends, and the pending
                                ' header is still inserted after the loop.
                                If Not NextOne(SectorCnt, i, Eddr, ScanNo, ptr, f, DatB) Then
                                    Exit Do
                                End If
                            End If
                            bHead = False
                        Case &H60, &H61, &H62, &H63, &H64, &H65
                            If bHead Then
                                SetTrailer(DatB, ptr, logOleDB)
                            Else
                                If Not NextOne(SectorCnt, i, Eddr, ScanNo, ptr, f, DatB) Then
                                    Exit Do
                                End If
                            End If
                            bHead = False
                        Case Else
                            If bHead Then
                                ' The data file path is the database's main file name plus
                                ' "_Trend\", then the serial number, then the switched folder ID,
                                ' then the log name with ".Dat". The values come from GasBase.
                                Dim fname As String = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" _
                                                      & ValideName(Trim(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID) _
                                                      & "\" & GasBase.Names & ".Dat"
                                Dim f2 As Integer = FreeFile()
                                FileOpen(f2, fname, OpenMode.Binary, OpenAccess.Write)
                                ' Skips the two marker bytes so that SetData starts on the record
                                ' body.
                                ptr = ptr + 2
                                Do
                                    ' A data block runs until the next &HEE &HEE marker. SetData
                                    ' advances ptr as it consumes bytes.
                                    If DatB(ptr) = &HEE And DatB(ptr + 1) = &HEE Then Exit Do
                                    SetData(DatB, ptr, logOleDB, f2)
                                    ' Past the buffer end, or at an &HFF byte, the rest of the
                                    ' sector holds no more data, so NextOne moves to the next
                                    ' sector.
                                    If ptr > UBound(DatB) Then
                                        If Not NextOne(SectorCnt, i, Eddr, ScanNo, ptr, f, DatB) Then
                                            Exit Do
                                        End If
                                    ElseIf DatB(ptr) = 255 Then
                                        If Not NextOne(SectorCnt, i, Eddr, ScanNo, ptr, f, DatB) Then
                                            Exit Do
                                        End If
                                    End If
                                Loop
                                ' FileClose takes an array of file numbers, so the single handle
                                ' is wrapped in a one-element array.
                                Dim pfc(0) As Integer
                                pfc(0) = f2
                                FileClose(pfc)
                            Else
                                If Not NextOne(SectorCnt, i, Eddr, ScanNo, ptr, f, DatB) Then
                                    Exit Do
                                End If
                            End If
                    End Select
                Else
                    If Not NextOne(SectorCnt, i, Eddr, ScanNo, ptr, f, DatB) Then
                        Exit Do
                    End If
                End If
                ' This is the same end-of-buffer and &HFF check as inside the data loop. It runs
                ' after every record, so a record ending at a sector boundary moves the scan on.
                If ptr > UBound(DatB) Then
                    If Not NextOne(SectorCnt, i, Eddr, ScanNo, ptr, f, DatB) Then
                        Exit Do
                    End If
                ElseIf DatB(ptr) = 255 Then
                    If Not NextOne(SectorCnt, i, Eddr, ScanNo, ptr, f, DatB) Then
                        Exit Do
                    End If
                End If
            Loop
            ' Inserts the row for the last header, which no later header has flushed.
            If NotTail = False Then
                InsertInterval(logOleDB)
                NotTail = True
            End If
            logOleDB.CommitSubTrans()
            Return 0
        Catch ex As Exception
            ' The message and stack trace are logged before the rollback, and -9 marks the failure
            ' to the caller.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            ' Closes the dump file opened with handle i on every exit.
            Dim pfc2(0) As Integer
            pfc2(0) = i
            FileClose(pfc2)
        End Try
    End Function


    ''' <summary>
    ''' Decodes the header that starts at vData(st) into tmpGasBase and tmpGasLists. It returns
    ''' True, or throws when an offset runs past the array. typ 0 builds an "iv" log name and typ 1
    ''' an "al" log name, and both create the trend folder.
    ''' </summary>
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Boolean
        Dim i As Integer
        Dim v As Integer
        Dim hms As String
        Dim ymd As String

        ' Values are two-byte big-endian. For example, bytes &H01 &H2C give 1 × 256 + 44 = 300.
        tmpGasBase.LogNo = vData(st + 2) * 256 + vData(st + 3)
        ' A blank field is replaced by dashes of the field's own width: 16, 16 and 20.
        tmpGasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
        tmpGasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
        tmpGasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
        tmpGasBase.Interval = vData(st + 58) * 256 + vData(st + 59)

        ' The fixed part of the header takes 60 bytes, and channel entries follow.
        st = st + 60


        ' Each channel entry is 26 bytes and starts with a tag byte. Tags 2–7 are IR, 66–71 are EL
        ' and 34–39 are normal, and each maps to channel index 0–5. The first tag outside these
        ' ranges ends the list.
        Do While True
            Select Case vData(st)
                Case 2 To 7     ''IR
                    i = vData(st) - 2
                    tmpGasBase.Sampling = 0
                Case 66 To 71    ''EL
                    i = vData(st) - 66
                    tmpGasBase.Sampling = 1
                Case 34 To 39   ''NORMAL
                    i = vData(st) - 34
                Case Else
                    Exit Do
            End Select

            tmpGasLists(i).Names = Trim(logStr(vData, st + 1, 10))
            v = CInt(vData(st + 15))
            ' The low nibble holds the decimal places. For example, a format byte of &H21 gives
            ' Points = 1.
            tmpGasLists(i).Points = (v And &H1) + (v And &H2) + (v And &H4) + (v And &H8)
            ' The high nibble is rebuilt bit by bit into 0–15. For &H21 this gives 2, which
            ' selects ppm.
            v = (IIf((v And &H10) = &H10, 1, 0) _
                + IIf((v And &H20) = &H20, 2, 0) _
                + IIf((v And &H40) = &H40, 4, 0) _
                + IIf((v And &H80) = &H80, 8, 0))
            Select Case v
                Case &H0    ''000 vol%
                    tmpGasLists(i).Units = "vol%"
                Case &H1    ''001 %LEL
                    tmpGasLists(i).Units = "%LEL"
                Case &H2    ''010 ppm
                    tmpGasLists(i).Units = "ppm"
                Case &H3    ''011 ppb
                    tmpGasLists(i).Units = "ppb"
                Case Else
                    tmpGasLists(i).Units = " "

            End Select
            ' Raw counts are scaled by the decimal places. For example, raw 1000 with Points = 1
            ' gives a FullScale of 100.
            tmpGasLists(i).FullScale = (CInt(vData(st + 11)) * 256 + CInt(vData(st + 12))) / 10 ^ tmpGasLists(i).Points
            tmpGasLists(i).Digit = (CInt(vData(st + 13)) * 256 + CInt(vData(st + 14))) / 10 ^ tmpGasLists(i).Points
            ' The byte pairs DD DD, FE FE and FF FF are kept as the fixed codes -121, -118 and
            ' -101 instead of being scaled. Alarm, Stel and Twa follow the same rule.
            If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                tmpGasLists(i).Warning = -121
            ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                tmpGasLists(i).Warning = -118
            ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                tmpGasLists(i).Warning = -101
            Else
                tmpGasLists(i).Warning = (CInt(vData(st + 16)) * 256 + CInt(vData(st + 17))) / 10 ^ tmpGasLists(i).Points
            End If
            If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                tmpGasLists(i).Alarm = -121
            ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                tmpGasLists(i).Alarm = -118
            ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                tmpGasLists(i).Alarm = -101
            Else
                tmpGasLists(i).Alarm = (CInt(vData(st + 18)) * 256 + CInt(vData(st + 19))) / 10 ^ tmpGasLists(i).Points
            End If
            If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                tmpGasLists(i).Stel = -121
            ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                tmpGasLists(i).Stel = -118
            ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                tmpGasLists(i).Stel = -101
            Else
                tmpGasLists(i).Stel = (CInt(vData(st + 20)) * 256 + CInt(vData(st + 21))) / 10 ^ tmpGasLists(i).Points
            End If
            If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                tmpGasLists(i).Twa = -121
            ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                tmpGasLists(i).Twa = -118
            ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                tmpGasLists(i).Twa = -101
            Else
                tmpGasLists(i).Twa = (CInt(vData(st + 22)) * 256 + CInt(vData(st + 23))) / 10 ^ tmpGasLists(i).Points
            End If

            ' And binds tighter than Or, so Ratio is -121 either when the bytes are DD DD or when
            ' the unit is anything other than %LEL.
            If vData(st + 24) = &HDD And vData(st + 25) = &HDD Or tmpGasLists(i).Units <> "%LEL" Then
                tmpGasLists(i).Ratio = -121
            Else
                v = g_ClsOther.code2ppm((CInt(vData(st + 24)) * 256 + CInt(vData(st + 25))))
                tmpGasLists(i).Ratio = v / 10 ^ tmpGasLists(i).Points
            End If

            tmpGasLists(i).Enabled = True
            st = st + 26
        Loop
        ' When the terminating tag is 8, 40 or 72, six two-byte range values follow. These are not
        ' scaled, and DD DD becomes -121.
        If vData(st) = 8 Or vData(st) = 40 Or vData(st) = 72 Then
            st = st + 1
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.LEL_lo = (CInt(vData(st)) * 256 + CInt(vData(st + 1)))
            Else
                tmpGasBase.LEL_lo = -121
            End If
            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.LEL_hi = (CInt(vData(st)) * 256 + CInt(vData(st + 1)))
            Else
                tmpGasBase.LEL_hi = -121
            End If
            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.ppm_lo = (CInt(vData(st)) * 256 + CInt(vData(st + 1)))
            Else
                tmpGasBase.ppm_lo = -121
            End If
            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.ppm_hi = (CInt(vData(st)) * 256 + CInt(vData(st + 1)))
            Else
                tmpGasBase.ppm_hi = -121
            End If
            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.vol_lo = (CInt(vData(st)) * 256 + CInt(vData(st + 1)))
            Else
                tmpGasBase.vol_lo = -121
            End If
            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.vol_hi = (CInt(vData(st)) * 256 + CInt(vData(st + 1)))
            Else
                tmpGasBase.vol_hi = -121
            End If
            st = st + 2
        End If
        ' One more byte is skipped before the date, whether or not the range block was present.
        st = st + 1
        ''yyyymmddHHmmSS.''zzz
        tmpGasBase.Dates = logDate(vData, st)
        ' The folder ID is built from the first date byte (hms) and the second date byte (ymd),
        ' each padded to two digits.
        hms = Right("0" & CStr(vData(st)), 2)
        ymd = Right("0" & CStr(vData(st + 1)), 2)
        ' The date takes 6 bytes, followed by one byte for LunchBreak.
        st = st + 6
        tmpGasBase.LunchBreak = vData(st)
        st = st + 1

        ' Optional high-range entries are 6 bytes each, with tags 10–15 for channels 0–5. They use
        ' the same nibble format and scaling from the byte at +5.
        Do While True
            Select Case vData(st)
                Case 10 To 15     ''i/r Hi
                    i = vData(st) - 10

                    v = CInt(vData(st + 5))
                    tmpGasLists(i).IR_Hi_Point = (v And &H1) + (v And &H2) + (v And &H4) + (v And &H8)
                    v = (IIf((v And &H10) = &H10, 1, 0) _
                        + IIf((v And &H20) = &H20, 2, 0) _
                        + IIf((v And &H40) = &H40, 4, 0) _
                        + IIf((v And &H80) = &H80, 8, 0))
                    Select Case v
                        Case &H0    ''000 vol%
                            tmpGasLists(i).IR_Hi_Unit = "vol%"
                        Case &H1    ''001 %LEL
                            tmpGasLists(i).IR_Hi_Unit = "%LEL"
                        Case &H2    ''010 ppm
                            tmpGasLists(i).IR_Hi_Unit = "ppm"
                        Case &H3    ''011 ppb
                            tmpGasLists(i).IR_Hi_Unit = "ppb"
                        Case Else
                            tmpGasLists(i).IR_Hi_Unit = " "
                    End Select
                    tmpGasLists(i).IR_Hi_FullScale = ((CInt(vData(st + 1)) * 256) + CInt(vData(st + 2))) / 10 ^ tmpGasLists(i).IR_Hi_Point
                    tmpGasLists(i).IR_Hi_Chg = ((CInt(vData(st + 3)) * 256) + CInt(vData(st + 4))) / 10 ^ tmpGasLists(i).IR_Hi_Point

                    st = st + 6

                Case Else
                    Exit Do
            End Select
        Loop


        ' typ 1 also fixes Dcount at 720. Any typ other than 0 or 1 leaves Names and FolderID
        ' unchanged.
        If typ = 1 Then

            tmpGasBase.Dcount = 720

            ' For example, a date of the 5th at 13:04:09 with serial ABC gives "al05130409_ABC".
            tmpGasBase.Names = "al" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        ElseIf typ = 0 Then
            tmpGasBase.Names = "iv" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        End If

        ' The folder is created only when it is missing, so the .Dat files written later in
        ' IntervalTrendFileRead have a place to go.
        If typ = 0 Or typ = 1 Then
            tmpGasBase.FolderID = ymd & "/" & hms
            If Not Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID)) Then
                Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID))
            End If
        End If


        Return True
    End Function

End Class
