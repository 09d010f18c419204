' Reads and writes fixed 32-byte records in a binary file that was opened elsewhere and is passed
' in as a file number. Each record holds a Date at byte 1 and 4-byte Single readings from byte 9,
' one per mode. It also holds a helper that deletes a folder and one that makes a string safe as a
' file name.
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports DockingE2.General
Module modTrendFile

    Public Const REC_SIZE = 32
    Private Const DATE_P = 1
    Private Const GAS_P = 9
    Public Const DUMMY_ZERO As Single = -100

    Public Sub PutData(ByVal RecNo As Long, ByVal fno As Integer, ByVal ModeNo As Integer, ByVal Value As Single, ByVal SampleDate As Date)
        ' Positions are 1-based; for RecNo 2 and ModeNo 3 the value lands at 9 + 8 + 32 = 49.
        FilePut(fno, SampleDate, DATE_P + (RecNo - 1) * REC_SIZE)
        ' A real zero is stored as -100, so an untouched slot, which reads as 0, can be told apart
        ' from a measured zero.
        If Value = 0.0 Then Value = DUMMY_ZERO
        FilePut(fno, Value, GAS_P + (ModeNo - 1) * 4 + (RecNo - 1) * REC_SIZE)
    End Sub

    Public Sub DeleteFolder(ByVal strFolder As String)
        On Error Resume Next
        ' Errors are ignored, and without the recursive flag only an empty folder is removed.
        Directory.Delete(strFolder)
        On Error GoTo 0
    End Sub


    Public Sub GetData(ByVal RecNo As Long, ByVal fno As Integer, ByVal ModeNo As Integer, ByRef Value As Single)
        FileGet(fno, Value, GAS_P + (ModeNo - 1) * 4 + (RecNo - 1) * REC_SIZE)
        ' An unwritten slot comes back as -101, and the stored marker -100 is turned back into 0.
        If Value = 0.0 Then
            Value = -101
        ElseIf Value = DUMMY_ZERO Then
            Value = 0.0
        End If
    End Sub

    ''' <summary>
    ''' Replaces each of * &lt; &gt; : \ / ? | " and character codes 0 through 19 with "_", so
    ''' "a:b?c" becomes "a_b_c"; idstr itself is left unchanged.
    ''' </summary>
    Public Function ValideName(ByRef idstr As String) As String
        Dim ichk As Integer
        Dim i As Integer, k As Integer
        Dim dummy As String

        dummy = ""
        For i = 0 To 19 Step 1
            dummy = dummy & Chr(i)
        Next i

        Dim temp As String

        temp = idstr
        Dim keyword As String
        keyword = "*<>:\/?|" & """" & dummy

        For k = 0 To keyword.Length - 1
            Dim onechar As Char
            onechar = keyword.Chars(k)

            While True
                ichk = InStr(temp, onechar)
                If ichk = 0 Then Exit While
                temp = Mid(temp, 1, ichk - 1) & "_" & Mid(temp, ichk + 1)
            End While

        Next

        ValideName = temp
    End Function

End Module
