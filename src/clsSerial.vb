' Extends SerialPort. SerialOpen opens the port, raises DTR and RTS, logs the event and keeps the
' underlying stream, logging any failure instead of throwing it. Dispose uses that saved state to
' close the stream itself when the port no longer reports open.
Imports System.IO.Ports
Imports DockingE2.General

Public Class clsSerial
	Inherits SerialPort
	Private nowOpen As Boolean = False
	Private SafeBaseStream As IO.Stream = Nothing

	Public Sub SerialOpen()
		Try
			Me.Open()
			Me.DtrEnable = True
			Me.RtsEnable = True
			nowOpen = True
			SafeBaseStream = Me.BaseStream
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, PortName + " Open")
		Catch exp As UnauthorizedAccessException
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, exp.Message + vbCrLf + exp.StackTrace)
		Catch exp As Exception
			g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, exp.Message + vbCrLf + exp.StackTrace)
		End Try
	End Sub

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		g_AppLog.WriteLine(AppLog.EnumLogMode.DEBUGGER, "In clsSerial Dispose " & nowOpen & " - " & disposing & " - " & IsOpen)
		' Applies when the port was opened here but IsOpen is now False. The saved stream is then
		' closed directly before base disposal, and errors in these closing steps are caught so
		' they do not escape Dispose.
		If nowOpen And (Not IsOpen) Then
			Try
				nowOpen = False
				If disposing Then
					SafeBaseStream.Close()
					g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, "SafeBaseStream.Close ")
				End If
			Catch exp As UnauthorizedAccessException
			Catch exp As Exception
			End Try
		End If

		Try
			MyBase.Dispose(disposing)
		Catch exp As UnauthorizedAccessException
		Catch exp As Exception
		End Try


	End Sub

End Class
