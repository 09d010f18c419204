' Converts the 17-entry PID gas table to and from separator-delimited text for one range selected
' by HighLow, and declares private record structures for interval logs, gas history and alarm
' events. Pid2Csv and Csv2Pid share one column layout, so text written by the first can be read
' back by the second: index, name, long name, full scale, resolution fraction, unit, digit,
' warning, alarm, STEL, TWA, auto-cal and factor. Both methods work directly on the shared
' PIDtable rows. The overridden device operations have empty bodies, so each returns 0.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports DockingE2.General
Imports System.Data.OleDb


Partial Public Class EAGLE2
    Inherits BaseDevice

    '===========================================================
    '       Define Structures
    '  ADD 2005.03.31
    '===========================================================
    Private Structure GasIntervalListDataType
        Dim Names As String
        Dim FullScale As Single
        Dim Digit As Single
        Dim Points As Integer
        Dim Units As String
        Dim Avr As Single
        Dim Max As Single
        Dim Min As Single
        Dim MaxDate As DateTime
        Dim MinDate As DateTime
        Dim Enabled As Boolean
        Dim Warning As Single
        Dim Alarm As Single
        Dim Stel As Single
        Dim Twa As Single
        Dim Ratio As Single
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
        Dim CanInsert As Boolean        'True->Can Insert data, False->Skip Insert
    End Structure

    Private Structure GasIntervalBaseInfoType
        Dim Names As String
        Dim LogNo As Long
        Dim Dates As DateTime
        Dim Last As DateTime
        Dim UserID As String
        Dim StationID As String
        Dim SerialNo As String
        Dim FolderID As String
        Dim Interval As Long
        Dim Sampling As Integer
        Dim BarHole As Boolean
        Dim Dcount As Long
        Dim LunchBreak As Integer
        Dim LEL_lo As Long
        Dim LEL_hi As Long
        Dim ppm_lo As Long
        Dim ppm_hi As Long
        Dim vol_lo As Long
        Dim vol_hi As Long
    End Structure

    Private Structure GasIntervalEventType
        Dim SeqNo As Long
        Dim Dates As DateTime
        Dim Gas1Event As Integer
        Dim Gas2Event As Integer
        Dim Gas3Event As Integer
        Dim Gas4Event As Integer
        Dim Gas5Event As Integer
        Dim Gas6Event As Integer
        Dim BaseDate As DateTime
    End Structure

    '---------------------------------------------------------
    Private Structure GasHistoryValuesType
        Dim SeqNo As Long
        Dim Before As Single
        Dim After As Single
        Dim GasName As String
        Dim BumpJudge As Integer
        Dim LunchBreak As Integer
        Dim FullScale As Single
        Dim Digit As Single
        Dim point As Integer
        Dim unit As String
        Dim Ratio As Single
        Dim IR_Hi_Chg As Single
        Dim IR_Hi_Point As Integer
        Dim IR_Hi_FullScale As Single
        Dim IR_Hi_Unit As String
    End Structure
    '---------------------------------------------------------
    Private Structure GasAlarmValuesType
        Dim SeqNo As Long
        Dim GasNo As Integer
        Dim Dates As DateTime
        Dim Events As Integer
    End Structure
    '---------------------------------------------------------

    '--------------------------------------------------------------------------------
    '       シリアル用 : Format PID Value to CSV
    '
    '    Inp: HighLow, sep
    '    Out: CSV value Text
    '--------------------------------------------------------------------------------
    Private Function Pid2Csv(ByVal HighLow As Integer, ByVal sep As String) As String
        Dim Point As Integer
        Dim i As Integer
        '---------------------------------------------------------
        Pid2Csv = ""
        ' The table is always exported as exactly 17 rows, indices 0 to 16, whatever PIDtable
        ' holds beyond that.
        For i = 0 To 16
            ' Point is the decimal-place count for this range. It drives both the formatting of
            ' every threshold value and the resolution column.
            Point = PIDtable.Read(i).Point(HighLow)
            ' Each row ends with CRLF and leads with the 1-based index. With Point = 2 the
            ' resolution column becomes "1/" & CStr(10 ^ 2) = "1/100", which is one of the four
            ' fractions Csv2Pid recognises.
            Pid2Csv = Pid2Csv & _
                    CStr(i + 1) & sep & _
                    PIDtable.Read(i).Name & sep & _
                    PIDtable.Read(i).LongName & sep & _
                    g_ClsOther.GasValueAtFormat((PIDtable.Read(i).FullScale(HighLow)), Point) & sep & _
                    "1/" & CStr(10 ^ Point) & sep & _
                    PIDtable.Read(i).Unit(HighLow) & sep & _
                    CStr(PIDtable.Read(i).Digit(HighLow)) & sep & _
                    g_ClsOther.GasValueAtFormat((PIDtable.Read(i).Warn(HighLow)), Point) & sep & _
                    g_ClsOther.GasValueAtFormat((PIDtable.Read(i).Alarm(HighLow)), Point) & sep & _
                    g_ClsOther.GasValueAtFormat((PIDtable.Read(i).Stel(HighLow)), Point) & sep & _
                    g_ClsOther.GasValueAtFormat((PIDtable.Read(i).Twa(HighLow)), Point) & sep & _
                    g_ClsOther.GasValueAtFormat((PIDtable.Read(i).AutoCal(HighLow)), Point) & sep & _
                    Format(PIDtable.Read(i).Factor(HighLow), "#0.00") & vbCrLf
        Next i
    End Function
    '--------------------------------------------------------------------------------
    '       シリアル用 : DeFormat CSV to PID Value
    '
    '    Inp: HighLow, sep, Ustr
    '    Out: PID value
    '--------------------------------------------------------------------------------
    Private Sub Csv2Pid(ByVal HighLow As Integer, ByVal sep As String, ByVal Ustr As String)
        Dim i As Integer, Ptn1 As Integer
        Dim LineStr As String
        Dim CsvStr() As String
        Dim Point As Integer
        '
        i = 0
        ' Point is set once, before the loop, so it carries over between rows whenever a
        ' resolution column matches none of the known fractions.
        Point = 0
        Do
            ' Only CRLF-terminated lines are parsed. A final line without CRLF is ignored, and an
            ' empty input writes no rows.
            Ptn1 = InStr(Ustr, vbCrLf) : If Ptn1 = 0 Then Exit Do
            LineStr = Mid(Ustr, 1, Ptn1 - 1)
            ' CChar takes only the first character of sep. Column 0, the index, is never read, so
            ' the line feed that stays at the start of every line after the first does no harm.
            CsvStr = LineStr.Split(CChar(sep))
            '
            PIDtable.Read(i).Name = CsvStr(1)
            PIDtable.Read(i).LongName = CsvStr(2)
            ' CSng throws on non-numeric text. A row with fewer than 13 fields raises an index
            ' exception instead. In both cases, rows already parsed stay written to PIDtable.
            PIDtable.Read(i).FullScale(HighLow) = CSng(CsvStr(3))
            '
            Select Case CsvStr(4)
                ' Only these four exact strings map to Point 0 to 3. Any other text leaves Point
                ' at its previous value, which is 0 for the first row.
                Case "1/1" : Point = 0
                Case "1/10" : Point = 1
                Case "1/100" : Point = 2
                Case "1/1000" : Point = 3
            End Select
            PIDtable.Read(i).Point(HighLow) = Point
            '
            PIDtable.Read(i).Unit(HighLow) = CsvStr(5)
            PIDtable.Read(i).Digit(HighLow) = CSng(CsvStr(6))
            ' The placeholder "*****" in any of the threshold columns 7 to 11 is stored as -121.0
            ' in place of a parsed number.
            If CsvStr(7) = "*****" Then
                PIDtable.Read(i).Warn(HighLow) = -121.0F
            Else
                PIDtable.Read(i).Warn(HighLow) = CSng(CsvStr(7))
            End If
            If CsvStr(8) = "*****" Then
                PIDtable.Read(i).Alarm(HighLow) = -121.0F
            Else
                PIDtable.Read(i).Alarm(HighLow) = CSng(CsvStr(8))
            End If
            If CsvStr(9) = "*****" Then
                PIDtable.Read(i).Stel(HighLow) = -121.0F
            Else
                PIDtable.Read(i).Stel(HighLow) = CSng(CsvStr(9))
            End If
            If CsvStr(10) = "*****" Then
                PIDtable.Read(i).Twa(HighLow) = -121.0F
            Else
                PIDtable.Read(i).Twa(HighLow) = CSng(CsvStr(10))
            End If
            If CsvStr(11) = "*****" Then
                PIDtable.Read(i).AutoCal(HighLow) = -121.0F
            Else
                PIDtable.Read(i).AutoCal(HighLow) = CSng(CsvStr(11))
            End If
            ' The factor column is parsed as plain text. The "#0.00" format used by Pid2Csv rounds
            ' it to two decimals, so a round trip can change the stored value.
            PIDtable.Read(i).Factor(HighLow) = CSng(CsvStr(12))
            '
            i += 1
            ' Mid is 1-based, so Ptn1 + 1 cuts the text just after the CR. This leaves the LF as
            ' the first character of the remaining text.
            Ustr = Mid(Ustr, Ptn1 + 1)
        Loop
    End Sub

    ''' <summary>
    '''  Bump check function read
    ''' </summary>
    Public Overrides Function BumpFuncRead() As Integer

    End Function

    ''' <summary>
    '''  SHDRY read
    ''' </summary>
    Public Overrides Function ShDryRead() As Integer

    End Function

    ''' <summary>
    '''  Last bump date read
    ''' </summary>
    Public Overrides Function LastBumpRead() As Integer

    End Function

    ''' <summary>
    '''  Bump check interval read
    ''' </summary>
    Public Overrides Function BumpIntervalRead() As Integer

    End Function


    ''' <summary>
    '''  PPM Range of sensor read
    ''' </summary>
    Public Overrides Function ppmRangeRead() As Integer

    End Function


    ''' <summary>
    '''  PPM Range of sensor write
    ''' </summary>
    Public Overrides Function ppmRangeWrite(ByVal isppm As Integer) As Integer

    End Function


    ''' <summary>
    '''  SHDRY write
    ''' </summary>
    Public Overrides Function ShDryWrite(ByVal isDry As Integer) As Integer

    End Function


    ''' <summary>
    '''  EEPROM write
    ''' </summary>
    Public Overrides Function EEPROMWrite() As Integer

    End Function


    ''' <summary>
    '''  Bump exec
    ''' </summary>
    Public Overrides Function BumpExec() As Integer

    End Function

End Class
