Imports DockingE2.General

Partial Public Class EAGLE2
    Inherits BaseDevice

    ''' <summary>
    ''' Returns 0 when the scan finishes and -9 after logging and rolling back on an exception; the
    ''' Finally block closes the dump file on both paths.
    ''' </summary>
    Private Function IntervalTrendFileRead(ByVal id As Integer, ByVal logOleDB As OleDbCon, ByVal fpath As String) As Integer
        Dim FileHandle As Integer
        Dim Ptr As Long
        Dim EndPtr As Long
        Dim EndLimit As Long
        Dim vData() As Byte
        Dim NewEndSt As Long
        Dim DeviceSt As Integer
        Dim i As Integer
        Dim BlankPtr As Long
        Dim DBCnt As Integer

        Dim tmp As Integer
        Dim HdrOK As Boolean
        Dim DaData As Integer
        Dim savfile As String
        Dim savH As Integer

        Dim tmpFirst As Boolean


        Try
            ' getAdderss fills Ptr, EndPtr and DeviceSt from the file; a Ptr of -1 ends the call
            ' before any transaction or file is opened.
            Call getAdderss(fpath, Ptr, EndPtr, DeviceSt)

            If Ptr = -1 Then
                Return False
            End If

            'Begin Transaction
            logOleDB.Begin()


            ' The transaction begun just above stays open across the whole scan, so every packet
            ' from this file is committed or rolled back together.
            FileHandle = FreeFile()
            'Open file by using FileOpen function.  
            FileOpen(FileHandle,   'Specifies file number
                fpath, OpenMode.Binary, OpenAccess.Read)


            ' The sector size as an Integer is the block length for getFlashDump and is passed on
            ' to NextOne for each later block.
            tmp = CInt(IntervalSectorSz)

            ' Rounds the start address down to a sector boundary; with a sector size of 4096 and
            ' Ptr 10000, Fix(2.44) is 2, so reading starts at 8192.
            NewEndSt = Fix(Ptr / IntervalSectorSz) * IntervalSectorSz
            ' The limit reaches to the last byte of the sector that starts at EndPtr, so the scan
            ' stops only once NewEndSt has moved past that sector.
            EndLimit = EndPtr + IntervalSectorSz - 1
            i = 0

            vData = getFlashDump(FileHandle, NewEndSt, tmp)

            ' True means no packet is waiting to be inserted; it turns False once SetHeader has
            ' filled a new packet.
            tmpFirst = True

            Do

                ' A record starts with two 238 bytes, and the byte at offset 4 from the marker
                ' gives its type; any other byte is stepped over one at a time.
                If vData(i) = 238 And vData(i + 1) = 238 Then
                    Select Case vData(i + 4)
                        ' Type 0 or 64 starts a packet; DaData keeps that type so that only
                        ' packets begun by type 0 have data records read below.
                        Case 0, 64
                            '>start one packet
                            DaData = vData(i + 4)

                            '>insert last packet
                            If tmpFirst = False Then
                                ' The previous packet is inserted before the buffer is cleared, so
                                ' each packet reaches the database exactly once.
                                Call InsertInterval(logOleDB) '>insert last packet
                                tmpFirst = True
                            End If

                            '>clear new packet
                            ClearIntervalBuffer()

                            ' The packet is now pending and will be inserted when the next header
                            ' arrives or after the loop ends.
                            Call SetHeader(vData, i, logOleDB, 0)
                            tmpFirst = False

                            HdrOK = True

                        ' Trailer types are decoded only straight after a header; without one, the
                        ' scan moves on by one byte. In both cases HdrOK is reset, so a second
                        ' trailer is ignored.
                        Case 32, 33, 34, 35, 36, 37

                            If HdrOK = True Then
                                Call SetTrailer(vData, i, logOleDB)
                            Else
                                i = i + 1
                            End If
                            HdrOK = False

                        ' Same handling as the trailer types above, for the codes offset by 64.
                        Case 96, 97, 98, 99, 100, 101

                            If HdrOK = True Then
                                Call SetTrailer(vData, i, logOleDB)
                            Else
                                i = i + 1
                            End If
                            HdrOK = False

                            '>if next record is a BaseInfo header
                        Case Else
                            '>if we have a header and is not a validate header
                            If HdrOK = True And DaData = 0 Then
                                ' Builds the same trend folder path that GetHeader creates, from
                                ' Me.GasBase, and names the file after the record.
                                savfile = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(Me.GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(Me.GasBase.FolderID) & "\" & Me.GasBase.Names & ".Dat"
                                savH = FreeFile()
                                FileOpen(savH, savfile, OpenMode.Binary, OpenAccess.Write)

                                ' Skips the two marker bytes so that SetData starts on the record
                                ' body.
                                i = i + 2

                                ' Data records are read back to back until the next marker, which
                                ' belongs to the following record.
                                While Not (vData(i) = 238 And vData(i + 1) = 238)

                                    Call SetData(vData, i, logOleDB, savH)
                                    '>take outSetdata doesn't work
                                    If i <= UBound(vData) Then

                                        ' After SetData, a run of zero bytes is skipped, counting
                                        ' from BlankPtr.
                                        BlankPtr = i
                                        Do While (vData(i) = 0)
                                            i = i + 1
                                            If i > UBound(vData) Then Exit Do
                                        Loop

                                        ' A zero run whose length is not a multiple of 4 is partly
                                        ' data; for example, 6 zeros give 6 Mod 4 = 2.
                                        DBCnt = (i - BlankPtr) Mod 4

                                        If Not DBCnt = 0 Then
                                            '>向前
                                            If (Not (vData(i) = 238 And vData(i + 1) = 238)) Then
                                                ' Stepping back by DBCnt leaves i on a 4-byte
                                                ' boundary from BlankPtr, so the trailing zeros are
                                                ' read as part of the next data value. This happens
                                                ' unless a marker follows.
                                                i = i - DBCnt
                                            End If
                                        End If
                                    End If

                                    ' Once i has run past the block, NextOne moves on to the next
                                    ' block; a False result ends the data loop.
                                    If i > UBound(vData) Then
                                        If Not NextOne(DeviceSt, FileHandle, EndPtr, NewEndSt, i, tmp, vData) Then
                                            Exit While
                                        End If
                                    Else
                                        ' A 255 byte marks erased flash, so the rest of the block
                                        ' is abandoned for the next one.
                                        If vData(i) = &HFFUL Then
                                            Debug.Print("interval BLANK found")
                                            If Not NextOne(DeviceSt, FileHandle, EndPtr, NewEndSt, i, tmp, vData) Then
                                                Exit While
                                            End If
                                        End If
                                    End If
                                End While

                                ' The .Dat file is closed after each data run; the next data
                                ' record opens it again.
                                FileClose(savH)

                            Else
                                ' Data bytes that follow no header, or that follow a type-64
                                ' header, are stepped over one byte at a time.
                                i = i + 1
                            End If
                    End Select
                Else
                    i = i + 1
                End If


                '>这儿碰到Blank的时候，有一定几率不会little size
                'only consider for i = ubound
                '>推荐
                If i = UBound(vData) Then
                    ' Reaching the last index of the block triggers NextOne, which moves the scan
                    ' to the next sector.
                    If Not NextOne(DeviceSt, FileHandle, EndPtr, NewEndSt, i, tmp, vData) Then
                        Exit Do
                    End If
                ElseIf vData(i) = &HFFUL And i > 512 And i < UBound(vData) And NewEndSt > EndPtr Then
                    If vData(i + 1) = &HFFUL Then
                        If Not NextOne(DeviceSt, FileHandle, EndPtr, NewEndSt, i, tmp, vData) Then
                            Exit Do
                        End If
                    End If
                End If

                '>下面是正确的方案假如真是没有数据
                If NewEndSt > EndLimit Then
                    ' Stops once the block start has passed EndLimit, even if no blank bytes were
                    ' found.
                    Exit Do
                End If

            Loop Until False


            ' The last pending packet has no following header to flush it, so it is inserted here
            ' before the commit.
            If (tmpFirst = False) Then
                Call InsertInterval(logOleDB) '>insert last packet
                tmpFirst = True
            End If

            logOleDB.CommitSubTrans()
            Return 0

        Catch ex As Exception
            ' Logs the block address being read when the failure happened, before the message and
            ' stack trace.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, NewEndSt)
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)
            logOleDB.RollbackSubTrans()
            Return -9
        Finally
            FileClose(FileHandle)
        End Try
    End Function

    ''' <summary>
    ''' Decodes a header starting at the marker index st into tmpGasBase and tmpGasLists, then names
    ''' the record by typ; st is ByVal, so the caller's index does not move.
    ''' </summary>
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Boolean
        Dim DecPt As Integer
        Dim tmps As Integer
        Dim tmpRatio As Integer
        Dim tmpHr As String
        Dim tmpMn As String

        ' Two-byte values are big-endian: high byte times 256 plus low byte.
        tmpGasBase.LogNo = CLng(vData(st + 2)) * 256 + vData(st + 3)
        ' Text fields that are blank after Trim are replaced by dashes of the field's width: 16,
        ' 16 and 20.
        tmpGasBase.UserID = IIf(Trim(logStr(vData, st + 4 + 1, 16)) = "", "----------------", logStr(vData, st + 4 + 1, 16))
        tmpGasBase.StationID = IIf(Trim(logStr(vData, st + 20 + 1, 16)) = "", "----------------", logStr(vData, st + 20 + 1, 16))
        tmpGasBase.SerialNo = IIf(Trim(logStr(vData, st + 37 + 1, 20)) = "", "--------------------", logStr(vData, st + 37 + 1, 20))
        tmpGasBase.Interval = CLng(vData(st + 57 + 1)) * 256 + vData(st + 58 + 1)
        ' The fixed fields take 60 bytes; channel blocks of 26 bytes follow.
        st = st + 60
        Do
            ' The block's code byte gives the channel index 0 to 5, in three ranges of six. Only
            ' the first two ranges set Sampling, and any other code ends the list.
            Select Case vData(st)
                Case 2, 3, 4, 5, 6, 7
                    tmps = vData(st) - 2
                    tmpGasBase.Sampling = 0

                Case 66, 67, 68, 69, 70, 71
                    tmps = vData(st) - 66
                    tmpGasBase.Sampling = 1

                Case 34, 35, 36, 37, 38, 39
                    tmps = vData(st) - 34
                Case Else
                    Exit Do
            End Select

            tmpGasLists(tmps).Names = Trim(logStr(vData, st + 1, 10))
            DecPt = vData(st + 15)
            ' The low nibble of the format byte is the decimal point count, and the high nibble,
            ' rebuilt bit by bit, is the unit code; 33 gives 1 point and unit 2, ppm.
            tmpGasLists(tmps).Points = (DecPt And 1) + (DecPt And 2) + (DecPt And 4) + (DecPt And 8)
            DecPt = IIf((DecPt And 16) = 16, 1, 0) + IIf((DecPt And 32) = 32, 2, 0) + IIf((DecPt And 64) = 64, 4, 0) + IIf((DecPt And 128) = 128, 8, 0)
            Select Case DecPt
                Case 0
                    tmpGasLists(tmps).Units = "vol%"
                Case 1
                    tmpGasLists(tmps).Units = "%LEL"
                Case 2
                    tmpGasLists(tmps).Units = "ppm"
                Case 3
                    tmpGasLists(tmps).Units = "ppb"
                Case Else
                    tmpGasLists(tmps).Units = " "
            End Select

            ' Raw 16-bit values are scaled by 10^Points; bytes 3 and 232 give 1000, which is 100.0
            ' with 1 point.
            tmpGasLists(tmps).FullScale = CSng((CInt(vData(st + 11)) * 256 + vData(st + 12)) / (10 ^ tmpGasLists(tmps).Points))
            tmpGasLists(tmps).Digit = CSng((CInt(vData(st + 13)) * 256 + vData(st + 14)) / (10 ^ tmpGasLists(tmps).Points))

            'Warning - setpoint or alarm type
            If vData(st + 16) = 221 And vData(st + 17) = 221 Then
                ' The byte pairs 221, 254 and 255 are stored as the fixed codes -121, -118 and
                ' -101 instead of scaled values; the same mapping is used for Alarm, Stel and Twa.
                tmpGasLists(tmps).Warning = -121
            ElseIf vData(st + 16) = 254 And vData(st + 17) = 254 Then
                tmpGasLists(tmps).Warning = -118
            ElseIf vData(st + 16) = 255 And vData(st + 17) = 255 Then
                tmpGasLists(tmps).Warning = -101
            Else
                tmpGasLists(tmps).Warning = CSng((CInt(vData(st + 16)) * 256 + vData(st + 17)) / (10 ^ tmpGasLists(tmps).Points))
            End If

            'Alarm - setpoint or alarm type
            If vData(st + 18) = 221 And vData(st + 19) = 221 Then
                tmpGasLists(tmps).Alarm = -121
            ElseIf vData(st + 18) = 254 And vData(st + 19) = 254 Then
                tmpGasLists(tmps).Alarm = -118
            ElseIf vData(st + 18) = 255 And vData(st + 19) = 255 Then
                tmpGasLists(tmps).Alarm = -101
            Else
                tmpGasLists(tmps).Alarm = CSng((CInt(vData(st + 18)) * 256 + vData(st + 19)) / (10 ^ tmpGasLists(tmps).Points))
            End If

            'Stel
            If vData(st + 20) = 221 And vData(st + 21) = 221 Then
                tmpGasLists(tmps).Stel = -121
            ElseIf vData(st + 20) = 254 And vData(st + 21) = 254 Then
                tmpGasLists(tmps).Stel = -118
            ElseIf vData(st + 20) = 255 And vData(st + 21) = 255 Then
                tmpGasLists(tmps).Stel = -101
            Else
                tmpGasLists(tmps).Stel = CSng((CInt(vData(st + 20)) * 256 + vData(st + 21)) / (10 ^ tmpGasLists(tmps).Points))
            End If

            'Twa
            If vData(st + 22) = 221 And vData(st + 23) = 221 Then
                tmpGasLists(tmps).Twa = -121
            ElseIf vData(st + 22) = 254 And vData(st + 23) = 254 Then
                tmpGasLists(tmps).Twa = -118
            ElseIf vData(st + 22) = 255 And vData(st + 23) = 255 Then
                tmpGasLists(tmps).Twa = -101
            Else
                tmpGasLists(tmps).Twa = CSng((CInt(vData(st + 22)) * 256 + vData(st + 23)) / (10 ^ tmpGasLists(tmps).Points))
            End If

            If Not (vData(st + 24) = 221 And vData(st + 25) = 221) Then
                ' The ratio is converted through code2ppm before scaling, and only the 221 pair is
                ' treated as a code.
                tmpRatio = g_ClsOther.code2ppm(CInt(vData(st + 24)) * 256 + vData(st + 25))
                tmpGasLists(tmps).Ratio = CSng(tmpRatio / (10 ^ tmpGasLists(tmps).Points))
            Else
                tmpGasLists(tmps).Ratio = -121
            End If

            tmpGasLists(tmps).Enabled = True

            ' The loop ends when the next block starts with 8, 40 or 72, which introduces the
            ' range block.
            st = st + 26
        Loop Until vData(st) = 8 Or vData(st) = 40 Or vData(st) = 72 ' Chr(8)

        ' Also reached after an unknown channel code; the range block is read only when one of the
        ' three codes is present.
        If vData(st) = 8 Or vData(st) = 40 Or vData(st) = 72 Then
            st = st + 1
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                ' Six unscaled two-byte limits follow: LEL, ppm and vol, each low then high, with
                ' 221,221 stored as -121.
                tmpGasBase.LEL_lo = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_lo = -121
            End If
            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.LEL_hi = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_hi = -121
            End If

            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.ppm_lo = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_lo = -121
            End If
            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.ppm_hi = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_hi = -121
            End If

            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.vol_lo = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_lo = -121
            End If
            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.vol_hi = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_hi = -121
            End If

            st = st + 2
        End If

        ' After the range block, st is moved one byte further before the date is read by logDate.
        st = st + 1
        tmpGasBase.Dates = logDate(vData, st)

        ' The first two date bytes are zero-padded to two digits, so a 5 becomes "05".
        tmpMn = Right("0" & CStr(vData(st)), 2)
        tmpHr = Right("0" & CStr(vData(st + 1)), 2)

        st = st + 6
        ' After the six date bytes comes one LunchBreak byte, then optional 6-byte IR blocks coded
        ' 10 to 15.
        tmpGasBase.LunchBreak = vData(st)

        st = st + 1
        Do
            Select Case vData(st)
                Case 10, 11, 12, 13, 14, 15
                    tmps = vData(st) - 10
                    With tmpGasLists(tmps)
                        DecPt = vData(st + 5)
                        ' Same nibble split and unit table as the channel format byte, applied to
                        ' the IR high range.
                        .IR_Hi_Point = (DecPt And 1) + (DecPt And 2) + (DecPt And 4) + (DecPt And 8)
                        DecPt = IIf((DecPt And 16) = 16, 1, 0) + IIf((DecPt And 32) = 32, 2, 0) + IIf((DecPt And 64) = 64, 4, 0) + IIf((DecPt And 128) = 128, 8, 0)
                        Select Case DecPt
                            Case 0
                                .IR_Hi_Unit = "vol%"
                            Case 1
                                .IR_Hi_Unit = "%LEL"
                            Case 2
                                .IR_Hi_Unit = "ppm"
                            Case 3
                                .IR_Hi_Unit = "ppb"
                            Case Else
                                .IR_Hi_Unit = " "
                        End Select
                        .IR_Hi_FullScale = CSng((CLng(vData(st + 1)) * 256 + vData(st + 2)) / (10 ^ .IR_Hi_Point))
                        .IR_Hi_Chg = CSng((CLng(vData(st + 3)) * 256 + vData(st + 4)) / (10 ^ .IR_Hi_Point))

                    End With
                    st = st + 6
                Case Else
                    Exit Do
            End Select

        Loop

        If typ = 1 Then
            ' Type 1 names start with "al" and set Dcount to 720; type 0 names start with "iv".
            ' Both also use the day and time of Dates and the serial number.
            tmpGasBase.Dcount = 720
            tmpGasBase.Names = "al" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        ElseIf typ = 0 Then
            tmpGasBase.Names = "iv" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        Else
        End If

        If typ = 0 Or typ = 1 Then
            ' The folder ID puts the second date byte before the first, and SwitchRL turns it into
            ' a subfolder under the serial's trend directory.
            tmpGasBase.FolderID = tmpHr & "/" & tmpMn

            If Not IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID)) Then
                IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID))
            End If

        End If

        ' The only return is True; a short or malformed buffer raises an index exception instead.
        Return True

    End Function

End Class
