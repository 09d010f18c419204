' Resets and fills the in-memory buffers that describe one gas device: a settings-history table, a
' per-gas history table, a log header with per-gas settings, and a table of timestamped events.
' The clear routines set each field to NO_VALUE, empty text, zero or the placeholder date, so
' unfilled entries can be told apart. The set routines copy the sensor configuration read from the
' device, one channel at a time. Each channel is translated to its port with ch2port, and -1 marks
' a channel with no sensor. setHistBuffer clears the history table before it writes row 0, and
' AddEvents merges events of different gases that share a timestamp into one row.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports DockingE2.General
Imports BitStructure
Imports DockingE2.BaseCommunication.StructureCommandResponse
Imports DockingE2.BaseCommunication.StructureCommand
Imports DockingE2.General.DataBit
Imports DockingE2.General.ArrayLists
Partial Public Class GX3R
    Inherits BaseDevice

#Region "Param"

    'イベントは以下の配列にＧＡＳMax分追加

#End Region

#Region "History Buffer"

    ' System Header
    Private Sub ClearSettingBuffer()

        ' 履歴バッファをクリア
        mSettingCnt = 0

        Dim i As Integer
        ' The count is reset first. Each listed slot then gets SeqNo 0, the placeholder date, Pno
        ' 0 and empty text.
        For i = 0 To UBound(SettingDatas) - 1
            SettingDatas(i).SeqNo = 0
            SettingDatas(i).ChangeDate = #1/1/1900#
            SettingDatas(i).Pno = 0
            SettingDatas(i).SettingData = ""
        Next

    End Sub


    ' Gas Header
    Private Sub ClearHistBuffer()

        ' 履歴バッファをクリア
        mCount = 0

        Dim i, j As Integer
        For i = 0 To UBound(GasDataHist) - 1
            ' GasDataHist is indexed as (gas, row), and the inner loop covers the six gas channels
            ' 0 to 5. These match the six gas slots that AddEvents handles.
            For j = 0 To 5
                ' SeqNo -1 marks an unused row. Most numeric fields take NO_VALUE, but BumpJudge
                ' is reset to 0 and the name and unit become empty text.
                GasDataHist(j, i).SeqNo = -1
                GasDataHist(j, i).After = NO_VALUE
                GasDataHist(j, i).Before = NO_VALUE
                GasDataHist(j, i).BumpJudge = 0
                GasDataHist(j, i).Warn = NO_VALUE
                GasDataHist(j, i).Alarm = NO_VALUE
                GasDataHist(j, i).AlarmH = NO_VALUE
                GasDataHist(j, i).Applied = NO_VALUE
                GasDataHist(j, i).AppliedZero = NO_VALUE
                GasDataHist(j, i).JudgeZero = NO_VALUE
                GasDataHist(j, i).BeforeZero = NO_VALUE
                GasDataHist(j, i).AfterZero = NO_VALUE
                GasDataHist(j, i).point = NO_VALUE
                GasDataHist(j, i).Digit = NO_VALUE
                GasDataHist(j, i).FullScale = NO_VALUE
                GasDataHist(j, i).GasName = ""
                GasDataHist(j, i).unit = ""
                GasDataHist(j, i).Ratio = NO_VALUE
                GasDataHist(j, i).LunchBreak = NO_VALUE
                'IR
                GasDataHist(j, i).IR_Hi_Chg = NO_VALUE
                GasDataHist(j, i).IR_Hi_FullScale = NO_VALUE
                GasDataHist(j, i).IR_Hi_Point = NO_VALUE
                GasDataHist(j, i).IR_Hi_Unit = NO_VALUE
            Next
        Next

    End Sub

#End Region

