Imports System.Runtime.InteropServices

Partial Class frmTrend
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents pnlListAndGraph As System.Windows.Forms.Panel
	Friend WithEvents pnlGraph As System.Windows.Forms.Panel
	Friend WithEvents chkData1 As System.Windows.Forms.CheckBox
	Friend WithEvents btnRestore As System.Windows.Forms.Button
	Friend WithEvents chkData2 As System.Windows.Forms.CheckBox
	Friend WithEvents chkData3 As System.Windows.Forms.CheckBox
	Friend WithEvents chkData0 As System.Windows.Forms.CheckBox
	Friend WithEvents btnPrint As System.Windows.Forms.Button
	Friend WithEvents btnSave As System.Windows.Forms.Button
	Friend WithEvents btnClose As System.Windows.Forms.Button
	Friend WithEvents btnDownUp As System.Windows.Forms.Button
	Friend WithEvents btnRightLeft As System.Windows.Forms.Button
	Friend WithEvents btnUpDown As System.Windows.Forms.Button
	Friend WithEvents btnLeftRight As System.Windows.Forms.Button
	Friend WithEvents chkOnlyEvent As System.Windows.Forms.CheckBox
	Friend WithEvents rdoList As System.Windows.Forms.RadioButton
	Friend WithEvents rdoGraph As System.Windows.Forms.RadioButton
	Friend WithEvents chkEvent As System.Windows.Forms.CheckBox
	Friend WithEvents picLogGraph As System.Windows.Forms.PictureBox
	Friend WithEvents lvwLogList As System.Windows.Forms.ListView
	Friend WithEvents pnlList As System.Windows.Forms.Panel
	Friend WithEvents btnClipBoard As System.Windows.Forms.Button
	Friend WithEvents ttpLog As System.Windows.Forms.ToolTip
	Friend WithEvents hsbLogGraph As System.Windows.Forms.HScrollBar
	Friend WithEvents vsbLogGraph As System.Windows.Forms.VScrollBar
	Friend WithEvents btnPrevious As System.Windows.Forms.Button
	Friend WithEvents pnlBase As System.Windows.Forms.Panel
	Friend WithEvents pnlHeader As System.Windows.Forms.Panel
	Friend WithEvents splGraph As System.Windows.Forms.Splitter
	Friend WithEvents splHeader As System.Windows.Forms.Splitter
	Friend WithEvents btnHeader As System.Windows.Forms.Button
	Friend WithEvents pnlOutput As System.Windows.Forms.Panel
	Friend WithEvents chkData4 As System.Windows.Forms.CheckBox
	Friend WithEvents chkData5 As System.Windows.Forms.CheckBox
	Friend WithEvents grpCAT As System.Windows.Forms.GroupBox
	Friend WithEvents rdoCATGraph2 As System.Windows.Forms.RadioButton
	Friend WithEvents rdoCATGraph1 As System.Windows.Forms.RadioButton
	Friend WithEvents rdoCATGraph0 As System.Windows.Forms.RadioButton
	Friend WithEvents grpIR As System.Windows.Forms.GroupBox
	Friend WithEvents rdoIRGraph0 As System.Windows.Forms.RadioButton
	Friend WithEvents rdoIRGraph1 As System.Windows.Forms.RadioButton
	Friend WithEvents mnuHeader As System.Windows.Forms.ContextMenu
	Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
	Friend WithEvents lhdHeader As LogHeader


