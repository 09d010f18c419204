' Converts raw values for display and storage. Database nulls become fixed defaults, booleans
' become word or digit text, message templates get their $1, $2, $3 and \n placeholders filled,
' and Windows paths are split at the last backslash or dot. Each function works only on its
' arguments and the class keeps no state, so calls need no order.
Namespace General
Public Class StringHandler

    Function DBNull2NA(ByVal dbValue As Object) As String
        If dbValue Is DBNull.Value Then
            Return "---"
        Else
            Return CStr(dbValue)
        End If
    End Function

    Function DBNull2InitialDate(ByVal dbValue As Object) As Date
        If dbValue Is DBNull.Value Then
            ' A null maps to the fixed sentinel date 1 January 1900 rather than Nothing.
            Return #1/1/1900#
        Else
            Return CDate(dbValue)
        End If
    End Function

    Function DBNull2NullStr(ByVal dbValue As Object) As String
        If dbValue Is DBNull.Value Then
            Return ""
        Else
            Return CStr(dbValue)
        End If
    End Function

    Function DBNull2Zero(ByVal dbValue As Object) As Single
        If dbValue Is DBNull.Value Then
            Return 0
        Else
            Return CSng(dbValue)
        End If
    End Function

    Function Bool2YesNo(ByVal boolValue As Boolean) As String
        If boolValue Then Bool2YesNo = "Yes" Else Bool2YesNo = "No"
    End Function

    Function Bool2OnOff(ByVal boolValue As Boolean) As String
        If boolValue Then Bool2OnOff = "On" Else Bool2OnOff = "Off"
    End Function

    Function Bool2OneZero(ByVal boolValue As Boolean) As String
        If boolValue Then Bool2OneZero = "1" Else Bool2OneZero = "0"
    End Function

    Function OneZero2Bool(ByVal oneZeroValue As String) As Boolean
        ' Only the exact text "1" gives True; "0", "", " 1" and "true" all give False.
        If oneZeroValue = "1" Then OneZero2Bool = True Else OneZero2Bool = False
    End Function

    ''' <summary>
    ''' Fills $1, $2, $3 and then \n, scanning for one token at a time in that order. A token whose
    ''' first character is doubled, such as $$1 or \\n, stays as the literal token minus the extra
    ''' character.
    ''' </summary>
    Function FormatMessage(ByVal formatStr As String, _
                           Optional ByVal val1 As String = "", _
                           Optional ByVal val2 As String = "", _
                           Optional ByVal val3 As String = "") As String
        Dim i, charPoint As Integer
        Dim rtStr As String
        rtStr = formatStr
        Dim s(3, 1) As String
        s(0, 0) = "$1" : s(0, 1) = val1
        s(1, 0) = "$2" : s(1, 1) = val2
        s(2, 0) = "$3" : s(2, 1) = val3
        s(3, 0) = "\n" : s(3, 1) = vbCrLf
        For i = 0 To s.GetUpperBound(0)
            charPoint = 1
            Do
                charPoint = InStr(charPoint, rtStr, s(i, 0))
                If charPoint = 0 Then Exit Do
                ' Escape case: in "$$1", InStr finds "$1" at 2 and position 1 is also "$". One "$"
                ' is dropped to give "$1", and charPoint moves past it so it is not replaced.
                If charPoint > 1 AndAlso Mid(rtStr, charPoint - 1, 1) = Mid(s(i, 0), 1, 1) Then
                    rtStr = Left(rtStr, charPoint - 1) & Mid(rtStr, charPoint + 1)
                    charPoint = charPoint + 1
                Else
                    ' The inserted value is skipped for this token, but later tokens still scan
                    ' it, so a val1 containing "$2" receives val2.
                    rtStr = Left(rtStr, charPoint - 1) & s(i, 1) & Mid(rtStr, charPoint + 2)
                    charPoint = charPoint + Len(s(i, 1))
                End If
            Loop
        Next i
        FormatMessage = rtStr
    End Function

    Function GetFileName(ByVal fullName As String) As String
        Dim pos As Integer = InStrRev(fullName, "\")
        ' "C:\a\b.txt" gives "b.txt"; a name with no backslash is returned whole.
        If pos > 0 Then Return Mid(fullName, pos + 1)
        Return fullName
    End Function

    Function GetFilePath(ByVal fullName As String) As String
        Dim pos As Integer = InStrRev(fullName, "\")
        ' The path keeps its trailing backslash, giving "C:\a\" for "C:\a\b.txt".
        If pos > 0 Then Return Left(fullName, pos)
        Return ""
    End Function

    Function GetMainFileName(ByVal fileName As String) As String
        Dim pos As Integer = InStrRev(fileName, ".")
        ' Only the last dot counts: "b.tar.gz" gives "b.tar" here and "gz" from GetFileExtension.
        If pos > 0 Then Return Left(fileName, pos - 1)
        Return fileName
    End Function

    Function GetFileExtension(ByVal fileName As String) As String
        Dim pos As Integer = InStrRev(fileName, ".")
        If pos > 0 Then Return Mid(fileName, pos + 1)
        Return ""
    End Function
End Class
End Namespace
