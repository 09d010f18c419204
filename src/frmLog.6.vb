' Compares two hex-encoded settings images byte by byte and reports, in readable form, each
' setting whose value differs. getChangeData decodes both strings into byte arrays. It then walks
' five 34-byte per-gas blocks and one device-wide block starting at byte 170. For each changed
' field it appends one "label<Tab>new value" line to chgDat and leaves the line count in cnt.
' Multi-byte numbers are big-endian; alarm and CAL values pass through g_ClsOther.code2ppm and
' frm, and text fields come from logStr.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class frmLog
	Inherits System.Windows.Forms.Form
	
	'' ログデータの設定変更対象を配列に返す
	Public Sub getChangeData(ByVal oDat As String, ByVal dat As String, ByRef chgDat() As String, ByRef cnt As Integer)
		' Both strings must be hex text of even length, and oDat must be at least as long as dat,
		' because each loop pass reads two characters from each at the same position. The last
		' field read is byte 247, so dat needs 496 characters or more. Only the new value from dat
		' is ever shown; oDat serves only for the comparison.
		Dim i As Integer
		
		' Holds the text for the two coded settings decoded by Select Case. Both share it, so a
		' code outside the listed cases leaves it unchanged: empty, or whatever the earlier block
		' set.
		Dim cb As String = ""
		
		' The upper bound is half the hex length, so each array has one more element than the
		' bytes decoded, and that last element stays zero. For a 496-character string, indices 0
		' to 247 are filled and 248 is spare.
		Dim byteOD(CType(VB.Len(dat) / 2, Integer)) As Byte
		Dim byteD(CType(VB.Len(dat) / 2, Integer)) As Byte
		
		Dim cln As Integer
		Dim tmp As Integer
		Dim ret As String
		
		' バイトデータに変換
		cnt = 0
		For i = 1 To VB.Len(dat) Step 2
			' Each pair of hex digits becomes one byte, e.g. "1E" gives 30; in this loop cnt is
			' only the byte index.
			byteOD(cnt) = CInt("&H" & Mid(oDat, i, 2))
			byteD(cnt) = CInt("&H" & Mid(dat, i, 2))
			cnt += 1
		Next 
		
		' From here on cnt is reused as the count of change lines, which is what the caller
		' receives.
		cnt = 0

        ' The array starts with one empty slot, so when nothing differs chgDat still has one
        ' Nothing element while cnt is 0; callers should rely on cnt, not on the array length.
        ' Each change below grows the array to exactly cnt+1 before writing slot cnt.
        ReDim chgDat(cnt)


		' Size of one per-gas block in bytes: gas i starts at i*34, so the fifth gas starts at 136
		' and the device block at 170.
		cln = 34
		For i = 0 To 4 ' 5ガス分
			
			tmp = 0 + i * cln
			
			' Labels number the gases from 1, so block i=0 is reported as gas1.
			If byteOD(tmp) <> byteD(tmp) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "★ gas" & (i + 1) & " COMB" & vbTab & byteD(tmp) : cnt += 1

			If byteOD(tmp + 1) <> byteD(tmp + 1) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " SUBCOMB" & vbTab & byteD(tmp + 1) : cnt += 1

			' The unit/decimal byte is shown as g_ClsOther.Dec2Bin output, left-padded with zeros
			' and cut to 8 characters.
			If byteOD(tmp + 2) <> byteD(tmp + 2) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " 単位・小数桁" & vbTab & VB.Right("00000000" & g_ClsOther.Dec2Bin(byteD(tmp + 2)), 8) : cnt += 1
			
			'' 小数点桁数
			Dim iKeta As Integer
			' The mask 255-(128+64+32+16) = 15 keeps the low four bits as the decimal-digit count,
			' e.g. 0x32 gives 2. It is taken from the new data and scales every alarm and CAL
			' value of this gas below.
			iKeta = byteD(tmp + 2) And (255 - (128 + 64 + 32 + 16))

			' The gas name is the 10 bytes at block offsets 3 to 12, compared as the strings
			' logStr builds rather than byte by byte.
			If logStr(byteOD, tmp + 3, 10) <> logStr(byteD, tmp + 3, 10) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " ガス名" & vbTab & logStr(byteD, tmp + 3, 10) : cnt += 1
			
			' Alarm points are two-byte big-endian values; a change in either byte reports the
			' whole field.
			If byteOD(tmp + 13) <> byteD(tmp + 13) Or byteOD(tmp + 14) <> byteD(tmp + 14) Then
				' The byte pairs DDDD, FEFE and FFFF are shown literally instead of being
				' converted. The same three checks repeat for every two-byte alarm and CAL field
				' of the block.
				If byteD(tmp + 13) = &HDD& And byteD(tmp + 14) = &HDD& Then
					ret = "DDDD"
				ElseIf byteD(tmp + 13) = &HFE& And byteD(tmp + 14) = &HFE& Then
					ret = "FEFE"
				ElseIf byteD(tmp + 13) = &HFF& And byteD(tmp + 14) = &HFF& Then
					ret = "FFFF"
				Else
					' Otherwise high*256+low goes to code2ppm and the result is divided by
					' 10^iKeta. For example, bytes 0x01,0x2C give 300; if code2ppm returned 250
					' with iKeta 1, frm would receive 25 and 1.
					ret = frm(g_ClsOther.code2ppm(CInt((byteD(tmp + 13) * 256) + byteD(tmp + 14))) / 10 ^ iKeta, iKeta)
				End If
				ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " 1st警報点" & vbTab & ret : cnt += 1
			End If
			
			If byteOD(tmp + 15) <> byteD(tmp + 15) Or byteOD(tmp + 16) <> byteD(tmp + 16) Then
				If byteD(tmp + 15) = &HDD& And byteD(tmp + 16) = &HDD& Then
					ret = "DDDD"
				ElseIf byteD(tmp + 15) = &HFE& And byteD(tmp + 16) = &HFE& Then
					ret = "FEFE"
				ElseIf byteD(tmp + 15) = &HFF& And byteD(tmp + 16) = &HFF& Then
					ret = "FFFF"
				Else
					ret = frm(g_ClsOther.code2ppm(CInt((byteD(tmp + 15) * 256) + byteD(tmp + 16))) / 10 ^ iKeta, iKeta)
				End If
				ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " 2nd警報点" & vbTab & ret : cnt += 1
			End If
			
			If byteOD(tmp + 17) <> byteD(tmp + 17) Or byteOD(tmp + 18) <> byteD(tmp + 18) Then
				If byteD(tmp + 17) = &HDD& And byteD(tmp + 18) = &HDD& Then
					ret = "DDDD"
				ElseIf byteD(tmp + 17) = &HFE& And byteD(tmp + 18) = &HFE& Then
					ret = "FEFE"
				ElseIf byteD(tmp + 17) = &HFF& And byteD(tmp + 18) = &HFF& Then
					ret = "FFFF"
				Else
					ret = frm(g_ClsOther.code2ppm(CInt((byteD(tmp + 17) * 256) + byteD(tmp + 18))) / 10 ^ iKeta, iKeta)
				End If
				ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " 3rd警報点" & vbTab & ret : cnt += 1
			End If
			
			If byteOD(tmp + 19) <> byteD(tmp + 19) Or byteOD(tmp + 20) <> byteD(tmp + 20) Then
				If byteD(tmp + 19) = &HDD& And byteD(tmp + 20) = &HDD& Then
					ret = "DDDD"
				ElseIf byteD(tmp + 19) = &HFE& And byteD(tmp + 20) = &HFE& Then
					ret = "FEFE"
				ElseIf byteD(tmp + 19) = &HFF& And byteD(tmp + 20) = &HFF& Then
					ret = "FFFF"
				Else
					ret = frm(g_ClsOther.code2ppm(CInt((byteD(tmp + 19) * 256) + byteD(tmp + 20))) / 10 ^ iKeta, iKeta)
				End If
				ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " STEL警報点" & vbTab & ret : cnt += 1
			End If
			
			If byteOD(tmp + 21) <> byteD(tmp + 21) Or byteOD(tmp + 22) <> byteD(tmp + 22) Then
				If byteD(tmp + 21) = &HDD& And byteD(tmp + 22) = &HDD& Then
					ret = "DDDD"
				ElseIf byteD(tmp + 21) = &HFE& And byteD(tmp + 22) = &HFE& Then
					ret = "FEFE"
				ElseIf byteD(tmp + 21) = &HFF& And byteD(tmp + 22) = &HFF& Then
					ret = "FFFF"
				Else
					ret = frm(g_ClsOther.code2ppm(CInt((byteD(tmp + 21) * 256) + byteD(tmp + 22))) / 10 ^ iKeta, iKeta)
				End If
				ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " TWA警報点" & vbTab & ret : cnt += 1
			End If

			If byteOD(tmp + 23) <> byteD(tmp + 23) Or byteOD(tmp + 24) <> byteD(tmp + 24) Then
				If byteD(tmp + 23) = &HDD& And byteD(tmp + 24) = &HDD& Then
					ret = "DDDD"
				ElseIf byteD(tmp + 23) = &HFE& And byteD(tmp + 24) = &HFE& Then
					ret = "FEFE"
				ElseIf byteD(tmp + 23) = &HFF& And byteD(tmp + 24) = &HFF& Then
					ret = "FFFF"
				Else
					' Same conversion as the alarm points, with each byte widened to Integer
					' before multiplying.
					ret = frm(g_ClsOther.code2ppm(CInt(byteD(tmp + 23)) * 256 + CInt(byteD(tmp + 24))) / 10 ^ iKeta, iKeta)
				End If
				ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " CAL濃度" & vbTab & ret : cnt += 1
			End If
			
			' The CAL group is shown as a letter counted from character code 65: 0 gives A, 1
			' gives B, and so on.
			If byteOD(tmp + 25) <> byteD(tmp + 25) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " CALグループ" & vbTab & Chr(65 + byteD(tmp + 25)) : cnt += 1
			
			' Dates are three separate bytes joined with slashes as plain decimals without
			' padding, e.g. 24, 5, 1 gives 24/5/1. A difference in any of the three reports the
			' date.
			If byteOD(tmp + 26) <> byteD(tmp + 26) Or byteOD(tmp + 27) <> byteD(tmp + 27) Or byteOD(tmp + 28) <> byteD(tmp + 28) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " メンテナンスお知らせ日" & vbTab & byteD(tmp + 26) & "/" & byteD(tmp + 27) & "/" & byteD(tmp + 28) : cnt += 1
			If byteOD(tmp + 29) <> byteD(tmp + 29) Or byteOD(tmp + 30) <> byteD(tmp + 30) Or byteOD(tmp + 31) <> byteD(tmp + 31) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "gas" & i + 1 & " センサ交換日" & vbTab & byteD(tmp + 29) & "/" & byteD(tmp + 30) & "/" & byteD(tmp + 31) : cnt += 1
			
			' These two per-gas flags show ON only for the value 1 and OFF for anything else;
			' their labels carry no gas number.
			If byteOD(tmp + 32) <> byteD(tmp + 32) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "サプレスのONOFF設定" & vbTab & IIf(byteD(tmp + 32) = 1, "ON", "OFF") : cnt += 1
			If byteOD(tmp + 33) <> byteD(tmp + 33) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ゼロ追尾のONOFF設定" & vbTab & IIf(byteD(tmp + 33) = 1, "ON", "OFF") : cnt += 1
		Next 
		
		'' SEP
		tmp = 5 * cln
		
		' The device block begins at byte 170; its first 10 bytes are read by logStr as the SEP No
		' text.
		If logStr(byteOD, tmp, 10) <> logStr(byteD, tmp, 10) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "SEP No" & vbTab & logStr(byteD, tmp, 10) : cnt += 1
		' 0 is shown as domestic and any other value as export.
		If byteOD(tmp + 10) <> byteD(tmp + 10) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "仕向け" & vbTab & IIf(byteD(tmp + 10) = 0, "国内", "輸出") : cnt += 1
		' Backlight time takes its high byte at tmp+LVM_HISTORY_ID_COL and its low byte at
		' tmp+LVM_HISTORY_LOGNO_COL and is shown zero-padded to four digits, e.g. 0 and 30 give
		' 0030.
		If byteOD(tmp + LVM_HISTORY_ID_COL) <> byteD(tmp + LVM_HISTORY_ID_COL) Or byteOD(tmp + LVM_HISTORY_LOGNO_COL) <> byteD(tmp + LVM_HISTORY_LOGNO_COL) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バックライト時間" & vbTab & VB.Right("0000" & CStr(byteD(tmp + LVM_HISTORY_ID_COL) * 256 + byteD(tmp + LVM_HISTORY_LOGNO_COL)), 4) : cnt += 1
		If byteOD(tmp + 13) <> byteD(tmp + 13) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "自動バックライトONFF" & vbTab & IIf(byteD(tmp + 13) = 1, "ON", "OFF") : cnt += 1
		' Three-way choice: 0 is Day/Month/Year, 1 is Month/Day/Year, any other value
		' Year/Month/Day.
		If byteOD(tmp + 14) <> byteD(tmp + 14) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "日付書式" & vbTab & IIf(byteD(tmp + 14) = 0, "Day/Month/Year", IIf(byteD(tmp + 14) = 1, "Month/Day/Year", "Year/Month/Day")) : cnt += 1
		If byteOD(tmp + 15) <> byteD(tmp + 15) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "LCD上下反転" & vbTab & IIf(byteD(tmp + 15) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 16) <> byteD(tmp + 16) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "LCDバックグラウンド設定" & vbTab & IIf(byteD(tmp + 16) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 17) <> byteD(tmp + 17) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "LCDコントラスト数値" & vbTab & CStr(byteD(tmp + 17)) : cnt += 1
		If byteOD(tmp + 18) <> byteD(tmp + 18) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ロングライフモードのONOFF設定" & vbTab & IIf(byteD(tmp + 18) = 1, "ON", "OFF") : cnt += 1
		
		If byteOD(tmp + 19) <> byteD(tmp + 19) Then
			' Codes 0 to 2 name the LEL standard; other codes fall through and leave cb as it was.
			Select Case byteD(tmp + 19)
				Case 0 : cb = "TELRIDEX"
				Case 1 : cb = "IEC"
				Case 2 : cb = "USA"
			End Select
			ReDim Preserve chgDat(cnt) : chgDat(cnt) = "可燃性LEL数値設定" & vbTab & cb : cnt += 1
		End If
		
		If byteOD(tmp + 20) <> byteD(tmp + 20) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "余力表示設定" & vbTab & IIf(byteD(tmp + 20) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 21) <> byteD(tmp + 21) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "IRセンサ単位" & vbTab & CStr(byteD(tmp + 21)) : cnt += 1
		If byteOD(tmp + 22) <> byteD(tmp + 22) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "IRｾﾝｻAir校正ONOFF" & vbTab & IIf(byteD(tmp + 22) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 23) <> byteD(tmp + 23) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "UP校正フラグ" & vbTab & CStr(byteD(tmp + 23)) : cnt += 1
		If byteOD(tmp + 24) <> byteD(tmp + 24) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "警報動作" & vbTab & IIf(byteD(tmp + 24) = 1, "自己保持", "自動リセット") : cnt += 1
		If byteOD(tmp + 25) <> byteD(tmp + 25) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "TWA / 積算" & vbTab & IIf(byteD(tmp + 25) = 1, "積算", "TWA") : cnt += 1
		If byteOD(tmp + 26) <> byteD(tmp + 26) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "アラーム機能" & vbTab & IIf(byteD(tmp + 26) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 27) <> byteD(tmp + 27) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ステルス設定ONOFF" & vbTab & IIf(byteD(tmp + 27) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 28) <> byteD(tmp + 28) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ステルスモータ設定" & vbTab & IIf(byteD(tmp + 28) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 29) <> byteD(tmp + 29) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ブザー音量" & vbTab & IIf(byteD(tmp + 29) = 1, "HI", "LOW") : cnt += 1
		
		If byteOD(tmp + 30) <> byteD(tmp + 30) Then
			' Confirmation output codes 0 to 3 select OFF, LED, BUZZER or both.
			Select Case byteD(tmp + 30)
				Case 0 : cb = "OFF"
				Case 1 : cb = "LED"
				Case 2 : cb = "BUZZER"
				Case 3 : cb = "LED+BUZZER"
			End Select
			ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ｺﾝﾌｧｰﾒｰｼｮﾝ選択" & vbTab & cb : cnt += 1
		End If
		
		If byteOD(tmp + 31) <> byteD(tmp + 31) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ｺﾝﾌｧｰﾒｰｼｮﾝ音時間" & vbTab & CStr(byteD(tmp + 31)) : cnt += 1
		If byteOD(tmp + 32) <> byteD(tmp + 32) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "マンダウン" & vbTab & IIf(byteD(tmp + 32) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 33) <> byteD(tmp + 33) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "パニック" & vbTab & IIf(byteD(tmp + 33) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 34) <> byteD(tmp + 34) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "予備警報1の時間" & vbTab & CStr(byteD(tmp + 34)) : cnt += 1
		If byteOD(tmp + 35) <> byteD(tmp + 35) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "予備警報2の時間" & vbTab & CStr(byteD(tmp + 35)) : cnt += 1
		If byteOD(tmp + 36) <> byteD(tmp + 36) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "本警報の時間" & vbTab & CStr(byteD(tmp + 36)) : cnt += 1
		' Two-byte big-endian count shown without padding, e.g. 0x01,0x6D gives 365.
		If byteOD(tmp + 37) <> byteD(tmp + 37) Or byteOD(tmp + 38) <> byteD(tmp + 38) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "校正期限" & vbTab & CStr(byteD(tmp + 37) * 256 + byteD(tmp + 38)) : cnt += 1
		If byteOD(tmp + 39) <> byteD(tmp + 39) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "校正期限の表示" & vbTab & IIf(byteD(tmp + 39) = 1, "ON", "OFF") : cnt += 1
		' 0, 1 and any other value map to three expiry actions; the bump and maintenance expiry
		' actions below use the same mapping.
		If byteOD(tmp + 40) <> byteD(tmp + 40) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "校正期限ﾁｪｯｸ方法" & vbTab & IIf(byteD(tmp + 40) = 0, "使用を確認する", IIf(byteD(tmp + 40) = 1, "使用不可", "何もしない")) : cnt += 1
		' 0 means 4 gases, anything else all gases; the bump and maintenance check-gas settings
		' follow the same rule.
		If byteOD(tmp + 41) <> byteD(tmp + 41) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "校正期限ﾁｪｯｸガス" & vbTab & IIf(byteD(tmp + 41) = 0, "4ガス", "ALLガス") : cnt += 1
		If byteOD(tmp + 42) <> byteD(tmp + 42) Or byteOD(tmp + 43) <> byteD(tmp + 43) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バンプ期限設定値" & vbTab & CStr(byteD(tmp + 42) * 256 + byteD(tmp + 43)) : cnt += 1
		If byteOD(tmp + 44) <> byteD(tmp + 44) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バンプ期限 ONOFF" & vbTab & IIf(byteD(tmp + 44) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 45) <> byteD(tmp + 45) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バンプ期限切れ動作" & vbTab & IIf(byteD(tmp + 45) = 0, "使用を確認する", IIf(byteD(tmp + 45) = 1, "使用不可", "何もしない")) : cnt += 1
		If byteOD(tmp + 46) <> byteD(tmp + 46) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バンプ期限ﾁｪｯｸガス" & vbTab & IIf(byteD(tmp + 46) = 0, "4ガス", "ALLガス") : cnt += 1
		' Same three-byte slash format as the per-gas dates.
		If byteOD(tmp + 47) <> byteD(tmp + 47) Or byteOD(tmp + 48) <> byteD(tmp + 48) Or byteOD(tmp + 49) <> byteD(tmp + 49) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バッテリー交換日" & vbTab & CStr(byteD(tmp + 47) & "/" & byteD(tmp + 48) & "/" & byteD(tmp + 49)) : cnt += 1
		If byteOD(tmp + 50) <> byteD(tmp + 50) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "メンテナンスお知らせ表示" & vbTab & IIf(byteD(tmp + 50) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 51) <> byteD(tmp + 51) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "メンテナンス切れ動作" & vbTab & IIf(byteD(tmp + 51) = 0, "使用を確認する", IIf(byteD(tmp + 51) = 1, "使用不可", "何もしない")) : cnt += 1
		If byteOD(tmp + 52) <> byteD(tmp + 52) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "メンテナンスﾁｪｯｸガス" & vbTab & IIf(byteD(tmp + 52) = 0, "4ガス", "ALLガス") : cnt += 1
		' Big-endian day count, shown without padding like the calibration and bump deadlines.
		If byteOD(tmp + 53) <> byteD(tmp + 53) Or byteOD(tmp + 54) <> byteD(tmp + 54) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "メンテナンスお知らせ日数" & vbTab & CStr(byteD(tmp + 53) * 256 + byteD(tmp + 54)) : cnt += 1
		If byteOD(tmp + 55) <> byteD(tmp + 55) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バンプ時間秒" & vbTab & CStr(byteD(tmp + 55)) : cnt += 1
		If byteOD(tmp + 56) <> byteD(tmp + 56) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バンプ許容差％" & vbTab & CStr(byteD(tmp + 56)) : cnt += 1
		If byteOD(tmp + 57) <> byteD(tmp + 57) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バンプ失敗後の校正時間" & vbTab & CStr(byteD(tmp + 57)) : cnt += 1
		If byteOD(tmp + 58) <> byteD(tmp + 58) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "バンプ失敗後校正" & vbTab & IIf(byteD(tmp + 58) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 59) <> byteD(tmp + 59) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "BLE機能ONOFF" & vbTab & IIf(byteD(tmp + 59) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 60) <> byteD(tmp + 60) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ID表示" & vbTab & IIf(byteD(tmp + 60) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 61) <> byteD(tmp + 61) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ゼロ追尾表示" & vbTab & IIf(byteD(tmp + 61) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 62) <> byteD(tmp + 62) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ゼロサプレス表示" & vbTab & IIf(byteD(tmp + 62) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 63) <> byteD(tmp + 63) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ランチブレーク" & vbTab & IIf(byteD(tmp + 63) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 64) <> byteD(tmp + 64) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "キー操作音" & vbTab & IIf(byteD(tmp + 64) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 65) <> byteD(tmp + 65) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "DISPモード設定ONOFF" & vbTab & IIf(byteD(tmp + 65) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 66) <> byteD(tmp + 66) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "オートゼロ" & vbTab & IIf(byteD(tmp + 66) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 67) <> byteD(tmp + 67) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "デマンドゼロ" & vbTab & IIf(byteD(tmp + 67) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 68) <> byteD(tmp + 68) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "USERﾓｰﾄﾞﾊﾟｽﾜｰﾄﾞ" & vbTab & IIf(byteD(tmp + 68) = 1, "ON", "OFF") : cnt += 1
		If byteOD(tmp + 69) <> byteD(tmp + 69) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "MEINTEﾓｰﾄﾞﾊﾟｽﾜｰﾄﾞ" & vbTab & IIf(byteD(tmp + 69) = 1, "ON", "OFF") : cnt += 1
		' Password numbers are big-endian and padded to four digits, so 0x04,0xD2 gives 1234.
		If byteOD(tmp + 70) <> byteD(tmp + 70) Or byteOD(tmp + 71) <> byteD(tmp + 71) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "USERﾓｰﾄﾞﾊﾟｽﾜｰﾄﾞ番号" & vbTab & VB.Right("0000" & CStr(byteD(tmp + 70) * 256 + byteD(tmp + 71)), 4) : cnt += 1
		If byteOD(tmp + 72) <> byteD(tmp + 72) Or byteOD(tmp + 73) <> byteD(tmp + 73) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "MEINTEﾓｰﾄﾞﾊﾟｽﾜｰﾄﾞ番号" & vbTab & VB.Right("0000" & CStr(byteD(tmp + 72) * 256 + byteD(tmp + 73)), 4) : cnt += 1
		If byteOD(tmp + 74) <> byteD(tmp + 74) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "ﾊﾟｽﾜｰﾄﾞ保護" & vbTab & IIf(byteD(tmp + 74) = 1, "ON", "OFF") : cnt += 1
		' Interval period is a big-endian value shown without padding.
		If byteOD(tmp + 75) <> byteD(tmp + 75) Or byteOD(tmp + 76) <> byteD(tmp + 76) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "インターバル周期" & vbTab & CStr(byteD(tmp + 75) * 256 + byteD(tmp + 76)) : cnt += 1
		' Last field checked. Lines appear in chgDat in offset order: the five gas blocks first,
		' then the device block.
		If byteOD(tmp + 77) <> byteD(tmp + 77) Then ReDim Preserve chgDat(cnt) : chgDat(cnt) = "上書き設定" & vbTab & IIf(byteD(tmp + 77) = 1, "ON", "OFF") : cnt += 1
		
	End Sub
End Class
