' Parses a binary log header from a byte buffer into a gas-base record and per-gas channel
' records, in two variants. GetHeader fills tmpGasBase and tmpGasLists and also reads a trailing
' run of six-byte IR records. SetHeader fills GasBase and GasLists, reads a TWA-type byte instead,
' and passes its advanced offset back through a ByRef argument. Both walk the buffer in the same
' order: a 60-byte fixed part, a run of 26-byte channel records ended by the first unknown tag
' byte, an optional 12-byte range block, a six-byte date, then trailing fields. For typ 0 or 1
' each builds a record name from the date and serial number and makes sure a per-serial trend
' folder exists on disk.
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class sereis03
    Inherits BaseDevice

#Region "讀取資料庫版本"
    ''' <summary>
    ''' Reads the header starting at offset st into tmpGasBase and tmpGasLists. Because st is ByVal,
    ''' the caller's offset does not move. With no Try block, a buffer shorter than the layout
    ''' walked here raises IndexOutOfRangeException to the caller; otherwise the result is always
    ''' True. typ 0 or 1 selects the name prefix and folder handling, and other values skip both.
    ''' </summary>
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Boolean
        Dim idx As Integer
        Dim Enb As Integer
        Dim ppm As Integer
        Dim nMin As String
        Dim nHour As String
        Dim vb6 As Byte
        Dim vb7 As Integer

        ' Two-byte values are big-endian: bytes &H01 and &H2C give 1*256+44 = 300. Bytes st, st+1,
        ' st+4 and st+37 are not read.
        tmpGasBase.LogNo = vData(st + 2) * 256 + vData(st + 3)
        ' A text field that trims to empty is stored as a run of dashes of its own width (16, 16
        ' or 20), so blank fields never reach the name or path as spaces.
        tmpGasBase.UserID = IIf(Trim$(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
        tmpGasBase.StationID = IIf(Trim$(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
        tmpGasBase.SerialNo = IIf(Trim$(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
        tmpGasBase.Interval = vData(st + 58) * 256 + vData(st + 59)

        ' The fixed part is 60 bytes, so st now points at the first channel tag.
        st = st + 60

        ' Each pass consumes one 26-byte channel record. The loop ends at the first byte that is
        ' not a known tag and leaves st on that byte for the range-block check below.
        While 1
            ' Each tag range maps to slots 0..5: 2..7, 66..71 and 34..39. For example, tag 67
            ' gives idx 1 with Sampling 1. Tags 34..39 leave Sampling as it was, so the last 2..7
            ' or 66..71 tag read decides Sampling for the whole header.
            Select Case vData(st)
                Case 2, 3, 4, 5, 6, 7
                    idx = vData(st) - 2
                    tmpGasBase.Sampling = 0
                Case 66, 67, 68, 69, 70, 71
                    idx = vData(st) - 66
                    tmpGasBase.Sampling = 1
                Case 34, 35, 36, 37, 38, 39
                    idx = vData(st) - 34
                Case Else
                    Exit While
            End Select

            ' Offsets within a record, counted from the tag: name is 10 bytes at +1, full scale at
            ' +11..12, digit at +13..14, format byte at +15, warning, alarm, STEL and TWA at
            ' +16..23, and ratio at +24..25.
            tmpGasLists(idx).Names = Trim$(logStr(vData, st + 1, 10)) : vb7 = vData(st + 15)
            ' The low nibble of the format byte is the decimal-point count and the high nibble
            ' selects the unit. For example, format byte &H21 gives Points 1 and unit code 2,
            ' which is ppm.
            tmpGasLists(idx).Points = (vb7 And 1) + (vb7 And 2) + (vb7 And 4) + (vb7 And 8)
            vb7 = IIf((vb7 And &H10) = &H10, 1, 0) + IIf((vb7 And &H20) = &H20, 2, 0) + IIf((vb7 And &H40) = &H40, 4, 0) + IIf((vb7 And &H80) = &H80, 8, 0)

            Select Case vb7
                Case 0 : tmpGasLists(idx).Units = "vol%"
                Case 1 : tmpGasLists(idx).Units = "%LEL"
                Case 2 : tmpGasLists(idx).Units = "ppm"
                Case 3 : tmpGasLists(idx).Units = "ppb"
                Case Else : tmpGasLists(idx).Units = " "
            End Select

            ' Points must be set first because raw counts are divided by 10^Points: bytes &H03 and
            ' &HE8 with Points 1 give 1000/10 = 100.
            tmpGasLists(idx).FullScale = (vData(st + 11) * 256 + vData(st + 12)) / 10 ^ tmpGasLists(idx).Points
            tmpGasLists(idx).Digit = (vData(st + 13) * 256 + vData(st + 14)) / 10 ^ tmpGasLists(idx).Points
            ' A threshold pair of two identical bytes &HDD, &HFE or &HFF stores the fixed code
            ' -121, -118 or -101 instead of a scaled value. Any other pair is scaled like the full
            ' scale. The same pattern repeats for Alarm, STEL and TWA.
            If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                tmpGasLists(idx).Warning = -121
            ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                tmpGasLists(idx).Warning = -118
            ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                tmpGasLists(idx).Warning = -101
            Else
                tmpGasLists(idx).Warning = (vData(st + 16) * 256 + vData(st + 17)) / 10 ^ tmpGasLists(idx).Points
            End If
            If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                tmpGasLists(idx).Alarm = -121
            ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                tmpGasLists(idx).Alarm = -118
            ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                tmpGasLists(idx).Alarm = -101
            Else
                tmpGasLists(idx).Alarm = (vData(st + 18) * 256 + vData(st + 19)) / 10 ^ tmpGasLists(idx).Points
            End If
            If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                tmpGasLists(idx).Stel = -121
            ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                tmpGasLists(idx).Stel = -118
            ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                tmpGasLists(idx).Stel = -101
            Else
                tmpGasLists(idx).Stel = (vData(st + 20) * 256 + vData(st + 21)) / 10 ^ tmpGasLists(idx).Points
            End If
            If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                tmpGasLists(idx).Twa = -121
            ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                tmpGasLists(idx).Twa = -118
            ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                tmpGasLists(idx).Twa = -101
            Else
                tmpGasLists(idx).Twa = (vData(st + 22) * 256 + vData(st + 23)) / 10 ^ tmpGasLists(idx).Points
            End If
            ' Ratio is computed only for %LEL channels, so Units must already be set. The raw word
            ' goes through code2ppm, is held in an Integer, and is then scaled by Points. Other
            ' units and the &HDD pair both give -121.
            If vData(st + 24) = &HDD And vData(st + 25) = &HDD Then
                tmpGasLists(idx).Ratio = -121
            Else
                If tmpGasLists(idx).Units = "%LEL" Then
                    ppm = g_ClsOther.code2ppm(vData(st + 24) * 256 + vData(st + 25))
                    tmpGasLists(idx).Ratio = ppm / 10 ^ tmpGasLists(idx).Points
                Else
                    tmpGasLists(idx).Ratio = -121
                End If
            End If
            ' A slot is marked enabled only when a record for it appears. Slots with no record
            ' keep whatever they held before this call.
            tmpGasLists(idx).Enabled = True

            st = st + 26
        End While

        ' Tags 8, &H28 and &H48 open an optional block of six unscaled big-endian words: LEL, ppm
        ' and vol, each low then high. A word of 221, 221 (the same as &HDD) stores -121. Without
        ' the tag these fields keep their previous values.
        If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
            st = st + 1
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.LEL_lo = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_lo = -121
            End If
            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.LEL_hi = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_hi = -121
            End If
            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.ppm_lo = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_lo = -121
            End If
            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.ppm_hi = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_hi = -121
            End If
            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.vol_lo = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_lo = -121
            End If
            st = st + 2
            If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                tmpGasBase.vol_hi = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_hi = -121
            End If

            st = st + 2
        End If

        ' Skips one byte before the date. This is the terminating tag when no range block was
        ' present, or the byte after vol_hi when one was.
        st = st + 1
        tmpGasBase.Dates = logDate(vData, st)

        ' The first two date bytes are zero-padded to two characters for the folder ID, so 8 and
        ' 30 become "08" and "30". Values of 100 or more keep only their last two digits.
        nHour = Right("0" & vData(st), 2)
        nMin = Right("0" & vData(st + 1), 2)

        ' The date spans six bytes, so st now points at the lunch-break byte.
        st = st + 6

        tmpGasBase.LunchBreak = vData(st)

        st = st + 1

        ' A second run of six-byte records, tags 10..15 mapping to slots 0..5, fills the IR
        ' high-range fields. It ends at the first other byte, and st is not used after it.
        While 1
            Select Case vData(st)
                Case 10, 11, 12, 13, 14, 15
                    idx = vData(st) - 10

                    ' Uses the same nibble split as the channel format byte, here at +5, with full
                    ' scale at +1..2 and change at +3..4, both scaled by IR_Hi_Point.
                    vb7 = vData(st + 5) : tmpGasLists(idx).IR_Hi_Point = (vb7 And 1) + (vb7 And 2) + (vb7 And 4) + (vb7 And 8)
                    vb7 = IIf((vb7 And &H10) = &H10, 1, 0) + IIf((vb7 And &H20) = &H20, 2, 0) + IIf((vb7 And &H40) = &H40, 4, 0) + IIf((vb7 And &H80) = &H80, 8, 0)

                    With tmpGasLists(idx)
                        Select Case vb7
                            Case 0 : .IR_Hi_Unit = "vol%"
                            Case 1 : .IR_Hi_Unit = "%LEL"
                            Case 2 : .IR_Hi_Unit = "ppm"
                            Case 3 : .IR_Hi_Unit = "ppb"
                            Case Else : .IR_Hi_Unit = " "
                        End Select

                        .IR_Hi_FullScale = (vData(st + 1) * 256 + vData(st + 2)) / 10 ^ .IR_Hi_Point
                        .IR_Hi_Chg = (vData(st + 3) * 256 + vData(st + 4)) / 10 ^ .IR_Hi_Point
                        st = st + 6
                    End With
                Case Else
                    Exit While
            End Select
        End While

        ' typ 1 fixes Dcount at 720 and uses prefix "al"; typ 0 uses "iv". The rest of the name is
        ' the date formatted as day, hour, minute and second, followed by the serial number passed
        ' through ValideName.
        If typ = 1 Then
            tmpGasBase.Dcount = 720
            tmpGasBase.Names = "al" & Format$(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim$(tmpGasBase.SerialNo))
        ElseIf typ = 0 Then
            tmpGasBase.Names = "iv" & Format$(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim$(tmpGasBase.SerialNo))
        Else
        End If

        ' The folder ID joins the two padded date bytes, for example "30/08". The trend directory
        ' under the data location is created only when it does not already exist, and
        ' CreateDirectory also builds any missing parent folders.
        If typ = 0 Or typ = 1 Then
            tmpGasBase.FolderID = nMin & "/" & nHour
            If Not System.IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID)) Then
                System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID))
            End If
        End If

        Return True

    End Function
    ''' <summary>
    ''' Performs the same walk as GetHeader but fills GasBase and GasLists. Because st is ByRef, the
    ''' caller sees the offset just past the TWA-type byte. On any exception the result is False,
    ''' and st and some fields may already be changed part-way through the header.
    ''' </summary>
    Public Function SetHeader(ByVal vData() As Byte, ByRef st As Integer, ByVal logOleDB As General.OleDbCon, ByVal typ As Integer) As Boolean

        Dim idx As Integer
        Dim Enb As Integer
        Dim ppm As Integer
        Dim nMin As String
        Dim nHour As String
        Dim vb6 As Byte
        Dim vb7 As Integer

        Try
            GasBase.LogNo = vData(st + 2) * 256 + vData(st + 3)
            GasBase.UserID = IIf(Trim$(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
            GasBase.StationID = IIf(Trim$(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
            GasBase.SerialNo = IIf(Trim$(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
            GasBase.Interval = vData(st + 58) * 256 + vData(st + 59)

            st = st + 60

            ' Only tags 2, 66..71 and 34 are accepted here, so slots 1..5 are reachable only
            ' through 66..71, and tag 3 ends the loop. Sampling is never set in this variant.
            While 1
                Select Case vData(st)
                    Case 2
                        idx = vData(st) - 2
                    Case 66, 67, 68, 69, 70, 71
                        idx = vData(st) - 66
                    Case 34
                        idx = vData(st) - 34
                    Case Else
                        Exit While
                End Select

                GasLists(idx).Names = Trim$(logStr(vData, st + 1, 10)) : vb7 = vData(st + 15)
                GasLists(idx).Points = (vb7 And 1) + (vb7 And 2) + (vb7 And 4) + (vb7 And 8)
                vb7 = IIf((vb7 And &H10) = &H10, 1, 0) + IIf((vb7 And &H20) = &H20, 2, 0) + IIf((vb7 And &H40) = &H40, 4, 0) + IIf((vb7 And &H80) = &H80, 8, 0)

                Select Case vb7
                    Case 0 : GasLists(idx).Units = "vol%"
                    Case 1 : GasLists(idx).Units = "%LEL"
                    Case 2 : GasLists(idx).Units = "ppm"
                    Case 3 : GasLists(idx).Units = "ppb"
                    Case Else : GasLists(idx).Units = " "
                End Select
                GasLists(idx).FullScale = (vData(st + 11) * 256 + vData(st + 12)) / 10 ^ GasLists(idx).Points
                GasLists(idx).Digit = (vData(st + 13) * 256 + vData(st + 14)) / 10 ^ GasLists(idx).Points
                If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                    GasLists(idx).Warning = -121
                ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                    GasLists(idx).Warning = -118
                ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                    GasLists(idx).Warning = -101
                Else
                    GasLists(idx).Warning = (vData(st + 16) * 256 + vData(st + 17)) / 10 ^ GasLists(idx).Points
                End If
                If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                    GasLists(idx).Alarm = -121
                ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                    GasLists(idx).Alarm = -118
                ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                    GasLists(idx).Alarm = -101
                Else
                    GasLists(idx).Alarm = (vData(st + 18) * 256 + vData(st + 19)) / 10 ^ GasLists(idx).Points
                End If
                If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                    GasLists(idx).Stel = -121
                ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                    GasLists(idx).Stel = -118
                ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                    GasLists(idx).Stel = -101
                Else
                    GasLists(idx).Stel = (vData(st + 20) * 256 + vData(st + 21)) / 10 ^ GasLists(idx).Points
                End If
                If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                    GasLists(idx).Twa = -121
                ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                    GasLists(idx).Twa = -118
                ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                    GasLists(idx).Twa = -101
                Else
                    GasLists(idx).Twa = (vData(st + 22) * 256 + vData(st + 23)) / 10 ^ GasLists(idx).Points
                End If
                If vData(st + 24) = &HDD And vData(st + 25) = &HDD Then
                    GasLists(idx).Ratio = -121
                Else
                    If GasLists(idx).Units = "%LEL" Then
                        ppm = g_ClsOther.code2ppm(vData(st + 24) * 256 + vData(st + 25))
                        GasLists(idx).Ratio = ppm / 10 ^ GasLists(idx).Points
                    Else
                        GasLists(idx).Ratio = -121
                    End If
                End If
                GasLists(idx).Enabled = True

                st = st + 26
            End While

            ' The range block works as in GetHeader: it is optional, 12 bytes long, and stores
            ' -121 for a 221, 221 word.
            If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
                st = st + 1
                If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                    GasBase.LEL_lo = vData(st) * 256 + vData(st + 1)
                Else
                    GasBase.LEL_lo = -121
                End If
                st = st + 2
                If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                    GasBase.LEL_hi = vData(st) * 256 + vData(st + 1)
                Else
                    GasBase.LEL_hi = -121
                End If
                st = st + 2
                If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                    GasBase.ppm_lo = vData(st) * 256 + vData(st + 1)
                Else
                    GasBase.ppm_lo = -121
                End If
                st = st + 2
                If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                    GasBase.ppm_hi = vData(st) * 256 + vData(st + 1)
                Else
                    GasBase.ppm_hi = -121
                End If
                st = st + 2
                If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                    GasBase.vol_lo = vData(st) * 256 + vData(st + 1)
                Else
                    GasBase.vol_lo = -121
                End If
                st = st + 2
                If Not (vData(st) = 221 And vData(st + 1) = 221) Then
                    GasBase.vol_hi = vData(st) * 256 + vData(st + 1)
                Else
                    GasBase.vol_hi = -121
                End If

                st = st + 2
            End If

            ' Skips the terminating tag, or the byte after vol_hi, before the six-byte date.
            st = st + 1
            GasBase.Dates = logDate(vData, st)

            nHour = Right("0" & vData(st), 2)
            nMin = Right("0" & vData(st + 1), 2)

            st = st + 6

            GasBase.LunchBreak = vData(st)

            st = st + 1

            ' This variant reads a TWA-type byte right after the lunch-break byte instead of the
            ' IR records, and leaves st just past it for the caller.
            GasBase.TWAtype = vData(st)

            st = st + 1

            ' typ 1 sets Dcount to 360 here, half the GetHeader value. typ 3 names the record "ss"
            ' when LunchBreak is below 2 and "lk" otherwise, and sets the folder ID without
            ' creating any directory.
            If typ = 1 Then
                GasBase.Dcount = 360
                GasBase.Names = "al" & Format$(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim$(GasBase.SerialNo))
            ElseIf typ = 0 Then
                GasBase.Names = "iv" & Format$(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim$(GasBase.SerialNo))
            ElseIf typ = 3 Then
                If GasBase.LunchBreak < 2 Then
                    GasBase.Names = "ss" & Format$(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim$(GasBase.SerialNo))
                    GasBase.FolderID = nMin & "/" & nHour
                Else
                    GasBase.Names = "lk" & Format$(GasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim$(GasBase.SerialNo))
                    GasBase.FolderID = nMin & "/" & nHour
                End If
            Else
            End If

            ' Only typ 0 and 1 make sure the trend directory exists; the path is built as in
            ' GetHeader, from GasBase fields.
            If typ = 0 Or typ = 1 Then
                GasBase.FolderID = nMin & "/" & nHour
                If Not System.IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID)) Then
                    System.IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim$(GasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(GasBase.FolderID))
                End If
            End If

            SetHeader = True

        Catch ex As Exception
            SetHeader = False
        End Try
    End Function


#End Region

End Class
