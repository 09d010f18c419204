Imports System.Globalization
Imports System.IO

Namespace General
    ''' <summary>
    ''' Shared helpers behind g_ClsOther: checks of typed text, conversion of instrument values
    ''' (hex codes, decimal fields, unit codes), formatting of gas values with the program's
    ''' "no value" codes, and lookups of forms, controls, printers and resources.
    ''' </summary>
    ''' <remarks>
    ''' Codes that stand in place of a value: -100 a field of asterisks (no sensor), -101 no value,
    ''' -118 failed (FE FE), -121 and 56797 (&amp;HDDDD) no data (DD DD), -173/-174/-175 the %LEL/ppm/vol%
    ''' range of a CAT sensor, -200 over range, -300 failed, any other code below -101 an event
    ''' (-100 - event number, see CheckToEventValue).
    ''' </remarks>
    Public Class Utility

        Private Const NO_DATA_CODE As Integer = &HDDDD
        Private Const FAIL_CODE As Integer = &HFEFE
        Private Const EMPTY_CODE As Integer = &HFFFF

#Region "text"
        ''' <summary>Text of a value that may be Nothing or DBNull (then ""), cut to length characters.</summary>
        Public Function ChkNulls(ByVal value As Object, ByVal length As Integer) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return Left(CStr(value), length)
        End Function

        ''' <summary>ChkNulls with every ' doubled, for a text inside '...' in SQL.</summary>
        Public Function ChkNullsQuotes(ByVal value As Object, ByVal length As Integer) As String
            Return Replace(ChkNulls(value, length), "'", "''")
        End Function

        ''' <summary>True when text has 1 to maxLength characters, each a letter or digit.</summary>
        Public Function IsAlphaNumeric(ByVal text As String, ByVal maxLength As Integer) As Boolean
            If text Is Nothing OrElse text.Length = 0 OrElse text.Length > maxLength Then Return False
            For Each c As Char In text
                If Not Char.IsLetterOrDigit(c) Then Return False
            Next
            Return True
        End Function

        ''' <summary>10進数を2進数に変換する: 6 gives "110"; zero or a negative value gives "".</summary>
        Public Function Dec2Bin(ByVal hexNum As Integer) As String
            Dec2Bin = ""
            Do While hexNum > 0
                If hexNum Mod 2 = 0 Then
                    Dec2Bin = "0" + Dec2Bin
                Else
                    Dec2Bin = "1" + Dec2Bin
                End If
                hexNum = Int(hexNum / 2)
            Loop
        End Function

        ''' <summary>2進数を10進数に変換する: any character other than "1" counts as 0, so "1x1" gives 5.</summary>
        Public Function Bin2Dec(ByVal binStr As String) As Integer
            Dim i As Integer
            Bin2Dec = 0
            For i = 1 To Len(binStr)
                Bin2Dec = Bin2Dec * 2
                If Mid(binStr, i, 1) = "1" Then
                    Bin2Dec = Bin2Dec + 1
                End If
            Next i
        End Function

        ''' <summary>Four hex digits of the low 16 bits: 31 gives "001F".</summary>
        Public Function Hex4format(ByVal value As Integer) As String
            Return Hex(value And &HFFFF).PadLeft(4, "0"c)
        End Function

        ''' <summary>A trend folder ID "date/time" as the folder path "date\time".</summary>
        Public Function SwitchRL(ByVal folderID As String) As String
            Return Replace(folderID, "/", "\")
        End Function
#End Region

#Region "instrument values"
        ''' <summary>Number of decimals written in a resolution field: "0.05" gives 2, " 1" gives 0.</summary>
        Public Function CheckPointPos(ByVal text As String) As Integer
            text = Trim(text)
            Dim dot As Integer = text.IndexOfAny(New Char() {"."c, ","c})
            If dot < 0 Then Return 0
            Return text.Length - dot - 1
        End Function

        ''' <summary>
        ''' A hex code ("&amp;H01F4") or number as a value with point decimals: "&amp;H01F4" with point 2
        ''' gives 5.0. The codes DDDD, FEFE and FFFF give -121, -118 and -101.
        ''' </summary>
        Public Function CheckToGasValuePoint(ByVal value As Object, ByVal point As Integer) As Single
            Dim code As Double = CDbl(value)
            Select Case code
                Case NO_DATA_CODE : Return -121
                Case FAIL_CODE : Return -118
                Case EMPTY_CODE : Return -101
            End Select
            Return CSng(Math.Round(code / 10 ^ point, Math.Max(point, 0)))
        End Function

        ''' <summary>A decimal field ("  12.5") as a value rounded to point decimals; "*****" gives -100.</summary>
        Public Function CheckToGasValuePoint(ByVal isDecimal As Boolean, ByVal value As String, ByVal point As Integer) As Single
            If Not isDecimal Then Return CheckToGasValuePoint(CObj(value), point)
            If Trim(value).Trim("*"c) = "" Then Return -100
            Return CSng(Math.Round(Double.Parse(Trim(value).Replace(","c, "."c), CultureInfo.InvariantCulture), Math.Max(point, 0)))
        End Function

        ''' <summary>The value times 10^point as hex digits (the inverse of CheckToGasValuePoint): 5.0 with point 2 gives "1F4".</summary>
        Public Function GasValueAtFormatSendPoint(ByVal value As Single) As String
            Return GasValueAtFormatSendPoint(value, 0)
        End Function

        Public Function GasValueAtFormatSendPoint(ByVal value As Single, ByVal point As Integer) As String
            Return Hex(CInt(Math.Round(value * 10 ^ point)) And &HFFFF)
        End Function

        ''' <summary>
        ''' A value as a decimal field of width characters with point decimals, right-aligned:
        ''' 12.5 with point 1 and width 5 gives " 12.5"; -100 gives asterisks. Not isDecimal: hex digits
        ''' padded with zeros.
        ''' </summary>
        Public Function GasValueAtFormatSendPoint(ByVal isDecimal As Boolean, ByVal value As Single, ByVal point As Integer, ByVal width As Integer) As String
            If value = -100 Then Return New String("*"c, width)
            If Not isDecimal Then Return GasValueAtFormatSendPoint(value, point).PadLeft(width, "0"c)
            Return value.ToString(GasValueFormat(point), CultureInfo.InvariantCulture).PadLeft(width)
        End Function

        ''' <summary>A value as decimal text with point decimals for SDM texts; -100 gives "*****".</summary>
        Public Function GasValueAtFormatSendPointSDM(ByVal isDecimal As Boolean, ByVal value As Single, ByVal point As Integer) As String
            Return GasValueAtFormatSendPoint(isDecimal, value, point, 0)
        End Function

        ''' <summary>A 16-bit log code as a signed value before scaling: &amp;H01F4 gives 500, &amp;HFFFB gives -5.</summary>
        Public Function code2ppm(ByVal code As Integer) As Single
            code = code And &HFFFF
            If code >= &H8000 Then code -= &H10000
            Return code
        End Function

        ''' <summary>An instrument's event number as the code kept in the event columns: 82 gives -182.</summary>
        Public Function CheckToEventValue(ByVal code As Object) As Integer
            Return -(100 + CInt(code))
        End Function

        ''' <summary>A snapshot status as a code for GasValueAtFormat and EventColor: 0 is a plain value, n an event.</summary>
        Public Function SnapDataSts(ByVal sts As Object) As Integer
            If IsDBNull(sts) OrElse CInt(sts) = 0 Then Return -101
            Return CheckToEventValue(sts)
        End Function

        ''' <summary>Unit text of a unit code: 0 vol%, 1 %LEL, 2 ppm, 3 ppb, others " ".</summary>
        Public Function CodeUnitStr(ByVal code As Integer) As String
            Select Case code
                Case 0 : Return "vol%"
                Case 1 : Return "%LEL"
                Case 2 : Return "ppm"
                Case 3 : Return "ppb"
            End Select
            Return " "
        End Function

        ''' <summary>Unit code of a unit text (the inverse of CodeUnitStr); a code given as digits stays; unknown text gives -1.</summary>
        Public Function StrUnitCode(ByVal unit As String) As Integer
            unit = Trim(unit)
            If IsNumeric(unit) Then Return CInt(unit)
            For code As Integer = 0 To 3
                If String.Equals(CodeUnitStr(code), unit, StringComparison.OrdinalIgnoreCase) Then Return code
            Next
            Return -1
        End Function

        ''' <summary>A packed hex digit: which 0 gives bits 0-1 (decimals), which 1 bits 2-3 (unit code).</summary>
        Public Function BitUnitPoint(ByVal hexText As String, ByVal which As Integer) As Integer
            Dim v As Integer = CInt(hexText)
            If which = 0 Then Return v And &H3
            Return (v >> 2) And &H3
        End Function

        ''' <summary>A value rounded to the resolution digit, as a number to send.</summary>
        Public Function CreateDenstSend(ByVal value As Single, ByVal digit As Object) As Single
            Return CSng(DigitToFormat(value, digit))
        End Function
#End Region

#Region "formatting"
        ''' <summary>Format string for point decimals: 0 gives "0", 2 gives "0.00".</summary>
        Public Function GasValueFormat(ByVal point As Integer) As String
            If point <= 0 Then Return "0"
            Return "0." & New String("0"c, point)
        End Function

        ''' <summary>
        ''' A value with point decimals ("12.50"), or the text of a code: -100, -121 and 56797 "*****", -101
        ''' and DBNull "-----", -118 and -300 "FAIL", -200 "OVER", -173/-174/-175 "%LEL"/"ppm"/"vol%",
        ''' other codes below -101 "E" and the event number ("E82" for -182). Text that is not a number
        ''' is returned as it is. A value at or above irHighChg (when given) takes irHighPoint decimals.
        ''' </summary>
        Public Function GasValueAtFormat(ByVal value As Object, ByVal point As Object, _
                Optional ByVal fullScale As Object = -101, Optional ByVal irHighChg As Object = -101, _
                Optional ByVal irHighPoint As Object = -101, Optional ByVal irHighFullScale As Object = -101, _
                Optional ByVal caption As String = "", Optional ByVal flag As Boolean = False) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return "-----"
            If Not IsNumeric(value) Then Return CStr(value)
            Dim v As Double = CDbl(value)
            If IsCode(v) Then
                Select Case CInt(v)
                    Case -100, -121, NO_DATA_CODE : Return "*****"
                    Case -101 : Return "-----"
                    Case -118, -300 : Return "FAIL"
                    Case -200 : Return "OVER"
                    Case -173 : Return "%LEL"
                    Case -174 : Return "ppm"
                    Case -175 : Return "vol%"
                    Case Else : Return "E" & CStr(-100 - CInt(v))
                End Select
            End If
            Dim p As Integer = CInt(point)
            If IsNumeric(irHighChg) AndAlso CDbl(irHighChg) > 0 AndAlso v >= CDbl(irHighChg) Then p = CInt(irHighPoint)
            Return v.ToString(GasValueFormat(p), CultureInfo.CurrentCulture)
        End Function

        ''' <summary>True for a code that stands in place of a value (see the class remarks).</summary>
        Private Function IsCode(ByVal v As Double) As Boolean
            Return (v <= -100 AndAlso v = Math.Floor(v)) OrElse v = NO_DATA_CODE
        End Function

        ''' <summary>Decimals of a resolution: 0.05 gives 2.</summary>
        Private Function DigitPoint(ByVal digit As Object) As Integer
            Return CheckPointPos(CDbl(digit).ToString("0.#####", CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' A value on the steps of the resolution digit, with its decimals: 12.34 with digit 0.5 gives
        ''' "12.5". flag False cuts to the step below (toward zero) instead of rounding.
        ''' </summary>
        Public Function DigitToFormat(ByVal value As Object, ByVal digit As Object, Optional ByVal flag As Boolean = True) As String
            Dim d As Double = CDbl(digit)
            Dim v As Double = CDbl(value)
            If d > 0 Then
                Dim steps As Double = Math.Round(v / d, 6)
                steps = If(flag, Math.Round(steps, MidpointRounding.AwayFromZero), Math.Truncate(steps))
                v = steps * d
            End If
            Return v.ToString(GasValueFormat(DigitPoint(d)), CultureInfo.CurrentCulture)
        End Function

        ''' <summary>A value with the decimals of the resolution digit: 3.14159 with digit 0.01 gives "3.14".</summary>
        Public Function DigitToFormat2(ByVal value As Object, ByVal digit As Object) As String
            Return CDbl(value).ToString(GasValueFormat(DigitPoint(digit)), CultureInfo.CurrentCulture)
        End Function

        ''' <summary>"NAME(FULLSCALEUNIT)" with point decimals: "CO", "ppm", 500, 0 gives "CO(500ppm)".</summary>
        Public Function GasNameAndUnitStr(ByVal name As String, ByVal unit As String, ByVal fullScale As Object, ByVal point As Object) As String
            Return Trim(name) & "(" & GasValueAtFormat(fullScale, point) & Trim(unit) & ")"
        End Function

        ''' <summary>
        ''' Splits "NAME(FULLSCALEUNIT)" into name "NAME(UNIT)" and the number: "CH4(50vol%)" gives
        ''' "CH4(vol%)" and "50". Text without "(" is the name; without a number, value is left as it is.
        ''' </summary>
        Public Sub PickupNumeric(ByVal text As String, ByRef name As String, ByRef value As String)
            text = If(text, "")
            Dim open As Integer = text.LastIndexOf("("c)
            Dim close As Integer = text.LastIndexOf(")"c)
            If open < 0 OrElse close < open Then
                name = text
                Exit Sub
            End If
            Dim inner As String = text.Substring(open + 1, close - open - 1)
            Dim n As Integer = 0
            Do While n < inner.Length AndAlso (Char.IsDigit(inner(n)) OrElse inner(n) = "."c OrElse inner(n) = ","c OrElse (n = 0 AndAlso inner(n) = "-"c))
                n += 1
            Loop
            If inner.Substring(0, n).IndexOfAny("0123456789".ToCharArray()) < 0 Then n = 0
            If n > 0 Then value = inner.Substring(0, n)
            name = text.Substring(0, open + 1) & inner.Substring(n) & text.Substring(close)
        End Sub

        ''' <summary>The full scale that readings are checked against (kept in the range it was stored in).</summary>
        Public Function catFS(ByVal fullScale As Object, ByVal ratio As Object) As Single
            Return CSng(fullScale)
        End Function

        ''' <summary>
        ''' A %LEL reading of a CAT sensor in the range given by unitIndex, using ratio = ppm at 100 %LEL:
        ''' -174 ppm (value * ratio / 100), -175 vol% (ppm / 10000); -173 and other codes, a ratio
        ''' of 0 or text that is no number leave it as it is. formatted True gives ppm with 0 and vol%
        ''' with 2 decimals.
        ''' </summary>
        Public Function catData(ByVal unitIndex As Integer, ByVal value As Object, ByVal ratio As Object, ByVal formatted As Boolean) As String
            If Not IsNumeric(value) OrElse Not IsNumeric(ratio) OrElse CDbl(ratio) <= 0 OrElse CDbl(value) <= -100 Then Return CStr(value)
            Dim ppm As Double = CDbl(value) * CDbl(ratio) / 100
            Select Case unitIndex
                Case -174 : Return If(formatted, ppm.ToString("0", CultureInfo.CurrentCulture), CStr(ppm))
                Case -175 : Return If(formatted, (ppm / 10000).ToString("0.00", CultureInfo.CurrentCulture), CStr(ppm / 10000))
            End Select
            Return CStr(value)
        End Function

        ''' <summary>
        ''' Unit text to put after a value: for a CAT sensor (ratio &gt; 0) the range of unitIndex
        ''' (-173 %LEL, -174 ppm, -175 vol%); above the full scale of an IR sensor with a high range its
        ''' high-range unit; otherwise unit.
        ''' </summary>
        Public Function UnitStr(ByVal unitIndex As Integer, ByVal ratio As Object, ByVal value As Object, ByVal fullScale As Object, _
                ByVal irHighUnit As Object, ByVal unit As Object, ByVal flag As Boolean) As String
            If IsNumeric(ratio) AndAlso CDbl(ratio) > 0 AndAlso unitIndex >= -175 AndAlso unitIndex <= -173 Then
                Return GasValueAtFormat(unitIndex, 0)
            End If
            If Not IsDBNull(irHighUnit) AndAlso Not IsNumeric(irHighUnit) AndAlso Trim(CStr(irHighUnit)) <> "" _
                    AndAlso IsNumeric(value) AndAlso IsNumeric(fullScale) AndAlso CDbl(value) > CDbl(fullScale) Then
                Return CStr(irHighUnit)
            End If
            If IsDBNull(unit) Then Return ""
            Return CStr(unit)
        End Function

        ''' <summary>An IR reading shown in its high range (-175): ppm is shown as vol% (/ 10000) with irHighPoint decimals.</summary>
        Public Function IrData(ByVal caption As String, ByVal unitIR As Object, ByVal value As Single, ByVal fullScale As Single, _
                ByVal irHighChg As Single, ByVal irHighPoint As Integer, ByVal irHighFullScale As Single) As Single
            If CInt(unitIR) <> -175 OrElse value <= -100 Then Return value
            Dim name As String = "", fs As String = ""
            PickupNumeric(caption, name, fs)
            If InStr(name, "(ppm)", CompareMethod.Text) > 0 Then value /= 10000
            Return CSng(Math.Round(value, Math.Max(irHighPoint, 0)))
        End Function

        ''' <summary>Numeric text above the full scale (or above limit, when limit &gt; 0) becomes "OVER"; other text stays.</summary>
        Public Function CheckGasFullScale_(ByVal value As Object, ByVal fullScale As Object, ByVal limit As Single) As String
            If Not IsNumeric(value) Then Return GasValueAtFormat(value, 0)
            Dim v As Double = CDbl(value)
            If IsCode(v) Then Return GasValueAtFormat(value, 0)
            If ((limit > 0 AndAlso v > limit) OrElse (IsNumeric(fullScale) AndAlso CDbl(fullScale) > 0 AndAlso v > CDbl(fullScale))) Then Return "OVER"
            Return CStr(value)
        End Function

        Public Function CheckGasFullScale(ByVal value As Object, ByVal fullScale As Object, ByVal limit As Single) As String
            Return CheckGasFullScale_(value, fullScale, limit)
        End Function

        ''' <summary>Numeric text below zero becomes "-OVER" when an upper limit is set (limit &gt; 0); other text stays.</summary>
        Public Function MinusOverCheck(ByVal value As String, ByVal limit As Object) As String
            If IsNumeric(value) AndAlso IsNumeric(limit) AndAlso CDbl(limit) > 0 AndAlso CDbl(value) < 0 Then Return "-OVER"
            Return value
        End Function

        ''' <summary>Cell colour of a value or code: failed and over range red, other events yellow, a value white.</summary>
        Public Function EventColor(ByVal code As Integer) As Color
            Select Case code
                Case -118, -200, -300 : Return Color.Red
                Case -101, -100, -121, Is > -100 : Return SystemColors.Window
            End Select
            Return Color.Yellow
        End Function
#End Region

#Region "forms, files, printers"
        Public Function GetOwnedFormByType(ByVal owner As Form, ByVal formType As Type) As Form
            For Each f As Form In owner.OwnedForms
                If f.GetType() Is formType Then Return f
            Next
            Return Nothing
        End Function

        Public Function GetControlByName(ByVal controls As Control.ControlCollection, ByVal name As String) As Control
            Dim found() As Control = controls.Find(name, True)
            If found.Length = 0 Then Return Nothing
            Return found(0)
        End Function

        ''' <summary>Index of the first node whose text is text, -1 if none.</summary>
        Public Function GetTreeViewNodeIndex(ByVal nodes As TreeNodeCollection, ByVal text As String) As Integer
            For i As Integer = 0 To nodes.Count - 1
                If nodes(i).Text = text Then Return i
            Next
            Return -1
        End Function

        ''' <summary>True while the operating system can own windows (NT family or Unix); name gets its description.</summary>
        Public Function getOs(ByRef name As String) As Boolean
            name = Environment.OSVersion.VersionString
            Return Environment.OSVersion.Platform <> PlatformID.Win32Windows
        End Function

        Public Function ExistPrinter(ByVal printerName As String) As Boolean
            If printerName Is Nothing OrElse printerName = "" Then Return False
            For Each p As String In Drawing.Printing.PrinterSettings.InstalledPrinters
                If String.Equals(p, printerName, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' The list as text: deviceName and the number of rows, the column headers, then one line
        ''' per row, its cells under the columns joined by sep (hidden subitems past the last column stay out).
        ''' </summary>
        Public Function ListView2Stream(ByVal lv As ListView, ByVal deviceName As String, ByVal sep As String) As MemoryStream
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine(deviceName & sep & lv.Items.Count)
            Dim cells As New List(Of String)
            For Each h As ColumnHeader In lv.Columns
                cells.Add(h.Text)
            Next
            sb.AppendLine(String.Join(sep, cells.ToArray()))
            For Each item As ListViewItem In lv.Items
                cells.Clear()
                For i As Integer = 0 To Math.Min(lv.Columns.Count, item.SubItems.Count) - 1
                    cells.Add(item.SubItems(i).Text)
                Next
                sb.AppendLine(String.Join(sep, cells.ToArray()))
            Next
            Return New MemoryStream(System.Text.Encoding.Default.GetBytes(sb.ToString()))
        End Function

        ''' <summary>Writes the embedded resource (e.g. "DockingE2.SDMLogOrg.mdb", the empty log database) to fileName.</summary>
        Public Sub Resorce2File(ByVal resourceName As String, ByVal fileName As String)
            Using src As Stream = Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName)
                If src Is Nothing Then Throw New FileNotFoundException("No embedded resource " & resourceName, resourceName)
                Using dst As New FileStream(fileName, FileMode.Create, FileAccess.Write)
                    src.CopyTo(dst)
                End Using
            End Using
        End Sub

        ''' <summary>Compacts the database file (VACUUM).</summary>
        Public Sub CompactMDB(ByVal fileName As String, ByVal password As String)
            Dim con As New OleDbCon(fileName, password, 1000, 10)
            Try
                con.ExecuteSql("VACUUM")
            Finally
                con.Disconnect()
            End Try
        End Sub
#End Region

    End Class
End Namespace
