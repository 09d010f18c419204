' Extends BaseDevice with GX3R-specific settings and records, exchanged over
' MakeCmdStrAndSendCmdStr. Most regions pair a cached m_ field with Read and Write methods. Each
' method sets the timeout, sends a two-letter command with an R, W, S, E or C argument, then
' parses fixed positions of the reply, starting at index 10, into the cache that the matching
' property exposes. Every method returns 0 on success, passes any nonzero send result through
' unchanged, and returns -9 on any exception. FastBumpRecord uploads per-sensor bump results and
' stamps them with the device's reply time. DownloadLogs dumps flash memory to a file, reads it
' back, then resets the cradle LEDs and the NCI state.
Imports DockingE2.General


Partial Public Class GX3R
    Inherits BaseDevice


#Region " AlarmCheck command "
    ''' <summary>
    ''' Sends RM with S and the caller's data. The reply carries three single-character fields at
    ''' indexes 10, 12 and 14, one separator apart. A reply holding "1,0,1" from index 10 gives
    ''' Data1=1, Data2=0 and Data3=1.
    ''' </summary>
    Public Function AlarmCheckStart(ByVal dat As String) As Integer
        Try
            ' Each exchange reloads the shared m_CommTimeOut from the configured TimeOutA, so a
            ' value left in it by another method is not reused.
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "RM"
            Dim arg As String = "S"
            Dim data As String = dat
            Dim datout As String = ""
            ' A nonzero send result is returned as-is, so callers can tell a communication code
            ' apart from the -9 used for parse exceptions.
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            ' CInt throws on a non-digit character and Substring throws on a reply shorter than 15
            ' characters. Both land in the Catch as -9, and any Data fields already assigned keep
            ' their new values.
            m_AlarmCheck.Data1 = CInt(datout.Substring(10, 1))
            m_AlarmCheck.Data2 = CInt(datout.Substring(12, 1))
            m_AlarmCheck.Data3 = CInt(datout.Substring(14, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends the same RM command with E and no data. Only the send result matters and no reply
    ''' field is read.
    ''' </summary>
    Public Function AlarmCheckEnd() As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "RM"
            Dim arg As String = "E"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " BLE advertise "
    Public ReadOnly Property BLEadvertise() As Integer
        Get
            Return m_BLEadvertise
        End Get
    End Property
    ''' <summary>
    ''' Resets the cache to 0 first, so any failed read leaves BLEadvertise at 0 rather than a stale
    ''' value.
    ''' </summary>
    Public Function ReadBLEadvertise() As Integer
        Try
            m_BLEadvertise = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "O7"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            m_BLEadvertise = CInt(datout.Substring(10, 1).Trim)
            ' Clamps the cached value to the range 0..1, so a reply digit of 3 is stored as 1.
            If m_BLEadvertise > 1 Then m_BLEadvertise = 1

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Option Strict is off, so the integer dat becomes its decimal text (1 becomes "1"). The cache
    ''' is cleared before sending.
    ''' </summary>
    Public Function WriteBLEadvertise(ByVal dat As Integer) As Integer
        Try
            m_BLEadvertise = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "O7"
            Dim arg As String = "W"
            Dim data As String = dat
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret
            ' Only a ChrW(6) (ASCII ACK) at reply index 10 copies dat into the cache. Any other
            ' reply leaves it at 0 even though the function still returns 0.
            If (datout.Substring(10, 1) = ChrW(6)) Then m_BLEadvertise = dat

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " IR Air Charge / Wired Charge setting "

    Public ReadOnly Property IRAir() As Integer
        Get
            Return m_IRAir
        End Get
    End Property

    ''' <summary>
    ''' Reads the single-digit S7 setting at reply index 10. A failed send leaves IRAir at 0.
    ''' </summary>
    Public Function IRAirRead() As Integer
        Try
            m_IRAir = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "S7"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            m_IRAir = CInt(datout.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Function IRAirWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "S7"
            Dim arg As String = "W"
            Dim data As String = dat
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret
            ' Unlike WriteBLEadvertise, the cache takes the digit the device echoes back, not the
            ' value that was sent.
            m_IRAir = CInt(datout.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " Bump/Calibrate when Initial start by login key and Cradle connect  "
    ''' <summary>
    ''' Index 0 holds the bump flag and index 1 the calibration flag, in the order InitialGoWrite
    ''' sends them. A value of -1 means not yet read, and any other index makes the array access
    ''' throw.
    ''' </summary>
    Public ReadOnly Property InitialGo(ByVal typ As Integer) As Short
        Get
            Return m_OI(typ)
        End Get
    End Property
    Public Function InitialGoRead() As Integer
        Try
            ' Both flags are marked -1 before the exchange, so a failure can be told apart from a
            ' real 0 reply.
            m_OI(0) = -1
            m_OI(1) = -1
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "OI"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            m_OI(0) = CShort(datout.Substring(10, 1))
            m_OI(1) = CShort(datout.Substring(12, 1))
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends the two flags as "bump,cal", so bump=1 and cal=0 send "1,0". The device's echo at
    ''' indexes 10 and 12 then refills m_OI.
    ''' </summary>
    Public Function InitialGoWrite(ByVal bump As Integer, ByVal cal As Integer) As Integer
        Try
            m_OI(0) = -1
            m_OI(1) = -1
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "OI"
            Dim arg As String = "W"
            Dim data As String = bump & "," & cal
            Dim datout As String = ""
            Dim len As Integer = 1
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            m_OI(0) = CShort(datout.Substring(10, 1))
            m_OI(1) = CShort(datout.Substring(12, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " BLE suspend ON "
    Public ReadOnly Property BLEsuspendON() As Integer
        Get
            Return m_BLEsuspendON
        End Get
    End Property
    ''' <summary>
    ''' A failed read leaves -1 here, whereas the write path below leaves 0 on failure.
    ''' </summary>
    Public Function ReadBLEsuspendON() As Integer
        Try
            m_BLEsuspendON = -1
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "O4"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            ' Trim lets a space at index 10 reach CInt, which throws for an empty string, so a
            ' blank field ends as -9.
            m_BLEsuspendON = CInt(datout.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Function WriteBLEsuspendON(ByVal dat As Integer) As Integer
        Try
            m_BLEsuspendON = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "O4"
            Dim arg As String = "W"
            Dim data As String = dat
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            ' The cache holds the digit returned by the device after the write, not dat.
            m_BLEsuspendON = CInt(datout.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " BuzzerSilence "
    ''' <summary>
    ''' The setter only changes the cached value and sends nothing. WriteBuzzerSilence is what
    ''' updates the device.
    ''' </summary>
    Public Property BuzzerSilence() As Integer
        Get
            Return m_BuzzerSilence
        End Get
        Set(ByVal value As Integer)
            m_BuzzerSilence = value
        End Set
    End Property
    Public Function ReadBuzzerSilence() As Integer
        Try
            ' -1 marks the silence setting as unread until a reply digit is parsed.
            m_BuzzerSilence = -1
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "XA"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            m_BuzzerSilence = CInt(datout.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    Public Function WriteBuzzerSilence(ByVal dat As Integer) As Integer
        Try
            m_BuzzerSilence = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "XA"
            Dim arg As String = "W"
            Dim data As String = dat
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret
            ' As with the other writes, the stored value is the device's echo at index 10.
            m_BuzzerSilence = CInt(datout.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " Gas table version "
    Public ReadOnly Property GasTableVer() As String
        Get
            Return m_GasTableVer
        End Get
    End Property
    ''' <summary>
    ''' Takes five characters from index 10 and trims them. A field of "1.02 " is stored as "1.02",
    ''' and a failed read leaves "".
    ''' </summary>
    Public Function ReadGasTableVer() As Integer
        Try
            m_GasTableVer = ""
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "VL"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret
            m_GasTableVer = datout.Substring(10, 5).Trim()

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " Gas table SUM value "
    Public ReadOnly Property GasTableSUM() As String
        Get
            Return m_GasTableSUM
        End Get
    End Property
    ''' <summary>
    ''' Reads a four-character field from index 10, trimmed. A failed read leaves GasTableSUM as "".
    ''' </summary>
    Public Function ReadGasTableSUM() As Integer
        Try
            m_GasTableSUM = ""
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "VV"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret
            m_GasTableSUM = datout.Substring(10, 4).Trim()

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " NCI/SCC type command "
    Public Property NCItype() As Integer
        Get
            Return m_NCItype
        End Get
        Set(ByVal value As Integer)
            m_NCItype = value
        End Set
    End Property
    ''' <summary>
    ''' A send result of -3 stores -1, so callers can tell that outcome apart from other failures,
    ''' which leave 0.
    ''' </summary>
    Public Function NCItypeRead() As Integer
        Try
            m_NCItype = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "MY"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then
                If ret = -3 Then m_NCItype = -1
                Return ret
            End If

            m_NCItype = CInt(datout.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' The cache is not reset here, so a failed write keeps whatever NCItype held before.
    ''' </summary>
    Public Function NCItypeWrite(ByVal dat As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "MY"
            Dim arg As String = "W"
            Dim data As String = dat
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            m_NCItype = CInt(datout.Substring(10, 1))

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " Clear NCI Sensor detection command "
    Public Property ClearNCI() As String
        Get
            Return m_ClearNCI
        End Get
        Set(ByVal value As String)
            m_ClearNCI = value
        End Set
    End Property
    ''' <summary>
    ''' The cache stays Nothing on most failures, becomes "" when the send returns -3, and holds one
    ''' reply character on success.
    ''' </summary>
    Public Function ClearNCIRead() As Integer
        Try
            m_ClearNCI = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "MX"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then
                If ret = -3 Then m_ClearNCI = ""
                Return ret
            End If

            m_ClearNCI = datout.Substring(10, 1)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " NCI status "
    Public Property NCIstatus() As String
        Get
            Return m_NCIstatus
        End Get
        Set(ByVal value As String)
            m_NCIstatus = value
        End Set
    End Property
    ''' <summary>
    ''' The cache stays Nothing on failure, or "-----" when the send returns -3. On success the five
    ''' characters at index 10 are kept untrimmed.
    ''' </summary>
    Public Function NCIstatusRead() As Integer
        Try
            m_NCIstatus = Nothing
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "MZ"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then
                If ret = -3 Then m_NCIstatus = "-----"
                Return ret
            End If

            m_NCIstatus = datout.Substring(10, 5)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' Sends dat unchanged with W and caches the five reply characters from index 10 in
    ''' m_NCIstatus.
    ''' </summary>
    Public Function NCIstatusWrite(ByVal dat As String) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "MY"
            Dim arg As String = "W"
            Dim data As String = dat
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "02")
            If ret <> 0 Then Return ret

            m_NCIstatus = datout.Substring(10, 5)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region " Balve pomp "
    ''' <summary>
    ''' Overrides the base read. The last argument is "01" here, where the GX3R-only commands in
    ''' this file pass "02". A failure leaves Read at 0.
    ''' </summary>
    Public Overrides Function BalvePompRead() As Integer
        Try
            m_BalvePomp.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "BP"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "01")
            If ret <> 0 Then Return ret

            m_BalvePomp.Read = CInt(datout.Substring(10, 1).Trim)

            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
    ''' <summary>
    ''' The integer value goes out as its decimal text, and the digit echoed at index 10 becomes the
    ''' new Read value.
    ''' </summary>
    Public Overrides Function BalvePompWrite(ByVal value As Integer) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "BP"
            Dim arg As String = "W"
            Dim data As String = value
            Dim datout As String = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "01")
            If ret <> 0 Then Return ret

            m_BalvePomp.Read = CInt(datout.Substring(10, 1).Trim)
            Return 0
        Catch ex As Exception
            Return -9
        End Try
    End Function
#End Region

#Region "Flow "

    ''' <summary>
    ''' OptRead is zeroed but never filled by this method. The four characters at index 10 are
    ''' trimmed, and a blank field keeps Read at 0 instead of letting CInt throw.
    ''' </summary>
    Public Overrides Function FlowValueThresholdRead() As Integer
        Try
            m_FlowValueThreshold.Read = 0
            m_FlowValueThreshold.OptRead = 0
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "CP"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "01")
            If ret <> 0 Then Return ret
            Dim minus As String = datout.Substring(10, 4).Trim
            ' A field of "  12" gives 12 and " -5 " gives -5. A non-numeric field throws and
            ' returns -9.
            If minus <> "" Then m_FlowValueThreshold.Read = CInt(minus)

            Return 0
        Catch ex As Exception
            Return -9
        End Try

    End Function
    ''' <summary>
    ''' Same four-character parse as FlowValueThresholdRead. Unlike most methods here, an exception
    ''' is also logged with its stack trace before -9 is returned.
    ''' </summary>
    Public Overrides Function FlowVolumeRead() As Integer
        Try
            m_FlowVolume.Read = 0
            m_CommTimeOut = g_Setting.TimeOutA

            Dim cmd As String = "DD"
            Dim arg As String = "R"
            Dim data As String = ""
            Dim datout As String = ""

            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, data, ChrW(4), datout, 10, "01")
            If ret <> 0 Then Return ret

            Dim minus As String = datout.Substring(10, 4).Trim
            If minus <> "" Then m_FlowVolume.Read = CInt(minus)
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

#End Region

#Region " FastBumpRecord "
    ''' <summary>
    ''' Builds one record from each sensor's bump values in GasDataHist(i, 0) and sends it with D3
    ''' W. On success the device's timestamp is returned through recDateTime and copied into the
    ''' mail records.
    ''' </summary>
    Public Function FastBumpRecord(ByRef recDateTime As DateTime) As Integer
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim cmd As String = "D3"
            Dim arg As String = "W"
            ' The cradle serial number is padded to exactly 20 characters to form the first field.
            Dim datIn As String = Cradle.SerialNumber.Read.PadRight(20)
            Dim datOut As String = ""

            Dim StrHead, Str, Strgas As String
            StrHead = "" : Str = "" : Strgas = ""
            ' Each sensor contributes before, after and judge fields. Str is "" only for sensor
            ' 0's first field, so every later field, including the next sensor's first, is
            ' preceded by a comma.
            For i As Integer = 0 To SensorCmdCount - 1
                If GasDataHist(i, 0).Before = -101 Then
                    ' A value of -101 is sent as eight asterisks instead of a formatted reading,
                    ' keeping the field width at 8.
                    StrHead = StrHead & Str & "*".PadRight(8, "*"c)
                Else
                    Strgas = g_ClsOther.GasValueAtFormatSendPoint(True, GasDataHist(i, 0).Before, m_Point.Read.Point(i), 8)
                    ' Yes is set only when a before value exists. PassFail and ResultTime below
                    ' are filled only for sensors flagged this way.
                    m_SDMMailBump(i).Yes = True
                    m_SDMMailBump(i).Before_TestGas = GasDataHist(i, 0).Before
                    StrHead = StrHead & Str & Strgas
                End If
                Str = ","
                If GasDataHist(i, 0).After = -101 Then
                    StrHead = StrHead & Str & "*".PadRight(8, "*"c)
                Else
                    Strgas = g_ClsOther.GasValueAtFormatSendPoint(True, GasDataHist(i, 0).After, m_Point.Read.Point(i), 8)
                    m_SDMMailBump(i).After_TestResult = GasDataHist(i, 0).After
                    StrHead = StrHead & Str & Strgas
                End If
                ' The judge flag is 0 when BumpJudge is 2 and 1 otherwise. A sensor with before
                ' -101, after value A and judge 2 adds "********,AAAAAAAA,0".
                StrHead &= Str & IIf(GasDataHist(i, 0).BumpJudge = 2, 0, 1)
                If m_SDMMailBump(i).Yes = True Then
                    If (GasDataHist(i, 0).BumpJudge = 2) Then
                        m_SDMMailBump(i).PassFail = 0     'Pass 
                    Else : m_SDMMailBump(i).PassFail = 1 'Fail
                    End If
                End If
            Next
            ' Str is "," after at least one sensor, so two sensors give serial20 & "," &
            ' "b0,a0,j0,b1,a1,j1".
            datIn = datIn & Str & StrHead
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, datIn, ChrW(4), datOut, 10, "02")
            If ret <> 0 Then Return ret

            ' Takes the 12 characters at reply index 10 and converts them with
            ' yyMMddHHmmss2DateTime. A short or malformed reply throws, is logged, and returns -9.
            recDateTime = yyMMddHHmmss2DateTime(datOut.Substring(10, 12))
            For i As Integer = 0 To SensorCmdCount - 1
                If m_SDMMailBump(i).Yes = True Then m_SDMMailBump(i).ResultTime = recDateTime
            Next
            ' mDates(0) and GasBase.LunchBreak change only after a successful send and parse.
            mDates(0) = recDateTime
            GasBase.LunchBreak = 1
            Return 0

        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function
#End Region

#Region " Calibrate complete is checked by W7 command "
    ''' <summary>
    ''' Sends the caller's command with C and no data. Send result 0 means complete. Both the raw
    ''' result and the flag are kept in m_Complete, so callers can inspect the exact code.
    ''' </summary>
    Public Overrides Function CheckComplete(ByVal cmd As String) As Boolean
        Try
            m_CommTimeOut = g_Setting.TimeOutA
            Dim arg As String = "C"
            Dim datIn, datOut As String
            datIn = ""
            datOut = ""
            Dim ret As Integer = MakeCmdStrAndSendCmdStr(cmd, arg, datIn, ChrW(4), datOut, 10, "02")
            m_Complete.Ret = ret
            If ret = 0 Then
                m_Complete.Complete = True
            Else : m_Complete.Complete = False
            End If
            Return m_Complete.Complete
        Catch ex As Exception
        End Try
        Return True
    End Function
#End Region

#Region " Download "
    ''' <summary>
    ''' Builds the path
    ''' "&lt;StartupDirectory&gt;\log\&lt;ValideName(SerialNo)&gt;_&lt;Model&gt;.DAT" and hands it
    ''' to the overload.
    ''' </summary>
    Friend Overrides Function DownloadLogs() As Integer
        Dim filename As String = StartupDirectory & "\log\" & ValideName(SerialNo) & "_" & Model & ".DAT"
        DownloadLogs(filename)
    End Function
    ''' <summary>
    ''' Logs the start, dumps flash memory into filename, marks the device Busy with cradle polling
    ''' on, then parses the file with ReadLog. Finally it returns to Standby, sets both cradle LEDs
    ''' orange and refreshes the NCI cache.
    ''' </summary>
    Friend Overloads Function DownloadLogs(ByVal filename As String) As Integer
        Dim msg As String
        Try
            msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message548"), Trim(SerialNo), "", "")  '548:Collect the data from the {0}(S/N)'s internal memory
            g_MainForm.WriteLogList(1, msg)
            ' Downloaded is raised before the dump and lowered again only when FlashMemoryDumpRead
            ' fails, in which case the method returns before ReadLog.
            Downloaded = True

            Dim ret As Integer = FlashMemoryDumpRead(filename)
            If ret <> 0 Then
                Downloaded = False
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Trim(SerialNo), "", "")
                g_MainForm.WriteLogList(1, msg)
                Return ret
            End If

            Status = EnumStatus.Busy
            Cradle.EnablePolling = True
        Catch ex As Exception
        End Try
        ' ReadLog parses the file just written by FlashMemoryDumpRead.
        ReadLog(filename)
        Try
            Status = EnumStatus.Standby
            g_MainForm.RefreshDeviceList()
            ' A failed LED write is only logged with the cradle's port, and the remaining steps
            ' still run.
            Dim ret As Integer = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
            If ret <> 0 Then
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, msg)
            End If
            ret = Cradle.CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
            If ret <> 0 Then
                msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), Cradle.CommPort, "", "")
                g_MainForm.WriteLogList(1, msg)
            End If

            ' NCIstatusRead runs only when ClearNCIRead succeeded, so a -3 from ClearNCIRead
            ' leaves NCIstatus at its previous value.
            ret = ClearNCIRead()
            If ret = 0 Then NCIstatusRead()

            ' Restarts the auto-power-off countdown from now by the configured waiting time.
            AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Function
#End Region
End Class
