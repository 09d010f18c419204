' Switches a calibration certificate form between English, Brazilian Portuguese and Japanese. When
' a language radio button becomes checked, the handler resizes the layout panels and swaps decimal
' separators and pass/fail words already shown in the result fields. It then reloads every caption
' under the chosen UI culture, formats the dates, and finally sets both thread cultures back to
' curCul. judgeChange keeps the language of the pass/fail words currently displayed in m_fromType,
' so each switch replaces the old words with the new ones rather than guessing. The load handler
' restores the last language and alignment from g_Setting, and the closed handler writes them
' back.
Imports System.Globalization
Imports System.Threading

Partial Public Class frmCertificate
    Inherits System.Windows.Forms.Form

    ''' -----------------------------------------------------------------------------
    ''' <summary>Language Check Event</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub rdoEng_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoEng.CheckedChanged, rdoBZR.CheckedChanged, rdoJapn.CheckedChanged
        ' The three sizes are copied from the current controls and used as templates: only Height
        ' is overwritten below, so each control keeps its current width.
        Dim wOrgSize As Size
        Dim wOrgSize1 As Size
        Dim wOrgSize2 As Size
        Dim wEngDetaLocY As Integer
        Dim wEngAlarmLocY As Integer
        Dim wBraDetaLocY As Integer
        Dim wBraAlarmLocY As Integer
        Dim wNextLocY As Integer
        Dim wValidLocY As Integer

        ' The handler is shared by all three language buttons, and unchecking one also raises
        ' CheckedChanged, so only the newly checked sender continues. That keeps the work to one
        ' pass per switch. Checked is read late-bound because sender is typed Object.
        If sender.Checked = False Then
            Exit Sub
        End If

        ' original size get
        wOrgSize = Me.pnlUpper.Size
        wOrgSize1 = Me.pnlLower.Size
        wOrgSize2 = Me.lblGasDetectorData.Size
        ' All heights are measured before any resize. The Eng values are control bottoms; the Bra
        ' values are bottoms measured from txtSerial's top. Example: txtSerial at Y=20, txtUser at
        ' Y=80 with height 20 gives wEngDetaLocY=100 and wBraDetaLocY=80.
        wEngDetaLocY = Me.txtUser.Location.Y + Me.txtUser.Height
        wEngAlarmLocY = Me.txtAlarm.Location.Y + Me.txtAlarm.Height
        wBraDetaLocY = Me.txtUser.Location.Y - Me.txtSerial.Location.Y + Me.txtUser.Height
        wBraAlarmLocY = Me.txtAlarm.Location.Y - Me.txtSerial.Location.Y + Me.txtAlarm.Height
        wNextLocY = Me.lblNextCal.Location.Y + Me.lblNextCal.Height
        wValidLocY = Me.lblValid.Location.Y + Me.lblValid.Height

        ' English and Japanese share one layout. Brazilian extends the panels down to the alarm
        ' text and the validity label, and shows the cylinder button and the fifth gas alarm
        ' field.
        If Me.rdoEng.Checked = True Then
            ' Only the UI culture changes here; CurrentCulture follows it later, just for the date
            ' formatting.
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            wOrgSize2.Height = wBraDetaLocY
            Me.lblGasDetectorData.Size = wOrgSize2
            wOrgSize.Height = wEngDetaLocY
            Me.pnlUpper.Size = wOrgSize
            wOrgSize1.Height = wNextLocY
            Me.pnlLower.Size = wOrgSize1
            btnCylinder.Visible = False
            ' Converts comma decimals to points, e.g. "1,5" becomes "1.5". The Brazilian branch
            ' does the reverse. Text already using the target separator is left as it is.
            pointChange(",", ".")
            txtGas5alarm.Visible = False
        ElseIf Me.rdoBZR.Checked = True Then
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("pt-BR")
            wOrgSize2.Height = wBraAlarmLocY
            Me.lblGasDetectorData.Size = wOrgSize2
            wOrgSize.Height = wEngAlarmLocY
            Me.pnlUpper.Size = wOrgSize
            wOrgSize1.Height = wValidLocY
            Me.pnlLower.Size = wOrgSize1
            btnCylinder.Visible = True
            pointChange(".", ",")
            txtGas5alarm.Visible = True
        ElseIf Me.rdoJapn.Checked = True Then
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("ja-JP")
            wOrgSize2.Height = wBraDetaLocY
            Me.lblGasDetectorData.Size = wOrgSize2
            wOrgSize.Height = wEngDetaLocY
            Me.pnlUpper.Size = wOrgSize
            wOrgSize1.Height = wNextLocY
            Me.pnlLower.Size = wOrgSize1
            btnCylinder.Visible = False
            pointChange(",", ".")
            txtGas5alarm.Visible = False
        End If

        ' m_fromType tells judgeChange which language's pass/fail words are on screen now;
        ' judgeChange then records the new language in it.
        judgeChange(m_fromType)
        Me.Text = g_ClsAppMessage.GetMessage("Certificate01")
        Me.lblCalibratedDate.Text = g_ClsAppMessage.GetMessage("Certificate02")
        Me.lblCertificateNumber.Text = g_ClsAppMessage.GetMessage("Certificate03")
        Me.lblCustomerNAME.Text = g_ClsAppMessage.GetMessage("Certificate04")
        Me.lblAddress.Text = g_ClsAppMessage.GetMessage("Certificate05")
        Me.lblGasDetectorData.Text = g_ClsAppMessage.GetMessage("Certificate06")
        Me.txtSerial.Text = g_ClsAppMessage.GetMessage("Certificate07")
        Me.txtManufacturer.Text = g_ClsAppMessage.GetMessage("Certificate08")
        Me.txtModel.Text = g_ClsAppMessage.GetMessage("Certificate09")
        Me.txtStation.Text = g_ClsAppMessage.GetMessage("Certificate10")
        Me.txtUser.Text = g_ClsAppMessage.GetMessage("Certificate11")
        Me.txtGASalarm.Text = g_ClsAppMessage.GetMessage("Certificate18")
        ' The two leading line breaks make the alarm caption start two lines down inside its box.
        Me.txtAlarm.Text = vbCrLf & vbCrLf & g_ClsAppMessage.GetMessage("Certificate12")

        ' The three reading column headers get an 8-point font in the system menu font's family,
        ' smaller than the other captions.
        Dim f1 As New Font(System.Windows.Forms.SystemInformation.MenuFont.Name, 8, FontStyle.Regular)
        Me.txt1st.Font = f1
        Me.txt2nd.Font = f1
        Me.txt3rd.Font = f1

        Me.txt1st.Text = g_ClsAppMessage.GetMessage("Certificate13")
        Me.txt2nd.Text = g_ClsAppMessage.GetMessage("Certificate14")
        Me.txt3rd.Text = g_ClsAppMessage.GetMessage("Certificate15")
        Me.lblOverallResult.Text = g_ClsAppMessage.GetMessage("Certificate16")
        Me.lblZero.Text = g_ClsAppMessage.GetMessage("Certificate17")
        Me.txtGASzero.Text = g_ClsAppMessage.GetMessage("Certificate18")
        Me.txtzero_apply.Text = g_ClsAppMessage.GetMessage("Certificate21")
        Me.txtzero_before.Text = g_ClsAppMessage.GetMessage("Certificate22")
        Me.txtzero_after.Text = g_ClsAppMessage.GetMessage("Certificate23")
        Me.txtzero_result.Text = g_ClsAppMessage.GetMessage("Certificate24")
        Me.lblResult.Text = g_ClsAppMessage.GetMessage("Certificate25")
        Me.txtGas.Text = g_ClsAppMessage.GetMessage("Certificate18")
        Me.txtRange.Text = g_ClsAppMessage.GetMessage("Certificate26")
        Me.txtCons.Text = g_ClsAppMessage.GetMessage("Certificate21")
        Me.txtBefore.Text = g_ClsAppMessage.GetMessage("Certificate22")
        Me.txtAfter.Text = g_ClsAppMessage.GetMessage("Certificate23")
        Me.txtspan_result.Text = g_ClsAppMessage.GetMessage("Certificate24")
        Me.lblLump.Text = g_ClsAppMessage.GetMessage("Certificate32")
        Me.lblbuzzer.Text = g_ClsAppMessage.GetMessage("Certificate33")
        Me.lblENV.Text = g_ClsAppMessage.GetMessage("Certificate34")
        Me.lblObserv.Text = g_ClsAppMessage.GetMessage("Certificate35")
        Me.lblReplaceParts.Text = g_ClsAppMessage.GetMessage("Certificate36")
        Me.lblNextCal.Text = g_ClsAppMessage.GetMessage("Certificate37")
        Me.lblcylinderPartNo.Text = g_ClsAppMessage.GetMessage("Certificate43")
        Me.lblValid.Text = g_ClsAppMessage.GetMessage("Certificate44")
        ' The checkbox shows both messages on two lines, while txtConfirm repeats only the second
        ' one.
        Me.chkConfirm.Text = g_ClsAppMessage.GetMessage("Certificate38") & vbCrLf & g_ClsAppMessage.GetMessage("Certificate45")
        Me.txtConfirm.Text = g_ClsAppMessage.GetMessage("Certificate45")
        Me.lblissue.Text = g_ClsAppMessage.GetMessage("Certificate39")

        ' CurrentCulture is copied from the UI culture so that MMMM in Format produces the month
        ' name in the selected language.
        Threading.Thread.CurrentThread.CurrentCulture = Threading.Thread.CurrentThread.CurrentUICulture
        If Me.rdoEng.Checked = True Then
            Me.txtCalibratedDate_val.Text = Format(CalDate, "d MMMM yyyy")
            Me.txtissue_val.Text = Format(Now, "d MMMM yyyy")
        ElseIf Me.rdoBZR.Checked = True Then
            ' Doubled quotes embed the literal word de in the pattern. The Japanese pattern
            ' likewise embeds literal year, month and day characters, with unpadded M and d.
            Me.txtCalibratedDate_val.Text = Format(CalDate, "d ""de"" MMMM ""de"" yyyy")
            Me.txtissue_val.Text = Format(Now, "d ""de"" MMMM ""de"" yyyy")
        ElseIf Me.rdoJapn.Checked = True Then
            Me.txtCalibratedDate_val.Text = Format(CalDate, "yyyy""年""M""月""d""日""")
            Me.txtissue_val.Text = Format(Now, "yyyy""年""M""月""d""日""")
        End If

        ' CurrentCulture is put back to curCul right after the dates, so any later number or date
        ' handling uses the application culture again. The UI culture stays on the selected
        ' language until the end of the method.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(curCul)
        Me.lblcompanyNAME.Text = g_ClsAppMessage.GetMessage("Certificate40")
        Me.lblExcuter.Text = g_ClsAppMessage.GetMessage("Certificate41")
        Me.lblSignature.Text = g_ClsAppMessage.GetMessage("Certificate42")

        ' Re-runs the model text handler after the captions have been reset, passing the same
        ' sender and arguments.
        lblModel_val_TextChanged(sender, e)

        ' The UI culture is restored last, so every caption above was loaded while the selected
        ' language was active.
        Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo(curCul)
    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>Pass/Fail Strings Set</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub typeStr(ByVal Type As Integer, ByRef passStr As String, ByRef failStr As String)
        ' Type codes: 0 is upper-case English, 1 is mixed-case English, 2 is Portuguese, 3 is
        ' Japanese. Any other code leaves passStr and failStr as the caller passed them. The
        ' trailing space in "合格 " stops the pass replacement from matching inside "不合格" unless a
        ' space follows it.
        Select Case Type
            Case 0      ' en
                passStr = "PASS"
                failStr = "FAIL"
            Case 1      ' en
                passStr = "Pass "
                failStr = "Fail"
            Case 2      ' bra
                passStr = "Passou"
                failStr = "Falhou"
            Case 3      ' ja
                passStr = "合格 "
                failStr = "不合格"
        End Select
    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>Judge String change</summary>
    ''' -----------------------------------------------------------------------------
    Friend Sub judgeChange(ByVal fromType As Integer)
        Dim passFrom As String = ""
        Dim failFrom As String = ""
        Dim passTo As String = ""
        Dim failTo As String = ""
        Dim toType As Integer

        ' Japanese is the fallback when neither of the other buttons is checked. toType is never
        ' 0, so code 0 can only appear as the starting value of m_fromType.
        If Me.rdoEng.Checked = True Then
            toType = 1
        ElseIf Me.rdoBZR.Checked = True Then
            toType = 2
        Else
            toType = 3
        End If
        ' Both word pairs are resolved before m_fromType is overwritten, so the old words stay
        ' available for the replacements below.
        Call typeStr(fromType, passFrom, failFrom)
        Call typeStr(toType, passTo, failTo)

        m_fromType = toType

        ' In each field the pass word is replaced before the fail word. Example switching from 3
        ' to 1: "合格 " becomes "Pass " and "不合格" becomes "Fail".
        txtOverallResult_val.Text = Replace(txtOverallResult_val.Text, passFrom, passTo)
        txtOverallResult_val.Text = Replace(txtOverallResult_val.Text, failFrom, failTo)

        txtGas1Zero_result.Text = Replace(txtGas1Zero_result.Text, passFrom, passTo)
        txtGas1Zero_result.Text = Replace(txtGas1Zero_result.Text, failFrom, failTo)
        txtGas2Zero_result.Text = Replace(txtGas2Zero_result.Text, passFrom, passTo)
        txtGas2Zero_result.Text = Replace(txtGas2Zero_result.Text, failFrom, failTo)
        txtGas3Zero_result.Text = Replace(txtGas3Zero_result.Text, passFrom, passTo)
        txtGas3Zero_result.Text = Replace(txtGas3Zero_result.Text, failFrom, failTo)
        txtGas4Zero_result.Text = Replace(txtGas4Zero_result.Text, passFrom, passTo)
        txtGas4Zero_result.Text = Replace(txtGas4Zero_result.Text, failFrom, failTo)
        txtGas5Zero_result.Text = Replace(txtGas5Zero_result.Text, passFrom, passTo)
        txtGas5Zero_result.Text = Replace(txtGas5Zero_result.Text, failFrom, failTo)

        txtGas1span_result.Text = Replace(txtGas1span_result.Text, passFrom, passTo)
        txtGas1span_result.Text = Replace(txtGas1span_result.Text, failFrom, failTo)
        txtGas2span_result.Text = Replace(txtGas2span_result.Text, passFrom, passTo)
        txtGas2span_result.Text = Replace(txtGas2span_result.Text, failFrom, failTo)
        txtGas3span_result.Text = Replace(txtGas3span_result.Text, passFrom, passTo)
        txtGas3span_result.Text = Replace(txtGas3span_result.Text, failFrom, failTo)
        txtGas4span_result.Text = Replace(txtGas4span_result.Text, passFrom, passTo)
        txtGas4span_result.Text = Replace(txtGas4span_result.Text, failFrom, failTo)
        txtGas5span_result.Text = Replace(txtGas5span_result.Text, passFrom, passTo)
        txtGas5span_result.Text = Replace(txtGas5span_result.Text, failFrom, failTo)

        txtLump_val.Text = Replace(txtLump_val.Text, passFrom, passTo)
        txtLump_val.Text = Replace(txtLump_val.Text, failFrom, failTo)
        txtbuzzer_val.Text = Replace(txtbuzzer_val.Text, passFrom, passTo)
        txtbuzzer_val.Text = Replace(txtbuzzer_val.Text, failFrom, failTo)

    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>Point Change.</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub pointChange(ByVal fromData As String, ByVal toData As String)

        ' Replaces every occurrence of fromData in the reading, zero, range, concentration and
        ' before/after fields for gases 1 to 5. The pass/fail result fields are not touched here.
        txtGas1_1st.Text = Replace(txtGas1_1st.Text, fromData, toData)
        txtGas2_1st.Text = Replace(txtGas2_1st.Text, fromData, toData)
        txtGas3_1st.Text = Replace(txtGas3_1st.Text, fromData, toData)
        txtGas4_1st.Text = Replace(txtGas4_1st.Text, fromData, toData)
        txtGas5_1st.Text = Replace(txtGas5_1st.Text, fromData, toData)

        txtGas1_2nd.Text = Replace(txtGas1_2nd.Text, fromData, toData)
        txtGas2_2nd.Text = Replace(txtGas2_2nd.Text, fromData, toData)
        txtGas3_2nd.Text = Replace(txtGas3_2nd.Text, fromData, toData)
        txtGas4_2nd.Text = Replace(txtGas4_2nd.Text, fromData, toData)
        txtGas5_2nd.Text = Replace(txtGas5_2nd.Text, fromData, toData)

        txtGas1_3rd.Text = Replace(txtGas1_3rd.Text, fromData, toData)
        txtGas2_3rd.Text = Replace(txtGas2_3rd.Text, fromData, toData)
        txtGas3_3rd.Text = Replace(txtGas3_3rd.Text, fromData, toData)
        txtGas4_3rd.Text = Replace(txtGas4_3rd.Text, fromData, toData)
        txtGas5_3rd.Text = Replace(txtGas5_3rd.Text, fromData, toData)

        txtGas1Zero_apply.Text = Replace(txtGas1Zero_apply.Text, fromData, toData)
        txtGas2Zero_apply.Text = Replace(txtGas2Zero_apply.Text, fromData, toData)
        txtGas3Zero_apply.Text = Replace(txtGas3Zero_apply.Text, fromData, toData)
        txtGas4Zero_apply.Text = Replace(txtGas4Zero_apply.Text, fromData, toData)
        txtGas5Zero_apply.Text = Replace(txtGas5Zero_apply.Text, fromData, toData)

        txtGas1Zero_before.Text = Replace(txtGas1Zero_before.Text, fromData, toData)
        txtGas2Zero_before.Text = Replace(txtGas2Zero_before.Text, fromData, toData)
        txtGas3Zero_before.Text = Replace(txtGas3Zero_before.Text, fromData, toData)
        txtGas4Zero_before.Text = Replace(txtGas4Zero_before.Text, fromData, toData)
        txtGas5Zero_before.Text = Replace(txtGas5Zero_before.Text, fromData, toData)

        txtGas1Zero_after.Text = Replace(txtGas1Zero_after.Text, fromData, toData)
        txtGas2Zero_after.Text = Replace(txtGas2Zero_after.Text, fromData, toData)
        txtGas3Zero_after.Text = Replace(txtGas3Zero_after.Text, fromData, toData)
        txtGas4Zero_after.Text = Replace(txtGas4Zero_after.Text, fromData, toData)
        txtGas5Zero_after.Text = Replace(txtGas5Zero_after.Text, fromData, toData)

        txtGas1Range.Text = Replace(txtGas1Range.Text, fromData, toData)
        txtGas2Range.Text = Replace(txtGas2Range.Text, fromData, toData)
        txtGas3Range.Text = Replace(txtGas3Range.Text, fromData, toData)
        txtGas4Range.Text = Replace(txtGas4Range.Text, fromData, toData)
        txtGas5Range.Text = Replace(txtGas5Range.Text, fromData, toData)

        txtGas1Cons.Text = Replace(txtGas1Cons.Text, fromData, toData)
        txtGas2Cons.Text = Replace(txtGas2Cons.Text, fromData, toData)
        txtGas3Cons.Text = Replace(txtGas3Cons.Text, fromData, toData)
        txtGas4Cons.Text = Replace(txtGas4Cons.Text, fromData, toData)
        txtGas5Cons.Text = Replace(txtGas5Cons.Text, fromData, toData)

        txtGas1Before.Text = Replace(txtGas1Before.Text, fromData, toData)
        txtGas2Before.Text = Replace(txtGas2Before.Text, fromData, toData)
        txtGas3Before.Text = Replace(txtGas3Before.Text, fromData, toData)
        txtGas4Before.Text = Replace(txtGas4Before.Text, fromData, toData)
        txtGas5Before.Text = Replace(txtGas5Before.Text, fromData, toData)

        txtGas1After.Text = Replace(txtGas1After.Text, fromData, toData)
        txtGas2After.Text = Replace(txtGas2After.Text, fromData, toData)
        txtGas3After.Text = Replace(txtGas3After.Text, fromData, toData)
        txtGas4After.Text = Replace(txtGas4After.Text, fromData, toData)
        txtGas5After.Text = Replace(txtGas5After.Text, fromData, toData)

    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>font change</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub fontall(ByVal fnt As Font)
        ' Applies one font to all the column and row captions of the gas tables at once.
        Me.txtSerial.Font = fnt
        Me.txtManufacturer.Font = fnt
        Me.txtModel.Font = fnt
        Me.txtStation.Font = fnt
        Me.txtUser.Font = fnt
        Me.txtGASalarm.Font = fnt
        Me.txtAlarm.Font = fnt
        Me.txt1st.Font = fnt
        Me.txt2nd.Font = fnt
        Me.txt3rd.Font = fnt
        Me.txtGASzero.Font = fnt
        Me.txtzero_apply.Font = fnt
        Me.txtzero_before.Font = fnt
        Me.txtzero_after.Font = fnt
        Me.txtzero_result.Font = fnt
        Me.txtGas.Font = fnt
        Me.txtRange.Font = fnt
        Me.txtCons.Font = fnt
        Me.txtBefore.Font = fnt
        Me.txtAfter.Font = fnt
        Me.txtspan_result.Font = fnt
    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>Cancel Button Click</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' On a modal form, setting DialogResult closes it and returns Cancel to the ShowDialog
        ' caller.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>OK Button Click</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Closes the modal form and returns OK to the ShowDialog caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>Form Closed Event</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub frmCertificate_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Any state other than English or Brazilian is saved as ja-JP, matching the Japanese
        ' fallback used when loading.
        If Me.rdoEng.Checked = True Then
            g_Setting.LastCertificateType = "en-US"
        ElseIf Me.rdoBZR.Checked = True Then
            g_Setting.LastCertificateType = "pt-BR"
        Else
            g_Setting.LastCertificateType = "ja-JP"
        End If

        ' Alignment is stored as 0 for left and 2 otherwise.
        If Me.rdoLeft.Checked = True Then
            g_Setting.LastCertificateAlign = 0
        Else
            g_Setting.LastCertificateAlign = 2
        End If

        ' Persists both values so the next opening of the form starts with the same language and
        ' alignment.
        g_Setting.WriteSetting()

    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>Form Load Event</summary>
    ''' -----------------------------------------------------------------------------
    Private Sub frmCertificate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Design Font
        Me.txtCertificateNumber.Font = System.Windows.Forms.SystemInformation.MenuFont
        ' The free-text entry fields use the system menu font rather than the designer font.
        Me.txtCustomerNAME.Font = System.Windows.Forms.SystemInformation.MenuFont
        Me.txtAddress.Font = System.Windows.Forms.SystemInformation.MenuFont
        Me.txtENV.Font = System.Windows.Forms.SystemInformation.MenuFont
        Me.txtOBSERV.Font = System.Windows.Forms.SystemInformation.MenuFont
        Me.txtReplaceParts.Font = System.Windows.Forms.SystemInformation.MenuFont
        Me.txtNextCal.Font = System.Windows.Forms.SystemInformation.MenuFont
        Me.txtcylinderPartNo.Font = System.Windows.Forms.SystemInformation.MenuFont

        Me.txtValid.Font = System.Windows.Forms.SystemInformation.MenuFont

        ' to be wrote in profile,
        ' now coded by manual changed.
        If g_Setting.LastCertificateType = "en-US" Then
            ' Checking a button that was not already checked raises CheckedChanged, so the
            ' language handler runs as well. This pointChange call repeats the separator
            ' conversion for the same target. A missing or unrecognised saved value falls through
            ' to Japanese.
            Me.rdoEng.Checked = True
            pointChange(",", ".")
        ElseIf g_Setting.LastCertificateType = "pt-BR" Then
            Me.rdoBZR.Checked = True
            pointChange(".", ",")
        Else    ' Japanese
            Me.rdoJapn.Checked = True
            pointChange(",", ".")
        End If

        ' Only a stored 0 selects left; any other value selects center.
        If g_Setting.LastCertificateAlign = 0 Then
            Me.rdoLeft.Checked = True
        Else
            Me.rdoCenter.Checked = True
        End If

        lblModel_val_TextChanged(sender, e)

        ' AutoScroll is off while the form is resized. A form taller than its screen's working
        ' area is clamped to that height and widened by one scrollbar width, so the vertical
        ' scrollbar does not cover content.
        Me.AutoScroll = False
        If Me.Height > System.Windows.Forms.Screen.GetWorkingArea(Me).Height Then
            Me.Height = System.Windows.Forms.Screen.GetWorkingArea(Me).Height
            Me.Width = Me.Width + System.Windows.Forms.SystemInformation.VerticalScrollBarWidth
        End If

        ' Moves the top edge down into the working area if it starts above it.
        If Me.Top < System.Windows.Forms.Screen.GetWorkingArea(Me).Top Then
            Me.Top = System.Windows.Forms.Screen.GetWorkingArea(Me).Top
        End If

        ' Scrolling and a resizable border are switched on only after the size and position have
        ' been fixed.
        Me.AutoScroll = True
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
    End Sub

End Class
