' Handles part of the trend form: switching the graph unit, filling the header menu and keeping
' the data check boxes side by side. The unit radio buttons store a unit code in
' m_CurrentGraphUnitIR, call getData, load the log data file for the current serial number and
' sample, then redraw picLogGraph so painting uses the new unit and data. mnuHeaderSetup reads one
' LOG_HEAD row by m_LogID, writes gas and limit text into the menu items, blanks them on a missing
' row or any error, and disconnects in every case.
Imports DockingE2.General

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    Public Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' Both radio buttons share this handler, and the m_DoNotExec flag lets other code change the
    ''' buttons without a reload.
    ''' </summary>
    Private Sub rdoIRGraph_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoIRGraph1.CheckedChanged, rdoIRGraph0.CheckedChanged

        Dim fn As String
        Dim lot As String
        Dim subpath As String()
        Dim mode As String = lhdHeader.txtSerialNo.Text

        If m_DoNotExec = True Then
            Exit Sub
        End If

        ' CheckedChanged fires for the button being cleared as well as the one being set, so this
        ' check runs the reload once per switch.
        If sender.Checked = True Then

            If rdoIRGraph0.Checked = True Then
                m_CurrentGraphUnitIR = -173
            ElseIf rdoIRGraph1.Checked = True Then
                m_CurrentGraphUnitIR = -175
            End If

            'Draw Graph 

            getData(False)

            'load Graph Data
            If m_folder <> "" Then

                ' The eight parts join into <main file name>_Trend\<serial>\<switched
                ' folder>\<sample>.Dat; for serial "A1", switched folder "F" and sample "S1" the
                ' tail is _Trend\A1\F\S1.Dat.
                ReDim subpath(7)
                subpath(0) = g_ClsStringHandler.GetMainFileName(g_Setting.DataLocation)
                subpath(1) = "_Trend\"
                lot = Trim(mode)
                subpath(2) = ValideName(lot)
                subpath(3) = "\"
                subpath(4) = g_ClsOther.SwitchRL(m_folder)
                subpath(5) = "\"
                subpath(6) = ValideName(m_LogSamID)
                subpath(7) = ".Dat"

                fn = String.Concat(subpath)
                Call GetLogDataFile(fn)
            End If

            ' Without this refresh the picture box would keep showing the old unit until its next
            ' repaint.
            Me.picLogGraph.Refresh()

        End If

    End Sub

    Private Sub mnuHeaderSetup()

        Dim rcd As System.Data.Common.DbDataReader
        Dim sSQL As String
        Dim i As Integer
        Dim gas As Short
        Dim strTemp As String

        Dim d As OleDbCon = Nothing
        Try
            d = New OleDbCon(g_Setting.DataLocation, "<db-password>", 1000, 10)
            ' Column order is relied on below: 0 to 5 are the limits, 6 to 11 the six gas ratios,
            ' 12 to 17 the six gas names.
            sSQL = "SELECT "
            sSQL = sSQL & "LEL_LO ,"
            sSQL = sSQL & "LEL_HI ,"
            sSQL = sSQL & "PPM_LO ,"
            sSQL = sSQL & "PPM_HI ,"
            sSQL = sSQL & "VOL_LO ,"
            sSQL = sSQL & "VOL_HI ,"
            sSQL = sSQL & "GAS1RATIO ,GAS2RATIO ,GAS3RATIO ,GAS4RATIO ,GAS5RATIO ,GAS6RATIO ,"
            sSQL = sSQL & "GAS1NAME ,GAS2NAME ,GAS3NAME ,GAS4NAME ,GAS5NAME ,GAS6NAME "
            sSQL = sSQL & " FROM LOG_HEAD"
            sSQL = sSQL & " WHERE SEQNO = " & m_LogID

            rcd = d.SelectSql(sSQL)

            If rcd.Read = True Then

                ' Finds the first gas whose ratio is above zero; if none is, the loop leaves gas
                ' at 12.
                For gas = 6 To 11
                    If rcd.GetValue(gas) > 0 Then
                        Exit For
                    End If
                Next

                If gas > 11 Then
                    ' Raising here jumps to the Catch block, which logs the error and blanks the
                    ' menu items.
                    Err.Raise(vbObjectError + 513, , "blank")
                End If

                ' i becomes the gas number 1 to 6; for example a ratio in column 8 gives i = 3, so
                ' the ratio is read from column 8 and the name from column 14.
                i = gas - 5


                Me.MenuItem1.Text = ">>> " & rcd.GetValue(i + 5 + 6) & " <<<"
                Me.MenuItem2.Text = "Ratio " & rcd.GetValue(i + 5)

                ' The values -121 and -101 are shown as five asterisks instead of a number.
                If rcd.GetValue(0) = -121 Or rcd.GetValue(0) = -101 Then
                    strTemp = "*****"
                Else
                    strTemp = Format(rcd.GetValue(0), "#0")
                End If

                Me.MenuItem4.Text = "LEL 1st " + strTemp.PadLeft(10, " ")

                If rcd.GetValue(1) = -121 Or rcd.GetValue(1) = -101 Then
                    strTemp = "*****"
                Else
                    strTemp = Format(rcd.GetValue(1), "#0")
                End If
                Me.MenuItem5.Text = "LEL 2nd " + strTemp.PadLeft(10, " ")

                If rcd.GetValue(2) = -121 Or rcd.GetValue(2) = -101 Then
                    strTemp = "*****"
                Else
                    strTemp = Format(rcd.GetValue(2), "#0")
                End If
                Me.MenuItem6.Text = "ppm 1st " + strTemp.PadLeft(10, " ")

                If rcd.GetValue(3) = -121 Or rcd.GetValue(3) = -101 Then
                    strTemp = "*****"
                Else
                    strTemp = Format(rcd.GetValue(3), "#0")
                End If
                Me.MenuItem7.Text = "ppm 2nd " + strTemp.PadLeft(10, " ")

                If rcd.GetValue(4) = -121 Or rcd.GetValue(4) = -101 Then
                    strTemp = "*****"
                Else
                    ' Volume limits show two decimals, while LEL and ppm limits are rounded to
                    ' whole numbers.
                    strTemp = Format(rcd.GetValue(4), "#0.00")
                End If
                Me.MenuItem8.Text = "vol 1st " + strTemp.PadLeft(10, " ")

                If rcd.GetValue(5) = -121 Or rcd.GetValue(5) = -101 Then
                    strTemp = "*****"
                Else
                    strTemp = Format(rcd.GetValue(5), "#0.00")
                End If
                Me.MenuItem9.Text = "vol 2nd " + strTemp.PadLeft(10, " ")

            Else
                ' When no row matches m_LogID, every menu item is cleared so no values from a
                ' previous log remain.
                Me.MenuItem1.Text = ""
                Me.MenuItem2.Text = ""
                Me.MenuItem4.Text = ""
                Me.MenuItem5.Text = ""
                Me.MenuItem6.Text = ""
                Me.MenuItem7.Text = ""
                Me.MenuItem8.Text = ""
                Me.MenuItem9.Text = ""
            End If

            rcd.Close()

        Catch ex As Exception

            g_AppLog.WriteLine(General.AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)

            Me.MenuItem1.Text = ""
            Me.MenuItem2.Text = ""
            Me.MenuItem4.Text = ""
            Me.MenuItem5.Text = ""
            Me.MenuItem6.Text = ""
            Me.MenuItem7.Text = ""
            Me.MenuItem8.Text = ""
            Me.MenuItem9.Text = ""

        Finally
            ' Runs on success and on error, so the connection is always released.
            If d IsNot Nothing Then
                d.Disconnect()
            End If
        End Try

    End Sub

    Private Sub frmTrend_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Each check box starts at the right edge of the one before, with chkData0 as the fixed
        ' anchor; chkData0 at Left 10 with Width 80 puts chkData1 at 90.
        Me.chkData1.Left = Me.chkData0.Left + Me.chkData0.Width
        Me.chkData2.Left = Me.chkData1.Left + Me.chkData1.Width
        Me.chkData3.Left = Me.chkData2.Left + Me.chkData2.Width
        Me.chkData4.Left = Me.chkData3.Left + Me.chkData3.Width
        Me.chkData5.Left = Me.chkData4.Left + Me.chkData4.Width
    End Sub

    Private Sub picLogGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picLogGraph.Click

    End Sub

End Class
