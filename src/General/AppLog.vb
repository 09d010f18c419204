Imports System.IO

Namespace General
    ''' <summary>
    ''' The program's log: one file a day, StartupDirectory\log\AppLogyyyyMMdd.log. A line is written
    ''' when its mode is not a debug mode, or when Mode is DEBUG. Safe from several threads; never throws.
    ''' </summary>
    Public Class AppLog

        ''' <summary>
        ''' Kinds of log line. Names used for the same line in parallel copies of the code share a number;
        ''' CONNECT is also a level of frmMain.WriteLogList (2, hidden when LogListMode is 1).
        ''' </summary>
        Public Enum EnumLogMode
            RELEASE = 1
            CONNECT = 2
            ' "Download DM->PC" lines
            NORMAL = 3
            INFORMATION = 3
            PROGRESS = 3
            ' "Download GX->DM" and cradle command lines
            INFO = 4
            ERR = 4
            STARTUP = 4
            ACTIVITY = 4
            COMMAND = 4
            ' Written only while Mode is DEBUG
            DEBUG = 10
            DEBUG_HARD = 11
            DebugMessage = 11
            DEBUGGER = 12
        End Enum

        Private ReadOnly m_Lock As New Object
        Private m_Mode As EnumLogMode = EnumLogMode.RELEASE

        Public Property Mode() As EnumLogMode
            Get
                Return m_Mode
            End Get
            Set(ByVal value As EnumLogMode)
                m_Mode = value
            End Set
        End Property

        Public Sub WriteLine(ByVal logMode As EnumLogMode, ByVal logText As String)
            Try
                If logMode >= EnumLogMode.DEBUG AndAlso m_Mode <> EnumLogMode.DEBUG Then Exit Sub
                Dim folder As String = Path.Combine(StartupDirectory, "log")
                Dim line As String = Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & logText
                SyncLock m_Lock
                    Directory.CreateDirectory(folder)
                    File.AppendAllText(Path.Combine(folder, "AppLog" & Format(Now, "yyyyMMdd") & ".log"), line & vbCrLf)
                End SyncLock
            Catch ex As Exception
            End Try
        End Sub

    End Class
End Namespace
