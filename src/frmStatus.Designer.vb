<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatus
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStatus))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.tmrInverse = New System.Windows.Forms.Timer(Me.components)
        Me.lblHintCal = New System.Windows.Forms.Label()
        Me.pnlAlarm = New System.Windows.Forms.Panel()
        Me.lvwAlarm = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblAlarm = New System.Windows.Forms.Label()
        Me.pnlBump = New System.Windows.Forms.Panel()
        Me.lvwBump = New System.Windows.Forms.ListView()
        Me.bNo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.bSerialNo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.bUserID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.bFail = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblBump = New System.Windows.Forms.Label()
        Me.pnlCal = New System.Windows.Forms.Panel()
        Me.lvwCal = New System.Windows.Forms.ListView()
        Me.cNo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cSerialNo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cUserID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cFail = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblCal = New System.Windows.Forms.Label()
        Me.pnlAlarm.SuspendLayout()
        Me.pnlBump.SuspendLayout()
        Me.pnlCal.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'tmrInverse
        '
        Me.tmrInverse.Enabled = True
        Me.tmrInverse.Interval = 800
        '
        'lblHintCal
        '
        resources.ApplyResources(Me.lblHintCal, "lblHintCal")
        Me.lblHintCal.Name = "lblHintCal"
        '
        'pnlAlarm
        '
        resources.ApplyResources(Me.pnlAlarm, "pnlAlarm")
        Me.pnlAlarm.Controls.Add(Me.lvwAlarm)
        Me.pnlAlarm.Controls.Add(Me.lblAlarm)
        Me.pnlAlarm.Name = "pnlAlarm"
        '
        'lvwAlarm
        '
        resources.ApplyResources(Me.lvwAlarm, "lvwAlarm")
        Me.lvwAlarm.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lvwAlarm.FullRowSelect = True
        Me.lvwAlarm.GridLines = True
        Me.lvwAlarm.MultiSelect = False
        Me.lvwAlarm.Name = "lvwAlarm"
        Me.lvwAlarm.UseCompatibleStateImageBehavior = False
        Me.lvwAlarm.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'lblAlarm
        '
        resources.ApplyResources(Me.lblAlarm, "lblAlarm")
        Me.lblAlarm.BackColor = System.Drawing.Color.LawnGreen
        Me.lblAlarm.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAlarm.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.lblAlarm.Name = "lblAlarm"
        '
        'pnlBump
        '
        resources.ApplyResources(Me.pnlBump, "pnlBump")
        Me.pnlBump.Controls.Add(Me.lvwBump)
        Me.pnlBump.Controls.Add(Me.lblBump)
        Me.pnlBump.Name = "pnlBump"
        '
        'lvwBump
        '
        resources.ApplyResources(Me.lvwBump, "lvwBump")
        Me.lvwBump.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.bNo, Me.bSerialNo, Me.bUserID, Me.bFail})
        Me.lvwBump.FullRowSelect = True
        Me.lvwBump.GridLines = True
        Me.lvwBump.MultiSelect = False
        Me.lvwBump.Name = "lvwBump"
        Me.lvwBump.UseCompatibleStateImageBehavior = False
        Me.lvwBump.View = System.Windows.Forms.View.Details
        '
        'bNo
        '
        resources.ApplyResources(Me.bNo, "bNo")
        '
        'bSerialNo
        '
        resources.ApplyResources(Me.bSerialNo, "bSerialNo")
        '
        'bUserID
        '
        resources.ApplyResources(Me.bUserID, "bUserID")
        '
        'bFail
        '
        resources.ApplyResources(Me.bFail, "bFail")
        '
        'lblBump
        '
        resources.ApplyResources(Me.lblBump, "lblBump")
        Me.lblBump.BackColor = System.Drawing.Color.LawnGreen
        Me.lblBump.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBump.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.lblBump.Name = "lblBump"
        '
        'pnlCal
        '
        resources.ApplyResources(Me.pnlCal, "pnlCal")
        Me.pnlCal.Controls.Add(Me.lvwCal)
        Me.pnlCal.Controls.Add(Me.lblCal)
        Me.pnlCal.Name = "pnlCal"
        '
        'lvwCal
        '
        resources.ApplyResources(Me.lvwCal, "lvwCal")
        Me.lvwCal.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.cNo, Me.cSerialNo, Me.cUserID, Me.cFail})
        Me.lvwCal.FullRowSelect = True
        Me.lvwCal.GridLines = True
        Me.lvwCal.MultiSelect = False
        Me.lvwCal.Name = "lvwCal"
        Me.lvwCal.UseCompatibleStateImageBehavior = False
        Me.lvwCal.View = System.Windows.Forms.View.Details
        '
        'cNo
        '
        resources.ApplyResources(Me.cNo, "cNo")
        '
        'cSerialNo
        '
        resources.ApplyResources(Me.cSerialNo, "cSerialNo")
        '
        'cUserID
        '
        resources.ApplyResources(Me.cUserID, "cUserID")
        '
        'cFail
        '
        resources.ApplyResources(Me.cFail, "cFail")
        '
        'lblCal
        '
        resources.ApplyResources(Me.lblCal, "lblCal")
        Me.lblCal.BackColor = System.Drawing.Color.LawnGreen
        Me.lblCal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCal.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.lblCal.Name = "lblCal"
        '
        'frmStatus
        '
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlCal)
        Me.Controls.Add(Me.pnlBump)
        Me.Controls.Add(Me.pnlAlarm)
        Me.Controls.Add(Me.lblHintCal)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmStatus"
        Me.ShowInTaskbar = False
        Me.pnlAlarm.ResumeLayout(False)
        Me.pnlBump.ResumeLayout(False)
        Me.pnlCal.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmrInverse As System.Windows.Forms.Timer
    Friend WithEvents pnlAlarm As System.Windows.Forms.Panel
    Friend WithEvents lvwAlarm As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblAlarm As System.Windows.Forms.Label
    Friend WithEvents pnlBump As System.Windows.Forms.Panel
    Friend WithEvents lvwBump As System.Windows.Forms.ListView
    Friend WithEvents bNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents bSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents bUserID As System.Windows.Forms.ColumnHeader
    Friend WithEvents bFail As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblBump As System.Windows.Forms.Label
    Friend WithEvents pnlCal As System.Windows.Forms.Panel
    Friend WithEvents lvwCal As System.Windows.Forms.ListView
    Friend WithEvents cNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents cSerialNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents cUserID As System.Windows.Forms.ColumnHeader
    Friend WithEvents cFail As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblCal As System.Windows.Forms.Label
    Friend WithEvents lblHintCal As System.Windows.Forms.Label
End Class
