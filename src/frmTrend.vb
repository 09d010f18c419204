' Builds a log-trend window. It stacks a header panel holding a LogHeader over a list view and a
' scrollable graph picture box, with splitters between them. Data, event and graph-mode checkboxes
' and radio groups sit beside the graph, and list/graph output buttons sit below. Text, sizes and
' positions come from the form's resource file. Six plain properties follow.
Imports System.Runtime.InteropServices
Imports ADOR
Imports SDMSharedFunctions

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrend))
        Me.btnHeader = New System.Windows.Forms.Button()
        Me.pnlOutput = New System.Windows.Forms.Panel()
        Me.rdoGraph = New System.Windows.Forms.RadioButton()
        Me.rdoList = New System.Windows.Forms.RadioButton()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnClipBoard = New System.Windows.Forms.Button()
        Me.btnDownUp = New System.Windows.Forms.Button()
        Me.btnRightLeft = New System.Windows.Forms.Button()
        Me.btnUpDown = New System.Windows.Forms.Button()
        Me.btnLeftRight = New System.Windows.Forms.Button()
        Me.chkOnlyEvent = New System.Windows.Forms.CheckBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.chkData1 = New System.Windows.Forms.CheckBox()
        Me.btnRestore = New System.Windows.Forms.Button()
        Me.chkData2 = New System.Windows.Forms.CheckBox()
        Me.chkData3 = New System.Windows.Forms.CheckBox()
        Me.chkData0 = New System.Windows.Forms.CheckBox()
        Me.pnlListAndGraph = New System.Windows.Forms.Panel()
        Me.pnlGraph = New System.Windows.Forms.Panel()
        Me.grpIR = New System.Windows.Forms.GroupBox()
        Me.rdoIRGraph1 = New System.Windows.Forms.RadioButton()
        Me.rdoIRGraph0 = New System.Windows.Forms.RadioButton()
        Me.grpCAT = New System.Windows.Forms.GroupBox()
        Me.rdoCATGraph2 = New System.Windows.Forms.RadioButton()
        Me.rdoCATGraph1 = New System.Windows.Forms.RadioButton()
        Me.rdoCATGraph0 = New System.Windows.Forms.RadioButton()
        Me.btnPrevious = New System.Windows.Forms.Button()
        Me.picLogGraph = New System.Windows.Forms.PictureBox()
        Me.hsbLogGraph = New System.Windows.Forms.HScrollBar()
        Me.vsbLogGraph = New System.Windows.Forms.VScrollBar()
        Me.chkData4 = New System.Windows.Forms.CheckBox()
        Me.chkData5 = New System.Windows.Forms.CheckBox()
        Me.chkEvent = New System.Windows.Forms.CheckBox()
        Me.splGraph = New System.Windows.Forms.Splitter()
        Me.pnlList = New System.Windows.Forms.Panel()
        Me.lvwLogList = New System.Windows.Forms.ListView()
        Me.ttpLog = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlBase = New System.Windows.Forms.Panel()
        Me.splHeader = New System.Windows.Forms.Splitter()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lhdHeader = New LogHeader()
        Me.mnuHeader = New System.Windows.Forms.ContextMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.MenuItem7 = New System.Windows.Forms.MenuItem()
        Me.MenuItem8 = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.pnlOutput.SuspendLayout()
        Me.pnlListAndGraph.SuspendLayout()
        Me.pnlGraph.SuspendLayout()
        Me.grpIR.SuspendLayout()
        Me.grpCAT.SuspendLayout()
        CType(Me.picLogGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlList.SuspendLayout()
        Me.pnlBase.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnHeader
        '
        resources.ApplyResources(Me.btnHeader, "btnHeader")
        Me.btnHeader.Name = "btnHeader"
        '
        'pnlOutput
        '
        resources.ApplyResources(Me.pnlOutput, "pnlOutput")
        Me.pnlOutput.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlOutput.Controls.Add(Me.rdoGraph)
        Me.pnlOutput.Controls.Add(Me.rdoList)
        Me.pnlOutput.Controls.Add(Me.btnSave)
        Me.pnlOutput.Controls.Add(Me.btnPrint)
        Me.pnlOutput.Controls.Add(Me.btnClipBoard)
        Me.pnlOutput.Name = "pnlOutput"
        '
        'rdoGraph
        '
        resources.ApplyResources(Me.rdoGraph, "rdoGraph")
        Me.rdoGraph.Name = "rdoGraph"
        '
        'rdoList
        '
        Me.rdoList.Checked = True
        resources.ApplyResources(Me.rdoList, "rdoList")
        Me.rdoList.Name = "rdoList"
        Me.rdoList.TabStop = True
        '
        'btnSave
        '
        resources.ApplyResources(Me.btnSave, "btnSave")
        Me.btnSave.Name = "btnSave"
        Me.ttpLog.SetToolTip(Me.btnSave, resources.GetString("btnSave.ToolTip"))
        '
        'btnPrint
        '
        resources.ApplyResources(Me.btnPrint, "btnPrint")
        Me.btnPrint.Name = "btnPrint"
        Me.ttpLog.SetToolTip(Me.btnPrint, resources.GetString("btnPrint.ToolTip"))
        '
        'btnClipBoard
        '
        resources.ApplyResources(Me.btnClipBoard, "btnClipBoard")
        Me.btnClipBoard.Name = "btnClipBoard"
        Me.ttpLog.SetToolTip(Me.btnClipBoard, resources.GetString("btnClipBoard.ToolTip"))
        '
        'btnDownUp
        '
        resources.ApplyResources(Me.btnDownUp, "btnDownUp")
        Me.btnDownUp.Name = "btnDownUp"
        Me.ttpLog.SetToolTip(Me.btnDownUp, resources.GetString("btnDownUp.ToolTip"))
        '
        'btnRightLeft
        '
        resources.ApplyResources(Me.btnRightLeft, "btnRightLeft")
        Me.btnRightLeft.Name = "btnRightLeft"
        Me.ttpLog.SetToolTip(Me.btnRightLeft, resources.GetString("btnRightLeft.ToolTip"))
        '
        'btnUpDown
        '
        resources.ApplyResources(Me.btnUpDown, "btnUpDown")
        Me.btnUpDown.Name = "btnUpDown"
        Me.ttpLog.SetToolTip(Me.btnUpDown, resources.GetString("btnUpDown.ToolTip"))
        '
        'btnLeftRight
        '
        resources.ApplyResources(Me.btnLeftRight, "btnLeftRight")
        Me.btnLeftRight.Name = "btnLeftRight"
        Me.ttpLog.SetToolTip(Me.btnLeftRight, resources.GetString("btnLeftRight.ToolTip"))
        '
        'chkOnlyEvent
        '
        resources.ApplyResources(Me.chkOnlyEvent, "chkOnlyEvent")
        Me.chkOnlyEvent.Name = "chkOnlyEvent"
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        '
        'chkData1
        '
        resources.ApplyResources(Me.chkData1, "chkData1")
        Me.chkData1.Name = "chkData1"
        '
        'btnRestore
        '
        resources.ApplyResources(Me.btnRestore, "btnRestore")
        Me.btnRestore.Name = "btnRestore"
        Me.ttpLog.SetToolTip(Me.btnRestore, resources.GetString("btnRestore.ToolTip"))
        '
        'chkData2
        '
        resources.ApplyResources(Me.chkData2, "chkData2")
        Me.chkData2.Name = "chkData2"
        '
        'chkData3
        '
        resources.ApplyResources(Me.chkData3, "chkData3")
        Me.chkData3.Name = "chkData3"
        '
        'chkData0
        '
        resources.ApplyResources(Me.chkData0, "chkData0")
        Me.chkData0.Name = "chkData0"
        '
        'pnlListAndGraph
        '
        Me.pnlListAndGraph.Controls.Add(Me.pnlGraph)
        Me.pnlListAndGraph.Controls.Add(Me.splGraph)
        Me.pnlListAndGraph.Controls.Add(Me.pnlList)
        resources.ApplyResources(Me.pnlListAndGraph, "pnlListAndGraph")
        Me.pnlListAndGraph.Name = "pnlListAndGraph"
        '
        'pnlGraph
        '
        Me.pnlGraph.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlGraph.Controls.Add(Me.grpIR)
        Me.pnlGraph.Controls.Add(Me.grpCAT)
        Me.pnlGraph.Controls.Add(Me.btnRestore)
        Me.pnlGraph.Controls.Add(Me.btnPrevious)
        Me.pnlGraph.Controls.Add(Me.picLogGraph)
        Me.pnlGraph.Controls.Add(Me.hsbLogGraph)
        Me.pnlGraph.Controls.Add(Me.vsbLogGraph)
        Me.pnlGraph.Controls.Add(Me.chkData1)
        Me.pnlGraph.Controls.Add(Me.chkData4)
        Me.pnlGraph.Controls.Add(Me.chkData2)
        Me.pnlGraph.Controls.Add(Me.chkData5)
        Me.pnlGraph.Controls.Add(Me.chkData3)
        Me.pnlGraph.Controls.Add(Me.chkData0)
        Me.pnlGraph.Controls.Add(Me.chkEvent)
        resources.ApplyResources(Me.pnlGraph, "pnlGraph")
        Me.pnlGraph.Name = "pnlGraph"
        '
        'grpIR
        '
        Me.grpIR.Controls.Add(Me.rdoIRGraph1)
        Me.grpIR.Controls.Add(Me.rdoIRGraph0)
        resources.ApplyResources(Me.grpIR, "grpIR")
        Me.grpIR.Name = "grpIR"
        Me.grpIR.TabStop = False
        '
        'rdoIRGraph1
        '
        resources.ApplyResources(Me.rdoIRGraph1, "rdoIRGraph1")
        Me.rdoIRGraph1.Name = "rdoIRGraph1"
        Me.rdoIRGraph1.UseVisualStyleBackColor = True
        '
        'rdoIRGraph0
        '
        resources.ApplyResources(Me.rdoIRGraph0, "rdoIRGraph0")
        Me.rdoIRGraph0.Checked = True
        Me.rdoIRGraph0.Name = "rdoIRGraph0"
        Me.rdoIRGraph0.TabStop = True
        Me.rdoIRGraph0.UseVisualStyleBackColor = True
        '
        'grpCAT
        '
        Me.grpCAT.Controls.Add(Me.rdoCATGraph2)
        Me.grpCAT.Controls.Add(Me.rdoCATGraph1)
        Me.grpCAT.Controls.Add(Me.rdoCATGraph0)
        resources.ApplyResources(Me.grpCAT, "grpCAT")
        Me.grpCAT.Name = "grpCAT"
        Me.grpCAT.TabStop = False
        '
        'rdoCATGraph2
        '
        resources.ApplyResources(Me.rdoCATGraph2, "rdoCATGraph2")
        Me.rdoCATGraph2.Name = "rdoCATGraph2"
        Me.rdoCATGraph2.UseVisualStyleBackColor = True
        '
        'rdoCATGraph1
        '
        resources.ApplyResources(Me.rdoCATGraph1, "rdoCATGraph1")
        Me.rdoCATGraph1.Name = "rdoCATGraph1"
        Me.rdoCATGraph1.UseVisualStyleBackColor = True
        '
        'rdoCATGraph0
        '
        resources.ApplyResources(Me.rdoCATGraph0, "rdoCATGraph0")
        Me.rdoCATGraph0.Name = "rdoCATGraph0"
        Me.rdoCATGraph0.UseVisualStyleBackColor = True
        '
        'btnPrevious
        '
        resources.ApplyResources(Me.btnPrevious, "btnPrevious")
        Me.btnPrevious.Name = "btnPrevious"
        Me.ttpLog.SetToolTip(Me.btnPrevious, resources.GetString("btnPrevious.ToolTip"))
        '
        'picLogGraph
        '
        resources.ApplyResources(Me.picLogGraph, "picLogGraph")
        Me.picLogGraph.BackColor = System.Drawing.SystemColors.Window
        Me.picLogGraph.Cursor = System.Windows.Forms.Cursors.Cross
        Me.picLogGraph.Name = "picLogGraph"
        Me.picLogGraph.TabStop = False
        '
        'hsbLogGraph
        '
        resources.ApplyResources(Me.hsbLogGraph, "hsbLogGraph")
        Me.hsbLogGraph.Name = "hsbLogGraph"
        '
        'vsbLogGraph
        '
        resources.ApplyResources(Me.vsbLogGraph, "vsbLogGraph")
        Me.vsbLogGraph.Name = "vsbLogGraph"
        '
        'chkData4
        '
        resources.ApplyResources(Me.chkData4, "chkData4")
        Me.chkData4.Name = "chkData4"
        '
        'chkData5
        '
        resources.ApplyResources(Me.chkData5, "chkData5")
        Me.chkData5.Name = "chkData5"
        '
        'chkEvent
        '
        resources.ApplyResources(Me.chkEvent, "chkEvent")
        Me.chkEvent.Name = "chkEvent"
        '
        'splGraph
        '
        resources.ApplyResources(Me.splGraph, "splGraph")
        Me.splGraph.Name = "splGraph"
        Me.splGraph.TabStop = False
        '
        'pnlList
        '
        Me.pnlList.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlList.Controls.Add(Me.lvwLogList)
        Me.pnlList.Controls.Add(Me.chkOnlyEvent)
        resources.ApplyResources(Me.pnlList, "pnlList")
        Me.pnlList.Name = "pnlList"
        '
        'lvwLogList
        '
        resources.ApplyResources(Me.lvwLogList, "lvwLogList")
        Me.lvwLogList.FullRowSelect = True
        Me.lvwLogList.GridLines = True
        Me.lvwLogList.HideSelection = False
        Me.lvwLogList.MultiSelect = False
        Me.lvwLogList.Name = "lvwLogList"
        Me.lvwLogList.UseCompatibleStateImageBehavior = False
        Me.lvwLogList.View = System.Windows.Forms.View.Details
        '
        'pnlBase
        '
        resources.ApplyResources(Me.pnlBase, "pnlBase")
        Me.pnlBase.Controls.Add(Me.pnlListAndGraph)
        Me.pnlBase.Controls.Add(Me.splHeader)
        Me.pnlBase.Controls.Add(Me.pnlHeader)
        Me.pnlBase.Name = "pnlBase"
        '
        'splHeader
        '
        resources.ApplyResources(Me.splHeader, "splHeader")
        Me.splHeader.Name = "splHeader"
        Me.splHeader.TabStop = False
        '
        'pnlHeader
        '
        Me.pnlHeader.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlHeader.Controls.Add(Me.lhdHeader)
        resources.ApplyResources(Me.pnlHeader, "pnlHeader")
        Me.pnlHeader.Name = "pnlHeader"
        '
        'lhdHeader
        '
        Me.lhdHeader.AlarmJudge = Nothing
        Me.lhdHeader.BuzzerJudge = Nothing
        Me.lhdHeader.CalDate = New Date(CType(0, Long))
        Me.lhdHeader.CalDatePC = New Date(CType(0, Long))
        resources.ApplyResources(Me.lhdHeader, "lhdHeader")
        Me.lhdHeader.GeneralJudge = Nothing
        Me.lhdHeader.LogType = 0
        Me.lhdHeader.Model = Nothing
        Me.lhdHeader.Name = "lhdHeader"
        Me.lhdHeader.RELNO = 0
        Me.lhdHeader.SdmUsb = 0
        Me.lhdHeader.SEQNO = 0
        '
        'mnuHeader
        '
        Me.mnuHeader.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem2, Me.MenuItem10, Me.MenuItem4, Me.MenuItem5, Me.MenuItem6, Me.MenuItem7, Me.MenuItem8, Me.MenuItem9})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        resources.ApplyResources(Me.MenuItem1, "MenuItem1")
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 1
        resources.ApplyResources(Me.MenuItem2, "MenuItem2")
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 2
        resources.ApplyResources(Me.MenuItem10, "MenuItem10")
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        resources.ApplyResources(Me.MenuItem4, "MenuItem4")
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 4
        resources.ApplyResources(Me.MenuItem5, "MenuItem5")
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 5
        resources.ApplyResources(Me.MenuItem6, "MenuItem6")
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 6
        resources.ApplyResources(Me.MenuItem7, "MenuItem7")
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 7
        resources.ApplyResources(Me.MenuItem8, "MenuItem8")
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 8
        resources.ApplyResources(Me.MenuItem9, "MenuItem9")
        '
        'frmTrend
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.pnlBase)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnLeftRight)
        Me.Controls.Add(Me.btnUpDown)
        Me.Controls.Add(Me.btnRightLeft)
        Me.Controls.Add(Me.btnDownUp)
        Me.Controls.Add(Me.pnlOutput)
        Me.Controls.Add(Me.btnHeader)
        Me.Name = "frmTrend"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.pnlOutput.ResumeLayout(False)
        Me.pnlListAndGraph.ResumeLayout(False)
        Me.pnlGraph.ResumeLayout(False)
        Me.pnlGraph.PerformLayout()
        Me.grpIR.ResumeLayout(False)
        Me.grpIR.PerformLayout()
        Me.grpCAT.ResumeLayout(False)
        Me.grpCAT.PerformLayout()
        CType(Me.picLogGraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlList.ResumeLayout(False)
        Me.pnlBase.ResumeLayout(False)
        Me.pnlHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Public Property LogID() As Integer
        Get
            Return m_LogID
        End Get
        Set(ByVal Value As Integer)
            m_LogID = Value
        End Set
    End Property

    Public Property LogSerialNo() As String
        Get
            Return m_LogSerialNo
        End Get
        Set(ByVal Value As String)
            m_LogSerialNo = Value
        End Set
    End Property

    Public Property LogSamID() As String
        Get
            Return m_LogSamID
        End Get
        Set(ByVal Value As String)
            m_LogSamID = Value
        End Set
    End Property

    Public Property LogModel() As String
        Get
            Return m_LogModel
        End Get
        Set(ByVal Value As String)
            m_LogModel = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter only stores m_LogType and never updates lhdHeader.LogType, so the two values can
    ''' differ.
    ''' </summary>
    Public Property LogType() As Integer
        Get
            Return m_LogType
        End Get
        Set(ByVal Value As Integer)
            m_LogType = Value
        End Set
    End Property

    Public Property LogSamDate() As Date
        Get
            Return m_LogSamDate
        End Get
        Set(ByVal Value As Date)
            m_LogSamDate = Value
        End Set
    End Property

End Class
