' Exposes the base column's protected preferred-size measurement so callers can size a grid column
' to a string.
Imports System.Windows.Forms
Imports System.Drawing

Namespace General
Public Class xDataGridTextBoxColumn
	Inherits DataGridTextBoxColumn

	Public Function GetPrefSize(ByVal g As Graphics, ByVal thisString As String) As Size
		Return MyBase.GetPreferredSize(g, thisString)
	End Function

End Class
End Namespace
