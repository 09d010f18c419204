' Part of the main form that runs calibration and bump steps across the shared g_Cradles
' collection: it checks devices for a pending pump condition, waits out a warm-up delay, stores
' each device's last calibration and bump results through the log database connection, and drives
' four solenoid indicator lights. Per-device fields booleanTmp and datetimeTmp act as flags
' between passes and methods. All light changes go through SolenoidSignal, which moves the work
' onto the UI thread. getCalResult blocks while a device's flash read thread is still alive.
Imports System.Threading
Imports System.Data.OleDb
Imports Microsoft.VisualBasic

Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the signal controls that SolenoidSignal_ looks up by name, so the names "sigSolenoid1"
    ''' to "sigSolenoid4" must match the names of those controls.
    ''' </summary>
    Friend WithEvents pnlSolenoidSignal As System.Windows.Forms.Panel
    Friend WithEvents sigSolenoid1 As Signal
    Friend WithEvents sigSolenoid2 As Signal
    Friend WithEvents sigSolenoid3 As Signal
    Friend WithEvents sigSolenoid4 As Signal

    ''' <summary>
    ''' Returns True when at least one device in the given status has no "1" in its entry at
    ''' cylinderCnt - 1 and its BalvePomp reads 1; otherwise solenoid 1 is switched off. cylinderCnt
    ''' is 1-based.
    ''' </summary>
    Private Function RemainAirRefresh(ByVal cylinderCnt As Integer, ByVal Status As BaseDevice.EnumStatus) As Boolean
        Dim device As BaseDevice
        Dim flag As Boolean = False

        For Each cradle As BaseCradle In g_Cradles
            device = cradle.Device
            ' InStr returns 0 when "1" is absent. AndAlso stops at the first false test, so
            ' BalvePomp.Read is only called for devices that passed the earlier checks.
            If (device IsNot Nothing) AndAlso ((device.Status = Status) AndAlso (InStr(device(cylinderCnt - 1), "1") = 0)) AndAlso (device.BalvePomp.Read = 1) Then
                flag = True
            End If
        Next

        If Not flag Then
            SolenoidSignal("sigSolenoid1", Signal.EnumSignal.OFF)
        End If


        Return flag
    End Function

#Region "WarmUpWait"
    ''' <summary>
    ''' The first pass counts EAGLE2 devices in the status whose entry starts with "1" and whose
    ''' booleanTmp is set. The second pass runs once and clears the flag on those whose datetimeTmp
    ''' is at least 3000 ms old, so younger devices keep their flag for a later call.
    ''' </summary>
    Private Sub WarmUpWait(ByVal cylinderCnt As Integer, ByVal Status As BaseDevice.EnumStatus)
        Dim device As BaseDevice
        Dim n As Integer = 0
        For Each cradle As BaseCradle In g_Cradles
            device = cradle.Device
            If (device IsNot Nothing AndAlso device.Model = "EAGLE2") Then
                ' InStr = 1 means the entry begins with "1", which is the opposite case to
                ' RemainAirRefresh.
                If device.Status = Status AndAlso InStr(device(cylinderCnt - 1), "1") = 1 Then
                    If device.booleanTmp Then n += 1


                End If
            End If

            ' Adds 10 ms per cradle, so a pass over 8 cradles takes about 80 ms.
            System.Threading.Thread.Sleep(10)
        Next

        For Each cradle As BaseCradle In g_Cradles


            ' Once every counted flag has been cleared, the remaining cradles are skipped.
            If n = 0 Then Exit For

            device = cradle.Device
            If device IsNot Nothing Then
                If device.Model = "EAGLE2" Then
                    If device.Status = Status AndAlso InStr(device(cylinderCnt - 1), "1") = 1 Then
                        If device.booleanTmp Then
                            Dim tmpNowTime As DateTime = Now()
                            Dim tmpDiffResult As TimeSpan = tmpNowTime.Subtract(device.datetimeTmp)
                            ' Example: if datetimeTmp is 10:00:00.000, a check at 10:00:02.900
                            ' gives 2900 ms and the flag stays set; a check at 10:00:03.000 clears
                            ' it.
                            If tmpDiffResult.TotalMilliseconds >= 3000 Then
                                device.booleanTmp = False
                                n -= 1
                            End If

                        End If

                    End If


                End If

            End If
            System.Threading.Thread.Sleep(10)
        Next

    End Sub
