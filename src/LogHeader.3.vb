' Fills the certificate form from the sensor result list view, writing one set of text boxes for
' each gas column, up to five. SDMdata reads gas names and units from lvwSensor's column headers.
' It reads concentration, before, after and span values from fixed row positions and writes them
' to m_frmCertificate. A "Full Scale" first row shifts every row index down by one, and a row
' count other than 5 selects a shorter layout. A "---" cell becomes "*****", and the lamp and
' buzzer fields are set to "*****" at the end.
#Region "Imports"
Option Strict Off
Imports Microsoft.VisualBasic.Compatibility
Imports System.Management
#End Region

Partial Public Class LogHeader
    Inherits System.Windows.Forms.UserControl
#Region "SDMdata"
    ''' <summary>
    ''' Rows and sub-items are read at fixed positions, so lvwSensor must already hold its headers
    ''' and rows. A missing row or sub-item at any computed index makes the indexer throw rather
    ''' than skip that field. c, c1 and gasUnit are shared by all five gas blocks and reassigned
    ''' inside each one.
    ''' </summary>
    Private Sub SDMdata()
        Dim c As String = ""
        Dim c1 As String = ""
        Dim gasUnit As String = ""
        Dim FS As Integer = 0
        ' leapRow selects the row layout. With exactly 5 rows, the before, after and span rows are
        ' read separately. With any other count, before is shown as "*" and after and span come
        ' from one shared row.
        Dim leapRow As Boolean
        ' The overall judgement is written before any list read, so it is already on the form if a
        ' later index throws.
        m_frmCertificate.txtOverallResult_val.Text = GeneralJudge

        If lvwSensor.Items.Count = 5 Then
            leapRow = False
        Else
            leapRow = True
        End If
        ' FS is the row offset: 1 when row 0 holds full-scale values, 0 otherwise. For example,
        ' with FS = 1 the concentration comes from row 1, and the span result from row 4 in the
        ' 5-row layout or from row 3 in the other layout.
        If lvwSensor.Items(0).SubItems(0).Text = "Full Scale" Then
            FS = 1
        End If
        '1 Gas 
        g_ClsOther.PickupNumeric(lvwSensor.Columns(1).Text, c, c1)
        ' c is the value left after PickupNumeric is given the first gas column header. An empty
        ' value or "*********" means this block is skipped, and every Gas1 box keeps whatever text
        ' it had before this call.
        If c <> "" And c <> "*********" Then
            ' Placeholders go in first. Alarm and zero are overwritten just below, but the 1st,
            ' 2nd, 3rd and zero apply, before, after and result boxes stay "*****" because nothing
            ' later in this method writes them.
            m_frmCertificate.txtGas1alarm.Text = "*****"
            m_frmCertificate.txtGas1_1st.Text = "*****"
            m_frmCertificate.txtGas1_2nd.Text = "*****"
            m_frmCertificate.txtGas1_3rd.Text = "*****"
            m_frmCertificate.txtGas1Zero.Text = "*****"
            m_frmCertificate.txtGas1Zero_apply.Text = "*****"
            m_frmCertificate.txtGas1Zero_before.Text = "*****"
            m_frmCertificate.txtGas1Zero_after.Text = "*****"
            m_frmCertificate.txtGas1Zero_result.Text = "*****"
            If InStr(c, "(") > 0 Then
                ' Splits a header such as "CH4(%LEL)": InStr gives 4, so the unit is Mid(c, 5, 4)
                ' = "%LEL" and the name becomes Mid(c, 1, 3) = "CH4". Exactly four characters are
                ' taken after the bracket, including any closing bracket that falls inside them.
                gasUnit = Mid(c, InStr(c, "(") + 1, 4)
                c = Mid(c, 1, InStr(c, "(") - 1)
            Else
                gasUnit = ""
            End If
            ' The gas name without its bracketed unit is shown as the gas, alarm and zero entry.
            m_frmCertificate.txtGas1alarm.Text = c
            m_frmCertificate.txtGas1Zero.Text = c
            m_frmCertificate.txtGas1.Text = c
            ' Range text is built only when a full-scale row exists. For example, a full-scale
            ' cell "100" with unit "%LEL" gives "0-100 %LEL"; without that row the range is "*".
            If FS = 1 Then
                c1 = lvwSensor.Items(0).SubItems(1).Text
                m_frmCertificate.txtGas1Range.Text = "0-" + c1 + " " + gasUnit
            Else
                m_frmCertificate.txtGas1Range.Text = "*"
            End If

            ' The concentration comes from row 0 + FS. A "---" cell marks no reading and becomes
            ' "*****", the same rule every later cell check follows.
            If lvwSensor.Items(0 + FS).SubItems(1).Text <> "---" Then
                m_frmCertificate.txtGas1Cons.Text = lvwSensor.Items(0 + FS).SubItems(1).Text + " " + gasUnit

            Else
                m_frmCertificate.txtGas1Cons.Text = "*****"
            End If
            ' In the short layout no before-calibration row is read, so Before is "*" and row 2 +
            ' FS drives both After and the span result.
            If leapRow Then
                m_frmCertificate.txtGas1Before.Text = "*"
                ' When row 2 + FS reads "PASS", After repeats the concentration text built above,
                ' which may itself already be "*****".
                If lvwSensor.Items(2 + FS).SubItems(1).Text = "PASS" Then
                    m_frmCertificate.txtGas1After.Text = m_frmCertificate.txtGas1Cons.Text
                Else
                    m_frmCertificate.txtGas1After.Text = "*****"
                End If
                ' The span result is copied without a unit, so any text other than "---", whether
                ' "PASS" or not, appears as it is.
                If lvwSensor.Items(2 + FS).SubItems(1).Text <> "---" Then
                    m_frmCertificate.txtGas1span_result.Text = lvwSensor.Items(2 + FS).SubItems(1).Text
                Else
                    m_frmCertificate.txtGas1span_result.Text = "*****"
                End If
            Else
                'up zero occure while zero cal back is 1
                If lvwSensor.Items(1 + FS).SubItems(1).Text <> "---" Then
                    ' In the five-row layout, before, after and span result come from rows 1 + FS,
                    ' 2 + FS and 3 + FS. Before and after get the unit appended; the span result
                    ' does not.
                    m_frmCertificate.txtGas1Before.Text = lvwSensor.Items(1 + FS).SubItems(1).Text + " " + gasUnit
                Else
                    m_frmCertificate.txtGas1Before.Text = "*****"
                End If

                If lvwSensor.Items(2 + FS).SubItems(1).Text <> "---" Then
                    m_frmCertificate.txtGas1After.Text = lvwSensor.Items(2 + FS).SubItems(1).Text + " " + gasUnit
                Else
                    m_frmCertificate.txtGas1After.Text = "*****"
                End If

                ' With FS = 0 this reads row 3, so row 4 of a five-row list is not read here. With
                ' FS = 1 it reads row 4, the last row.
                If lvwSensor.Items(3 + FS).SubItems(1).Text <> "---" Then
                    m_frmCertificate.txtGas1span_result.Text = lvwSensor.Items(3 + FS).SubItems(1).Text
                Else
                    m_frmCertificate.txtGas1span_result.Text = "*****"
                End If
            End If

        End If

        ' Gas 2 repeats the Gas 1 steps using column header 2 and sub-item 2 of each row. It is
        ' entered only when Columns.Count is above 1.
        If lvwSensor.Columns.Count > 1 Then
            g_ClsOther.PickupNumeric(lvwSensor.Columns(2).Text, c, c1)
            ' As for Gas 1, an empty or "*********" value leaves every Gas2 box untouched, so text
            ' from an earlier fill stays on the form.
            If c <> "" And c <> "*********" Then
                m_frmCertificate.txtGas2alarm.Text = "*****"
                m_frmCertificate.txtGas2_1st.Text = "*****"
                m_frmCertificate.txtGas2_2nd.Text = "*****"
                m_frmCertificate.txtGas2_3rd.Text = "*****"
                m_frmCertificate.txtGas2Zero.Text = "*****"
                m_frmCertificate.txtGas2Zero_apply.Text = "*****"
                m_frmCertificate.txtGas2Zero_before.Text = "*****"
                m_frmCertificate.txtGas2Zero_after.Text = "*****"
                m_frmCertificate.txtGas2Zero_result.Text = "*****"
                ' gasUnit is set in both branches, so a unit found for Gas 1 is not reused when
                ' the Gas 2 header has no bracket.
                If InStr(c, "(") > 0 Then
                    gasUnit = Mid(c, InStr(c, "(") + 1, 4)
                    c = Mid(c, 1, InStr(c, "(") - 1)
                Else
                    gasUnit = ""
                End If
                m_frmCertificate.txtGas2alarm.Text = c
                m_frmCertificate.txtGas2Zero.Text = c
                m_frmCertificate.txtGas2.Text = c
                ' c1 is reassigned here from the full-scale cell of sub-item 2, so its earlier
                ' value is not used for the range.
                If FS = 1 Then
                    c1 = lvwSensor.Items(0).SubItems(2).Text
                    m_frmCertificate.txtGas2Range.Text = "0-" + c1 + " " + gasUnit
                Else
                    m_frmCertificate.txtGas2Range.Text = "*"
                End If

                If lvwSensor.Items(0 + FS).SubItems(2).Text <> "---" Then
                    m_frmCertificate.txtGas2Cons.Text = lvwSensor.Items(0 + FS).SubItems(2).Text + " " + gasUnit

                Else
                    m_frmCertificate.txtGas2Cons.Text = "*****"
                End If
                ' Same layout choice as Gas 1, taken from the leapRow flag computed once from the
                ' row count.
                If leapRow Then
                    m_frmCertificate.txtGas2Before.Text = "*"
                    If lvwSensor.Items(2 + FS).SubItems(2).Text = "PASS" Then
                        m_frmCertificate.txtGas2After.Text = m_frmCertificate.txtGas2Cons.Text
                    Else
                        m_frmCertificate.txtGas2After.Text = "*****"
                    End If
                    If lvwSensor.Items(2 + FS).SubItems(2).Text <> "---" Then
                        m_frmCertificate.txtGas2span_result.Text = lvwSensor.Items(2 + FS).SubItems(2).Text
                    Else
                        m_frmCertificate.txtGas2span_result.Text = "*****"
                    End If
                Else
                    'up zero occure while zero cal back is 1
                    If lvwSensor.Items(1 + FS).SubItems(2).Text <> "---" Then
                        m_frmCertificate.txtGas2Before.Text = lvwSensor.Items(1 + FS).SubItems(2).Text + " " + gasUnit
                    Else
                        m_frmCertificate.txtGas2Before.Text = "*****"
                    End If

                    If lvwSensor.Items(2 + FS).SubItems(2).Text <> "---" Then
                        m_frmCertificate.txtGas2After.Text = lvwSensor.Items(2 + FS).SubItems(2).Text + " " + gasUnit
                    Else
                        m_frmCertificate.txtGas2After.Text = "*****"
                    End If

                    If lvwSensor.Items(3 + FS).SubItems(2).Text <> "---" Then
                        m_frmCertificate.txtGas2span_result.Text = lvwSensor.Items(3 + FS).SubItems(2).Text
                    Else
                        m_frmCertificate.txtGas2span_result.Text = "*****"
                    End If
                End If
            End If


        End If

        ' Gas 3 uses column header 3 and sub-item 3 and is entered only when Columns.Count is
        ' above 2. It fills the Gas3 boxes with the same placeholder, unit, range, "---" and
        ' layout rules.
        If lvwSensor.Columns.Count > 2 Then
            g_ClsOther.PickupNumeric(lvwSensor.Columns(3).Text, c, c1)
            If c <> "" And c <> "*********" Then
                m_frmCertificate.txtGas3alarm.Text = "*****"
                m_frmCertificate.txtGas3_1st.Text = "*****"
                m_frmCertificate.txtGas3_2nd.Text = "*****"
                m_frmCertificate.txtGas3_3rd.Text = "*****"
                m_frmCertificate.txtGas3Zero.Text = "*****"
                m_frmCertificate.txtGas3Zero_apply.Text = "*****"
                m_frmCertificate.txtGas3Zero_before.Text = "*****"
                m_frmCertificate.txtGas3Zero_after.Text = "*****"
                m_frmCertificate.txtGas3Zero_result.Text = "*****"
                If InStr(c, "(") > 0 Then
                    gasUnit = Mid(c, InStr(c, "(") + 1, 4)
                    c = Mid(c, 1, InStr(c, "(") - 1)
                Else
                    gasUnit = ""
                End If
                m_frmCertificate.txtGas3alarm.Text = c
                m_frmCertificate.txtGas3Zero.Text = c
                m_frmCertificate.txtGas3.Text = c
                If FS = 1 Then
                    c1 = lvwSensor.Items(0).SubItems(3).Text
                    m_frmCertificate.txtGas3Range.Text = "0-" + c1 + " " + gasUnit
                Else
                    m_frmCertificate.txtGas3Range.Text = "*"
                End If

                If lvwSensor.Items(0 + FS).SubItems(3).Text <> "---" Then
                    m_frmCertificate.txtGas3Cons.Text = lvwSensor.Items(0 + FS).SubItems(3).Text + " " + gasUnit

                Else
                    m_frmCertificate.txtGas3Cons.Text = "*****"
                End If
                If leapRow Then
                    m_frmCertificate.txtGas3Before.Text = "*"
                    If lvwSensor.Items(2 + FS).SubItems(3).Text = "PASS" Then
                        m_frmCertificate.txtGas3After.Text = m_frmCertificate.txtGas3Cons.Text
                    Else
                        m_frmCertificate.txtGas3After.Text = "*****"
                    End If
                    If lvwSensor.Items(2 + FS).SubItems(3).Text <> "---" Then
                        m_frmCertificate.txtGas3span_result.Text = lvwSensor.Items(2 + FS).SubItems(3).Text
                    Else
                        m_frmCertificate.txtGas3span_result.Text = "*****"
                    End If
                Else
                    'up zero occure while zero cal back is 1
                    If lvwSensor.Items(1 + FS).SubItems(3).Text <> "---" Then
                        m_frmCertificate.txtGas3Before.Text = lvwSensor.Items(1 + FS).SubItems(3).Text + " " + gasUnit
                    Else
                        m_frmCertificate.txtGas3Before.Text = "*****"
                    End If

                    If lvwSensor.Items(2 + FS).SubItems(3).Text <> "---" Then
                        m_frmCertificate.txtGas3After.Text = lvwSensor.Items(2 + FS).SubItems(3).Text + " " + gasUnit
                    Else
                        m_frmCertificate.txtGas3After.Text = "*****"
                    End If

                    If lvwSensor.Items(3 + FS).SubItems(3).Text <> "---" Then
                        m_frmCertificate.txtGas3span_result.Text = lvwSensor.Items(3 + FS).SubItems(3).Text
                    Else
                        m_frmCertificate.txtGas3span_result.Text = "*****"
                    End If
                End If
            End If


        End If

        ' Gas 4 follows the same steps on column header 4 and sub-item 4, entered only when
        ' Columns.Count is above 3.
        If lvwSensor.Columns.Count > 3 Then
            g_ClsOther.PickupNumeric(lvwSensor.Columns(4).Text, c, c1)
            If c <> "" And c <> "*********" Then
                m_frmCertificate.txtGas4alarm.Text = "*****"
                m_frmCertificate.txtGas4_1st.Text = "*****"
                m_frmCertificate.txtGas4_2nd.Text = "*****"
                m_frmCertificate.txtGas4_3rd.Text = "*****"
                m_frmCertificate.txtGas4Zero.Text = "*****"
                m_frmCertificate.txtGas4Zero_apply.Text = "*****"
                m_frmCertificate.txtGas4Zero_before.Text = "*****"
                m_frmCertificate.txtGas4Zero_after.Text = "*****"
                m_frmCertificate.txtGas4Zero_result.Text = "*****"
                If InStr(c, "(") > 0 Then
                    gasUnit = Mid(c, InStr(c, "(") + 1, 4)
                    c = Mid(c, 1, InStr(c, "(") - 1)
                Else
                    gasUnit = ""
                End If
                m_frmCertificate.txtGas4alarm.Text = c
                m_frmCertificate.txtGas4Zero.Text = c
                m_frmCertificate.txtGas4.Text = c
                If FS = 1 Then
                    c1 = lvwSensor.Items(0).SubItems(4).Text
                    m_frmCertificate.txtGas4Range.Text = "0-" + c1 + " " + gasUnit
                Else
                    m_frmCertificate.txtGas4Range.Text = "*"
                End If

                If lvwSensor.Items(0 + FS).SubItems(4).Text <> "---" Then
                    m_frmCertificate.txtGas4Cons.Text = lvwSensor.Items(0 + FS).SubItems(4).Text + " " + gasUnit

                Else
                    m_frmCertificate.txtGas4Cons.Text = "*****"
                End If
                If leapRow Then
                    m_frmCertificate.txtGas4Before.Text = "*"
                    If lvwSensor.Items(2 + FS).SubItems(4).Text = "PASS" Then
                        m_frmCertificate.txtGas4After.Text = m_frmCertificate.txtGas4Cons.Text
                    Else
                        m_frmCertificate.txtGas4After.Text = "*****"
                    End If
                    If lvwSensor.Items(2 + FS).SubItems(4).Text <> "---" Then
                        m_frmCertificate.txtGas4span_result.Text = lvwSensor.Items(2 + FS).SubItems(4).Text
                    Else
                        m_frmCertificate.txtGas4span_result.Text = "*****"
                    End If
                Else
                    'up zero occure while zero cal back is 1
                    If lvwSensor.Items(1 + FS).SubItems(4).Text <> "---" Then
                        ' In the five-row layout, the Gas 4 before value comes from row 1 + FS,
                        ' which is row 2 when a full-scale row is present.
                        m_frmCertificate.txtGas4Before.Text = lvwSensor.Items(1 + FS).SubItems(4).Text + " " + gasUnit
                    Else
                        m_frmCertificate.txtGas4Before.Text = "*****"
                    End If

                    If lvwSensor.Items(2 + FS).SubItems(4).Text <> "---" Then
                        m_frmCertificate.txtGas4After.Text = lvwSensor.Items(2 + FS).SubItems(4).Text + " " + gasUnit
                    Else
                        m_frmCertificate.txtGas4After.Text = "*****"
                    End If

                    If lvwSensor.Items(3 + FS).SubItems(4).Text <> "---" Then
                        m_frmCertificate.txtGas4span_result.Text = lvwSensor.Items(3 + FS).SubItems(4).Text
                    Else
                        m_frmCertificate.txtGas4span_result.Text = "*****"
                    End If
                End If
            End If

        End If

        ' Gas 5 is the last block, entered only when Columns.Count is above 4. This method writes
        ' no boxes for any further column.
        If lvwSensor.Columns.Count > 4 Then
            g_ClsOther.PickupNumeric(lvwSensor.Columns(5).Text, c, c1)
            If c <> "" And c <> "*********" Then
                m_frmCertificate.txtGas5alarm.Text = "*****"
                m_frmCertificate.txtGas5_1st.Text = "*****"
                m_frmCertificate.txtGas5_2nd.Text = "*****"
                m_frmCertificate.txtGas5_3rd.Text = "*****"
                m_frmCertificate.txtGas5Zero.Text = "*****"
                m_frmCertificate.txtGas5Zero_apply.Text = "*****"
                m_frmCertificate.txtGas5Zero_before.Text = "*****"
                m_frmCertificate.txtGas5Zero_after.Text = "*****"
                m_frmCertificate.txtGas5Zero_result.Text = "*****"
                If InStr(c, "(") > 0 Then
                    gasUnit = Mid(c, InStr(c, "(") + 1, 4)
                    c = Mid(c, 1, InStr(c, "(") - 1)
                Else
                    gasUnit = ""
                End If
                m_frmCertificate.txtGas5alarm.Text = c
                m_frmCertificate.txtGas5Zero.Text = c
                m_frmCertificate.txtGas5.Text = c
                If FS = 1 Then
                    c1 = lvwSensor.Items(0).SubItems(5).Text
                    m_frmCertificate.txtGas5Range.Text = "0-" + c1 + " " + gasUnit
                Else
                    m_frmCertificate.txtGas5Range.Text = "*"
                End If

                If lvwSensor.Items(0 + FS).SubItems(5).Text <> "---" Then
                    m_frmCertificate.txtGas5Cons.Text = lvwSensor.Items(0 + FS).SubItems(5).Text + " " + gasUnit

                Else
                    m_frmCertificate.txtGas5Cons.Text = "*****"
                End If
                If leapRow Then
                    m_frmCertificate.txtGas5Before.Text = "*"
                    ' The Gas 5 PASS check reads sub-item 5 of row 2 + FS, the same cell that
                    ' supplies its span result two steps later.
                    If lvwSensor.Items(2 + FS).SubItems(5).Text = "PASS" Then
                        m_frmCertificate.txtGas5After.Text = m_frmCertificate.txtGas5Cons.Text
                    Else
                        m_frmCertificate.txtGas5After.Text = "*****"
                    End If
                    If lvwSensor.Items(2 + FS).SubItems(5).Text <> "---" Then
                        m_frmCertificate.txtGas5span_result.Text = lvwSensor.Items(2 + FS).SubItems(5).Text
                    Else
                        m_frmCertificate.txtGas5span_result.Text = "*****"
                    End If
                Else
                    'up zero occure while zero cal back is 1
                    If lvwSensor.Items(1 + FS).SubItems(5).Text <> "---" Then
                        m_frmCertificate.txtGas5Before.Text = lvwSensor.Items(1 + FS).SubItems(5).Text + " " + gasUnit
                    Else
                        m_frmCertificate.txtGas5Before.Text = "*****"
                    End If

                    If lvwSensor.Items(2 + FS).SubItems(5).Text <> "---" Then
                        m_frmCertificate.txtGas5After.Text = lvwSensor.Items(2 + FS).SubItems(5).Text + " " + gasUnit
                    Else
                        m_frmCertificate.txtGas5After.Text = "*****"
                    End If

                    If lvwSensor.Items(3 + FS).SubItems(5).Text <> "---" Then
                        m_frmCertificate.txtGas5span_result.Text = lvwSensor.Items(3 + FS).SubItems(5).Text
                    Else
                        m_frmCertificate.txtGas5span_result.Text = "*****"
                    End If
                End If
            End If

        End If
        ' Lamp and buzzer results are not read from the list view. They are set to "*****" after
        ' all gas blocks, whether or not any gas column was filled.
        m_frmCertificate.txtLump_val.Text = "*****"
        m_frmCertificate.txtbuzzer_val.Text = "*****"
    End Sub

#End Region
End Class
