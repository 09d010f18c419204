Namespace General
    Public Class IniFile

        ''' <summary>
        ''' The A entry points take ANSI strings, and Declare passes String as ANSI, so text outside
        ''' the current code page is not kept.
        ''' </summary>
        Protected Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
        (ByVal lpApplicationName As String, _
        ByVal lpKeyName As String, _
        ByVal lpDefault As String, _
        ByVal lpReturnedString As String, _
        ByVal nSize As Integer, _
        ByVal lpFileName As String) As Integer

        Protected Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
            (ByVal lpApplicationName As String, _
            ByVal lpKeyName As String, _
            ByVal lpString As String, _
            ByVal lpFileName As String) As Integer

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
