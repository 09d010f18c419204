Partial Class frmCertificate
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCertificate))
        Me.rdoEng = New System.Windows.Forms.RadioButton
        Me.rdoBZR = New System.Windows.Forms.RadioButton
        Me.lblCustomerNAME = New System.Windows.Forms.Label
        Me.txtCustomerNAME = New System.Windows.Forms.TextBox
        Me.txtAddress = New System.Windows.Forms.TextBox
        Me.lblAddress = New System.Windows.Forms.Label
        Me.txtENV = New System.Windows.Forms.TextBox
        Me.lblENV = New System.Windows.Forms.Label
        Me.txtOBSERV = New System.Windows.Forms.TextBox
        Me.lblObserv = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.lblCalibratedDate = New System.Windows.Forms.Label
        Me.lblCertificateNumber = New System.Windows.Forms.Label
        Me.lblGasDetectorData = New System.Windows.Forms.Label
        Me.lblResult = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdoJapn = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.rdoCenter = New System.Windows.Forms.RadioButton
        Me.rdoLeft = New System.Windows.Forms.RadioButton
        Me.txtCertificateNumber = New System.Windows.Forms.TextBox
        Me.lblOverallResult = New System.Windows.Forms.Label
        Me.lblLump = New System.Windows.Forms.Label
        Me.lblbuzzer = New System.Windows.Forms.Label
        Me.lblReplaceParts = New System.Windows.Forms.Label
        Me.txtReplaceParts = New System.Windows.Forms.TextBox
        Me.lblZero = New System.Windows.Forms.Label
        Me.lblNextCal = New System.Windows.Forms.Label
        Me.txtNextCal = New System.Windows.Forms.TextBox
        Me.lblcylinderPartNo = New System.Windows.Forms.Label
        Me.txtcylinderPartNo = New System.Windows.Forms.TextBox
        Me.lblValid = New System.Windows.Forms.Label
        Me.txtValid = New System.Windows.Forms.TextBox
        Me.chkConfirm = New System.Windows.Forms.CheckBox
        Me.lblExcuter = New System.Windows.Forms.Label
        Me.txtExcuter = New System.Windows.Forms.TextBox
        Me.lblissue = New System.Windows.Forms.Label
        Me.lblcompanyNAME = New System.Windows.Forms.Label
        Me.lblSignature = New System.Windows.Forms.Label
        Me.txtcompanyNAME = New System.Windows.Forms.TextBox
        Me.txtSignature = New System.Windows.Forms.TextBox
        Me.pnlUpper = New System.Windows.Forms.Panel
        Me.txtCalibratedDate_val = New System.Windows.Forms.TextBox
        Me.txtGas5_1st = New System.Windows.Forms.TextBox
        Me.txtGas4_1st = New System.Windows.Forms.TextBox
        Me.txtGas3_1st = New System.Windows.Forms.TextBox
        Me.txtGas5_2nd = New System.Windows.Forms.TextBox
        Me.txtGas4_2nd = New System.Windows.Forms.TextBox
        Me.txtGas3_2nd = New System.Windows.Forms.TextBox
        Me.txtGas2_2nd = New System.Windows.Forms.TextBox
        Me.txtGas2_1st = New System.Windows.Forms.TextBox
        Me.txtGas5_3rd = New System.Windows.Forms.TextBox
        Me.txtGas4_3rd = New System.Windows.Forms.TextBox
        Me.txtGas3_3rd = New System.Windows.Forms.TextBox
        Me.txtGas2_3rd = New System.Windows.Forms.TextBox
        Me.txtGas1_3rd = New System.Windows.Forms.TextBox
        Me.txtGas1_2nd = New System.Windows.Forms.TextBox
        Me.txtGas5alarm = New System.Windows.Forms.TextBox
        Me.txtGas4alarm = New System.Windows.Forms.TextBox
        Me.txtGas3alarm = New System.Windows.Forms.TextBox
        Me.txtGas2alarm = New System.Windows.Forms.TextBox
        Me.txtGas1alarm = New System.Windows.Forms.TextBox
        Me.txtGas1_1st = New System.Windows.Forms.TextBox
        Me.txt3rd = New System.Windows.Forms.TextBox
        Me.txt2nd = New System.Windows.Forms.TextBox
        Me.txt1st = New System.Windows.Forms.TextBox
        Me.txtUser = New System.Windows.Forms.TextBox
        Me.txtStation = New System.Windows.Forms.TextBox
        Me.txtModel = New System.Windows.Forms.TextBox
        Me.txtManufacturer = New System.Windows.Forms.TextBox
        Me.txtUser_val = New System.Windows.Forms.TextBox
        Me.txtStation_val = New System.Windows.Forms.TextBox
        Me.txtModel_val = New System.Windows.Forms.TextBox
        Me.txtManufacturer_val = New System.Windows.Forms.TextBox
        Me.txtSerial_val = New System.Windows.Forms.TextBox
        Me.txtSerial = New System.Windows.Forms.TextBox
        Me.txtGASalarm = New System.Windows.Forms.TextBox
        Me.txtAlarm = New System.Windows.Forms.TextBox
        Me.pnlLower = New System.Windows.Forms.Panel
        Me.txtspan_result = New System.Windows.Forms.TextBox
        Me.txtAfter = New System.Windows.Forms.TextBox
        Me.txtBefore = New System.Windows.Forms.TextBox
        Me.txtCons = New System.Windows.Forms.TextBox
        Me.txtRange = New System.Windows.Forms.TextBox
        Me.txtGas5 = New System.Windows.Forms.TextBox
        Me.txtGas4 = New System.Windows.Forms.TextBox
        Me.txtGas3 = New System.Windows.Forms.TextBox
        Me.txtGas2 = New System.Windows.Forms.TextBox
        Me.txtGas5Range = New System.Windows.Forms.TextBox
        Me.txtGas4Range = New System.Windows.Forms.TextBox
        Me.txtGas3Range = New System.Windows.Forms.TextBox
        Me.txtGas2Range = New System.Windows.Forms.TextBox
        Me.txtGas5Cons = New System.Windows.Forms.TextBox
        Me.txtGas4Cons = New System.Windows.Forms.TextBox
        Me.txtGas3Cons = New System.Windows.Forms.TextBox
        Me.txtGas2Cons = New System.Windows.Forms.TextBox
        Me.txtGas5Before = New System.Windows.Forms.TextBox
        Me.txtGas4Before = New System.Windows.Forms.TextBox
        Me.txtGas3Before = New System.Windows.Forms.TextBox
        Me.txtGas2Before = New System.Windows.Forms.TextBox
        Me.txtGas5After = New System.Windows.Forms.TextBox
        Me.txtGas4After = New System.Windows.Forms.TextBox
        Me.txtGas3After = New System.Windows.Forms.TextBox
        Me.txtGas2After = New System.Windows.Forms.TextBox
        Me.txtGas5span_result = New System.Windows.Forms.TextBox
        Me.txtGas4span_result = New System.Windows.Forms.TextBox
        Me.txtGas3span_result = New System.Windows.Forms.TextBox
        Me.txtGas2span_result = New System.Windows.Forms.TextBox
        Me.txtGas1span_result = New System.Windows.Forms.TextBox
        Me.txtGas1After = New System.Windows.Forms.TextBox
        Me.txtGas1Before = New System.Windows.Forms.TextBox
        Me.txtGas1Cons = New System.Windows.Forms.TextBox
        Me.txtGas1Range = New System.Windows.Forms.TextBox
        Me.txtGas5Zero = New System.Windows.Forms.TextBox
        Me.txtGas4Zero = New System.Windows.Forms.TextBox
        Me.txtGas3Zero = New System.Windows.Forms.TextBox
        Me.txtGas2Zero = New System.Windows.Forms.TextBox
        Me.txtGas5Zero_apply = New System.Windows.Forms.TextBox
        Me.txtGas4Zero_apply = New System.Windows.Forms.TextBox
        Me.txtGas3Zero_apply = New System.Windows.Forms.TextBox
        Me.txtGas2Zero_apply = New System.Windows.Forms.TextBox
        Me.txtGas5Zero_before = New System.Windows.Forms.TextBox
        Me.txtGas4Zero_before = New System.Windows.Forms.TextBox
        Me.txtGas3Zero_before = New System.Windows.Forms.TextBox
        Me.txtGas2Zero_before = New System.Windows.Forms.TextBox
        Me.txtGas5Zero_after = New System.Windows.Forms.TextBox
        Me.txtGas4Zero_after = New System.Windows.Forms.TextBox
        Me.txtGas3Zero_after = New System.Windows.Forms.TextBox
        Me.txtGas2Zero_after = New System.Windows.Forms.TextBox
        Me.txtGas5Zero_result = New System.Windows.Forms.TextBox
        Me.txtGas4Zero_result = New System.Windows.Forms.TextBox
        Me.txtGas3Zero_result = New System.Windows.Forms.TextBox
        Me.txtGas2Zero_result = New System.Windows.Forms.TextBox
        Me.txtGas1Zero_result = New System.Windows.Forms.TextBox
        Me.txtGas1Zero_after = New System.Windows.Forms.TextBox
        Me.txtGas1Zero_before = New System.Windows.Forms.TextBox
        Me.txtGas1Zero_apply = New System.Windows.Forms.TextBox
        Me.txtGas1Zero = New System.Windows.Forms.TextBox
        Me.txtGas1 = New System.Windows.Forms.TextBox
        Me.txtzero_result = New System.Windows.Forms.TextBox
        Me.txtzero_after = New System.Windows.Forms.TextBox
        Me.txtzero_before = New System.Windows.Forms.TextBox
        Me.txtzero_apply = New System.Windows.Forms.TextBox
        Me.txtOverallResult_val = New System.Windows.Forms.TextBox
        Me.txtGASzero = New System.Windows.Forms.TextBox
        Me.txtGas = New System.Windows.Forms.TextBox
        Me.txtbuzzer_val = New System.Windows.Forms.TextBox
        Me.txtLump_val = New System.Windows.Forms.TextBox
        Me.btnCylinder = New System.Windows.Forms.Button
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.pnlConfirm = New System.Windows.Forms.Panel
        Me.txtConfirm = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.txtissue_val = New System.Windows.Forms.TextBox
        Me.pnlBase = New System.Windows.Forms.Panel
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.pnlUpper.SuspendLayout()
        Me.pnlLower.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.pnlConfirm.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'rdoEng
        '
        resources.ApplyResources(Me.rdoEng, "rdoEng")
        Me.rdoEng.Name = "rdoEng"
        Me.rdoEng.UseVisualStyleBackColor = True
        '
        'rdoBZR
        '
        resources.ApplyResources(Me.rdoBZR, "rdoBZR")
        Me.rdoBZR.Checked = True
        Me.rdoBZR.Name = "rdoBZR"
        Me.rdoBZR.TabStop = True
        Me.rdoBZR.UseVisualStyleBackColor = True
        '
        'lblCustomerNAME
        '
        Me.lblCustomerNAME.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblCustomerNAME, "lblCustomerNAME")
        Me.lblCustomerNAME.Name = "lblCustomerNAME"
        '
        'txtCustomerNAME
        '
        resources.ApplyResources(Me.txtCustomerNAME, "txtCustomerNAME")
        Me.txtCustomerNAME.Name = "txtCustomerNAME"
        '
        'txtAddress
        '
        resources.ApplyResources(Me.txtAddress, "txtAddress")
        Me.txtAddress.Name = "txtAddress"
        '
        'lblAddress
        '
        Me.lblAddress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblAddress, "lblAddress")
        Me.lblAddress.Name = "lblAddress"
        '
        'txtENV
        '
        resources.ApplyResources(Me.txtENV, "txtENV")
        Me.txtENV.Name = "txtENV"
        '
        'lblENV
        '
        Me.lblENV.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblENV, "lblENV")
        Me.lblENV.Name = "lblENV"
        '
        'txtOBSERV
        '
        resources.ApplyResources(Me.txtOBSERV, "txtOBSERV")
        Me.txtOBSERV.Name = "txtOBSERV"
        '
        'lblObserv
        '
        Me.lblObserv.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblObserv, "lblObserv")
        Me.lblObserv.Name = "lblObserv"
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'lblCalibratedDate
        '
        Me.lblCalibratedDate.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblCalibratedDate, "lblCalibratedDate")
        Me.lblCalibratedDate.Name = "lblCalibratedDate"
        '
        'lblCertificateNumber
        '
        Me.lblCertificateNumber.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblCertificateNumber, "lblCertificateNumber")
        Me.lblCertificateNumber.Name = "lblCertificateNumber"
        '
        'lblGasDetectorData
        '
        Me.lblGasDetectorData.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblGasDetectorData, "lblGasDetectorData")
        Me.lblGasDetectorData.Name = "lblGasDetectorData"
        '
        'lblResult
        '
        Me.lblResult.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblResult, "lblResult")
        Me.lblResult.Name = "lblResult"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoJapn)
        Me.GroupBox1.Controls.Add(Me.rdoEng)
        Me.GroupBox1.Controls.Add(Me.rdoBZR)
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'rdoJapn
        '
        resources.ApplyResources(Me.rdoJapn, "rdoJapn")
        Me.rdoJapn.Name = "rdoJapn"
        Me.rdoJapn.TabStop = True
        Me.rdoJapn.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rdoCenter)
        Me.GroupBox2.Controls.Add(Me.rdoLeft)
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'rdoCenter
        '
        resources.ApplyResources(Me.rdoCenter, "rdoCenter")
        Me.rdoCenter.Name = "rdoCenter"
        Me.rdoCenter.UseVisualStyleBackColor = True
        '
        'rdoLeft
        '
        resources.ApplyResources(Me.rdoLeft, "rdoLeft")
        Me.rdoLeft.Name = "rdoLeft"
        Me.rdoLeft.UseVisualStyleBackColor = True
        '
        'txtCertificateNumber
        '
        resources.ApplyResources(Me.txtCertificateNumber, "txtCertificateNumber")
        Me.txtCertificateNumber.Name = "txtCertificateNumber"
        '
        'lblOverallResult
        '
        Me.lblOverallResult.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblOverallResult, "lblOverallResult")
        Me.lblOverallResult.Name = "lblOverallResult"
        '
        'lblLump
        '
        Me.lblLump.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblLump, "lblLump")
        Me.lblLump.Name = "lblLump"
        '
        'lblbuzzer
        '
        Me.lblbuzzer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblbuzzer, "lblbuzzer")
        Me.lblbuzzer.Name = "lblbuzzer"
        '
        'lblReplaceParts
        '
        Me.lblReplaceParts.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblReplaceParts, "lblReplaceParts")
        Me.lblReplaceParts.Name = "lblReplaceParts"
        '
        'txtReplaceParts
        '
        resources.ApplyResources(Me.txtReplaceParts, "txtReplaceParts")
        Me.txtReplaceParts.Name = "txtReplaceParts"
        '
        'lblZero
        '
        Me.lblZero.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblZero, "lblZero")
        Me.lblZero.Name = "lblZero"
        '
        'lblNextCal
        '
        Me.lblNextCal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblNextCal, "lblNextCal")
        Me.lblNextCal.Name = "lblNextCal"
        '
        'txtNextCal
        '
        resources.ApplyResources(Me.txtNextCal, "txtNextCal")
        Me.txtNextCal.Name = "txtNextCal"
        '
        'lblcylinderPartNo
        '
        Me.lblcylinderPartNo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblcylinderPartNo, "lblcylinderPartNo")
        Me.lblcylinderPartNo.Name = "lblcylinderPartNo"
        '
        'txtcylinderPartNo
        '
        resources.ApplyResources(Me.txtcylinderPartNo, "txtcylinderPartNo")
        Me.txtcylinderPartNo.Name = "txtcylinderPartNo"
        '
        'lblValid
        '
        Me.lblValid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.lblValid, "lblValid")
        Me.lblValid.Name = "lblValid"
        '
        'txtValid
        '
        resources.ApplyResources(Me.txtValid, "txtValid")
        Me.txtValid.Name = "txtValid"
        '
        'chkConfirm
        '
        resources.ApplyResources(Me.chkConfirm, "chkConfirm")
        Me.chkConfirm.Name = "chkConfirm"
        Me.chkConfirm.UseVisualStyleBackColor = True
        '
        'lblExcuter
        '
        resources.ApplyResources(Me.lblExcuter, "lblExcuter")
        Me.lblExcuter.Name = "lblExcuter"
        '
        'txtExcuter
        '
        resources.ApplyResources(Me.txtExcuter, "txtExcuter")
        Me.txtExcuter.Name = "txtExcuter"
        '
        'lblissue
        '
        resources.ApplyResources(Me.lblissue, "lblissue")
        Me.lblissue.Name = "lblissue"
        '
        'lblcompanyNAME
        '
        resources.ApplyResources(Me.lblcompanyNAME, "lblcompanyNAME")
        Me.lblcompanyNAME.Name = "lblcompanyNAME"
        '
        'lblSignature
        '
        resources.ApplyResources(Me.lblSignature, "lblSignature")
        Me.lblSignature.Name = "lblSignature"
        '
        'txtcompanyNAME
        '
        resources.ApplyResources(Me.txtcompanyNAME, "txtcompanyNAME")
        Me.txtcompanyNAME.Name = "txtcompanyNAME"
        '
        'txtSignature
        '
        resources.ApplyResources(Me.txtSignature, "txtSignature")
        Me.txtSignature.Name = "txtSignature"
        '
        'pnlUpper
        '
        Me.pnlUpper.Controls.Add(Me.txtCalibratedDate_val)
        Me.pnlUpper.Controls.Add(Me.txtCertificateNumber)
        Me.pnlUpper.Controls.Add(Me.lblGasDetectorData)
        Me.pnlUpper.Controls.Add(Me.lblCertificateNumber)
        Me.pnlUpper.Controls.Add(Me.lblCalibratedDate)
        Me.pnlUpper.Controls.Add(Me.txtAddress)
        Me.pnlUpper.Controls.Add(Me.lblAddress)
        Me.pnlUpper.Controls.Add(Me.txtCustomerNAME)
        Me.pnlUpper.Controls.Add(Me.lblCustomerNAME)
        Me.pnlUpper.Controls.Add(Me.txtGas5_1st)
        Me.pnlUpper.Controls.Add(Me.txtGas4_1st)
        Me.pnlUpper.Controls.Add(Me.txtGas3_1st)
        Me.pnlUpper.Controls.Add(Me.txtGas5_2nd)
        Me.pnlUpper.Controls.Add(Me.txtGas4_2nd)
        Me.pnlUpper.Controls.Add(Me.txtGas3_2nd)
        Me.pnlUpper.Controls.Add(Me.txtGas2_2nd)
        Me.pnlUpper.Controls.Add(Me.txtGas2_1st)
        Me.pnlUpper.Controls.Add(Me.txtGas5_3rd)
        Me.pnlUpper.Controls.Add(Me.txtGas4_3rd)
        Me.pnlUpper.Controls.Add(Me.txtGas3_3rd)
        Me.pnlUpper.Controls.Add(Me.txtGas2_3rd)
        Me.pnlUpper.Controls.Add(Me.txtGas1_3rd)
        Me.pnlUpper.Controls.Add(Me.txtGas1_2nd)
        Me.pnlUpper.Controls.Add(Me.txtGas5alarm)
        Me.pnlUpper.Controls.Add(Me.txtGas4alarm)
        Me.pnlUpper.Controls.Add(Me.txtGas3alarm)
        Me.pnlUpper.Controls.Add(Me.txtGas2alarm)
        Me.pnlUpper.Controls.Add(Me.txtGas1alarm)
        Me.pnlUpper.Controls.Add(Me.txtGas1_1st)
        Me.pnlUpper.Controls.Add(Me.txt3rd)
        Me.pnlUpper.Controls.Add(Me.txt2nd)
        Me.pnlUpper.Controls.Add(Me.txt1st)
        Me.pnlUpper.Controls.Add(Me.txtUser)
        Me.pnlUpper.Controls.Add(Me.txtStation)
        Me.pnlUpper.Controls.Add(Me.txtModel)
        Me.pnlUpper.Controls.Add(Me.txtManufacturer)
        Me.pnlUpper.Controls.Add(Me.txtUser_val)
        Me.pnlUpper.Controls.Add(Me.txtStation_val)
        Me.pnlUpper.Controls.Add(Me.txtModel_val)
        Me.pnlUpper.Controls.Add(Me.txtManufacturer_val)
        Me.pnlUpper.Controls.Add(Me.txtSerial_val)
        Me.pnlUpper.Controls.Add(Me.txtSerial)
        Me.pnlUpper.Controls.Add(Me.txtGASalarm)
        Me.pnlUpper.Controls.Add(Me.txtAlarm)
        resources.ApplyResources(Me.pnlUpper, "pnlUpper")
        Me.pnlUpper.Name = "pnlUpper"
        '
        'txtCalibratedDate_val
        '
        resources.ApplyResources(Me.txtCalibratedDate_val, "txtCalibratedDate_val")
        Me.txtCalibratedDate_val.Name = "txtCalibratedDate_val"
        Me.txtCalibratedDate_val.ReadOnly = True
        Me.txtCalibratedDate_val.TabStop = False
        '
        'txtGas5_1st
        '
        resources.ApplyResources(Me.txtGas5_1st, "txtGas5_1st")
        Me.txtGas5_1st.Name = "txtGas5_1st"
        Me.txtGas5_1st.ReadOnly = True
        Me.txtGas5_1st.TabStop = False
        '
        'txtGas4_1st
        '
        resources.ApplyResources(Me.txtGas4_1st, "txtGas4_1st")
        Me.txtGas4_1st.Name = "txtGas4_1st"
        Me.txtGas4_1st.ReadOnly = True
        Me.txtGas4_1st.TabStop = False
        '
        'txtGas3_1st
        '
        resources.ApplyResources(Me.txtGas3_1st, "txtGas3_1st")
        Me.txtGas3_1st.Name = "txtGas3_1st"
        Me.txtGas3_1st.ReadOnly = True
        Me.txtGas3_1st.TabStop = False
        '
        'txtGas5_2nd
        '
        resources.ApplyResources(Me.txtGas5_2nd, "txtGas5_2nd")
        Me.txtGas5_2nd.Name = "txtGas5_2nd"
        Me.txtGas5_2nd.ReadOnly = True
        Me.txtGas5_2nd.TabStop = False
        '
        'txtGas4_2nd
        '
        resources.ApplyResources(Me.txtGas4_2nd, "txtGas4_2nd")
        Me.txtGas4_2nd.Name = "txtGas4_2nd"
        Me.txtGas4_2nd.ReadOnly = True
        Me.txtGas4_2nd.TabStop = False
        '
        'txtGas3_2nd
        '
        resources.ApplyResources(Me.txtGas3_2nd, "txtGas3_2nd")
        Me.txtGas3_2nd.Name = "txtGas3_2nd"
        Me.txtGas3_2nd.ReadOnly = True
        Me.txtGas3_2nd.TabStop = False
        '
        'txtGas2_2nd
        '
        resources.ApplyResources(Me.txtGas2_2nd, "txtGas2_2nd")
        Me.txtGas2_2nd.Name = "txtGas2_2nd"
        Me.txtGas2_2nd.ReadOnly = True
        Me.txtGas2_2nd.TabStop = False
        '
        'txtGas2_1st
        '
        resources.ApplyResources(Me.txtGas2_1st, "txtGas2_1st")
        Me.txtGas2_1st.Name = "txtGas2_1st"
        Me.txtGas2_1st.ReadOnly = True
        Me.txtGas2_1st.TabStop = False
        '
        'txtGas5_3rd
        '
        resources.ApplyResources(Me.txtGas5_3rd, "txtGas5_3rd")
        Me.txtGas5_3rd.Name = "txtGas5_3rd"
        Me.txtGas5_3rd.ReadOnly = True
        Me.txtGas5_3rd.TabStop = False
        '
        'txtGas4_3rd
        '
        resources.ApplyResources(Me.txtGas4_3rd, "txtGas4_3rd")
        Me.txtGas4_3rd.Name = "txtGas4_3rd"
        Me.txtGas4_3rd.ReadOnly = True
        Me.txtGas4_3rd.TabStop = False
        '
        'txtGas3_3rd
        '
        resources.ApplyResources(Me.txtGas3_3rd, "txtGas3_3rd")
        Me.txtGas3_3rd.Name = "txtGas3_3rd"
        Me.txtGas3_3rd.ReadOnly = True
        Me.txtGas3_3rd.TabStop = False
        '
        'txtGas2_3rd
        '
        resources.ApplyResources(Me.txtGas2_3rd, "txtGas2_3rd")
        Me.txtGas2_3rd.Name = "txtGas2_3rd"
        Me.txtGas2_3rd.ReadOnly = True
        Me.txtGas2_3rd.TabStop = False
        '
        'txtGas1_3rd
        '
        resources.ApplyResources(Me.txtGas1_3rd, "txtGas1_3rd")
        Me.txtGas1_3rd.Name = "txtGas1_3rd"
        Me.txtGas1_3rd.ReadOnly = True
        Me.txtGas1_3rd.TabStop = False
        '
        'txtGas1_2nd
        '
        resources.ApplyResources(Me.txtGas1_2nd, "txtGas1_2nd")
        Me.txtGas1_2nd.Name = "txtGas1_2nd"
        Me.txtGas1_2nd.ReadOnly = True
        Me.txtGas1_2nd.TabStop = False
        '
        'txtGas5alarm
        '
        resources.ApplyResources(Me.txtGas5alarm, "txtGas5alarm")
        Me.txtGas5alarm.Name = "txtGas5alarm"
        Me.txtGas5alarm.ReadOnly = True
        Me.txtGas5alarm.TabStop = False
        '
        'txtGas4alarm
        '
        resources.ApplyResources(Me.txtGas4alarm, "txtGas4alarm")
        Me.txtGas4alarm.Name = "txtGas4alarm"
        Me.txtGas4alarm.ReadOnly = True
        Me.txtGas4alarm.TabStop = False
        '
        'txtGas3alarm
        '
        resources.ApplyResources(Me.txtGas3alarm, "txtGas3alarm")
        Me.txtGas3alarm.Name = "txtGas3alarm"
        Me.txtGas3alarm.ReadOnly = True
        Me.txtGas3alarm.TabStop = False
        '
        'txtGas2alarm
        '
        resources.ApplyResources(Me.txtGas2alarm, "txtGas2alarm")
        Me.txtGas2alarm.Name = "txtGas2alarm"
        Me.txtGas2alarm.ReadOnly = True
        Me.txtGas2alarm.TabStop = False
        '
        'txtGas1alarm
        '
        resources.ApplyResources(Me.txtGas1alarm, "txtGas1alarm")
        Me.txtGas1alarm.Name = "txtGas1alarm"
        Me.txtGas1alarm.ReadOnly = True
        Me.txtGas1alarm.TabStop = False
        '
        'txtGas1_1st
        '
        resources.ApplyResources(Me.txtGas1_1st, "txtGas1_1st")
        Me.txtGas1_1st.Name = "txtGas1_1st"
        Me.txtGas1_1st.ReadOnly = True
        Me.txtGas1_1st.TabStop = False
        '
        'txt3rd
        '
        resources.ApplyResources(Me.txt3rd, "txt3rd")
        Me.txt3rd.Name = "txt3rd"
        Me.txt3rd.ReadOnly = True
        Me.txt3rd.TabStop = False
        '
        'txt2nd
        '
        resources.ApplyResources(Me.txt2nd, "txt2nd")
        Me.txt2nd.Name = "txt2nd"
        Me.txt2nd.ReadOnly = True
        Me.txt2nd.TabStop = False
        '
        'txt1st
        '
        resources.ApplyResources(Me.txt1st, "txt1st")
        Me.txt1st.Name = "txt1st"
        Me.txt1st.ReadOnly = True
        Me.txt1st.TabStop = False
        '
        'txtUser
        '
        resources.ApplyResources(Me.txtUser, "txtUser")
        Me.txtUser.Name = "txtUser"
        Me.txtUser.ReadOnly = True
        Me.txtUser.TabStop = False
        '
        'txtStation
        '
        resources.ApplyResources(Me.txtStation, "txtStation")
        Me.txtStation.Name = "txtStation"
        Me.txtStation.ReadOnly = True
        Me.txtStation.TabStop = False
        '
        'txtModel
        '
        resources.ApplyResources(Me.txtModel, "txtModel")
        Me.txtModel.Name = "txtModel"
        Me.txtModel.ReadOnly = True
        Me.txtModel.TabStop = False
        '
        'txtManufacturer
        '
        resources.ApplyResources(Me.txtManufacturer, "txtManufacturer")
        Me.txtManufacturer.Name = "txtManufacturer"
        Me.txtManufacturer.ReadOnly = True
        Me.txtManufacturer.TabStop = False
        '
        'txtUser_val
        '
        resources.ApplyResources(Me.txtUser_val, "txtUser_val")
        Me.txtUser_val.Name = "txtUser_val"
        Me.txtUser_val.ReadOnly = True
        Me.txtUser_val.TabStop = False
        '
        'txtStation_val
        '
        resources.ApplyResources(Me.txtStation_val, "txtStation_val")
        Me.txtStation_val.Name = "txtStation_val"
        Me.txtStation_val.ReadOnly = True
        Me.txtStation_val.TabStop = False
        '
        'txtModel_val
        '
        resources.ApplyResources(Me.txtModel_val, "txtModel_val")
        Me.txtModel_val.Name = "txtModel_val"
        Me.txtModel_val.ReadOnly = True
        Me.txtModel_val.TabStop = False
        '
        'txtManufacturer_val
        '
        resources.ApplyResources(Me.txtManufacturer_val, "txtManufacturer_val")
        Me.txtManufacturer_val.Name = "txtManufacturer_val"
        Me.txtManufacturer_val.ReadOnly = True
        Me.txtManufacturer_val.TabStop = False
        '
        'txtSerial_val
        '
        resources.ApplyResources(Me.txtSerial_val, "txtSerial_val")
        Me.txtSerial_val.Name = "txtSerial_val"
        Me.txtSerial_val.ReadOnly = True
        Me.txtSerial_val.TabStop = False
        '
        'txtSerial
        '
        resources.ApplyResources(Me.txtSerial, "txtSerial")
        Me.txtSerial.Name = "txtSerial"
        Me.txtSerial.ReadOnly = True
        Me.txtSerial.TabStop = False
        '
        'txtGASalarm
        '
        resources.ApplyResources(Me.txtGASalarm, "txtGASalarm")
        Me.txtGASalarm.Name = "txtGASalarm"
        Me.txtGASalarm.ReadOnly = True
        Me.txtGASalarm.TabStop = False
        '
        'txtAlarm
        '
        resources.ApplyResources(Me.txtAlarm, "txtAlarm")
        Me.txtAlarm.Name = "txtAlarm"
        Me.txtAlarm.ReadOnly = True
        Me.txtAlarm.TabStop = False
        '
        'pnlLower
        '
        Me.pnlLower.Controls.Add(Me.txtspan_result)
        Me.pnlLower.Controls.Add(Me.txtAfter)
        Me.pnlLower.Controls.Add(Me.txtBefore)
        Me.pnlLower.Controls.Add(Me.txtCons)
        Me.pnlLower.Controls.Add(Me.txtRange)
        Me.pnlLower.Controls.Add(Me.txtGas5)
        Me.pnlLower.Controls.Add(Me.txtGas4)
        Me.pnlLower.Controls.Add(Me.txtGas3)
        Me.pnlLower.Controls.Add(Me.txtGas2)
        Me.pnlLower.Controls.Add(Me.txtGas5Range)
        Me.pnlLower.Controls.Add(Me.txtGas4Range)
        Me.pnlLower.Controls.Add(Me.txtGas3Range)
        Me.pnlLower.Controls.Add(Me.txtGas2Range)
        Me.pnlLower.Controls.Add(Me.txtGas5Cons)
        Me.pnlLower.Controls.Add(Me.txtGas4Cons)
        Me.pnlLower.Controls.Add(Me.txtGas3Cons)
        Me.pnlLower.Controls.Add(Me.txtGas2Cons)
        Me.pnlLower.Controls.Add(Me.txtGas5Before)
        Me.pnlLower.Controls.Add(Me.txtGas4Before)
        Me.pnlLower.Controls.Add(Me.txtGas3Before)
        Me.pnlLower.Controls.Add(Me.txtGas2Before)
        Me.pnlLower.Controls.Add(Me.txtGas5After)
        Me.pnlLower.Controls.Add(Me.txtGas4After)
        Me.pnlLower.Controls.Add(Me.txtGas3After)
        Me.pnlLower.Controls.Add(Me.txtGas2After)
        Me.pnlLower.Controls.Add(Me.txtGas5span_result)
        Me.pnlLower.Controls.Add(Me.txtGas4span_result)
        Me.pnlLower.Controls.Add(Me.txtGas3span_result)
        Me.pnlLower.Controls.Add(Me.txtGas2span_result)
        Me.pnlLower.Controls.Add(Me.txtGas1span_result)
        Me.pnlLower.Controls.Add(Me.txtGas1After)
        Me.pnlLower.Controls.Add(Me.txtGas1Before)
        Me.pnlLower.Controls.Add(Me.txtGas1Cons)
        Me.pnlLower.Controls.Add(Me.txtGas1Range)
        Me.pnlLower.Controls.Add(Me.txtGas5Zero)
        Me.pnlLower.Controls.Add(Me.txtGas4Zero)
        Me.pnlLower.Controls.Add(Me.txtGas3Zero)
        Me.pnlLower.Controls.Add(Me.txtGas2Zero)
        Me.pnlLower.Controls.Add(Me.txtGas5Zero_apply)
        Me.pnlLower.Controls.Add(Me.txtGas4Zero_apply)
        Me.pnlLower.Controls.Add(Me.txtGas3Zero_apply)
        Me.pnlLower.Controls.Add(Me.txtGas2Zero_apply)
        Me.pnlLower.Controls.Add(Me.txtGas5Zero_before)
        Me.pnlLower.Controls.Add(Me.txtGas4Zero_before)
        Me.pnlLower.Controls.Add(Me.txtGas3Zero_before)
        Me.pnlLower.Controls.Add(Me.txtGas2Zero_before)
        Me.pnlLower.Controls.Add(Me.txtGas5Zero_after)
        Me.pnlLower.Controls.Add(Me.txtGas4Zero_after)
        Me.pnlLower.Controls.Add(Me.txtGas3Zero_after)
        Me.pnlLower.Controls.Add(Me.txtGas2Zero_after)
        Me.pnlLower.Controls.Add(Me.txtGas5Zero_result)
        Me.pnlLower.Controls.Add(Me.txtGas4Zero_result)
        Me.pnlLower.Controls.Add(Me.txtGas3Zero_result)
        Me.pnlLower.Controls.Add(Me.txtGas2Zero_result)
        Me.pnlLower.Controls.Add(Me.txtGas1Zero_result)
        Me.pnlLower.Controls.Add(Me.txtGas1Zero_after)
        Me.pnlLower.Controls.Add(Me.txtGas1Zero_before)
        Me.pnlLower.Controls.Add(Me.txtGas1Zero_apply)
        Me.pnlLower.Controls.Add(Me.txtGas1Zero)
        Me.pnlLower.Controls.Add(Me.txtGas1)
        Me.pnlLower.Controls.Add(Me.txtzero_result)
        Me.pnlLower.Controls.Add(Me.txtzero_after)
        Me.pnlLower.Controls.Add(Me.txtzero_before)
        Me.pnlLower.Controls.Add(Me.txtzero_apply)
        Me.pnlLower.Controls.Add(Me.txtOverallResult_val)
        Me.pnlLower.Controls.Add(Me.txtGASzero)
        Me.pnlLower.Controls.Add(Me.txtGas)
        Me.pnlLower.Controls.Add(Me.txtbuzzer_val)
        Me.pnlLower.Controls.Add(Me.txtLump_val)
        Me.pnlLower.Controls.Add(Me.btnCylinder)
        Me.pnlLower.Controls.Add(Me.lblOverallResult)
        Me.pnlLower.Controls.Add(Me.lblZero)
        Me.pnlLower.Controls.Add(Me.lblResult)
        Me.pnlLower.Controls.Add(Me.txtValid)
        Me.pnlLower.Controls.Add(Me.lblValid)
        Me.pnlLower.Controls.Add(Me.txtcylinderPartNo)
        Me.pnlLower.Controls.Add(Me.lblcylinderPartNo)
        Me.pnlLower.Controls.Add(Me.txtNextCal)
        Me.pnlLower.Controls.Add(Me.lblNextCal)
        Me.pnlLower.Controls.Add(Me.txtReplaceParts)
        Me.pnlLower.Controls.Add(Me.lblReplaceParts)
        Me.pnlLower.Controls.Add(Me.txtOBSERV)
        Me.pnlLower.Controls.Add(Me.lblObserv)
        Me.pnlLower.Controls.Add(Me.lblbuzzer)
        Me.pnlLower.Controls.Add(Me.lblLump)
        Me.pnlLower.Controls.Add(Me.txtENV)
        Me.pnlLower.Controls.Add(Me.lblENV)
        resources.ApplyResources(Me.pnlLower, "pnlLower")
        Me.pnlLower.Name = "pnlLower"
        '
        'txtspan_result
        '
        resources.ApplyResources(Me.txtspan_result, "txtspan_result")
        Me.txtspan_result.Name = "txtspan_result"
        Me.txtspan_result.ReadOnly = True
        Me.txtspan_result.TabStop = False
        '
        'txtAfter
        '
        resources.ApplyResources(Me.txtAfter, "txtAfter")
        Me.txtAfter.Name = "txtAfter"
        Me.txtAfter.ReadOnly = True
        Me.txtAfter.TabStop = False
        '
        'txtBefore
        '
        resources.ApplyResources(Me.txtBefore, "txtBefore")
        Me.txtBefore.Name = "txtBefore"
        Me.txtBefore.ReadOnly = True
        Me.txtBefore.TabStop = False
        '
        'txtCons
        '
        resources.ApplyResources(Me.txtCons, "txtCons")
        Me.txtCons.Name = "txtCons"
        Me.txtCons.ReadOnly = True
        Me.txtCons.TabStop = False
        '
        'txtRange
        '
        resources.ApplyResources(Me.txtRange, "txtRange")
        Me.txtRange.Name = "txtRange"
        Me.txtRange.ReadOnly = True
        Me.txtRange.TabStop = False
        '
        'txtGas5
        '
        resources.ApplyResources(Me.txtGas5, "txtGas5")
        Me.txtGas5.Name = "txtGas5"
        Me.txtGas5.ReadOnly = True
        Me.txtGas5.TabStop = False
        '
        'txtGas4
        '
        resources.ApplyResources(Me.txtGas4, "txtGas4")
        Me.txtGas4.Name = "txtGas4"
        Me.txtGas4.ReadOnly = True
        Me.txtGas4.TabStop = False
        '
        'txtGas3
        '
        resources.ApplyResources(Me.txtGas3, "txtGas3")
        Me.txtGas3.Name = "txtGas3"
        Me.txtGas3.ReadOnly = True
        Me.txtGas3.TabStop = False
        '
        'txtGas2
        '
        resources.ApplyResources(Me.txtGas2, "txtGas2")
        Me.txtGas2.Name = "txtGas2"
        Me.txtGas2.ReadOnly = True
        Me.txtGas2.TabStop = False
        '
        'txtGas5Range
        '
        resources.ApplyResources(Me.txtGas5Range, "txtGas5Range")
        Me.txtGas5Range.Name = "txtGas5Range"
        Me.txtGas5Range.ReadOnly = True
        Me.txtGas5Range.TabStop = False
        '
        'txtGas4Range
        '
        resources.ApplyResources(Me.txtGas4Range, "txtGas4Range")
        Me.txtGas4Range.Name = "txtGas4Range"
        Me.txtGas4Range.ReadOnly = True
        Me.txtGas4Range.TabStop = False
        '
        'txtGas3Range
        '
        resources.ApplyResources(Me.txtGas3Range, "txtGas3Range")
        Me.txtGas3Range.Name = "txtGas3Range"
        Me.txtGas3Range.ReadOnly = True
        Me.txtGas3Range.TabStop = False
        '
        'txtGas2Range
        '
        resources.ApplyResources(Me.txtGas2Range, "txtGas2Range")
        Me.txtGas2Range.Name = "txtGas2Range"
        Me.txtGas2Range.ReadOnly = True
        Me.txtGas2Range.TabStop = False
        '
        'txtGas5Cons
        '
        resources.ApplyResources(Me.txtGas5Cons, "txtGas5Cons")
        Me.txtGas5Cons.Name = "txtGas5Cons"
        Me.txtGas5Cons.ReadOnly = True
        Me.txtGas5Cons.TabStop = False
        '
        'txtGas4Cons
        '
        resources.ApplyResources(Me.txtGas4Cons, "txtGas4Cons")
        Me.txtGas4Cons.Name = "txtGas4Cons"
        Me.txtGas4Cons.ReadOnly = True
        Me.txtGas4Cons.TabStop = False
        '
        'txtGas3Cons
        '
        resources.ApplyResources(Me.txtGas3Cons, "txtGas3Cons")
        Me.txtGas3Cons.Name = "txtGas3Cons"
        Me.txtGas3Cons.ReadOnly = True
        Me.txtGas3Cons.TabStop = False
        '
        'txtGas2Cons
        '
        resources.ApplyResources(Me.txtGas2Cons, "txtGas2Cons")
        Me.txtGas2Cons.Name = "txtGas2Cons"
        Me.txtGas2Cons.ReadOnly = True
        Me.txtGas2Cons.TabStop = False
        '
        'txtGas5Before
        '
        resources.ApplyResources(Me.txtGas5Before, "txtGas5Before")
        Me.txtGas5Before.Name = "txtGas5Before"
        Me.txtGas5Before.ReadOnly = True
        Me.txtGas5Before.TabStop = False
        '
        'txtGas4Before
        '
        resources.ApplyResources(Me.txtGas4Before, "txtGas4Before")
        Me.txtGas4Before.Name = "txtGas4Before"
        Me.txtGas4Before.ReadOnly = True
        Me.txtGas4Before.TabStop = False
        '
        'txtGas3Before
        '
        resources.ApplyResources(Me.txtGas3Before, "txtGas3Before")
        Me.txtGas3Before.Name = "txtGas3Before"
        Me.txtGas3Before.ReadOnly = True
        Me.txtGas3Before.TabStop = False
        '
        'txtGas2Before
        '
        resources.ApplyResources(Me.txtGas2Before, "txtGas2Before")
        Me.txtGas2Before.Name = "txtGas2Before"
        Me.txtGas2Before.ReadOnly = True
        Me.txtGas2Before.TabStop = False
        '
        'txtGas5After
        '
        resources.ApplyResources(Me.txtGas5After, "txtGas5After")
        Me.txtGas5After.Name = "txtGas5After"
        Me.txtGas5After.ReadOnly = True
        Me.txtGas5After.TabStop = False
        '
        'txtGas4After
        '
        resources.ApplyResources(Me.txtGas4After, "txtGas4After")
        Me.txtGas4After.Name = "txtGas4After"
        Me.txtGas4After.ReadOnly = True
        Me.txtGas4After.TabStop = False
        '
        'txtGas3After
        '
        resources.ApplyResources(Me.txtGas3After, "txtGas3After")
        Me.txtGas3After.Name = "txtGas3After"
        Me.txtGas3After.ReadOnly = True
        Me.txtGas3After.TabStop = False
        '
        'txtGas2After
        '
        resources.ApplyResources(Me.txtGas2After, "txtGas2After")
        Me.txtGas2After.Name = "txtGas2After"
        Me.txtGas2After.ReadOnly = True
        Me.txtGas2After.TabStop = False
        '
        'txtGas5span_result
        '
        resources.ApplyResources(Me.txtGas5span_result, "txtGas5span_result")
        Me.txtGas5span_result.Name = "txtGas5span_result"
        Me.txtGas5span_result.ReadOnly = True
        Me.txtGas5span_result.TabStop = False
        '
        'txtGas4span_result
        '
        resources.ApplyResources(Me.txtGas4span_result, "txtGas4span_result")
        Me.txtGas4span_result.Name = "txtGas4span_result"
        Me.txtGas4span_result.ReadOnly = True
        Me.txtGas4span_result.TabStop = False
        '
        'txtGas3span_result
        '
        resources.ApplyResources(Me.txtGas3span_result, "txtGas3span_result")
        Me.txtGas3span_result.Name = "txtGas3span_result"
        Me.txtGas3span_result.ReadOnly = True
        Me.txtGas3span_result.TabStop = False
        '
        'txtGas2span_result
        '
        resources.ApplyResources(Me.txtGas2span_result, "txtGas2span_result")
        Me.txtGas2span_result.Name = "txtGas2span_result"
        Me.txtGas2span_result.ReadOnly = True
        Me.txtGas2span_result.TabStop = False
        '
        'txtGas1span_result
        '
        resources.ApplyResources(Me.txtGas1span_result, "txtGas1span_result")
        Me.txtGas1span_result.Name = "txtGas1span_result"
        Me.txtGas1span_result.ReadOnly = True
        Me.txtGas1span_result.TabStop = False
        '
        'txtGas1After
        '
        resources.ApplyResources(Me.txtGas1After, "txtGas1After")
        Me.txtGas1After.Name = "txtGas1After"
        Me.txtGas1After.ReadOnly = True
        Me.txtGas1After.TabStop = False
        '
        'txtGas1Before
        '
        resources.ApplyResources(Me.txtGas1Before, "txtGas1Before")
        Me.txtGas1Before.Name = "txtGas1Before"
        Me.txtGas1Before.ReadOnly = True
        Me.txtGas1Before.TabStop = False
        '
        'txtGas1Cons
        '
        resources.ApplyResources(Me.txtGas1Cons, "txtGas1Cons")
        Me.txtGas1Cons.Name = "txtGas1Cons"
        Me.txtGas1Cons.ReadOnly = True
        Me.txtGas1Cons.TabStop = False
        '
        'txtGas1Range
        '
        resources.ApplyResources(Me.txtGas1Range, "txtGas1Range")
        Me.txtGas1Range.Name = "txtGas1Range"
        Me.txtGas1Range.ReadOnly = True
        Me.txtGas1Range.TabStop = False
        '
        'txtGas5Zero
        '
        resources.ApplyResources(Me.txtGas5Zero, "txtGas5Zero")
        Me.txtGas5Zero.Name = "txtGas5Zero"
        Me.txtGas5Zero.ReadOnly = True
        Me.txtGas5Zero.TabStop = False
        '
        'txtGas4Zero
        '
        resources.ApplyResources(Me.txtGas4Zero, "txtGas4Zero")
        Me.txtGas4Zero.Name = "txtGas4Zero"
        Me.txtGas4Zero.ReadOnly = True
        Me.txtGas4Zero.TabStop = False
        '
        'txtGas3Zero
        '
        resources.ApplyResources(Me.txtGas3Zero, "txtGas3Zero")
        Me.txtGas3Zero.Name = "txtGas3Zero"
        Me.txtGas3Zero.ReadOnly = True
        Me.txtGas3Zero.TabStop = False
        '
        'txtGas2Zero
        '
        resources.ApplyResources(Me.txtGas2Zero, "txtGas2Zero")
        Me.txtGas2Zero.Name = "txtGas2Zero"
        Me.txtGas2Zero.ReadOnly = True
        Me.txtGas2Zero.TabStop = False
        '
        'txtGas5Zero_apply
        '
        resources.ApplyResources(Me.txtGas5Zero_apply, "txtGas5Zero_apply")
        Me.txtGas5Zero_apply.Name = "txtGas5Zero_apply"
        Me.txtGas5Zero_apply.ReadOnly = True
        Me.txtGas5Zero_apply.TabStop = False
        '
        'txtGas4Zero_apply
        '
        resources.ApplyResources(Me.txtGas4Zero_apply, "txtGas4Zero_apply")
        Me.txtGas4Zero_apply.Name = "txtGas4Zero_apply"
        Me.txtGas4Zero_apply.ReadOnly = True
        Me.txtGas4Zero_apply.TabStop = False
        '
        'txtGas3Zero_apply
        '
        resources.ApplyResources(Me.txtGas3Zero_apply, "txtGas3Zero_apply")
        Me.txtGas3Zero_apply.Name = "txtGas3Zero_apply"
        Me.txtGas3Zero_apply.ReadOnly = True
        Me.txtGas3Zero_apply.TabStop = False
        '
        'txtGas2Zero_apply
        '
        resources.ApplyResources(Me.txtGas2Zero_apply, "txtGas2Zero_apply")
        Me.txtGas2Zero_apply.Name = "txtGas2Zero_apply"
        Me.txtGas2Zero_apply.ReadOnly = True
        Me.txtGas2Zero_apply.TabStop = False
        '
        'txtGas5Zero_before
        '
        resources.ApplyResources(Me.txtGas5Zero_before, "txtGas5Zero_before")
        Me.txtGas5Zero_before.Name = "txtGas5Zero_before"
        Me.txtGas5Zero_before.ReadOnly = True
        Me.txtGas5Zero_before.TabStop = False
        '
        'txtGas4Zero_before
        '
        resources.ApplyResources(Me.txtGas4Zero_before, "txtGas4Zero_before")
        Me.txtGas4Zero_before.Name = "txtGas4Zero_before"
        Me.txtGas4Zero_before.ReadOnly = True
        Me.txtGas4Zero_before.TabStop = False
        '
        'txtGas3Zero_before
        '
        resources.ApplyResources(Me.txtGas3Zero_before, "txtGas3Zero_before")
        Me.txtGas3Zero_before.Name = "txtGas3Zero_before"
        Me.txtGas3Zero_before.ReadOnly = True
        Me.txtGas3Zero_before.TabStop = False
        '
        'txtGas2Zero_before
        '
        resources.ApplyResources(Me.txtGas2Zero_before, "txtGas2Zero_before")
        Me.txtGas2Zero_before.Name = "txtGas2Zero_before"
        Me.txtGas2Zero_before.ReadOnly = True
        Me.txtGas2Zero_before.TabStop = False
        '
        'txtGas5Zero_after
        '
        resources.ApplyResources(Me.txtGas5Zero_after, "txtGas5Zero_after")
        Me.txtGas5Zero_after.Name = "txtGas5Zero_after"
        Me.txtGas5Zero_after.ReadOnly = True
        Me.txtGas5Zero_after.TabStop = False
        '
        'txtGas4Zero_after
        '
        resources.ApplyResources(Me.txtGas4Zero_after, "txtGas4Zero_after")
        Me.txtGas4Zero_after.Name = "txtGas4Zero_after"
        Me.txtGas4Zero_after.ReadOnly = True
        Me.txtGas4Zero_after.TabStop = False
        '
        'txtGas3Zero_after
        '
        resources.ApplyResources(Me.txtGas3Zero_after, "txtGas3Zero_after")
        Me.txtGas3Zero_after.Name = "txtGas3Zero_after"
        Me.txtGas3Zero_after.ReadOnly = True
        Me.txtGas3Zero_after.TabStop = False
        '
        'txtGas2Zero_after
        '
        resources.ApplyResources(Me.txtGas2Zero_after, "txtGas2Zero_after")
        Me.txtGas2Zero_after.Name = "txtGas2Zero_after"
        Me.txtGas2Zero_after.ReadOnly = True
        Me.txtGas2Zero_after.TabStop = False
        '
        'txtGas5Zero_result
        '
        resources.ApplyResources(Me.txtGas5Zero_result, "txtGas5Zero_result")
        Me.txtGas5Zero_result.Name = "txtGas5Zero_result"
        Me.txtGas5Zero_result.ReadOnly = True
        Me.txtGas5Zero_result.TabStop = False
        '
        'txtGas4Zero_result
        '
        resources.ApplyResources(Me.txtGas4Zero_result, "txtGas4Zero_result")
        Me.txtGas4Zero_result.Name = "txtGas4Zero_result"
        Me.txtGas4Zero_result.ReadOnly = True
        Me.txtGas4Zero_result.TabStop = False
        '
        'txtGas3Zero_result
        '
        resources.ApplyResources(Me.txtGas3Zero_result, "txtGas3Zero_result")
        Me.txtGas3Zero_result.Name = "txtGas3Zero_result"
        Me.txtGas3Zero_result.ReadOnly = True
        Me.txtGas3Zero_result.TabStop = False
        '
        'txtGas2Zero_result
        '
        resources.ApplyResources(Me.txtGas2Zero_result, "txtGas2Zero_result")
        Me.txtGas2Zero_result.Name = "txtGas2Zero_result"
        Me.txtGas2Zero_result.ReadOnly = True
        Me.txtGas2Zero_result.TabStop = False
        '
        'txtGas1Zero_result
        '
        resources.ApplyResources(Me.txtGas1Zero_result, "txtGas1Zero_result")
        Me.txtGas1Zero_result.Name = "txtGas1Zero_result"
        Me.txtGas1Zero_result.ReadOnly = True
        Me.txtGas1Zero_result.TabStop = False
        '
        'txtGas1Zero_after
        '
        resources.ApplyResources(Me.txtGas1Zero_after, "txtGas1Zero_after")
        Me.txtGas1Zero_after.Name = "txtGas1Zero_after"
        Me.txtGas1Zero_after.ReadOnly = True
        Me.txtGas1Zero_after.TabStop = False
        '
        'txtGas1Zero_before
        '
        resources.ApplyResources(Me.txtGas1Zero_before, "txtGas1Zero_before")
        Me.txtGas1Zero_before.Name = "txtGas1Zero_before"
        Me.txtGas1Zero_before.ReadOnly = True
        Me.txtGas1Zero_before.TabStop = False
        '
        'txtGas1Zero_apply
        '
        resources.ApplyResources(Me.txtGas1Zero_apply, "txtGas1Zero_apply")
        Me.txtGas1Zero_apply.Name = "txtGas1Zero_apply"
        Me.txtGas1Zero_apply.ReadOnly = True
        Me.txtGas1Zero_apply.TabStop = False
        '
        'txtGas1Zero
        '
        resources.ApplyResources(Me.txtGas1Zero, "txtGas1Zero")
        Me.txtGas1Zero.Name = "txtGas1Zero"
        Me.txtGas1Zero.ReadOnly = True
        Me.txtGas1Zero.TabStop = False
        '
        'txtGas1
        '
        resources.ApplyResources(Me.txtGas1, "txtGas1")
        Me.txtGas1.Name = "txtGas1"
        Me.txtGas1.ReadOnly = True
        Me.txtGas1.TabStop = False
        '
        'txtzero_result
        '
        resources.ApplyResources(Me.txtzero_result, "txtzero_result")
        Me.txtzero_result.Name = "txtzero_result"
        Me.txtzero_result.ReadOnly = True
        Me.txtzero_result.TabStop = False
        '
        'txtzero_after
        '
        resources.ApplyResources(Me.txtzero_after, "txtzero_after")
        Me.txtzero_after.Name = "txtzero_after"
        Me.txtzero_after.ReadOnly = True
        Me.txtzero_after.TabStop = False
        '
        'txtzero_before
        '
        resources.ApplyResources(Me.txtzero_before, "txtzero_before")
        Me.txtzero_before.Name = "txtzero_before"
        Me.txtzero_before.ReadOnly = True
        Me.txtzero_before.TabStop = False
        '
        'txtzero_apply
        '
        resources.ApplyResources(Me.txtzero_apply, "txtzero_apply")
        Me.txtzero_apply.Name = "txtzero_apply"
        Me.txtzero_apply.ReadOnly = True
        Me.txtzero_apply.TabStop = False
        '
        'txtOverallResult_val
        '
        resources.ApplyResources(Me.txtOverallResult_val, "txtOverallResult_val")
        Me.txtOverallResult_val.Name = "txtOverallResult_val"
        Me.txtOverallResult_val.ReadOnly = True
        Me.txtOverallResult_val.TabStop = False
        '
        'txtGASzero
        '
        resources.ApplyResources(Me.txtGASzero, "txtGASzero")
        Me.txtGASzero.Name = "txtGASzero"
        Me.txtGASzero.ReadOnly = True
        Me.txtGASzero.TabStop = False
        '
        'txtGas
        '
        resources.ApplyResources(Me.txtGas, "txtGas")
        Me.txtGas.Name = "txtGas"
        Me.txtGas.ReadOnly = True
        Me.txtGas.TabStop = False
        '
        'txtbuzzer_val
        '
        resources.ApplyResources(Me.txtbuzzer_val, "txtbuzzer_val")
        Me.txtbuzzer_val.Name = "txtbuzzer_val"
        Me.txtbuzzer_val.ReadOnly = True
        Me.txtbuzzer_val.TabStop = False
        '
        'txtLump_val
        '
        resources.ApplyResources(Me.txtLump_val, "txtLump_val")
        Me.txtLump_val.Name = "txtLump_val"
        Me.txtLump_val.ReadOnly = True
        Me.txtLump_val.TabStop = False
        '
        'btnCylinder
        '
        resources.ApplyResources(Me.btnCylinder, "btnCylinder")
        Me.btnCylinder.Name = "btnCylinder"
        Me.btnCylinder.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel1
        '
        resources.ApplyResources(Me.FlowLayoutPanel1, "FlowLayoutPanel1")
        Me.FlowLayoutPanel1.Controls.Add(Me.pnlUpper)
        Me.FlowLayoutPanel1.Controls.Add(Me.pnlLower)
        Me.FlowLayoutPanel1.Controls.Add(Me.pnlConfirm)
        Me.FlowLayoutPanel1.Controls.Add(Me.Panel1)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        '
        'pnlConfirm
        '
        Me.pnlConfirm.Controls.Add(Me.txtConfirm)
        Me.pnlConfirm.Controls.Add(Me.chkConfirm)
        resources.ApplyResources(Me.pnlConfirm, "pnlConfirm")
        Me.pnlConfirm.Name = "pnlConfirm"
        '
        'txtConfirm
        '
        Me.txtConfirm.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtConfirm, "txtConfirm")
        Me.txtConfirm.Name = "txtConfirm"
        Me.txtConfirm.ReadOnly = True
        Me.txtConfirm.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtissue_val)
        Me.Panel1.Controls.Add(Me.txtcompanyNAME)
        Me.Panel1.Controls.Add(Me.txtSignature)
        Me.Panel1.Controls.Add(Me.txtExcuter)
        Me.Panel1.Controls.Add(Me.lblcompanyNAME)
        Me.Panel1.Controls.Add(Me.lblExcuter)
        Me.Panel1.Controls.Add(Me.lblSignature)
        Me.Panel1.Controls.Add(Me.lblissue)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'txtissue_val
        '
        resources.ApplyResources(Me.txtissue_val, "txtissue_val")
        Me.txtissue_val.Name = "txtissue_val"
        Me.txtissue_val.ReadOnly = True
        Me.txtissue_val.TabStop = False
        '
        'pnlBase
        '
        resources.ApplyResources(Me.pnlBase, "pnlBase")
        Me.pnlBase.Controls.Add(Me.FlowLayoutPanel1)
        Me.pnlBase.Name = "pnlBase"
        '
        'frmCertificate
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.pnlBase)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCertificate"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.pnlUpper.ResumeLayout(False)
        Me.pnlUpper.PerformLayout()
        Me.pnlLower.ResumeLayout(False)
        Me.pnlLower.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.pnlConfirm.ResumeLayout(False)
        Me.pnlConfirm.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlBase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