#Region "Interval Buffer"


    ''' <summary>
    ''' Returns the log header and each per-gas entry to an empty state, with zero counters, the
    ''' placeholder date and NO_VALUE limits. It also zeroes the per-gas TimeCount and both event
    ''' counters. Unlike setHeaderBuffer, it reads nothing from the device.
    ''' </summary>
    Private Sub ClearHeaderBuffer()
        GasBase.LogNo = 0
        GasBase.Names = ""
        GasBase.Dates = #1/1/1900#
        GasBase.Last = #1/1/1900#
        ' The identity fields are built by g_ClsOther.ChkNulls from a single space, with lengths
        ' 20, 16 and 16, rather than being left empty.
        GasBase.SerialNo = g_ClsOther.ChkNulls(" ", 20)
        GasBase.StationID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.UserID = g_ClsOther.ChkNulls(" ", 16)
        GasBase.FolderID = ""
        GasBase.Interval = 0
        GasBase.Sampling = 0
        GasBase.BarHole = False
        GasBase.Dcount = 0
        GasBase.LunchBreak = 0

        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0

        Dim Gasnum As Integer
        ' GasLists and TimeCount are walked with the same index, so TimeCount needs at least as
        ' many entries as GasLists.
        For Gasnum = 0 To GasLists.Length - 1
            With GasLists(Gasnum)
                .Names = ""
                .FullScale = NO_VALUE
                .Upper_Limit = NO_VALUE
                .Digit = NO_VALUE
                .Points = NO_VALUE
                .Units = ""
                .Avr = NO_VALUE
                .Max = NO_VALUE
                .Min = NO_VALUE
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#
                .Enabled = False
                .Warning = NO_VALUE
                .Alarm = NO_VALUE
                .Stel = NO_VALUE
                .Twa = NO_VALUE
                .Ratio = NO_VALUE
                'IR
                .IR_Hi_Chg = NO_VALUE
                .IR_Hi_FullScale = NO_VALUE
                .IR_Hi_Point = NO_VALUE
                .IR_Hi_Unit = ""

            End With
            TimeCount(Gasnum) = 0
        Next Gasnum
        ' The event counters are cleared with the header, so events are counted afresh each time
        ' the header is rebuilt.
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0         ' device
        mEventCount = 0             ' device

    End Sub

    'Interval Buffer
    'タイマー４s時
    Friend Overrides Sub setHeaderBuffer()
        ' LogNo is -1 here, whereas ClearHeaderBuffer uses 0. Dates and Last both get the same
        ' current time.
        GasBase.LogNo = -1
        GasBase.Names = ""
        GasBase.Dates = Now()
        GasBase.Last = Now()
        GasBase.SerialNo = SerialNumber.Read
        GasBase.StationID = Station
        GasBase.UserID = User
        GasBase.FolderID = ""
        ' The interval comes from the device's trend-cycle setting, and the remaining header
        ' counters and range limits start at zero.
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Sampling = 0
        GasBase.BarHole = False
        GasBase.Dcount = 0
        GasBase.LunchBreak = 0

        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        GasBase.ppm_lo = 0
        GasBase.ppm_hi = 0
        GasBase.vol_lo = 0
        GasBase.vol_hi = 0

        Dim Gasnum, port As Integer
        For Gasnum = 0 To GasLists.Length - 1
            With GasLists(Gasnum)
                ' ch2port turns the channel index into the device port used to index every Read
                ' array. For example, if channel 2 maps to port 4, GasLists(2) takes its name,
                ' scale and alarms from element 4 of each read. A result of -1 blanks and disables
                ' the entry.
                port = ch2port(Gasnum)
                If port <> -1 Then
                    .Names = Name.Read.Data(port)
                    .FullScale = FullScale.Read.Data(port)
                    .Digit = Digit.Read.Data(port)
                    .Points = Point.Read.Point(port)
                    ' The device holds the unit as a code, and CodeUnitStr converts it to text for
                    ' display.
                    .Units = g_ClsOther.CodeUnitStr(Unit.Read.Data(port))
                    .Warning = FirstAlarm.Read.SensorValue(port)
                    .Alarm = SecondAlarm.Read.SensorValue(port)
                    .Stel = STELAlarm.Read.SensorValue(port)
                    .Twa = TWAAlarm.Read.SensorValue(port)

                    .Enabled = True
                Else
                    .Names = ""
                    .FullScale = NO_VALUE
                    .Digit = NO_VALUE
                    .Points = NO_VALUE
                    .Units = ""
                    .Warning = NO_VALUE
                    .Alarm = NO_VALUE
                    .Stel = NO_VALUE
                    .Twa = NO_VALUE

                    .Enabled = False
                End If
                ' Average, maximum and minimum, with their dates, start empty for every channel,
                ' enabled or not.
                .Avr = NO_VALUE
                .Max = NO_VALUE
                .Min = NO_VALUE
                .MaxDate = #1/1/1900#
                .MinDate = #1/1/1900#

                .IR_Hi_Chg = NO_VALUE
                .IR_Hi_FullScale = NO_VALUE
                .IR_Hi_Point = NO_VALUE
                .IR_Hi_Unit = ""
            End With
            ' TimeCount is reset per channel, alongside the statistics above.
            TimeCount(Gasnum) = 0
        Next Gasnum
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0         ' device
        mEventCount = 0             ' device


    End Sub


    'Bamp Buffer
    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal before_concentration As Single, ByVal judge As Single)
        ' Stores one bump-test outcome in row 0 of the history table, at the port index that
        ' ch2port gives for gasNo. A channel with no sensor (-1) is ignored. setHistBuffer begins
        ' with ClearHistBuffer, which resets After, Before and BumpJudge, so this call belongs
        ' after the history buffer is built.
        Dim port As Integer = ch2port(gasNo)
        If port <> -1 Then
            GasDataHist(port, 0).After = after_result
            GasDataHist(port, 0).Before = before_concentration
            GasDataHist(port, 0).BumpJudge = judge
        End If
    End Sub


#End Region

#Region "History Buffer"

    'リモートの履歴機能用
    ''' <summary>
    ''' 履歴データをバッファに展開
    ''' </summary>
    ''' <param name="dates"></param>
    ''' <remarks></remarks>
    Friend Overrides Sub setHistBuffer(ByVal dates As Date)
        ' Builds a one-row history. The table is cleared, the given date becomes mDates(0) and
        ' mCount is set to 1. Row 0 of each channel below m_SensorDataCount is then filled from
        ' the device settings.
        Try
            ClearHistBuffer()

            mDates(0) = dates
            mCount = 1

            Dim gasNo As Short
            Dim port As Integer
            For gasNo = 0 To m_SensorDataCount - 1
                ' Rows are indexed by channel number, while the device reads use the port from
                ' ch2port. A channel with no port gets empty text and NO_VALUE.
                port = ch2port(gasNo)
                If port <> -1 Then
                    GasDataHist(gasNo, 0).GasName = Name.Read.Data(port)
                    GasDataHist(gasNo, 0).FullScale = FullScale.Read.Data(port)
                    GasDataHist(gasNo, 0).Ratio = NO_VALUE
                    GasDataHist(gasNo, 0).Digit = Digit.Read.Data(port)
                    GasDataHist(gasNo, 0).point = Point.Read.Point(port)
                    GasDataHist(gasNo, 0).unit = g_ClsOther.CodeUnitStr(Unit.Read.Data(port))
                    GasDataHist(gasNo, 0).Warn = FirstAlarm.Read.SensorValue(port)
                    GasDataHist(gasNo, 0).Alarm = SecondAlarm.Read.SensorValue(port)
                    ' ThirdAlarm fills AlarmH and AutoCALDensity fills Applied. Ratio stays
                    ' NO_VALUE in both branches.
                    GasDataHist(gasNo, 0).AlarmH = ThirdAlarm.Read.SensorValue(port)

                    GasDataHist(gasNo, 0).Applied = AutoCALDensity.Read.SensorValue(port)
                Else
                    GasDataHist(gasNo, 0).GasName = ""
                    GasDataHist(gasNo, 0).FullScale = NO_VALUE
                    GasDataHist(gasNo, 0).Ratio = NO_VALUE
                    GasDataHist(gasNo, 0).Digit = NO_VALUE
                    GasDataHist(gasNo, 0).point = NO_VALUE
                    GasDataHist(gasNo, 0).unit = ""
                    GasDataHist(gasNo, 0).Warn = NO_VALUE
                    GasDataHist(gasNo, 0).Alarm = NO_VALUE
                    GasDataHist(gasNo, 0).AlarmH = NO_VALUE
                    GasDataHist(gasNo, 0).Applied = NO_VALUE
                End If
                ' LunchBreak and the IR fields are set the same way for every channel, whether it
                ' has a port or not.
                GasDataHist(gasNo, 0).LunchBreak = 0

                'IR
                GasDataHist(gasNo, 0).IR_Hi_Chg = NO_VALUE
                GasDataHist(gasNo, 0).IR_Hi_FullScale = NO_VALUE
                GasDataHist(gasNo, 0).IR_Hi_Point = NO_VALUE
                GasDataHist(gasNo, 0).IR_Hi_Unit = ""
            Next
        Catch ex As Exception
            ' A failure is only logged, with its message and stack trace. The buffer stays as far
            ' as it got: already cleared and possibly part-filled.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub


