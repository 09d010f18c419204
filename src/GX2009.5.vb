' Parses one log header from a device byte buffer into the shared tmpGasBase record and the
' per-slot entries of tmpGasLists, then names the log and makes sure its trend folder exists. The
' bytes are read in a fixed order. First come fixed fields, then a run of 26-byte gas records that
' ends at the first unrecognised tag byte, and then an optional 13-byte range block. After that
' come the date, a lunch-break byte, and a run of 6-byte IR records. Multi-byte numbers are
' big-endian, and most gas values are divided by a decimal-point count packed into each record.
Partial Public Class GX2009
    Inherits BaseDevice

    ''' <summary>
    ''' Filled field by field on each GetHeader call and never reset, so fields that a call does not
    ''' touch keep earlier values, such as LEL_lo when the range block is absent or Dcount when typ
    ''' is 0.
    ''' </summary>
    Private tmpGasBase As GasIntervalBaseInfoType

    ''' <summary>
    ''' st is the offset of the header within vData. Any field that runs past the end of the array
    ''' raises IndexOutOfRangeException rather than returning False.
    ''' </summary>
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Boolean

        ' Big-endian 16-bit value: the bytes 0x01 0x2C give 1*256+44 = 300.
        tmpGasBase.LogNo = CInt(vData(st + 2)) * 256 + vData(st + 3)

        'name
        tmpGasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
        ' As with UserID, a name that trims to empty is replaced by dashes as wide as its field.
        tmpGasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
        tmpGasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
        tmpGasBase.Interval = CInt(vData(st + 58)) * 256 + vData(st + 59)

        ' Gas records start 60 bytes after the header start.
        st = st + 60
        Dim gasID As Integer
        Dim LELCode As Integer

        ' Each pass reads one 26-byte record whose tag selects slot 0 to 5. For example, tag 0x44
        ' gives slot 2 with Sampling 1. Tags 0x22 to 0x27 leave Sampling as it was.
        Do While True
            Select Case vData(st)
                Case &H2 To &H7
                    gasID = vData(st) - 2
                    tmpGasBase.Sampling = 0
                Case &H42 To &H47
                    gasID = vData(st) - 66
                    tmpGasBase.Sampling = 1
                Case &H22 To &H27
                    gasID = vData(st) - 34

                ' These tags end the loop just as Case Else does. st is left on the tag, so the
                ' range-block check below can see 0x08 or 0x28.
                Case &H8, &HA To &H1F, &H28, &H2A To &H3F
                    '8 40 72: Battery
                    'A ~ 1F 42 ~ 5F
                    Exit Do
                Case Else
                    Exit Do
            End Select

            tmpGasLists(gasID).Names = Trim(logStr(vData, st + 1, 10))
            LELCode = vData(st + 15)
            ' Adding the four low bits equals LELCode And 15, the decimal-point count: 0x13 gives
            ' 3.
            tmpGasLists(gasID).Points = (LELCode And 1) + (LELCode And 2) + (LELCode And 4) + (LELCode And 8)

            ' Moves the high nibble down to pick the unit: 0x13 gives 1, which is %LEL.
            LELCode = IIf((LELCode And 16) = 16, 1, 0) + _
                        IIf((LELCode And 32) = 32, 2, 0) + _
                        IIf((LELCode And 64) = 64, 4, 0) + _
                        IIf((LELCode And 128) = 128, 8, 0)
            Select Case LELCode
                Case 0 : tmpGasLists(gasID).Units = "vol%"
                Case 1 : tmpGasLists(gasID).Units = "%LEL"
                Case 2 : tmpGasLists(gasID).Units = "ppm"
                Case 3 : tmpGasLists(gasID).Units = "ppb"
                Case Else : tmpGasLists(gasID).Units = " "
            End Select


            ' The raw value is divided by 10^Points: raw 1000 with Points 1 gives 100.
            tmpGasLists(gasID).FullScale = CInt(vData(st + 11)) * 256 + vData(st + 12)
            tmpGasLists(gasID).FullScale = tmpGasLists(gasID).FullScale / (10 ^ tmpGasLists(gasID).Points)
            tmpGasLists(gasID).Digit = CInt(vData(st + 13)) * 256 + vData(st + 14)
            tmpGasLists(gasID).Digit = tmpGasLists(gasID).Digit / (10 ^ tmpGasLists(gasID).Points)
            ' The byte pairs DD DD, FE FE and FF FF store fixed negative codes instead of a scaled
            ' value. Alarm, Stel and Twa below follow the same scheme at the next byte pairs.
            If (vData(st + 16) = &HDD And vData(st + 17) = &HDD) Then
                tmpGasLists(gasID).Warning = -121
            ElseIf (vData(st + 16) = &HFE And vData(st + 17) = &HFE) Then
                tmpGasLists(gasID).Warning = -118
            ElseIf (vData(st + 16) = &HFF And vData(st + 17) = &HFF) Then
                tmpGasLists(gasID).Warning = -101
            Else
                tmpGasLists(gasID).Warning = CInt(vData(st + 16)) * 256 + vData(st + 17)
                tmpGasLists(gasID).Warning = tmpGasLists(gasID).Warning / (10 ^ tmpGasLists(gasID).Points)
            End If

            If (vData(st + 18) = &HDD And vData(st + 19) = &HDD) Then
                tmpGasLists(gasID).Alarm = -121
            ElseIf (vData(st + 18) = &HFE And vData(st + 19) = &HFE) Then
                tmpGasLists(gasID).Alarm = -118
            ElseIf (vData(st + 18) = &HFF And vData(st + 19) = &HFF) Then
                tmpGasLists(gasID).Alarm = -101
            Else
                tmpGasLists(gasID).Alarm = CInt(vData(st + 18)) * 256 + vData(st + 19)
                tmpGasLists(gasID).Alarm = tmpGasLists(gasID).Alarm / (10 ^ tmpGasLists(gasID).Points)
            End If

            If (vData(st + 20) = &HDD And vData(st + 21) = &HDD) Then
                tmpGasLists(gasID).Stel = -121
            ElseIf (vData(st + 20) = &HFE And vData(st + 21) = &HFE) Then
                tmpGasLists(gasID).Stel = -118
            ElseIf (vData(st + 20) = &HFF And vData(st + 21) = &HFF) Then
                tmpGasLists(gasID).Stel = -101
            Else
                tmpGasLists(gasID).Stel = CInt(vData(st + 20)) * 256 + vData(st + 21)
                tmpGasLists(gasID).Stel = tmpGasLists(gasID).Stel / (10 ^ tmpGasLists(gasID).Points)
            End If

            If (vData(st + 22) = &HDD And vData(st + 23) = &HDD) Then
                tmpGasLists(gasID).Twa = -121
            ElseIf (vData(st + 22) = &HFE And vData(st + 23) = &HFE) Then
                tmpGasLists(gasID).Twa = -118
            ElseIf (vData(st + 22) = &HFF And vData(st + 23) = &HFF) Then
                tmpGasLists(gasID).Twa = -101
            Else
                tmpGasLists(gasID).Twa = CInt(vData(st + 22)) * 256 + vData(st + 23)
                tmpGasLists(gasID).Twa = tmpGasLists(gasID).Twa / (10 ^ tmpGasLists(gasID).Points)
            End If

            ' Ratio is computed only for %LEL gases whose pair is not DD DD, through code2ppm and
            ' then scaling. Every other case stores -121. LELCode is reused here as a temporary.
            If Not (vData(st + 24) = &HDD And vData(st + 25) = &HDD) _
                            AndAlso tmpGasLists(gasID).Units = "%LEL" Then
                LELCode = g_ClsOther.code2ppm(CInt(vData(st + 24)) * 256 + vData(st + 25))
                tmpGasLists(gasID).Ratio = LELCode / (10 ^ tmpGasLists(gasID).Points)
            Else
                tmpGasLists(gasID).Ratio = -121
            End If

            tmpGasLists(gasID).Enabled = True
            ' The record spans from its tag to st+25, so the next tag sits 26 bytes on.
            st = st + 26
        Loop

        ' The optional range block is a tag followed by six 16-bit values, 13 bytes in all. These
        ' values are not scaled by Points, and DD DD maps to -121.
        If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
            st = st + 1
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.LEL_lo = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_lo = -121
            End If

            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.LEL_hi = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_hi = -121
            End If

            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.ppm_lo = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_lo = -121
            End If

            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.ppm_hi = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_hi = -121
            End If

            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.vol_lo = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_lo = -121
            End If

            st = st + 2
            If Not (vData(st) = &HDD And vData(st + 1) = &HDD) Then
                tmpGasBase.vol_hi = CInt(vData(st)) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_hi = -121
            End If

            st = st + 2
        End If

        Dim MM As String
        Dim DD As String
        ' Skips one byte: the terminating tag when no range block was read, or the byte after the
        ' block.
        st = st + 1 '14
        tmpGasBase.Dates = logDate(vData, st)
        ' The first date byte gives the day and the second gives the month, each zero-padded to
        ' two digits, so 5 becomes "05".
        DD = Microsoft.VisualBasic.Right("0" & CInt(vData(st)), 2) '20
        MM = Microsoft.VisualBasic.Right("0" & CInt(vData(st + 1)), 2) '20
        '22 - 26 20 20 20 00 01
        st = st + 6
        ' The date takes six bytes, so the lunch-break byte follows it directly.
        tmpGasBase.LunchBreak = vData(st)

        st = st + 1 '28 - 32
        ' IR records are 6 bytes long. Tags 0x0A to 0x0F map to slots 0 to 5, and byte st+5 is
        ' packed like the gas records' code byte. Any other tag ends the loop.
        Do While True
            Select Case vData(st)
                Case &HA To &HF '10 ~ 15
                    gasID = vData(st) - 10

                    LELCode = vData(st + 5)
                    tmpGasLists(gasID).IR_Hi_Point = (LELCode And 1) + (LELCode And 2) + (LELCode And 4) + (LELCode And 8)

                    LELCode = IIf((LELCode And 16) = 16, 1, 0) + _
                                IIf((LELCode And 32) = 32, 2, 0) + _
                                IIf((LELCode And 64) = 64, 4, 0) + _
                                IIf((LELCode And 128) = 128, 8, 0)
                    Select Case LELCode
                        Case 0 : tmpGasLists(gasID).IR_Hi_Unit = "vol%"
                        Case 1 : tmpGasLists(gasID).IR_Hi_Unit = "%LEL"
                        Case 2 : tmpGasLists(gasID).IR_Hi_Unit = "ppm"
                        Case 3 : tmpGasLists(gasID).IR_Hi_Unit = "ppb"
                        Case Else : tmpGasLists(gasID).IR_Hi_Unit = " "
                    End Select

                    tmpGasLists(gasID).IR_Hi_FullScale = (CInt(vData(st + 1)) * 256 + vData(st + 2))
                    tmpGasLists(gasID).IR_Hi_FullScale = tmpGasLists(gasID).IR_Hi_FullScale / (10 ^ tmpGasLists(gasID).IR_Hi_Point)

                    tmpGasLists(gasID).IR_Hi_Chg = (CInt(vData(st + 3)) * 256 + vData(st + 4))
                    tmpGasLists(gasID).IR_Hi_Chg = tmpGasLists(gasID).IR_Hi_Chg / (10 ^ tmpGasLists(gasID).IR_Hi_Point)
                    st = st + 6
                Case Else
                    Exit Do
            End Select
        Loop

        ' typ 1 also sets Dcount to 720. Any typ other than 0 or 1 leaves Names unchanged and
        ' skips the folder step.
        If typ = 1 Then
            tmpGasBase.Dcount = 720

            ' The name is a prefix, the date as ddHHmmss, and the serial number: the 14th at
            ' 09:30:05 gives "al14093005_" followed by the serial.
            tmpGasBase.Names = "al" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        ElseIf typ = 0 Then
            tmpGasBase.Names = "iv" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        End If

        If typ = 0 Or typ = 1 Then
            '檢查是否存在目錄
            tmpGasBase.FolderID = MM & "/" & DD
            If Not IO.Directory.Exists((g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID))) Then
                IO.Directory.CreateDirectory((g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID)))
            End If
        End If
        ' Always returns True. Bad input shows up only as an exception.
        Return True
    End Function

End Class
