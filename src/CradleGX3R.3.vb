' Reads the cradle's stored log block by block into an ASCII text file, and runs the cradle's
' endless polling loop. SDMLogRead sends "SD"/"R" commands with a rising hex address, strips the
' framing from each reply and appends it to the file until a block holding only two line breaks
' arrives. Polling switches between two modes using the shared m_Polling flag. While the flag is
' set, it confirms the port at a fixed interval, reloads the cradle's identity if any of it is
' missing, and checks the cradle. While the flag is cleared, it carries out the request named by
' the attached device's Status, drives the cradle LEDs, and sets the flag again when done.
Imports System.Management
Imports System.IO
Imports DockingE2.General

Partial Public Class CradleGX3R
    Inherits BaseCradle


    ''' <summary>
    ''' Read log of cradle.
    ''' </summary>
    ''' <param name="FilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SDMLogRead(ByVal FilePath As String) As Integer
        ' Returns 0 when the end block is reached, the nonzero code from the send call if a
        ' command fails, or -9 if any exception is thrown, such as a file error or a reply too
        ' short to strip.
        Try
            ' The timeout is set on the shared field and is not restored, so it also applies to
            ' later commands on this cradle.
            m_CommTimeOut = 5
            Dim CtrlCode As String = "SD"
            Dim Command As String = "R"
            Dim Head As String = ""
            Dim Log As String = ""
            Dim ReadAddress As Integer = 0
            Dim Ret As Integer
            ' FileMode.Create overwrites any existing file at FilePath, so a failed read leaves a
            ' truncated file rather than the old one.
            Dim FS As New FileStream(FilePath, FileMode.Create)
            Dim SW As New StreamWriter(FS, System.Text.Encoding.ASCII)

            While True
                ' The block address is sent as upper-case hex, padded to at least four digits. For
                ' example, 0 gives "0000", 255 gives "00FF" and 4096 gives "1000". PadLeft never
                ' truncates, so addresses above FFFF give five digits.
                Head = Hex(ReadAddress).PadLeft(4, "0"c)
                ' The reply comes back in Log and replaces the previous block.
                Ret = MakeCmdStrAndSendCmdStr(CtrlCode, Command, Head, EOT, Log)
                If Ret <> 0 Then
                    ' The writer is closed before returning the send error, so the blocks already
                    ' received stay in the file.
                    SW.Close()
                    Return Ret
                End If
                ' Any reply shorter than 15 characters makes Substring throw, which ends the read
                ' with -9.
                Log = Log.Substring(15) 'Remove Reply "OK,SDxxxx,"
                ' Drops the last four characters of the reply.
                Log = Log.Substring(0, (Log.Length - 4)) '\r\nxx
                ' VB Trim removes only spaces, so line breaks inside the block survive and the end
                ' test below can still match.
                Log = Trim(Log)
                ' The block is written before the end test, so the terminating pair of line breaks
                ' also ends up in the file.
                SW.Write(Log)

                ' The end of the log is a block that is exactly CR LF CR LF after stripping. The
                ' loop has no other exit apart from a failed send or an exception.
                If Log = ControlChars.CrLf & ControlChars.CrLf Then
                    Exit While
                End If

                ReadAddress += 1

            End While

            SW.Close()

            Return 0
        Catch ex As Exception
            Return -9
        End Try


    End Function

    ''' <summary>
    ''' Never returns normally. It loops every 100 ms and only leaves when an exception escapes to
    ''' the outer handler, where it is logged.
    ''' </summary>
    Friend Sub Polling()
        Try
            Dim Ret As Integer
            Dim Msg As String
            Dim CTimeForComPort As Date = Now

            Do While True

                ' Two modes: routine port checks while m_Polling is set, and handling of a device
                ' request while it is cleared.
                If m_Polling Then
                    ' The port is checked at most once per InquiryInterval seconds, even though
                    ' the loop wakes every 100 ms.
                    If Now >= CTimeForComPort Then
                        If ConfirmCommPort() = True Then
                            ' The full identity read, clock set and solenoid read run only while
                            ' the serial number, ROM number or checksum is missing, typically
                            ' after first connection.
                            If SerialNumber.Read Is Nothing OrElse RomNumber.Read Is Nothing OrElse SUMValue.Read Is Nothing Then
                                Call ReadCradle()
                                Call ReadCradle2()
                                Call DateTimeWrite(Now())
                                Call SolenoidTypeRead()
                            End If
                            Call CradleCheck()
                        End If
                        ' The next check is scheduled whether or not the port was confirmed.
                        CTimeForComPort = Now.AddSeconds(g_Setting.InquiryInterval)
                    End If
                Else
                    ' If no device is attached, or its Status matches none of the branches below,
                    ' m_Polling stays cleared and the loop only sleeps.
                    If Device IsNot Nothing Then
                        If Device.Status = BaseDevice.EnumStatus.Download Then
                            Try
                                ' The device list is refreshed and both LEDs blink orange before
                                ' the log download starts. An LED failure is only logged and does
                                ' not stop the download.
                                g_MainForm.RefreshDeviceList()
                                Ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If Ret <> 0 Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                End If
                                Ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If Ret <> 0 Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                End If
                                Device.DownloadLogs()
                            Catch ex As Exception
                            Finally
                                ' Each request branch sets m_Polling again in Finally, so routine
                                ' polling resumes even if the request throws.
                                m_Polling = True
                            End Try
                        ElseIf Device.Status = BaseDevice.EnumStatus.GoOff Then

                            Try
                                Ret = Device.PowerOffWrite()
                                If Ret <> 0 Then
                                    Msg = g_ClsAppMessage.GetMessage("Message061")
                                    g_MainForm.WriteLogList(1, Msg)
                                Else
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message589"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                    ' After a successful power-off, the device is removed from the
                                    ' global list and Device is cleared, so later passes skip this
                                    ' branch. The next port check is pushed one interval out.
                                    g_Cradles.RemoveDeviceByID(Device.ID)
                                    Device = Nothing
                                    CTimeForComPort = Now.AddSeconds(g_Setting.InquiryInterval)
                                    g_MainForm.RefreshDeviceList()

                                    Ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                                    If Ret <> 0 Then
                                        Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, Msg)
                                    End If
                                    Ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                                    If Ret <> 0 Then
                                        Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                        g_MainForm.WriteLogList(1, Msg)
                                    End If
                                End If
                            Catch ex As Exception
                                ' Exceptions here are logged, whereas the Download and ClearLogs
                                ' branches swallow theirs silently.
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try

                        ElseIf Device.Status = BaseDevice.EnumStatus.Reload Then
                            Try

                                Msg = g_ClsAppMessage.GetMessage("Message684")
                                g_MainForm.WriteLogList(1, Msg)
                                g_MainForm.RefreshDeviceListStatus()
                                Ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If Ret <> 0 Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                End If
                                Ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If Ret <> 0 Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                End If

                                Ret = Device.getAllParameter()
                                ' Ret is an Integer tested as a Boolean. Any nonzero result logs
                                ' Message570; zero reschedules the port check and refreshes the
                                ' list.
                                If Ret Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message570"), Device.SerialNo, "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                Else
                                    CTimeForComPort = Now.AddSeconds(g_Setting.InquiryInterval)
                                    g_MainForm.RefreshDeviceList()
                                End If

                                ' Status returns to Standby whatever getAllParameter returned, and
                                ' both LEDs are then turned off.
                                Device.Status = BaseDevice.EnumStatus.Standby
                                g_MainForm.RefreshDeviceListStatus()
                                Ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.CAL)
                                If Ret <> 0 Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                End If
                                Ret = CradleLEDWrite(BaseCradle.EnumLED.OFF, BaseCradle.EnumLEDPosition.BUMP)
                                If Ret <> 0 Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                End If

                            Catch ex As Exception
                                g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
                            Finally
                                m_Polling = True
                            End Try

                        ElseIf Device.Status = BaseDevice.EnumStatus.ClearLogs Then
                            Try
                                Ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                If Ret <> 0 Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                End If
                                Ret = CradleLEDWrite(BaseCradle.EnumLED.BLINK_ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                If Ret <> 0 Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                End If
                                Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message097"), Trim(Device.SerialNo), "", "")
                                g_MainForm.WriteLogList(1, Msg)
                                ' If the clear command fails, Status becomes Standby. The wait
                                ' loop below then runs once: it still calls CheckComplete, then
                                ' exits.
                                Ret = Device.DataLogClearExec
                                If Ret <> 0 Then
                                    Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message578"), Trim(Device.SerialNo), "", "")
                                    g_MainForm.WriteLogList(1, Msg)
                                    Device.Status = BaseDevice.EnumStatus.Standby
                                End If

                                ' Checks once per second for completion of "XC". There is no time
                                ' limit: the loop ends only when Status leaves ClearLogs, either
                                ' here or elsewhere.
                                Do
                                    If Device.CheckComplete("XC") Then
                                        Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message096"), Trim(Device.SerialNo), "", "")
                                        g_MainForm.WriteLogList(1, Msg)
                                        ' After a successful clear, the auto power-off deadline is
                                        ' set to now plus WaitingTimeForAutoPowerOff seconds. Both
                                        ' LEDs then turn solid orange.
                                        Device.AutoPowerOffTime = Now.AddSeconds(g_Setting.WaitingTimeForAutoPowerOff)
                                        Device.Status = BaseDevice.EnumStatus.Standby
                                        g_MainForm.RefreshDeviceListStatus()

                                        Ret = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.CAL)
                                        If Ret <> 0 Then
                                            Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, Msg)
                                        End If
                                        Ret = CradleLEDWrite(BaseCradle.EnumLED.ORANGE, BaseCradle.EnumLEDPosition.BUMP)
                                        If Ret <> 0 Then
                                            Msg = g_ClsStringHandler.FormatMessage(g_ClsAppMessage.GetMessage("Message573"), SerialNumber.Read, "", "")
                                            g_MainForm.WriteLogList(1, Msg)
                                        End If
                                    End If
                                    ' Testing Status after the completion check also catches a
                                    ' Status change made outside this loop.
                                    If Device.Status <> BaseDevice.EnumStatus.ClearLogs Then
                                        Exit Do
                                    End If
                                    System.Threading.Thread.Sleep(1000)
                                Loop

                            Catch ex As Exception
                            Finally
                                m_Polling = True
                            End Try

                        End If

                    End If
                End If
                ' A 100 ms pause between passes keeps the loop from spinning.
                System.Threading.Thread.Sleep(100)
            Loop

        Catch ex As Exception
            ' Reaching this handler ends polling for this cradle permanently, because the loop is
            ' not restarted here.
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "in Polling()")
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message + vbCrLf + ex.StackTrace)
        End Try

    End Sub
End Class
