Partial Public Class frmGas1Select

    ''' <summary>Index of the N2 zero-gas column setGasGroup found, -1 for none.</summary>
    Private N2Col As Int16 = -1

    ''' <summary>
    ''' Builds dtbGasGroup for initGrid from the instruments waiting for a calibration (type 0) or a
    ''' bump test (type 1), in the layout setGasGroup leaves: "Unit SerialNo", "STD=", then one
    ''' column per distinct gas string with the gas in row 0, the one header row (g_MixCnt = 1).
    ''' The sensors are filtered as setGasGroup filters them. A gas a standard cylinder can hold
    ''' (isSTD) gets the caption "STD=" &amp; gas, which initGrid pre-checks while M_STDGAS is empty.
    ''' </summary>
    Private Sub getGasGroup(ByVal type As Int16)
        dtbGasGroup.TableName = "GasGroup"
        dtbGasGroup.Rows.Clear()
        dtbGasGroup.Columns.Clear()
        dtbGasGroup.Columns.Add("Unit SerialNo", System.Type.GetType("System.String"))
        dtbGasGroup.Columns.Add("STD=", System.Type.GetType("System.String"))
        Dim colItem As DataRow = dtbGasGroup.NewRow
        dtbGasGroup.Rows.Add(colItem)
        g_MixCnt = 1
        For Each objCradle As BaseCradle In g_Cradles
            Dim objDevice As BaseDevice = objCradle.Device
            If objDevice Is Nothing Then Continue For
            If (type = 0 And objDevice.Status = BaseDevice.EnumStatus.CalibrationStandby) _
                Or (type = 1 And objDevice.Status = BaseDevice.EnumStatus.BumpStandby) Then
                For idx As Integer = 0 To objDevice.SensorCmdCount - 1
                    If objDevice.GasCombination.Read.Sensor(idx) > 0 And objDevice.AutoCALDensity.Read.SensorValue(idx) >= 0 Then
                        If objDevice.Cradle.Model = "SDM-3R" AndAlso objDevice.Name.Read.Data(idx) = "CO2" AndAlso objDevice.Cradle.SolenoidCount = 1 Then
                        ElseIf objDevice.Model = "GX-2012" AndAlso Not isEnableHC(idx, objDevice) Then
                        Else
                            Dim gas As String = g_ClsOther.GasNameAndUnitStr(Trim(objDevice.Name.Read.Data(idx)), _
                                                    g_ClsOther.CodeUnitStr(objDevice.Unit.Read.Data(idx)), _
                                                    objDevice.AutoCALDensity.Read.SensorValue(idx), objDevice.Point.Read.Point(idx))
                            If Not dtbGasGroup.Columns.Contains(gas) Then
                                dtbGasGroup.Columns.Add(gas, System.Type.GetType("System.String"))
                                colItem(gas) = gas
                                If isSTD(idx, objDevice) Then dtbGasGroup.Columns(gas).Caption = "STD=" & gas
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Whether sensor index of the instrument can be a standard gas: a CH4 or i-C4H10 sensor in ppm
    ''' cannot (initGrid locks such a row unchecked).
    ''' </summary>
    Private Function isSTD(ByVal index As Integer, ByVal dev As BaseDevice) As Boolean
        Dim gas As String = Trim(dev.Name.Read.Data(index)) & "(" & g_ClsOther.CodeUnitStr(dev.Unit.Read.Data(index)) & ")"
        Return Not ((InStr(gas, "CH4") > 0 Or InStr(gas, "i-C4H10") > 0) AndAlso InStr(gas, "ppm") > 0)
    End Function

End Class