#End Region

	Private Const R2_BLACK As Integer = 1
	Private Const R2_NOTMERGEPEN As Integer = 2
	Private Const R2_MASKNOTPEN As Integer = 3
	Private Const R2_NOTCOPYPEN As Integer = 4
	Private Const R2_MASKPENNOT As Integer = 5
	Private Const R2_NOT As Integer = 6
	Private Const R2_XORPEN As Integer = 7
	Private Const R2_NOTMASKPEN As Integer = 8
	Private Const R2_MASKPEN As Integer = 9
	Private Const R2_NOTXORPEN As Integer = 10
	Private Const R2_NOP As Integer = 11
	Private Const R2_MERGENOTPEN As Integer = 12
	Private Const R2_COPYPEN As Integer = 13
	Private Const R2_MERGEPENNOT As Integer = 14
	Private Const R2_MERGEPEN As Integer = 15
	Private Const R2_WHITE As Integer = 16

	Private Const WHITE_BRUSH As Integer = 0
	Private Const LTGRAY_BRUSH As Integer = 1
	Private Const GRAY_BRUSH As Integer = 2
	Private Const DKGRAY_BRUSH As Integer = 3
	Private Const BLACK_BRUSH As Integer = 4
	Private Const NULL_BRUSH As Integer = 5
	Private Const HOLLOW_BRUSH As Integer = 5
	Private Const WHITE_PEN As Integer = 6
	Private Const BLACK_PEN As Integer = 7
	Private Const NULL_PEN As Integer = 8
	Private Const OEM_FIXED_FONT As Integer = 10
	Private Const ANSI_FIXED_FONT As Integer = 11
	Private Const ANSI_VAR_FONT As Integer = 12
	Private Const SYSTEM_FONT As Integer = 13
	Private Const DEVICE_DEFAULT_FONT As Integer = 14
	Private Const DEFAULT_PALETTE As Integer = 15
	Private Const SYSTEM_FIXED_FONT As Integer = 16
	Private Const STOCK_LAST As Integer = 16

	Private Const PS_SOLID As Integer = 0
	Private Const PS_DASH As Integer = 1
	Private Const PS_DOT As Integer = 2
	Private Const PS_DASHDOT As Integer = 3
	Private Const PS_DASHDOTDOT As Integer = 4
	Private Const PS_NULL As Integer = 5
	Private Const PS_INSIDEFRAME As Integer = 6
	Private Const PS_USERSTYLE As Integer = 7
	Private Const PS_ALTERNATE As Integer = 8

	Private Const TYPE_EVENT As Integer = -1

	Private m_P1 As System.Drawing.Point
	Private m_P2 As System.Drawing.Point
	Private m_IsPaint As Boolean = False
	Private m_Graph As DockingE2.General.Graph = New DockingE2.General.Graph
	Private m_LogID As Integer
	Private m_LogSerialNo As String
	Private m_LogSamID As String
	Private m_LogModel As String
	Private m_LogType As Integer
	Private m_LogSamDate As DateTime
	Private m_folder As String

	Private Const LVW_LOG_NO_COL As Integer = 0
	Private Const LVW_LOG_DATE_COL As Integer = 1
	Private Const LVW_LOG_GAS_COL As Integer = 2

	Private m_SRforPrint As System.IO.StreamReader
	Private m_CountPage As Integer
	Private m_TotalPage As Integer
	Private m_HeaderTitle As String = ""
	Private m_HeaderDateTime As String = ""
	Private m_LogColName As String = ""
	Private m_first As Boolean = True
	Private m_DoNotExec As Boolean = True
	Private m_CurrentGraphUnit As Integer
	Private m_CurrentGraphUnit1st As Integer
	Private m_CurrentGraphUnitIR As Integer

	Private Const DATABUFF As Integer = 100

	<DllImport("gdi32.dll", EntryPoint:="Rectangle")> _
	Private Shared Function Rectangle(ByVal hdc As IntPtr, ByVal ulCornerX As Integer, ByVal ulCornerY As Integer, ByVal lrCornerX As Integer, ByVal lrCornerY As Integer) As Boolean
	End Function

	<DllImport("gdi32.dll", EntryPoint:="SetROP2")> _
	Private Shared Function SetROP2(ByVal hdc As IntPtr, ByVal fnDrawMode As Integer) As Boolean
	End Function

	<DllImport("gdi32.dll", EntryPoint:="GetStockObject")> _
	Private Shared Function GetStockObject(ByVal fnObject As Integer) As Integer
	End Function

	<DllImport("gdi32.dll", EntryPoint:="SelectObject")> _
	Private Shared Function SelectObject(ByVal hdc As IntPtr, ByVal hgdiObject As Integer) As Integer
	End Function

	<DllImport("gdi32.dll", EntryPoint:="MoveToEx")> _
	Private Shared Function MoveToEx(ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal lpPoint As POINTAPI) As Integer
	End Function

	<DllImport("gdi32.dll", EntryPoint:="LineTo")> _
	Private Shared Function LineTo(ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer) As Integer
	End Function

	<DllImport("gdi32.dll", EntryPoint:="DeleteObject")> _
	Private Shared Function DeleteObject(ByVal hObject As Integer) As Integer
	End Function

	<DllImport("gdi32.dll", EntryPoint:="CreatePen")> _
	Private Shared Function CreatePen(ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As Integer
	End Function

End Class
