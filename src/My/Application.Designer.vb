Namespace My

    ''' <summary>
    ''' The start of the program: the globals of mdlCalibrationStation are set going, then frmMain
    ''' is shown as the main window; frmMain starts the rest.
    ''' </summary>
    Partial Friend Class MyApplication

        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            StartupDirectory = System.Windows.Forms.Application.StartupPath
            ' The first line also makes the log folder, which the other logs of the program expect.
            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, "Start " & System.Windows.Forms.Application.ProductName & " " & System.Windows.Forms.Application.ProductVersion)

            g_Setting = New Setting(StartupDirectory & "\setting.ini")

            ' The system database lies beside the program; the log database where the settings say.
            g_SysDataLocation = StartupDirectory & "\SDMSystem.mdb"
            If g_Setting.DataLocation = "" Then g_Setting.DataLocation = StartupDirectory & "\SDMLog.mdb"
            Try
                CreateSystemDbIfMissing(g_SysDataLocation)
                CreateLogDbIfMissing(g_Setting.DataLocation)
                ReadDatabaseGlobals()
            Catch ex As Exception
                g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
            End Try

            g_MainForm = Global.DockingE2.My.Forms.frmMain
            Me.MainForm = g_MainForm
        End Sub

        ''' <summary>The next free device ID of the log database, and the certificate number prefix.</summary>
        Private Sub ReadDatabaseGlobals()
            Dim db As New General.OleDbCon(g_Setting.DataLocation)
            Try
                Dim maxId As Object = db.SelectSqlScalar("SELECT MAX(ID) FROM IDS")
                If maxId Is Nothing OrElse maxId Is DBNull.Value Then g_deviceID = 1 Else g_deviceID = CInt(maxId) + 1
            Finally
                db.Disconnect()
            End Try
            db = New General.OleDbCon(g_SysDataLocation)
            Try
                g_CertificateGUID = g_ClsStringHandler.DBNull2NullStr(If(db.SelectSqlScalar("SELECT ADMIN FROM M_RIGHTUSE WHERE [OBJECT] = 'CERTIFICATE_GUID'"), DBNull.Value))
            Finally
                db.Disconnect()
            End Try
        End Sub

    End Class

End Namespace
