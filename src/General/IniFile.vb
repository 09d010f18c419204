Namespace General
    Public Class IniFile

        ''' <summary>
        ''' Managed stand-in for kernel32's GetPrivateProfileStringA (there is no kernel32 under Mono):
        ''' puts the key's value (section and key matched without regard to case; blanks and one pair
        ''' of enclosing quotes removed), or lpDefault when the file, section or key is missing, into
        ''' lpReturnedString: at most nSize - 1 characters and a NUL. Returns the characters copied.
        ''' </summary>
        Protected Function GetPrivateProfileString(ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByRef lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer

            Dim value As String = If(lpDefault, "").TrimEnd(" "c)
            Dim lines As List(Of String) = ReadIniLines(lpFileName)
            Dim i As Integer = FindIniKey(lines, FindIniSection(lines, lpApplicationName), lpKeyName)
            If i >= 0 Then
                value = lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
                If value.Length >= 2 AndAlso (value(0) = """"c OrElse value(0) = "'"c) AndAlso value(value.Length - 1) = value(0) Then
                    value = value.Substring(1, value.Length - 2)
                End If
            End If
            If value.Length > nSize - 1 Then value = value.Substring(0, Math.Max(nSize - 1, 0))
            lpReturnedString = value & Chr(0)
            Return value.Length
        End Function

        ''' <summary>
        ''' Managed stand-in for kernel32's WritePrivateProfileStringA: sets the key in the section,
        ''' adding the file, section or key when missing. A Nothing lpKeyName removes the whole
        ''' section, a Nothing lpString removes the key. Returns 0 on failure, 1 otherwise.
        ''' </summary>
        Protected Function WritePrivateProfileString(ByVal lpApplicationName As String, _
            ByVal lpKeyName As String, _
            ByVal lpString As String, _
            ByVal lpFileName As String) As Integer

            Try
                Dim lines As List(Of String) = ReadIniLines(lpFileName)
                Dim sec As Integer = FindIniSection(lines, lpApplicationName)
                If lpKeyName Is Nothing Then
                    If sec < 0 Then Return 1
                    lines.RemoveRange(sec, SectionEnd(lines, sec) - sec)
                Else
                    Dim i As Integer = FindIniKey(lines, sec, lpKeyName)
                    If lpString Is Nothing Then
                        If i >= 0 Then lines.RemoveAt(i)
                    ElseIf i >= 0 Then
                        lines(i) = lpKeyName & "=" & lpString
                    Else
                        If sec < 0 Then
                            lines.Add("[" & lpApplicationName & "]")
                            sec = lines.Count - 1
                        End If
                        Dim at As Integer = SectionEnd(lines, sec)
                        Do While at > sec + 1 AndAlso lines(at - 1).Trim() = ""
                            at -= 1
                        Loop
                        lines.Insert(at, lpKeyName & "=" & lpString)
                    End If
                End If
                System.IO.File.WriteAllLines(lpFileName, lines.ToArray(), System.Text.Encoding.Default)
                Return 1
            Catch ex As Exception
                Return 0
            End Try
        End Function

        Private Shared Function ReadIniLines(ByVal fileName As String) As List(Of String)
            If Not System.IO.File.Exists(fileName) Then Return New List(Of String)
            Return New List(Of String)(System.IO.File.ReadAllLines(fileName, System.Text.Encoding.Default))
        End Function

        ''' <summary>Index of the line "[section]", -1 if none.</summary>
        Private Shared Function FindIniSection(ByVal lines As List(Of String), ByVal section As String) As Integer
            For i As Integer = 0 To lines.Count - 1
                Dim t As String = lines(i).Trim()
                If t.StartsWith("[") AndAlso t.EndsWith("]") AndAlso String.Equals(t.Substring(1, t.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Index of the line after the section that starts at line sec.</summary>
        Private Shared Function SectionEnd(ByVal lines As List(Of String), ByVal sec As Integer) As Integer
            Dim i As Integer = sec + 1
            Do While i < lines.Count AndAlso Not lines(i).TrimStart().StartsWith("[")
                i += 1
            Loop
            Return i
        End Function

        ''' <summary>Index of the line "key=..." in the section that starts at line sec, -1 if none.</summary>
        Private Shared Function FindIniKey(ByVal lines As List(Of String), ByVal sec As Integer, ByVal key As String) As Integer
            If sec < 0 OrElse key Is Nothing Then Return -1
            For i As Integer = sec + 1 To SectionEnd(lines, sec) - 1
                Dim eq As Integer = lines(i).IndexOf("="c)
                If eq > 0 AndAlso String.Equals(lines(i).Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Values longer than 255 characters come back cut off, because the buffer holds 256
        ''' characters including the closing NUL.
        ''' </summary>
        Function ReadValueFromIniFile( _
                ByVal sectionName As String, _
                ByVal keyName As String, _
                ByVal defaultValue As String, _
                ByVal iniFileName As String) _
        As String

            'Returns an value from the specified section
            'and key of an INI file.  The returned value will
            'be the default if the section and key weren't found.

            Dim returnBuf As String
            Dim charsReturned As Integer

            'set up return buffer
            returnBuf = Space(256)

            'get the string
            charsReturned = GetPrivateProfileString( _
                    sectionName, _
                    keyName, _
                    defaultValue, _
                    returnBuf, _
                    256, _
                    iniFileName)

            'return the buffer without trailing NUL char
            returnBuf = returnBuf.Substring(0, _
                            InStr(returnBuf, Chr(0)) - 1)

            Return returnBuf
        End Function

        ''' <summary>
        ''' The API result is ignored, so a failed write goes unnoticed. Per Win32, a Nothing
        ''' keyName removes the whole section and a Nothing value removes the key.
        ''' </summary>
        Sub WriteValueToIniFile( _
            ByVal sectionName As String, _
            ByVal keyName As String, _
            ByVal value As String, _
            ByVal iniFileName As String)

            'Write an entry to the specified section and Key
            '(value) of an INI file.

            Dim charsWritten As Integer

            'write it to the INI file
            charsWritten = WritePrivateProfileString( _
                    sectionName, _
                    keyName, _
                    value, _
                    iniFileName)

        End Sub
    End Class
End Namespace
