Partial Public Class frmDevice3R

    ''' <summary>SENSOR_TYPE of a dgvSensor row as SetLIData sets it: row 0, row 1 (oxygen), the rest.</summary>
    Private Enum SensorTypeEnum
        enumSensorLEL = 0
        enumSensorOXY = 1
        enumSensorTOX = 2
    End Enum

    ''' <summary>Level of the main window's log list the Ctrl+Shift shortcuts write to.</summary>
    Private Enum LogListIndex
        BLE_OPERATION_LOG = 1
    End Enum

    ''' <summary>Writes a step of a command sequence, with the instrument it is for, to the debug log.</summary>
    Private Sub AddcmdLog4Debug(ByVal text As String, ByVal dev As BaseDevice)
        g_AppLog.WriteLine(General.AppLog.EnumLogMode.DEBUG, text & " " & Trim(txtHeaderSerialNo.Text))
    End Sub

End Class
