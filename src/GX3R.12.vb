' Decodes one log header from a raw byte buffer into the shared tmpGasBase and tmpGasLists
' records. GetHeader walks the buffer with a moving offset st. The parts come in this order: a
' fixed 60-byte identity block, a run of 28-byte channel records, an optional block of range
' limits, the calibration date and two settings bytes, then a run of 6-byte IR records. Each run
' ends at the first tag byte it does not recognise. Depending on typ it also builds a file name
' and creates a trend folder on disk, and it may fill slot 5 of GasLists as a temperature channel.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class GX3R
    Inherits BaseDevice

    '/****************************************************************
    ' * Parse Interval Header from raw data
    ' * Input: byte(), start position, GasScanType
    ' ****************************************************************/
    Private Function GetHeader(ByVal vData() As Byte, ByVal st As Integer, ByVal typ As Integer) As Boolean
        ' Set once any channel record has a tag in the 66–71 group. Only then is an SDM serial
        ' number read after the settings bytes.
        Dim C As Boolean = False
        Dim I, iValue, tmp As Integer, strTmp As String
        ' Becomes True when any channel record has a tag in the 2–7 group. That makes the end of
        ' the method fill GasLists slot 5 as a temperature channel.
        Dim TMPhigh As Boolean = False '有温度 /無温度
        '/*** Log Number ***/
        tmpGasBase.LogNo = vData(st + 2) * 256 + vData(st + 3)
        '/*** User ID ***/
        tmpGasBase.UserID = IIf(Trim(logStr(vData, st + 5, 16)) = "", "----------------", logStr(vData, st + 5, 16))
        '/*** StationID ***/
        tmpGasBase.StationID = IIf(Trim(logStr(vData, st + 21, 16)) = "", "----------------", logStr(vData, st + 21, 16))
        '/*** SerialNo ***/
        tmpGasBase.SerialNo = IIf(Trim(logStr(vData, st + 38, 20)) = "", "--------------------", logStr(vData, st + 38, 20))
        '/*** Interval ***/
        tmpGasBase.Interval = vData(st + 58) * 256 + vData(st + 59)
        ' The identity block is fixed at 60 bytes: log number at offsets 2–3 (big-endian), user ID
        ' at 5, station ID at 21, serial number at 38 and interval at 58–59. Blank text fields are
        ' replaced by dashes of the same width.
        st = st + 60

        '瞬時値LOG
        Do
            ' Each channel record starts with a tag byte, and all three tag groups map onto the
            ' same six slots 0–5, so tag 68 and tag 4 both land in slot 2. Any other tag ends the
            ' channel run and leaves st pointing at that tag byte.
            Select Case vData(st)
                Case 2, 3, 4, 5, 6, 7
                    I = vData(st) - 2 '有温度
                    tmpGasBase.Sampling = 0
                    TMPhigh = True
                Case 66, 67, 68, 69, 70, 71
                    I = vData(st) - 66
                    tmpGasBase.Sampling = 1
                    C = True
                Case 34, 35, 36, 37, 38, 39
                    I = vData(st) - 34
                Case Else
                    Exit Do
            End Select
            '/*** Name ***/
            tmpGasLists(I).Names = Trim(logStr(vData, st + 1, 10))
            '/***  Decimal Point ***/ 
            '/***  Unit ***/ 
            iValue = vData(st + 15)
            '/***  Decimal Point ***/ 
            tmpGasLists(I).Points = ((iValue And &H1) + (iValue And &H2) + (iValue And &H4) + (iValue And &H8))
            '/***  Unit ***/
            iValue = IIf(iValue And &H10, 1, 0) + IIf(iValue And &H20, 2, 0) + IIf(iValue And &H40, 4, 0) + IIf(iValue And &H80, 8, 0)
            ' The low nibble of byte 15 is the decimal point count and the high nibble is the unit
            ' code. For a byte of &H23, Points is 3 and unit code 2 gives "ppm". Codes above 4
            ' give a single space. Option Strict Off lets IIf treat each nonzero masked Integer as
            ' True.
            Select Case iValue
                Case 0 ' vol% 
                    tmpGasLists(I).Units = "vol%"
                Case 1 '%LEL 
                    tmpGasLists(I).Units = "%LEL"
                Case 2 ' PPM 
                    tmpGasLists(I).Units = "ppm"
                Case 3 ' ppb 
                    tmpGasLists(I).Units = "ppb"
                Case 4 ' %vol 
                    tmpGasLists(I).Units = "%"
                Case Else
                    tmpGasLists(I).Units = " "
            End Select
            '/***  Full Scale ***/
            tmp = g_ClsOther.code2ppm(vData(st + 11) * 256 + vData(st + 12))
            ' Scale values are divided by 10 to the power of Points, so a raw value of 1000 with
            ' Points 1 becomes 100.
            tmpGasLists(I).FullScale = tmp / (10 ^ (tmpGasLists(I).Points))
            '/***  Digit of rotary ***/
            tmpGasLists(I).Digit = (vData(st + 13) * 256 + vData(st + 14)) / (10 ^ (tmpGasLists(I).Points))
            '/***  Warning Level ***/
            If vData(st + 16) = &HDD And vData(st + 17) = &HDD Then
                ' When both bytes are the same marker (DD DD, FE FE or FF FF), a fixed negative
                ' value is stored instead of a scaled level. The same three-way check repeats for
                ' alarm, STEL, TWA and high alarm.
                tmpGasLists(I).Warning = -121
            ElseIf vData(st + 16) = &HFE And vData(st + 17) = &HFE Then
                tmpGasLists(I).Warning = -118
            ElseIf vData(st + 16) = &HFF And vData(st + 17) = &HFF Then
                tmpGasLists(I).Warning = -101
            Else
                tmp = g_ClsOther.code2ppm(vData(st + 16) * 256 + vData(st + 17))
                tmpGasLists(I).Warning = (tmp / (10 ^ (GasLists(I).Points)))
            End If
            '/***  Alarm Level ***/
            If vData(st + 18) = &HDD And vData(st + 19) = &HDD Then
                tmpGasLists(I).Alarm = -121
            ElseIf vData(st + 18) = &HFE And vData(st + 19) = &HFE Then
                tmpGasLists(I).Alarm = -118
            ElseIf vData(st + 18) = &HFF And vData(st + 19) = &HFF Then
                tmpGasLists(I).Alarm = -101
            Else
                tmp = g_ClsOther.code2ppm(vData(st + 18) * 256 + vData(st + 19))
                tmpGasLists(I).Alarm = (tmp / (10 ^ (GasLists(I).Points)))
            End If
            '/***  STEL Level ***/
            If vData(st + 20) = &HDD And vData(st + 21) = &HDD Then
                tmpGasLists(I).Stel = -121
            ElseIf vData(st + 20) = &HFE And vData(st + 21) = &HFE Then
                tmpGasLists(I).Stel = -118
            ElseIf vData(st + 20) = &HFF And vData(st + 21) = &HFF Then
                tmpGasLists(I).Stel = -101
            Else
                tmp = g_ClsOther.code2ppm(vData(st + 20) * 256 + vData(st + 21))
                tmpGasLists(I).Stel = (tmp / (10 ^ (GasLists(I).Points)))
            End If
            '/***  TWA Level ***/
            If vData(st + 22) = &HDD And vData(st + 23) = &HDD Then
                tmpGasLists(I).Twa = -121
            ElseIf vData(st + 22) = &HFE And vData(st + 23) = &HFE Then
                tmpGasLists(I).Twa = -118
            ElseIf vData(st + 22) = &HFF And vData(st + 23) = &HFF Then
                tmpGasLists(I).Twa = -101
            Else
                tmp = g_ClsOther.code2ppm(vData(st + 22) * 256 + vData(st + 23))
                tmpGasLists(I).Twa = (tmp / (10 ^ (GasLists(I).Points)))
            End If
            '/***  LEL factor  ***/
            If (vData(st + 24) = &HDD And vData(st + 25) = &HDD) _
                    OrElse tmpGasLists(I).Units <> "%LEL" Then
                ' This test depends on Units having been set earlier in the same iteration. Any
                ' channel whose unit is not %LEL gets the fixed value, whatever its bytes hold.
                tmpGasLists(I).Ratio = -121
            Else
                tmp = g_ClsOther.code2ppm(vData(st + 24) * 256 + vData(st + 25))
                tmpGasLists(I).Ratio = tmp / (10 ^ (tmpGasLists(I).Points))
            End If
            '/***  Alarm Level(H)  ***/ 
            If vData(st + 26) = &HDD And vData(st + 27) = &HDD Then
                tmpGasLists(I).AlarmH = -121
            ElseIf vData(st + 26) = &HFE And vData(st + 27) = &HFE Then
                tmpGasLists(I).AlarmH = -118
            ElseIf vData(st + 26) = &HFF And vData(st + 27) = &HFF Then
                tmpGasLists(I).AlarmH = -101
            Else
                tmp = g_ClsOther.code2ppm(vData(st + 26) * 256 + vData(st + 27))
                tmpGasLists(I).AlarmH = (tmp / (10 ^ (GasLists(I).Points)))
            End If
            '/***  Em  ***/
            tmpGasLists(I).Enabled = True
            ' Each channel record is exactly 28 bytes, tag byte included.
            st = st + 28
        Loop
        '/*** %LEL - ppm - vol% ***/
        If vData(st) = &H8 Or vData(st) = &H28 Or vData(st) = &H48 Then
            ' The optional block follows only when the tag byte is 8, &H28 or &H48. It holds six
            ' big-endian 16-bit limits in the order LEL low/high, ppm low/high, vol low/high, and
            ' each becomes -121 when its bytes are DD DD. Without one of these tags, st stays on
            ' that byte.
            st += 1
            If Not ((vData(st) = &HDD) And (vData(st + 1) = &HDD)) Then
                tmpGasBase.LEL_lo = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_lo = -121
            End If
            st += 2
            If Not ((vData(st) = &HDD) And (vData(st + 1) = &HDD)) Then
                tmpGasBase.LEL_hi = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.LEL_hi = -121
            End If
            st += 2
            If Not ((vData(st) = &HDD) And (vData(st + 1) = &HDD)) Then
                tmpGasBase.ppm_lo = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_lo = -121
            End If
            st += 2
            If Not ((vData(st) = &HDD) And (vData(st + 1) = &HDD)) Then
                tmpGasBase.ppm_hi = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.ppm_hi = -121
            End If
            st += 2
            If Not ((vData(st) = &HDD) And (vData(st + 1) = &HDD)) Then
                tmpGasBase.vol_lo = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_lo = -121
            End If
            st += 2
            If Not ((vData(st) = &HDD) And (vData(st + 1) = &HDD)) Then
                tmpGasBase.vol_hi = vData(st) * 256 + vData(st + 1)
            Else
                tmpGasBase.vol_hi = -121
            End If
            st += 2
        End If

        '/*** Calibration Date ***/
        st = st + 1
        ' One byte is skipped before the 6-byte date block. The block's first two bytes are also
        ' kept as zero-padded two-digit text, so byte values 3 and 7 give "03" and "07".
        tmpGasBase.Dates = logDate(vData, st)
        Dim STAH As String = Right("0" & CStr(vData(st)), 2)
        Dim STAm As String = Right("0" & CStr(vData(st + 1)), 2)
        ' After the date come two one-byte settings, LunchBreak then A1H, each copied without
        ' scaling.
        st = st + 6
        '/*** LunchBreak ***/
        tmpGasBase.LunchBreak = vData(st)
        st = st + 1
        '/*** A1 Hold Period ***/
        tmpGasBase.A1H = vData(st)
        st = st + 1

        '/*** SDM SerialNo ***/
        If C = True Then
            ' Reads 20 bytes at the current offset without moving st, so the IR loop below starts
            ' reading tags from that same position.
            tmpGasBase.SDMSerialNo = IIf(Trim(logStr(vData, st, 20)) = "", "--------------------", logStr(vData, st, 20))
        End If

        ' IR records use tags 10–15 for slots 0–5 and are 6 bytes long: full scale at offsets 1–2,
        ' change value at 3–4, and a point/unit byte at 5 decoded like the channel byte above.
        ' Scaling here is the raw value divided by 10^IR_Hi_Point, with no code2ppm step.
        Do
            Select Case vData(st)
                Case 10, 11, 12, 13, 14, 15
                    I = vData(st) - 10
                    '/***  Decimal Point ***/
                    '/***  Unit ***/
                    iValue = vData(st + 5)
                    '/***  Decimal Point ***/
                    tmpGasLists(I).IR_Hi_Point = ((iValue And &H1) + (iValue And &H2) + (iValue And &H4) + (iValue And &H8))
                    '/***  Unit ***/
                    iValue = IIf(iValue And &H10, 1, 0) + IIf(iValue And &H20, 2, 0) + IIf(iValue And &H40, 4, 0) + IIf(iValue And &H80, 8, 0)
                    Select Case iValue
                        Case 0 ' vol% 
                            tmpGasLists(I).IR_Hi_Unit = "vol%"
                        Case 1 '%LEL 
                            tmpGasLists(I).IR_Hi_Unit = "%LEL"
                        Case 2 ' PPM 
                            tmpGasLists(I).IR_Hi_Unit = "ppm"
                        Case 3 ' ppb 
                            tmpGasLists(I).IR_Hi_Unit = "ppb"
                        Case 4 ' %vol 
                            tmpGasLists(I).IR_Hi_Unit = "%"
                        Case Else
                            tmpGasLists(I).IR_Hi_Unit = " "
                    End Select
                    '/***  Full Scale ***/
                    tmpGasLists(I).IR_Hi_FullScale = (vData(st + 1) * 256 + vData(st + 2)) / (10 ^ (tmpGasLists(I).IR_Hi_Point))
                    '/***  Digit of rotary ***/
                    tmpGasLists(I).IR_Hi_Chg = (vData(st + 3) * 256 + vData(st + 4)) / (10 ^ (tmpGasLists(I).IR_Hi_Point))
                    st = st + 6
                Case Else
                    Exit Do
            End Select

        Loop

        ' typ picks the log kind: 1 gives an "al" name and a Dcount of 720 (12 × 60), and 0 gives
        ' an "iv" name. Any other value leaves Names, FolderID and the folder untouched. The name
        ' joins the day, hour, minute and second of the calibration date with the serial number
        ' passed through ValideName.
        If typ = 1 Then
            tmpGasBase.Dcount = 12 * 60
            tmpGasBase.Names = "al" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))

        ElseIf typ = 0 Then
            tmpGasBase.Names = "iv" & Format(tmpGasBase.Dates, "ddHHmmss") & "_" & ValideName(Trim(tmpGasBase.SerialNo))
        Else

        End If

        If typ = 0 Or typ = 1 Then
            ' FolderID puts the second date byte before the first, separated by a slash. The trend
            ' folder path is the main file name of DataLocation plus "_Trend", then the ValideName
            ' serial number, then FolderID as passed through SwitchRL. Directory.CreateDirectory
            ' also creates any missing parent folders.
            tmpGasBase.FolderID = STAm & "/" & STAH

            If Not IO.Directory.Exists(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID)) Then
                IO.Directory.CreateDirectory(g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation) & "_Trend\" & ValideName(Trim(tmpGasBase.SerialNo)) & "\" & g_ClsOther.SwitchRL(tmpGasBase.FolderID))
            End If
        End If

        ' This block writes the GasLists array directly and overwrites slot 5 with fixed
        ' temperature settings: one decimal point, °C, full scale 70, step 0.1, and -121 for every
        ' level and statistic.
        If TMPhigh = True Then '有温度
            '/*** Temperature *************************/
            GasLists(5).Names = "Temperature"
            GasLists(5).Points = 1
            GasLists(5).Units = "°C"
            GasLists(5).FullScale = 70
            GasLists(5).Digit = 0.1
            GasLists(5).Warning = -121
            GasLists(5).Alarm = -121
            GasLists(5).Stel = -121
            GasLists(5).Twa = -121
            GasLists(5).AlarmH = -121
            '/***  Em  ***/
            GasLists(5).Enabled = True
            GasLists(5).Avr = -121
            GasLists(5).Max = -121
            GasLists(5).Min = -121

        End If

        ' No path returns False. Indexing past the end of vData throws IndexOutOfRangeException
        ' instead.
        Return True
    End Function

End Class