#End Region

    ''' <summary>
    ''' Records EventNo for one gas in the event table and returns the row used. GasNo 0 to 5 maps
    ''' to Gas1Event through Gas6Event.
    ''' </summary>
    Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, _
                            ByVal EventNo As Long, ByVal BaseDate As DateTime, ByVal CommonDat As String) As Integer
        Dim i As Integer, j As Integer = -1
        ' Looks for the first existing row with the same Dates whose slot for this gas is still
        ' NO_VALUE. This lets events of different gases at one moment share a row.
        Select Case GasNo
            Case 0
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas1Event = NO_VALUE Then j = i : Exit For
                    End If
                Next i
            Case 1
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas2Event = NO_VALUE Then j = i : Exit For
                    End If
                Next i
            Case 2
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas3Event = NO_VALUE Then j = i : Exit For
                    End If
                Next i
            Case 3
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas4Event = NO_VALUE Then j = i : Exit For
                    End If
                Next i
            Case 4
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas5Event = NO_VALUE Then j = i : Exit For
                    End If
                Next i
            Case 5
                For i = 0 To mEventCount - 1
                    If GasEvents(i).Dates = Dates Then
                        If GasEvents(i).Gas6Event = NO_VALUE Then j = i : Exit For
                    End If
                Next i
        End Select
        ' When no matching free row exists, a new row is appended at mEventCount with all six
        ' slots blanked. For example, gas 0 at some time opens row 0 (count 1), and gas 2 at that
        ' time fills Gas3Event of row 0. A second gas 0 event at the same time finds the slot
        ' taken and opens row 1. A GasNo outside 0 to 5 matches nothing and leaves a new row with
        ' every slot NO_VALUE.
        If j < 0 Then
            j = mEventCount
            GasEvents(j).Gas1Event = NO_VALUE
            GasEvents(j).Gas2Event = NO_VALUE
            GasEvents(j).Gas3Event = NO_VALUE
            GasEvents(j).Gas4Event = NO_VALUE
            GasEvents(j).Gas5Event = NO_VALUE
            GasEvents(j).Gas6Event = NO_VALUE
            mEventCount += 1
        End If
        Select Case GasNo
            Case 0
                GasEvents(j).Gas1Event = EventNo
            Case 1
                GasEvents(j).Gas2Event = EventNo
            Case 2
                GasEvents(j).Gas3Event = EventNo
            Case 3
                GasEvents(j).Gas4Event = EventNo
            Case 4
                GasEvents(j).Gas5Event = EventNo
            Case 5
                GasEvents(j).Gas6Event = EventNo
        End Select
        ' BaseDate and CommonData are overwritten on every call, so a shared row keeps the values
        ' from the last gas added to it.
        GasEvents(j).Dates = Dates
        GasEvents(j).BaseDate = BaseDate
        GasEvents(j).CommonData = CommonDat
        Return j
    End Function
End Class
