Namespace General
    ''' <summary>
    ''' The program's texts: the resource DockingE2.General.AppMessage in the current UI culture.
    ''' </summary>
    Public Class AppMessage

        ''' <summary>Text of the key; "" for a key the resource lacks.</summary>
        Public Function GetMessage(ByVal key As String) As String
            Try
                Dim text As String = General_AppMessage.ResourceManager.GetString(key, General_AppMessage.Culture)
                If text Is Nothing Then Return ""
                Return text
            Catch ex As Exception
                Return ""
            End Try
        End Function

    End Class
End Namespace
