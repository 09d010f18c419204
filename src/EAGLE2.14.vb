' Fills the device's in-memory log buffers from settings read off the instrument. setHeaderBuffer
' resets the log header and the per-channel gas list. setHistBuffer clears the history buffer and
' fills its first row per channel. setBumpBuffer writes one bump-test result to every channel a
' gas combination covers, and AddEvents merges an event into the event table by timestamp.
' Channels map to device ports through ch2port, and a channel with no port (-1) gets -101 markers
' and empty strings instead of readings. setHeaderBuffer also zeroes the event counters that
' AddEvents appends to.
Imports System.Math
Imports DockingE2.SDM3Ex.Eagle2
Imports DockingE2.BaseDevice
Partial Public Class EAGLE2
    Inherits BaseDevice

#Region "Structure"

    Friend Overrides Sub setHeaderBuffer()

        GasBase.LogNo = -1
        GasBase.Names = ""
        GasBase.Dates = Now
        GasBase.Last = Now
        GasBase.SerialNo = SerialNumber.Read
        ' Station and user selections are 1-based, so 1 is subtracted to index the lists; a
        ' selection of 0 would give index -1.
        GasBase.StationID = StationID.Read.List(Station_User.Read.Station - 1)
        GasBase.UserID = UserID.Read.List(Station_User.Read.User - 1)
        GasBase.FolderID = ""
        GasBase.Interval = IntervalTrendCycle.Read
        GasBase.Sampling = 0
        GasBase.BarHole = False
        GasBase.Dcount = 0
        GasBase.LunchBreak = 0
        GasBase.LEL_lo = 0
        GasBase.LEL_hi = 0
        ' The first four CAT alarm values are taken in the order ppm low, ppm high, vol low, vol
        ' high, and CLng rounds them to whole numbers; the LEL limits stay zero.
        GasBase.ppm_lo = CLng(CATAlarm.Read.SensorValue(0))
        GasBase.ppm_hi = CLng(CATAlarm.Read.SensorValue(1))
        GasBase.vol_lo = CLng(CATAlarm.Read.SensorValue(2))
        GasBase.vol_hi = CLng(CATAlarm.Read.SensorValue(3))

        Dim j As Integer
        For i As Integer = 0 To GasLists.Length - 1
            j = ch2port(CShort(i))
            If Not j = -1 Then
                GasLists(i).Names = Name.Read.Data(j)
                GasLists(i).FullScale = FullScale.Read.Data(j)
                GasLists(i).Digit = Digit.Read.Data(j)
                GasLists(i).Points = Point.Read.Point(j)
                GasLists(i).Units = g_ClsOther.CodeUnitStr(CInt(Unit.Read.Data(j)))
                GasLists(i).Warning = FirstAlarm.Read.SensorValue(j)
                GasLists(i).Alarm = SecondAlarm.Read.SensorValue(j)
                GasLists(i).Stel = STELAlarm.Read.SensorValue(j)
                GasLists(i).Twa = TWAAlarm.Read.SensorValue(j)
                ' Ratio is read only for port 0, so other assigned channels keep their previous
                ' Ratio value.
                If j = 0 Then GasLists(i).Ratio = Ratio.Read.Data(j)
                GasLists(i).Enabled = True
            Else
                GasLists(i).Names = ""
                GasLists(i).FullScale = -101.0F
                GasLists(i).Digit = -101.0F
                GasLists(i).Points = -101
                GasLists(i).Units = ""
                GasLists(i).Warning = -101.0F
                GasLists(i).Alarm = -101.0F
                GasLists(i).Stel = -101.0F
                GasLists(i).Twa = -101.0F
                GasLists(i).Ratio = -101.0F
                GasLists(i).Enabled = False
            End If
            ' These statistics and IR high-range fields are reset on every channel, assigned or
            ' not.
            GasLists(i).Avr = -101.0F
            GasLists(i).Max = -101.0F
            GasLists(i).Min = -101.0F
            GasLists(i).MaxDate = #1/1/1900#
            GasLists(i).MinDate = #1/1/1900#
            GasLists(i).IR_Hi_Chg = -101.0F
            GasLists(i).IR_Hi_FullScale = -101.0F
            GasLists(i).IR_Hi_Point = -101
            GasLists(i).IR_Hi_Unit = ""
            ' TimeCount is indexed by the same channel number, so it must be at least as long as
            ' GasLists.
            TimeCount(i) = 0
        Next i
        cntEvent = 0
        curDate = #1/1/1900#
        mUnitEventCount = 0
        mEventCount = 0
    End Sub

    Friend Overrides Sub setBumpBuffer(ByVal gasNo As Short, ByVal after_result As Single, ByVal defore_concentration As Single, ByVal judge As Single)
        For j As Short = 0 To 5
            ' The sensor value is a bit mask over six channels, where bit j selects channel j. For
            ' example, mask 5 (binary 101) writes the result to channels 0 and 2. Only row 0 of
            ' the history is written, and judge is rounded by CInt.
            If (GasCombination.Read.Sensor(CInt(gasNo)) And CLng(2 ^ j)) = 2 ^ j Then
                GasDataHist(j, 0).After = after_result
                GasDataHist(j, 0).Before = defore_concentration
                GasDataHist(j, 0).BumpJudge = CInt(judge)
            End If
        Next
    End Sub

    Friend Overrides Sub setHistBuffer(ByVal dates As Date)

        Try
            ' The buffer holds a single row dated by the caller; mCount = 1 marks it as the only
            ' valid row.
            ClearHistBuffer()
            mDates(0) = dates
            mCount = 1

            Dim j As Integer
            For i As Short = 0 To 5
                j = ch2port(i)
                If Not j = -1 Then
                    GasDataHist(i, 0).GasName = Name.Read.Data(j)
                    GasDataHist(i, 0).FullScale = FullScale.Read.Data(j)
                    ' As in the header, Ratio is filled only for port 0.
                    If j = 0 Then GasDataHist(i, 0).Ratio = Ratio.Read.Data(j)
                    GasDataHist(i, 0).Digit = Digit.Read.Data(j)
                    GasDataHist(i, 0).point = Point.Read.Point(j)
                    GasDataHist(i, 0).unit = g_ClsOther.CodeUnitStr(CInt(Unit.Read.Data(j)))
                Else
                    GasDataHist(i, 0).GasName = ""
                    GasDataHist(i, 0).FullScale = -101.0!
                    GasDataHist(i, 0).Ratio = -101.0!
                    GasDataHist(i, 0).Digit = -101.0!
                    GasDataHist(i, 0).point = -101
                    GasDataHist(i, 0).unit = ""
                End If

                ' Ports 4 to 6 carry IR auto-range data, indexed 0 to 2 by j - 4, so port 5 reads
                ' entry 1. An unassigned channel (j = -1) falls to the Else branch.
                If j = 4 Or j = 5 Or j = 6 Then
                    GasDataHist(i, 0).LunchBreak = 0
                    GasDataHist(i, 0).IR_Hi_Chg = IRAutoRange.Read.changeDenst(j - 4)
                    GasDataHist(i, 0).IR_Hi_FullScale = IRAutoRange.Read.IR_HiFullScale(j - 4)
                    GasDataHist(i, 0).IR_Hi_Point = CInt(IRAutoRange.Read.IR_HiPoint(j - 4))
                    GasDataHist(i, 0).IR_Hi_Unit = CStr(IRAutoRange.Read.IR_HiUnit(j - 4))
                Else
                    GasDataHist(i, 0).LunchBreak = 0
                    GasDataHist(i, 0).IR_Hi_Chg = -101.0F
                    GasDataHist(i, 0).IR_Hi_FullScale = -101.0F
                    GasDataHist(i, 0).IR_Hi_Point = -101
                    GasDataHist(i, 0).IR_Hi_Unit = ""
                End If
            Next i
        Catch ex As Exception
            ' Failures are logged and not rethrown, so the buffer may be left partly filled.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub
    ''' <summary>
    ''' Looks for an existing row with the same Dates whose slot for this gas is still -101 (empty);
    ''' if none exists, it appends a row with all six slots empty. Returns the row used. For
    ''' example, a gas 0 event and a gas 2 event at the same time share one row, while a second gas
    ''' 0 event at that time opens a new row. A GasNo outside 0 to 5 skips the search and appends a
    ''' row with no slot set.
    ''' </summary>
    Private Function AddEvents(ByVal GasNo As Integer, ByVal Dates As Date, ByVal EventNo As Long, ByVal BaseDate As Date) As Integer

        Dim c As Integer
        Dim Index As Integer = -1
        Select Case GasNo
            Case 0
                For c = 0 To CInt(mEventCount - 1)
                    If GasEvents(c).Dates = Dates Then
                        If GasEvents(c).Gas1Event = -101 Then
                            Index = c
                            Exit For
                        End If
                    End If
                Next c
            Case 1
                For c = 0 To CInt(mEventCount - 1)
                    If GasEvents(c).Dates = Dates Then
                        If GasEvents(c).Gas2Event = -101 Then
                            Index = c
                            Exit For
                        End If
                    End If
                Next c
            Case 2
                For c = 0 To CInt(mEventCount - 1)
                    If GasEvents(c).Dates = Dates Then
                        If GasEvents(c).Gas3Event = -101 Then
                            Index = c
                            Exit For
                        End If
                    End If
                Next c
            Case 3
                For c = 0 To CInt(mEventCount - 1)
                    If GasEvents(c).Dates = Dates Then
                        If GasEvents(c).Gas4Event = -101 Then
                            Index = c
                            Exit For
                        End If
                    End If
                Next c
            Case 4
                For c = 0 To CInt(mEventCount - 1)
                    If GasEvents(c).Dates = Dates Then
                        If GasEvents(c).Gas5Event = -101 Then
                            Index = c
                            Exit For
                        End If
                    End If
                Next c
            Case 5
                For c = 0 To CInt(mEventCount - 1)
                    If GasEvents(c).Dates = Dates Then
                        If GasEvents(c).Gas6Event = -101 Then
                            Index = c
                            Exit For
                        End If
                    End If
                Next c
        End Select

        '' new data
        If Index < 0 Then
            ' A new row goes at mEventCount, so GasEvents must already have room for it, since no
            ' bound is checked here.
            Index = CInt(mEventCount)
            GasEvents(Index).Gas1Event = -101
            GasEvents(Index).Gas2Event = -101
            GasEvents(Index).Gas3Event = -101
            GasEvents(Index).Gas4Event = -101
            GasEvents(Index).Gas5Event = -101
            GasEvents(Index).Gas6Event = -101
            mEventCount += 1
        End If

        Select Case GasNo
            Case 0
                ' CInt throws an OverflowException if EventNo is outside the Integer range.
                GasEvents(Index).Gas1Event = CInt(EventNo)
            Case 1
                GasEvents(Index).Gas2Event = CInt(EventNo)
            Case 2
                GasEvents(Index).Gas3Event = CInt(EventNo)
            Case 3
                GasEvents(Index).Gas4Event = CInt(EventNo)
            Case 4
                GasEvents(Index).Gas5Event = CInt(EventNo)
            Case 5
                GasEvents(Index).Gas6Event = CInt(EventNo)
        End Select

        ' Dates and BaseDate are rewritten even on a merged row, so the latest call's BaseDate
        ' wins.
        GasEvents(Index).Dates = Dates
        GasEvents(Index).BaseDate = BaseDate
        Return Index
    End Function

#End Region


End Class
