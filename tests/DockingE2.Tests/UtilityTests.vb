' Checks g_ClsOther's formatting helpers. One test covers decimal places, the "name(full-scale
' unit)" label and converting hex text to a value. The other checks that negative codes are shown
' as fixed texts instead of numbers, and that a reading above full scale shows "OVER".
Imports DockingE2

''' <summary>How gas readings and the instruments' "no value" codes are shown in lists and reports.</summary>
<TestFixture>
Public Class UtilityTests

    <Test>
    Public Sub ReadingsAreShownWithTheSensorsDecimals()
        Assert.AreEqual("12.50", g_ClsOther.GasValueAtFormat(12.5F, 2))
        ' The trailing space in "CO " does not appear in the result, and 0 decimals shows full
        ' scale 500 as "500".
        Assert.AreEqual("CO(500ppm)", g_ClsOther.GasNameAndUnitStr("CO ", "ppm", 500, 0))
        Assert.AreEqual(5.0F, g_ClsOther.CheckToGasValuePoint("&H01F4", 2))
    End Sub

    <Test>
    Public Sub NoValueCodesAreShownAsTheirMeaning()
        Assert.AreEqual("-----", g_ClsOther.GasValueAtFormat(-101, 1))
        Assert.AreEqual("*****", g_ClsOther.GasValueAtFormat(-100, 1))
        Assert.AreEqual("FAIL", g_ClsOther.GasValueAtFormat(-118, 1))
        ' A code can map to a unit text: -174 is shown as "ppm".
        Assert.AreEqual("ppm", g_ClsOther.GasValueAtFormat(-174, 0))
        Assert.AreEqual(-121.0F, g_ClsOther.CheckToGasValuePoint("&HDDDD", 1))
        Assert.AreEqual("OVER", g_ClsOther.CheckGasFullScale_("120", 100, 0))
    End Sub
End Class