#End Region

    ''' <summary>
    ''' The first pass sets booleanTmp from Did(). The second pass, for each device where Did() is
    ''' true, waits for its flash read, reads the last calibration, and writes the history and port
    ''' calibration. It then snapshots LastBump, reads the new bump and writes the port bump.
    ''' </summary>
    Private Sub getCalResult(ByVal calDatePc As DateTime, ByVal logOleDB As General.OleDbCon)
        Dim cal As StructureCal()
        Dim domn As Integer = 0
        Dim str As String
        Dim CalVal1 As BaseCommunication.StructureCommandResponse19
        Dim bumpVal As String = ""
        Dim index As Integer
        Dim device As BaseDevice

        domn = 0
        For Each cradle As BaseCradle In g_Cradles
            device = cradle.Device
            If Not device Is Nothing Then
                Try
                    If device.Did() Then
                        device.booleanTmp = True
                        domn += 1
                    Else
                        device.booleanTmp = False

                    End If

                Catch ex As Exception
                    ' Errors raised here with vbObjectError + 513 were already written through
                    ' WriteLogList and given err -5. Only other exceptions get err -9 and an
                    ' application log entry.
                    If Err.Number <> vbObjectError + 513 Then
                        device.err = -9
                        device.ErrDescription = "7567:getCalResult() " + ex.Message


                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)


                    End If

                End Try

            End If

        Next cradle

        cal = Nothing
        For Each cradle As BaseCradle In g_Cradles
            device = cradle.Device
            If Not device Is Nothing Then
                Try
                    If device.Did() Then
                        ' Polls once per second and calls DoEvents so the form stays responsive
                        ' until the thread is gone or finished.
                        While device.threadFlashMemoryPartRead IsNot Nothing AndAlso device.threadFlashMemoryPartRead.IsAlive
                            System.Threading.Thread.Sleep(1000)
                            Windows.Forms.Application.DoEvents()
                        End While

                        ' A nonzero result counts as a failed read. Err.Raise jumps to the Catch,
                        ' which skips the database writes for this device, and the loop goes on to
                        ' the next cradle.
                        index = device.LastCalibrationRead()
                        If index <> 0 Then
                            str = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(1, str)
                            device.err = -5
                            Err.Raise(vbObjectError + 513, , str)
                        End If

                        device.InsertLastCalHist(logOleDB)
                        device.UpdatePortCal(logOleDB)

                        ' Sizes the local arrays to hold a copy of LastBump before LastBumpRead
                        ' overwrites it.
                        ReDim CalVal1.Read.Before(device.SensorCmdCount - 1)
                        ReDim CalVal1.Read.After(device.SensorCmdCount - 1)
                        ReDim CalVal1.Read.CalDate(device.SensorCmdCount - 1)

                        For intIndexSensor As Integer = 1 To device.SensorCmdCount


                            CalVal1.Read.CalDate(intIndexSensor - 1) = device.LastBump.Read.CalDate(intIndexSensor - 1)
                            CalVal1.Read.Before(intIndexSensor - 1) = device.LastBump.Read.Before(intIndexSensor - 1)
                            CalVal1.Read.After(intIndexSensor - 1) = device.LastBump.Read.After(intIndexSensor - 1)


                        Next

                        index = device.LastBumpRead()

                        If index <> 0 Then
                            str = g_ClsAppMessage.GetMessage("Message061")
                            WriteLogList(1, str)
                            device.err = -5
                            Err.Raise(vbObjectError + 513, , str)
                        End If


                        For intIndexSensor As Integer = 1 To device.SensorCmdCount

                            ' For each sensor whose calibration date differs from the newly read
                            ' bump date, the earlier bump values are restored. Example: if sensor
                            ' 2 has equal dates, its new bump is kept; otherwise the snapshot goes
                            ' back.
                            If device.LastCalibration.Read.CalDate(intIndexSensor - 1) <> device.LastBump.Read.CalDate(intIndexSensor - 1) Then
                                device.LastBump.Read.CalDate(intIndexSensor - 1) = CalVal1.Read.CalDate(intIndexSensor - 1)
                                device.LastBump.Read.Before(intIndexSensor - 1) = CalVal1.Read.Before(intIndexSensor - 1)
                                device.LastBump.Read.After(intIndexSensor - 1) = CalVal1.Read.After(intIndexSensor - 1)
                            End If
                        Next
                        device.UpdatePortBump(logOleDB)

                    End If

                Catch ex As Exception
                    If Err.Number <> vbObjectError + 513 Then
                        device.err = -9
                        device.ErrDescription = "7664:getCalResult() " + ex.Message

                        g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbNewLine & ex.StackTrace)

                    End If

                Finally

                End Try
            End If
        Next cradle
    End Sub

    ''' <summary>
    ''' Sets the named light green and the other three off. A name outside the four only triggers
    ''' the first call.
    ''' </summary>
    Public Sub ExclusiveSolenoid(ByVal Name As String)
        SolenoidSignal(Name, Signal.EnumSignal.GREEN)
        If Name = "sigSolenoid1" Then
            SolenoidSignal("sigSolenoid2", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid3", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid4", Signal.EnumSignal.OFF)
        ElseIf Name = "sigSolenoid2" Then
            SolenoidSignal("sigSolenoid1", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid3", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid4", Signal.EnumSignal.OFF)
        ElseIf Name = "sigSolenoid3" Then
            SolenoidSignal("sigSolenoid1", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid2", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid4", Signal.EnumSignal.OFF)
        ElseIf Name = "sigSolenoid4" Then
            SolenoidSignal("sigSolenoid1", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid2", Signal.EnumSignal.OFF)
            SolenoidSignal("sigSolenoid3", Signal.EnumSignal.OFF)
        End If
    End Sub

    ''' <summary>
    ''' Returns the light's previous state. When called from a worker thread, Invoke runs
    ''' SolenoidSignal_ on the UI thread and blocks until it finishes.
    ''' </summary>
    Private Function SolenoidSignal(ByVal Name As String, ByVal sig As Signal.EnumSignal) As Signal.EnumSignal
        If Me.InvokeRequired Then
            Dim d As New DelegateSolenoidSignal(AddressOf SolenoidSignal_)
            Return Me.Invoke(d, Name, sig)
        Else
            Return SolenoidSignal_(Name, sig)
        End If
    End Function

    Private Function SolenoidSignal_(ByVal Name As String, ByVal sig As Signal.EnumSignal) As Signal.EnumSignal
        Dim s As Signal = g_ClsOther.GetControlByName(pnlSolenoidSignal.Controls, Name)

        ' Saves the old value as the result before changing it, so callers learn the prior state.
        SolenoidSignal_ = s.Signal
        s.Signal = sig
    End Function

    ''' <summary>
    ''' Keeps reading AD values from devices in Calibration or Bump status until sec seconds have
    ''' passed, and ignores any read exceptions.
    ''' </summary>
    Public Sub stabirizeWait(ByVal sec As Integer)
        Dim dev As BaseDevice = Nothing
        Dim result As Integer
        Dim d As DateTime = Now.AddSeconds(sec)

        While Now < d
            For Each cradle As Object In g_Cradles
                dev = cradle.Device
                If dev IsNot Nothing Then
                    Try
                        If dev.Status = BaseDevice.EnumStatus.Calibration Or _
                            dev.Status = BaseDevice.EnumStatus.Bump Then
                            result = dev.ADValueRead()

                        End If

                    Catch ex As Exception

                    End Try

                End If

                ' Sleeps 1 s per cradle, and the deadline is only checked after a full pass. With
                ' 4 cradles a pass takes about 4 s, so sec = 5 can run for about 8 s.
                System.Threading.Thread.Sleep(1000)
            Next

        End While
    End Sub


End Class
