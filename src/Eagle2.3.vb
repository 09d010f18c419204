' Reads and writes device settings over a text command protocol: language, IR auto-range, long
' names, user and predefined conversion entries, gas ratios and conversion count. Every method
' follows the same path. It sets m_CommTimeOut, builds a two-letter command, an R or W action and
' a data string, then calls MakeCmdStrAndSendCmdStr, which fills rec_dat with a reply whose
' payload starts at index 10. The results are parsed into the matching m_*.Read fields. Each read
' sets a flag such as m_invalidFF, m_invalidFL, m_invalidLO or NAK_G1, and the matching write
' checks it to return 0 without sending, so a read must come first for that skip to take effect.
' Any exception is logged and turned into -9.
Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "G1,LN and LB (2010/11/01)"
    ''' <summary>
    ''' Sends the language number as the UJ write payload, relying on implicit Integer-to-String
    ''' conversion, and retries until the device echoes it back.
    ''' </summary>
    Public Overrides Function LanguageWrite(ByVal language As Integer) As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim reSendCnt As Integer

        Try
            ' Every command here uses TimeOutA; it is set before each exchange because
            ' m_CommTimeOut is shared by all calls.
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "UJ"
            tran_action = "W"
            tran_dat = language

            rec_dat = ""
            reSendCnt = 1

            ' The retry loop shared by the echoed writes sends once, then resends while the echo
            ' differs. reSendCnt starts at 1 and is checked after a mismatch, so MaxRetry = 3
            ' allows sends 1 to 4 and returns -5 after the fourth mismatch.
            Do
                res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
                If res <> 0 Then
                    Return res
                End If

                ' The echo sits right after the 10-character header. A reply shorter than 10 +
                ' tran_dat.Length makes Substring throw, which ends in -9 rather than a retry.
                If tran_dat = rec_dat.Substring(10, tran_dat.Length) Then
                    Exit Do
                End If

                If reSendCnt > CInt(mdlCalibrationStation.g_Setting.MaxRetry) Then
                    Return -5
                End If
                reSendCnt += 1
            Loop
            ' Only the first echoed character is kept as the language read-back.
            m_language.Read = rec_dat.Substring(10, 1)

            LanguageWrite = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Parses the FF reply in one of two layouts chosen by reply length. Sensor types 4 and 5
    ''' decide which fields each channel fills.
    ''' </summary>
    Public Overrides Function IRAutoRangeRead() As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim i As Integer
        Dim temp As String


        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "FF"
            tran_action = "R"
            tran_dat = ""

            rec_dat = ""

            res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
            If res <> 0 Then
                Return res
            End If

            ' The long layout has AutoRange at index 10, then three 14-character channel blocks
            ' starting at 12, 26 and 40. This branch leaves m_invalidFF False so IRAutoRangeWrite
            ' may send.
            If rec_dat.Length > 16 Then
                m_IRAutoRange.Read.AutoRange = rec_dat.Substring(10, 1)
                ' The three single-iteration loops are identical apart from i. Channel i maps to
                ' sensor slot 4 + i - 1, so slots 4, 5 and 6 are checked.
                For i = 1 To 1
                    If m_SensorType.Read.Type(4 + i - 1) = 4 Then
                        ' The block's first character is the sub auto-range digit. For i = 2 the
                        ' block starts at 12 + 14 = 26.
                        temp = rec_dat.Substring(12 + ((i - 1) * 14), 1).Trim
                        m_IRAutoRange.Read.SubAutoRange(i - 1) = CInt(temp)

                        ' The hex digit at block offset 12 (index 38 for i = 2) goes to
                        ' BitUnitPoint twice. Selector 0 is stored as IR_HiPoint, and selector 1
                        ' is fed through StrUnitCode for IR_HiUnit. IR_HiPoint must be set here
                        ' because the next two conversions take it as their point argument.
                        temp = rec_dat.Substring(12 + ((i - 1) * 14) + 12, 1).Trim
                        m_IRAutoRange.Read.IR_HiPoint(i - 1) = g_ClsOther.BitUnitPoint("&H" & temp, 0)
                        m_IRAutoRange.Read.IR_HiUnit(i - 1) = g_ClsOther.StrUnitCode(g_ClsOther.BitUnitPoint("&H" & temp, 1))

                        ' Four hex digits at block offset 2 (28 to 31 for i = 2) are scaled with
                        ' the channel's IR_HiPoint into changeDenst.
                        temp = rec_dat.Substring(12 + ((i - 1) * 14) + 2, 4).Trim
                        m_IRAutoRange.Read.changeDenst(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & temp, m_IRAutoRange.Read.IR_HiPoint(i - 1))
                        ' Four hex digits at block offset 7 (33 to 36 for i = 2) become
                        ' IR_HiFullScale, scaled the same way.
                        temp = rec_dat.Substring(12 + ((i - 1) * 14) + 7, 4).Trim
                        m_IRAutoRange.Read.IR_HiFullScale(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & temp, m_IRAutoRange.Read.IR_HiPoint(i - 1))

                    ElseIf m_SensorType.Read.Type(4 + i - 1) = 5 Then
                        ' A type-5 sensor uses only the block's first character, as PIDLowRange.
                        ' The other block fields are ignored.
                        temp = rec_dat.Substring(12 + ((i - 1) * 14), 1).Trim
                        m_IRAutoRange.Read.PIDLowRange(i - 1) = CInt(temp)
                    End If
                Next
                For i = 2 To 2
                    If m_SensorType.Read.Type(4 + i - 1) = 4 Then
                        temp = rec_dat.Substring(12 + ((i - 1) * 14), 1).Trim
                        m_IRAutoRange.Read.SubAutoRange(i - 1) = CInt(temp)
                        temp = rec_dat.Substring(12 + ((i - 1) * 14) + 12, 1).Trim
                        m_IRAutoRange.Read.IR_HiPoint(i - 1) = g_ClsOther.BitUnitPoint("&H" & temp, 0)
                        m_IRAutoRange.Read.IR_HiUnit(i - 1) = g_ClsOther.StrUnitCode(g_ClsOther.BitUnitPoint("&H" & temp, 1))
                        temp = rec_dat.Substring(12 + ((i - 1) * 14) + 2, 4).Trim
                        m_IRAutoRange.Read.changeDenst(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & temp, m_IRAutoRange.Read.IR_HiPoint(i - 1))
                        temp = rec_dat.Substring(12 + ((i - 1) * 14) + 7, 4).Trim
                        m_IRAutoRange.Read.IR_HiFullScale(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & temp, m_IRAutoRange.Read.IR_HiPoint(i - 1))

                    ElseIf m_SensorType.Read.Type(4 + i - 1) = 5 Then
                        temp = rec_dat.Substring(12 + ((i - 1) * 14), 1).Trim
                        m_IRAutoRange.Read.PIDLowRange(i - 1) = CInt(temp)
                    End If
                Next
                For i = 3 To 3
                    If m_SensorType.Read.Type(4 + i - 1) = 4 Then
                        temp = rec_dat.Substring(12 + ((i - 1) * 14), 1).Trim
                        m_IRAutoRange.Read.SubAutoRange(i - 1) = CInt(temp)
                        temp = rec_dat.Substring(12 + ((i - 1) * 14) + 12, 1).Trim
                        m_IRAutoRange.Read.IR_HiPoint(i - 1) = g_ClsOther.BitUnitPoint("&H" & temp, 0)
                        m_IRAutoRange.Read.IR_HiUnit(i - 1) = g_ClsOther.StrUnitCode(g_ClsOther.BitUnitPoint("&H" & temp, 1))
                        temp = rec_dat.Substring(12 + ((i - 1) * 14) + 2, 4).Trim
                        m_IRAutoRange.Read.changeDenst(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & temp, m_IRAutoRange.Read.IR_HiPoint(i - 1))
                        temp = rec_dat.Substring(12 + ((i - 1) * 14) + 7, 4).Trim
                        m_IRAutoRange.Read.IR_HiFullScale(i - 1) = g_ClsOther.CheckToGasValuePoint("&H" & temp, m_IRAutoRange.Read.IR_HiPoint(i - 1))
                    ElseIf m_SensorType.Read.Type(4 + i - 1) = 5 Then
                        temp = rec_dat.Substring(12 + ((i - 1) * 14), 1).Trim
                        m_IRAutoRange.Read.PIDLowRange(i - 1) = CInt(temp)
                    End If
                Next
                m_invalidFF = False
            Else
                ' The short layout holds single characters at 10, 12, 14 and 16, with no point,
                ' unit or scale data.
                m_IRAutoRange.Read.AutoRange = rec_dat.Substring(10, 1)
                temp = rec_dat.Substring(12, 1).Trim
                If m_SensorType.Read.Type(4) = 4 Then
                    m_IRAutoRange.Read.SubAutoRange(0) = CInt(temp)
                ElseIf m_SensorType.Read.Type(0) = 5 Then
                    m_IRAutoRange.Read.PIDLowRange(0) = temp
                End If

                temp = rec_dat.Substring(14, 1).Trim
                If m_SensorType.Read.Type(5) = 4 Then
                    m_IRAutoRange.Read.SubAutoRange(1) = CInt(temp)
                ElseIf m_SensorType.Read.Type(1) = 5 Then
                    m_IRAutoRange.Read.PIDLowRange(1) = CInt(temp)
                End If

                temp = rec_dat.Substring(16, 1).Trim
                If m_SensorType.Read.Type(6) = 4 Then
                    m_IRAutoRange.Read.SubAutoRange(2) = CInt(temp)
                ElseIf m_SensorType.Read.Type(2) = 5 Then
                    m_IRAutoRange.Read.PIDLowRange(2) = CInt(temp)
                End If


                ' A short reply marks FF as unsupported for writing, so IRAutoRangeWrite returns 0
                ' without sending.
                m_invalidFF = True
            End If

            IRAutoRangeRead = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function


    ''' <summary>
    ''' Writes the auto-range flag and three sub-range values, then parses the echo back into
    ''' m_IRAutoRange.Read.
    ''' </summary>
    Public Overrides Function IRAutoRangeWrite(ByVal dat As Integer, ByVal Subdat() As Integer) As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim reSendCnt As Integer
        Dim temp As String

        Try
            ' Skips when the last IRAutoRangeRead saw the short layout. Success is reported
            ' without any traffic.
            If m_invalidFF Then Return 0

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "FF"
            tran_action = "W"
            ' For example, dat = 1 and Subdat = {0, 2, 1} give "1,0,2,1". Subdat needs at least
            ' three entries.
            tran_dat = dat & "," & Subdat(0) & "," & Subdat(1) & "," & Subdat(2)

            rec_dat = ""
            reSendCnt = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
                If res <> 0 Then
                    Return res
                End If

                If tran_dat = rec_dat.Substring(10, tran_dat.Length) Then
                    Exit Do
                End If

                If reSendCnt > CInt(mdlCalibrationStation.g_Setting.MaxRetry) Then
                    Return -5
                End If
                reSendCnt += 1
            Loop

            ' The offsets 10, 12, 14 and 16 match the echo only when each value is one character,
            ' as in the example above.
            m_IRAutoRange.Read.AutoRange = rec_dat.Substring(10, 1)

            temp = rec_dat.Substring(12, 1).Trim
            ' Unlike IRAutoRangeRead, this parse checks sensor slots 0 to 2 for types 4 and 5.
            If m_SensorType.Read.Type(0) = 4 Then
                m_IRAutoRange.Read.SubAutoRange(0) = CInt(temp)
            ElseIf m_SensorType.Read.Type(0) = 5 Then
                m_IRAutoRange.Read.PIDLowRange(0) = CInt(temp)
            End If

            temp = rec_dat.Substring(14, 1).Trim
            If m_SensorType.Read.Type(1) = 4 Then
                m_IRAutoRange.Read.SubAutoRange(1) = CInt(temp)
            ElseIf m_SensorType.Read.Type(1) = 5 Then
                m_IRAutoRange.Read.PIDLowRange(1) = CInt(temp)
            End If

            temp = rec_dat.Substring(16, 1).Trim
            If m_SensorType.Read.Type(2) = 4 Then
                m_IRAutoRange.Read.SubAutoRange(2) = CInt(temp)
            ElseIf m_SensorType.Read.Type(2) = 5 Then
                m_IRAutoRange.Read.PIDLowRange(2) = CInt(temp)
            End If

            IRAutoRangeWrite = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the long name of entry typ with G1. The entry index is sent as its decimal text.
    ''' </summary>
    Public Overrides Function LongNameRead(ByVal typ As Integer) As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim eagle2ret() As String
        Dim rec_datSplit As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "G1"
            tran_action = "R"
            tran_dat = typ

            rec_dat = ""

            res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
            If res <> 0 Then
                ' Result -3 is treated as "command unsupported". NAK_G1 and m_invalidG1 are set
                ' and 0 is returned, so callers see success and LongNameWrite later skips.
                If res = -3 Then
                    NAK_G1 = True
                    m_invalidG1 = True
                    Return 0
                Else
                    Return res
                End If
            Else
                ' The 10-character header and the last four characters are removed, then the rest
                ' is split on commas.
                rec_datSplit = rec_dat.Substring(10)
                rec_datSplit = Microsoft.VisualBasic.Left(rec_datSplit, Len(rec_datSplit) - 4)
                eagle2ret = Split(rec_datSplit, ",")
                m_invalidG1 = False
                ' Field 0 is not stored. Field 1 becomes the name. A reply without a comma gives a
                ' one-element array, so the index throws and the method returns -9.
                m_LongName.Read.Data(typ) = eagle2ret(1)
            End If

            LongNameRead = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes a long name for entry typ and stores the echoed 20-character name.
    ''' </summary>
    Public Overrides Function LongNameWrite(ByVal typ As Integer, ByVal dat As String) As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim reSendCnt As Integer

        Try
            ' The empty Then branch means: proceed only if G1 was never NAKed and typ 5 is not
            ' flagged invalid. Otherwise return 0 without sending.
            If NAK_G1 = False AndAlso Not (m_invalidG1 And typ = 5) Then
            Else
                Return 0
            End If

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "G1"
            tran_action = "W"
            ' The name is right-padded with spaces to 20, so "CH4" with typ = 2 becomes "2,CH4"
            ' plus 17 spaces, 22 characters in all. PadRight leaves a name longer than 20
            ' unchanged.
            tran_dat = typ & "," & dat.PadRight(20, CChar(" "))

            rec_dat = ""
            reSendCnt = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
                If res <> 0 Then
                    Return res
                End If

                If tran_dat = rec_dat.Substring(10, tran_dat.Length) Then
                    Exit Do
                End If

                If reSendCnt > CInt(mdlCalibrationStation.g_Setting.MaxRetry) Then
                    Return -5
                End If
                reSendCnt += 1
            Loop

            ' Offset 12 is 10 plus one typ digit plus the comma, so this slice is the name only
            ' when typ is a single digit.
            m_LongName.Read.Data(typ) = rec_dat.Substring(12, 20)

            LongNameWrite = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads user conversion entry No with LO. The number is sent as unpadded hex, so 10 gives "A"
    ''' and 16 gives "10".
    ''' </summary>
    Public Overrides Function UserConvRead(ByVal No As Integer) As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim eagle2ret() As String
        Dim rec_datSplit As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "LO"
            tran_action = "R"
            tran_dat = Hex(No)

            rec_dat = ""

            res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
            If res <> 0 Then
                Return res
            End If

            rec_datSplit = rec_dat.Substring(10)
            ' The same framing as LongNameRead applies: drop the header and the last four
            ' characters, split on commas, and treat field 0 as the echoed number.
            rec_datSplit = Microsoft.VisualBasic.Left(rec_datSplit, Len(rec_datSplit) - 4)
            eagle2ret = Split(rec_datSplit, ",")
            m_UserConv.Read(No).Lname = eagle2ret(1)    '20文字
            m_UserConv.Read(No).Sname = eagle2ret(2)
            ' Field 3 is a hex code scaled with point argument 2 into the factor. At least four
            ' fields must be present or the indexing throws.
            m_UserConv.Read(No).factor = g_ClsOther.CheckToGasValuePoint("&H" & eagle2ret(3), 2)
            ' The factor field being exactly four characters is the only test for LO write
            ' support. Any other length sets m_invalidLO so that UserConvWrite skips.
            If Len(eagle2ret(3)) = 4 Then
                m_invalidLO = False
            Else
                m_invalidLO = True
            End If
            UserConvRead = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes a user conversion entry and reloads m_UserConv.Read(No) from fixed offsets in the
    ''' echo.
    ''' </summary>
    Public Overrides Function UserConvWrite(ByVal No As Integer, ByVal lname As String, ByVal sname As String, ByVal factor As Single) As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim reSendCnt As Integer
        Dim FactorTemp As String
        Dim block As String

        Try
            ' Returns 0 without sending when the last UserConvRead found the LO format unusable.
            If m_invalidLO = False Then
            Else
                Return 0
            End If

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "LO"
            tran_action = "W"
            tran_dat = ""
            block = ""
            block = ","
            tran_dat = tran_dat & Hex(No)
            ' Long and short names are left-padded with spaces to 20 and 3 characters, so they are
            ' right-aligned in their fields.
            tran_dat = tran_dat & block & lname.PadLeft(20)
            tran_dat = tran_dat & block & sname.PadLeft(3)
            ' The factor is formatted with two decimal places, then zero-padded on the left to
            ' four characters. With one hex digit for No, the payload is 1+1+20+1+3+1+4 = 31
            ' characters.
            FactorTemp = g_ClsOther.GasValueAtFormatSendPoint(factor, 2)
            tran_dat = tran_dat & block & FactorTemp.PadLeft(4, CChar("0"))

            rec_dat = ""
            reSendCnt = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
                If res <> 0 Then
                    Return res
                End If

                If tran_dat = rec_dat.Substring(10, tran_dat.Length) Then
                    Exit Do
                End If

                If reSendCnt > CInt(mdlCalibrationStation.g_Setting.MaxRetry) Then
                    Return -5
                End If
                reSendCnt += 1
            Loop

            ' The offsets assume Hex(No) is a single digit (No below 16). The long name is at 12
            ' to 31, the short name at 33 to 35 and the factor at 37 to 40, with commas at 32 and
            ' 36.
            m_UserConv.Read(No).Lname = rec_dat.Substring(12, 20)   'Long Name            :20文字
            m_UserConv.Read(No).Sname = rec_dat.Substring(33, 3)    'Short Name           :3文字
            m_UserConv.Read(No).factor = g_ClsOther.CheckToGasValuePoint("&H" & rec_dat.Substring(37, 4), 2)   'Factor :4つ

            UserConvWrite = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads gas ratios with FL. Reply length decides whether four or two values are present.
    ''' </summary>
    Public Overrides Function GasRatioRead() As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim i As Integer
        Dim temp As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "FL"
            tran_action = "R"
            tran_dat = ""

            rec_dat = ""

            res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
            If res <> 0 Then
                Return res
            End If

            ' The test is equivalent to a reply of at least 33 characters. The four 4-digit hex
            ' fields then sit at 10, 15, 20 and 25, a stride of 4 digits plus a comma.
            If rec_dat.Length - 14 >= 19 Then
                For i = 1 To 4
                    temp = rec_dat.Substring(10 + ((i - 1) * 5), 4)
                    m_Ratio.Read.Data(i - 1) = g_ClsOther.code2ppm("&H" & temp)
                Next
                m_invalidFL = False
            Else
                ' A shorter reply supplies only two ratios, and slots 2 and 3 keep their earlier
                ' values. m_invalidFL then blocks GasRatioWrite.
                For i = 1 To 2
                    temp = rec_dat.Substring(10 + ((i - 1) * 5), 4)
                    m_Ratio.Read.Data(i - 1) = g_ClsOther.code2ppm("&H" & temp)
                Next
                m_invalidFL = True
            End If


            GasRatioRead = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Sends four sensor values as comma-separated 4-digit hex and stores the echoed ratios.
    ''' sensorValue needs at least four entries.
    ''' </summary>
    Public Overrides Function GasRatioWrite(ByVal sensorValue() As Integer) As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim i As Integer
        Dim h As String
        Dim block As String
        Dim reSendCnt As Integer

        Try
            ' Writing happens only after a GasRatioRead that saw the four-value reply.
            If m_invalidFL = False Then
            Else
                Return 0
            End If

            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "FL"
            tran_action = "W"
            tran_dat = ""
            rec_dat = ""
            block = ""

            ' block is empty on the first pass, so the payload has no leading comma. It takes the
            ' form "hhhh,hhhh,hhhh,hhhh", 19 characters.
            For i = 0 To 3
                tran_dat = tran_dat + block + g_ClsOther.Hex4format(sensorValue(i))
                block = ","
            Next

            reSendCnt = 1

            Do
                res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
                If res <> 0 Then
                    Return res
                End If

                If tran_dat = rec_dat.Substring(10, tran_dat.Length) Then
                    Exit Do
                End If

                If reSendCnt > CInt(mdlCalibrationStation.g_Setting.MaxRetry) Then
                    Return -5
                End If
                reSendCnt += 1
            Loop

            ' The echo uses the same offsets as the long FL read, and each code is converted by
            ' code2ppm.
            For i = 1 To 4
                h = rec_dat.Substring(10 + ((i - 1) * 5), 4)
                m_Ratio.Read.Data(i - 1) = g_ClsOther.code2ppm("&H" & h)
            Next

            GasRatioWrite = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads the conversion count with LN as two hex digits.
    ''' </summary>
    Public Overrides Function ConvCntRead() As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer

        Try
            ' Cleared first, so any failure leaves a count of 0 rather than the previous value.
            m_ConvCnt.Read = 0
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "LN"
            tran_action = "R"
            tran_dat = ""

            rec_dat = ""

            res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
            If res <> 0 Then
                Return res
            End If
            ' For example, "0C" at index 10 gives 12.
            m_ConvCnt.Read = CInt("&H" & rec_dat.Substring(10, 2))
            ConvCntRead = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Writes the conversion count with one send. There is no echo comparison or retry, and the
    ''' device's returned count is stored.
    ''' </summary>
    Public Overrides Function ConvCntWrite(ByVal cnt As Integer) As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "LN"
            tran_action = "W"
            ' The value is zero-padded to two hex digits, so 5 gives "05" and 26 gives "1A".
            ' Values above 255 produce more than two digits.
            tran_dat = Hex(cnt).PadLeft(2, CChar("0"))

            rec_dat = ""

            ' A nonzero result is returned unchanged, and m_ConvCnt.Read is left as it was.
            res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
            If res <> 0 Then
                Return res
            End If
            m_ConvCnt.Read = CInt("&H" & rec_dat.Substring(10, 2))
            ConvCntWrite = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

    ''' <summary>
    ''' Reads predefined conversion entry No with LB. The number is sent as two hex digits, so 3
    ''' gives "03".
    ''' </summary>
    Public Overrides Function PreDefConvRead(ByVal No As Integer) As Integer
        Dim cmd As String
        Dim tran_action As String
        Dim tran_dat As String
        Dim rec_dat As String
        Dim res As Integer
        Dim eagle2ret() As String
        Dim rec_datSplit As String

        Try
            m_CommTimeOut = mdlCalibrationStation.g_Setting.TimeOutA

            cmd = "LB"
            tran_action = "R"
            tran_dat = Hex(No).PadLeft(2, CChar("0"))

            rec_dat = ""

            res = MakeCmdStrAndSendCmdStr(cmd, tran_action, tran_dat, sEOT, rec_dat, 10)
            If res <> 0 Then
                ' As in LongNameRead, -3 sets NAK_LB and m_invalidLB and returns 0 instead of an
                ' error.
                If res = -3 Then
                    NAK_LB = True
                    m_invalidLB = True
                    Return 0
                Else
                    Return res
                End If
            Else
                rec_datSplit = rec_dat.Substring(10)
                rec_datSplit = Microsoft.VisualBasic.Left(rec_datSplit, Len(rec_datSplit) - 4)
                eagle2ret = Split(rec_datSplit, ",")
                ' Parsed the same way as UserConvRead: field 1 is the long name, field 2 the short
                ' name and field 3 the hex factor with point argument 2.
                m_PreDefConv.Read(No).Lname = eagle2ret(1)    '20文字
                m_PreDefConv.Read(No).Sname = eagle2ret(2)
                m_PreDefConv.Read(No).factor = g_ClsOther.CheckToGasValuePoint("&H" & eagle2ret(3), 2)
                ' A four-character factor field clears m_invalidLB, and any other length sets it.
                If Len(eagle2ret(3)) = 4 Then
                    m_invalidLB = False
                Else
                    m_invalidLB = True
                End If
            End If

            PreDefConvRead = 0
        Catch ex As Exception
            mdlCalibrationStation.g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            Return -9
        End Try
    End Function

#End Region
End Class
