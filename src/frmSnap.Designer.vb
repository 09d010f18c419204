<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSnap
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.btnClipBoard = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblDateTime = New System.Windows.Forms.Label
        Me.txtDateTime = New System.Windows.Forms.TextBox
        Me.lblSerialNo = New System.Windows.Forms.Label
        Me.txtSerialNo = New System.Windows.Forms.TextBox
        Me.lvwLogList = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnSave.Location = New System.Drawing.Point(702, 62)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(26, 26)
        Me.btnSave.TabIndex = 5
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnPrint.Location = New System.Drawing.Point(668, 62)
        Me.btnPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(26, 26)
        Me.btnPrint.TabIndex = 4
        '
        'btnClipBoard
        '
        Me.btnClipBoard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClipBoard.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClipBoard.Location = New System.Drawing.Point(736, 62)
        Me.btnClipBoard.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClipBoard.Name = "btnClipBoard"
        Me.btnClipBoard.Size = New System.Drawing.Size(26, 26)
        Me.btnClipBoard.TabIndex = 6
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnClose.Location = New System.Drawing.Point(666, 521)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(96, 32)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "Close"
        '
        'lblDateTime
        '
        Me.lblDateTime.Location = New System.Drawing.Point(26, 19)
        Me.lblDateTime.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDateTime.Name = "lblDateTime"
        Me.lblDateTime.Size = New System.Drawing.Size(111, 30)
        Me.lblDateTime.TabIndex = 8
        Me.lblDateTime.Text = "Period"
        Me.lblDateTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDateTime
        '
        Me.txtDateTime.Location = New System.Drawing.Point(143, 19)
        Me.txtDateTime.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDateTime.Name = "txtDateTime"
        Me.txtDateTime.Size = New System.Drawing.Size(619, 27)
        Me.txtDateTime.TabIndex = 9
        '
        'lblSerialNo
        '
        Me.lblSerialNo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSerialNo.Location = New System.Drawing.Point(26, 58)
        Me.lblSerialNo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSerialNo.Name = "lblSerialNo"
        Me.lblSerialNo.Size = New System.Drawing.Size(108, 30)
        Me.lblSerialNo.TabIndex = 11
        Me.lblSerialNo.Text = "Serial No."
        Me.lblSerialNo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSerialNo
        '
        Me.txtSerialNo.Location = New System.Drawing.Point(143, 58)
        Me.txtSerialNo.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSerialNo.MaxLength = 20
        Me.txtSerialNo.Name = "txtSerialNo"
        Me.txtSerialNo.Size = New System.Drawing.Size(280, 27)
        Me.txtSerialNo.TabIndex = 10
        '
        'lvwLogList
        '
        Me.lvwLogList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwLogList.FullRowSelect = True
        Me.lvwLogList.GridLines = True
        Me.lvwLogList.HideSelection = False
        Me.lvwLogList.Location = New System.Drawing.Point(30, 109)
        Me.lvwLogList.Margin = New System.Windows.Forms.Padding(4)
        Me.lvwLogList.MultiSelect = False
        Me.lvwLogList.Name = "lvwLogList"
        Me.lvwLogList.Size = New System.Drawing.Size(732, 394)
        Me.lvwLogList.TabIndex = 12
        Me.lvwLogList.UseCompatibleStateImageBehavior = False
        Me.lvwLogList.View = System.Windows.Forms.View.Details
        '
        'frmSnap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lvwLogList)
        Me.Controls.Add(Me.lblSerialNo)
        Me.Controls.Add(Me.txtSerialNo)
        Me.Controls.Add(Me.txtDateTime)
        Me.Controls.Add(Me.lblDateTime)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnClipBoard)
        Me.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmSnap"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSnap"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnClipBoard As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents lblDateTime As System.Windows.Forms.Label
    Friend WithEvents txtDateTime As System.Windows.Forms.TextBox
    Friend WithEvents lblSerialNo As System.Windows.Forms.Label
    Friend WithEvents txtSerialNo As System.Windows.Forms.TextBox
    Friend WithEvents lvwLogList As System.Windows.Forms.ListView
End Class
