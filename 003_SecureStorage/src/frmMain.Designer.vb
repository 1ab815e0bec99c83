Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbUsbPort = New System.Windows.Forms.ComboBox
        Me.cmbInfraredPort = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.tabControl = New System.Windows.Forms.TabControl
        Me.tabHistoryInfo = New System.Windows.Forms.TabPage
        Me.pnlDoorNo_HI = New System.Windows.Forms.Panel
        Me.rbtnDoorNo0_HI = New System.Windows.Forms.RadioButton
        Me.rbtnDoorNo1_HI = New System.Windows.Forms.RadioButton
        Me.pnlUserName_HI = New System.Windows.Forms.Panel
        Me.rbtnUserName0_HI = New System.Windows.Forms.RadioButton
        Me.rbtnUserName1_HI = New System.Windows.Forms.RadioButton
        Me.pnlIDm_HI = New System.Windows.Forms.Panel
        Me.rbtnIdm0_HI = New System.Windows.Forms.RadioButton
        Me.rbtnIdm1_HI = New System.Windows.Forms.RadioButton
        Me.btnClear_HI = New System.Windows.Forms.Button
        Me.btnSearch_HI = New System.Windows.Forms.Button
        Me.btnGetHistFromCard_HI = New System.Windows.Forms.Button
        Me.btnOutputExcel_HI = New System.Windows.Forms.Button
        Me.btnGetHistFromLocker_HI = New System.Windows.Forms.Button
        Me.pnlOption_HI = New System.Windows.Forms.Panel
        Me.pnlRemark_HI = New System.Windows.Forms.Panel
        Me.rbtnRemark0_HI = New System.Windows.Forms.RadioButton
        Me.rbtnRemark1_HI = New System.Windows.Forms.RadioButton
        Me.pnlUserKanaName_HI = New System.Windows.Forms.Panel
        Me.rbtnUserKanaName0_HI = New System.Windows.Forms.RadioButton
        Me.rbtnUserKanaName1_HI = New System.Windows.Forms.RadioButton
        Me.pnlID_HI = New System.Windows.Forms.Panel
        Me.rbtnId0_HI = New System.Windows.Forms.RadioButton
        Me.rbtnId1_HI = New System.Windows.Forms.RadioButton
        Me.txtExpDate_HI = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtRemark_HI = New System.Windows.Forms.TextBox
        Me.txtId_HI = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.cmbCertFlg_HI = New System.Windows.Forms.ComboBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.cmbVldFlg_HI = New System.Windows.Forms.ComboBox
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label32 = New System.Windows.Forms.Label
        Me.txtUserKanaName_HI = New System.Windows.Forms.TextBox
        Me.btnOption_HI = New System.Windows.Forms.Button
        Me.Label22 = New System.Windows.Forms.Label
        Me.cmbUserName_HI = New System.Windows.Forms.ComboBox
        Me.cmbDoorNo_HI = New System.Windows.Forms.ComboBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.txtIdm_HI = New System.Windows.Forms.TextBox
        Me.dgv_HI = New System.Windows.Forms.DataGridView
        Me.tabUserInfo = New System.Windows.Forms.TabPage
        Me.btnOutputExcel_UI = New System.Windows.Forms.Button
        Me.pnlDoorNo_UI = New System.Windows.Forms.Panel
        Me.rbtnDoorNo0_UI = New System.Windows.Forms.RadioButton
        Me.rbtnDoorNo1_UI = New System.Windows.Forms.RadioButton
        Me.pnlUserName_UI = New System.Windows.Forms.Panel
        Me.rbtnUserName0_UI = New System.Windows.Forms.RadioButton
        Me.rbtnUserName1_UI = New System.Windows.Forms.RadioButton
        Me.pnlIDm_UI = New System.Windows.Forms.Panel
        Me.rbtnIdm0_UI = New System.Windows.Forms.RadioButton
        Me.rbtnIdm1_UI = New System.Windows.Forms.RadioButton
        Me.cmbUserName_UI = New System.Windows.Forms.ComboBox
        Me.cmbDoorNo_UI = New System.Windows.Forms.ComboBox
        Me.btnUPD_UI = New System.Windows.Forms.Button
        Me.btnReadPasori_UI = New System.Windows.Forms.Button
        Me.btnSearch_UI = New System.Windows.Forms.Button
        Me.btnClear_UI = New System.Windows.Forms.Button
        Me.pnlOption_UI = New System.Windows.Forms.Panel
        Me.pnlRemark_UI = New System.Windows.Forms.Panel
        Me.rbtnRemark0_UI = New System.Windows.Forms.RadioButton
        Me.rbtnRemark1_UI = New System.Windows.Forms.RadioButton
        Me.pnlUserKanaName_UI = New System.Windows.Forms.Panel
        Me.rbtnUserKanaName0_UI = New System.Windows.Forms.RadioButton
        Me.rbtnUserKanaName1_UI = New System.Windows.Forms.RadioButton
        Me.pnlID_UI = New System.Windows.Forms.Panel
        Me.rbtnId0_UI = New System.Windows.Forms.RadioButton
        Me.rbtnId1_UI = New System.Windows.Forms.RadioButton
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtExpDate_UI = New System.Windows.Forms.TextBox
        Me.txtRemark_UI = New System.Windows.Forms.TextBox
        Me.txtId_UI = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.cmbCertFlg_UI = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.cmbVldFlg_UI = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtUserKanaName_UI = New System.Windows.Forms.TextBox
        Me.btnOption_UI = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtIdm_UI = New System.Windows.Forms.TextBox
        Me.dgv_UI = New System.Windows.Forms.DataGridView
        Me.UI_Column1 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.UI_Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column5 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.UI_Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column8 = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.UI_Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column10 = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.UI_Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column13 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column14 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.UI_Column15 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.tabDoorInfo = New System.Windows.Forms.TabPage
        Me.btnOutputExcel_DI = New System.Windows.Forms.Button
        Me.pnlDoorNo_DI = New System.Windows.Forms.Panel
        Me.rbtnDoorNo0_DI = New System.Windows.Forms.RadioButton
        Me.rbtnDoorNo1_DI = New System.Windows.Forms.RadioButton
        Me.pnlUserName_DI = New System.Windows.Forms.Panel
        Me.rbtnUserName0_DI = New System.Windows.Forms.RadioButton
        Me.rbtnUserName1_DI = New System.Windows.Forms.RadioButton
        Me.pnlIDm_DI = New System.Windows.Forms.Panel
        Me.rbtnIDm0_DI = New System.Windows.Forms.RadioButton
        Me.rbtnIDm1_DI = New System.Windows.Forms.RadioButton
        Me.btnUpd_DI = New System.Windows.Forms.Button
        Me.btnOutputCsv_DI = New System.Windows.Forms.Button
        Me.btnInputCsv_DI = New System.Windows.Forms.Button
        Me.btnSearch_DI = New System.Windows.Forms.Button
        Me.btnClear_DI = New System.Windows.Forms.Button
        Me.pnlOption_DI = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.rbtnRemark0_DI = New System.Windows.Forms.RadioButton
        Me.rbtnRemark1_DI = New System.Windows.Forms.RadioButton
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.rbtnUserKanaName0_DI = New System.Windows.Forms.RadioButton
        Me.rbtnUserKanaName1_DI = New System.Windows.Forms.RadioButton
        Me.pnlID_DI = New System.Windows.Forms.Panel
        Me.rbtnId0_DI = New System.Windows.Forms.RadioButton
        Me.rbtnId1_DI = New System.Windows.Forms.RadioButton
        Me.Label33 = New System.Windows.Forms.Label
        Me.txtExpDate_DI = New System.Windows.Forms.TextBox
        Me.txtRemark_DI = New System.Windows.Forms.TextBox
        Me.txtId_DI = New System.Windows.Forms.TextBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.cmbCertFlg_DI = New System.Windows.Forms.ComboBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.Label36 = New System.Windows.Forms.Label
        Me.cmbVldFlg_DI = New System.Windows.Forms.ComboBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.Label38 = New System.Windows.Forms.Label
        Me.txtUserKanaName_DI = New System.Windows.Forms.TextBox
        Me.btnOption_DI = New System.Windows.Forms.Button
        Me.Label16 = New System.Windows.Forms.Label
        Me.cmbUserName_DI = New System.Windows.Forms.ComboBox
        Me.cmbDoorNo_DI = New System.Windows.Forms.ComboBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.txtIdm_DI = New System.Windows.Forms.TextBox
        Me.dgv_DI = New System.Windows.Forms.DataGridView
        Me.DI_Column1 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.DI_Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DI_Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DI_Column4 = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.DI_Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DI_Column6 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.DI_Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DI_Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DI_Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DI_Column10 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DI_Column11 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DI_Column12 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DI_Column13 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.tabTimeSetting = New System.Windows.Forms.TabPage
        Me.dgv_TS = New System.Windows.Forms.DataGridView
        Me.TS_Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TS_Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TS_Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TS_Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TS_Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.btnSetting_TS = New System.Windows.Forms.Button
        Me.pnlSelectTime_TS = New System.Windows.Forms.Panel
        Me.rbtnSelectTime0_TS = New System.Windows.Forms.RadioButton
        Me.rbtnSelectTime1_TS = New System.Windows.Forms.RadioButton
        Me.txtTime_TS = New System.Windows.Forms.TextBox
        Me.txtDate_TS = New System.Windows.Forms.TextBox
        Me.tabSetting = New System.Windows.Forms.TabPage
        Me.pnlShowCsv = New System.Windows.Forms.Panel
        Me.btnUpdFontColor_Set = New System.Windows.Forms.Button
        Me.Label39 = New System.Windows.Forms.Label
        Me.dgvColor_Set = New System.Windows.Forms.DataGridView
        Me.SET_C_Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SET_C_Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SET_C_Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SET_C_Column4 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.SET_C_Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.cmbDataType_Set = New System.Windows.Forms.ComboBox
        Me.btnUpdCertificate_Set = New System.Windows.Forms.Button
        Me.dgv_SET = New System.Windows.Forms.DataGridView
        Me.SET_Column1 = New System.Windows.Forms.DataGridViewButtonColumn
        Me.SET_Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SET_Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SET_Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SET_Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SET_Column6 = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.SET_Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Label20 = New System.Windows.Forms.Label
        Me.btnRefDefaultLogDir_Set = New System.Windows.Forms.Button
        Me.btnUpdDefaultLogDir_Set = New System.Windows.Forms.Button
        Me.txtDefaultLogDir_Set = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.btnUpdDataType_Set = New System.Windows.Forms.Button
        Me.Label23 = New System.Windows.Forms.Label
        Me.btnUpdSsfcflg_Set = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.rbtnSsfcFlg0_Set = New System.Windows.Forms.RadioButton
        Me.rbtnSsfcFlg1_Set = New System.Windows.Forms.RadioButton
        Me.Label24 = New System.Windows.Forms.Label
        Me.btnUpdDoLogin_Set = New System.Windows.Forms.Button
        Me.pnlDoLogin_Set = New System.Windows.Forms.Panel
        Me.rbtnDoLogin0_Set = New System.Windows.Forms.RadioButton
        Me.rbtnDoLogin1_Set = New System.Windows.Forms.RadioButton
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.btnExit = New System.Windows.Forms.Button
        Me.btnUpdPort = New System.Windows.Forms.Button
        Me.HI_Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HI_Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HI_Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HI_Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HI_Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HI_Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HI_Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.HI_Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.tabControl.SuspendLayout()
        Me.tabHistoryInfo.SuspendLayout()
        Me.pnlDoorNo_HI.SuspendLayout()
        Me.pnlUserName_HI.SuspendLayout()
        Me.pnlIDm_HI.SuspendLayout()
        Me.pnlOption_HI.SuspendLayout()
        Me.pnlRemark_HI.SuspendLayout()
        Me.pnlUserKanaName_HI.SuspendLayout()
        Me.pnlID_HI.SuspendLayout()
        CType(Me.dgv_HI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabUserInfo.SuspendLayout()
        Me.pnlDoorNo_UI.SuspendLayout()
        Me.pnlUserName_UI.SuspendLayout()
        Me.pnlIDm_UI.SuspendLayout()
        Me.pnlOption_UI.SuspendLayout()
        Me.pnlRemark_UI.SuspendLayout()
        Me.pnlUserKanaName_UI.SuspendLayout()
        Me.pnlID_UI.SuspendLayout()
        CType(Me.dgv_UI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDoorInfo.SuspendLayout()
        Me.pnlDoorNo_DI.SuspendLayout()
        Me.pnlUserName_DI.SuspendLayout()
        Me.pnlIDm_DI.SuspendLayout()
        Me.pnlOption_DI.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.pnlID_DI.SuspendLayout()
        CType(Me.dgv_DI, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabTimeSetting.SuspendLayout()
        CType(Me.dgv_TS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSelectTime_TS.SuspendLayout()
        Me.tabSetting.SuspendLayout()
        CType(Me.dgvColor_Set, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgv_SET, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pnlDoLogin_Set.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(24, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(156, 19)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "USB(CylebexFM)"
        '
        'cmbUsbPort
        '
        Me.cmbUsbPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUsbPort.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbUsbPort.FormattingEnabled = True
        Me.cmbUsbPort.Location = New System.Drawing.Point(186, 11)
        Me.cmbUsbPort.Name = "cmbUsbPort"
        Me.cmbUsbPort.Size = New System.Drawing.Size(136, 27)
        Me.cmbUsbPort.TabIndex = 1
        '
        'cmbInfraredPort
        '
        Me.cmbInfraredPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInfraredPort.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbInfraredPort.FormattingEnabled = True
        Me.cmbInfraredPort.Location = New System.Drawing.Point(498, 11)
        Me.cmbInfraredPort.Name = "cmbInfraredPort"
        Me.cmbInfraredPort.Size = New System.Drawing.Size(136, 27)
        Me.cmbInfraredPort.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(328, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(154, 19)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "赤外線(Cylebex)"
        '
        'tabControl
        '
        Me.tabControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabControl.Controls.Add(Me.tabHistoryInfo)
        Me.tabControl.Controls.Add(Me.tabUserInfo)
        Me.tabControl.Controls.Add(Me.tabDoorInfo)
        Me.tabControl.Controls.Add(Me.tabTimeSetting)
        Me.tabControl.Controls.Add(Me.tabSetting)
        Me.tabControl.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.tabControl.ItemSize = New System.Drawing.Size(120, 30)
        Me.tabControl.Location = New System.Drawing.Point(24, 43)
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.tabControl.Size = New System.Drawing.Size(980, 630)
        Me.tabControl.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tabControl.TabIndex = 4
        '
        'tabHistoryInfo
        '
        Me.tabHistoryInfo.Controls.Add(Me.pnlDoorNo_HI)
        Me.tabHistoryInfo.Controls.Add(Me.pnlUserName_HI)
        Me.tabHistoryInfo.Controls.Add(Me.pnlIDm_HI)
        Me.tabHistoryInfo.Controls.Add(Me.btnClear_HI)
        Me.tabHistoryInfo.Controls.Add(Me.btnSearch_HI)
        Me.tabHistoryInfo.Controls.Add(Me.btnGetHistFromCard_HI)
        Me.tabHistoryInfo.Controls.Add(Me.btnOutputExcel_HI)
        Me.tabHistoryInfo.Controls.Add(Me.btnGetHistFromLocker_HI)
        Me.tabHistoryInfo.Controls.Add(Me.pnlOption_HI)
        Me.tabHistoryInfo.Controls.Add(Me.btnOption_HI)
        Me.tabHistoryInfo.Controls.Add(Me.Label22)
        Me.tabHistoryInfo.Controls.Add(Me.cmbUserName_HI)
        Me.tabHistoryInfo.Controls.Add(Me.cmbDoorNo_HI)
        Me.tabHistoryInfo.Controls.Add(Me.Label13)
        Me.tabHistoryInfo.Controls.Add(Me.Label14)
        Me.tabHistoryInfo.Controls.Add(Me.Label15)
        Me.tabHistoryInfo.Controls.Add(Me.txtIdm_HI)
        Me.tabHistoryInfo.Controls.Add(Me.dgv_HI)
        Me.tabHistoryInfo.Location = New System.Drawing.Point(4, 34)
        Me.tabHistoryInfo.Name = "tabHistoryInfo"
        Me.tabHistoryInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tabHistoryInfo.Size = New System.Drawing.Size(972, 592)
        Me.tabHistoryInfo.TabIndex = 1
        Me.tabHistoryInfo.Text = "履歴情報"
        Me.tabHistoryInfo.UseVisualStyleBackColor = True
        '
        'pnlDoorNo_HI
        '
        Me.pnlDoorNo_HI.Controls.Add(Me.rbtnDoorNo0_HI)
        Me.pnlDoorNo_HI.Controls.Add(Me.rbtnDoorNo1_HI)
        Me.pnlDoorNo_HI.Location = New System.Drawing.Point(663, 76)
        Me.pnlDoorNo_HI.Name = "pnlDoorNo_HI"
        Me.pnlDoorNo_HI.Size = New System.Drawing.Size(190, 27)
        Me.pnlDoorNo_HI.TabIndex = 10
        '
        'rbtnDoorNo0_HI
        '
        Me.rbtnDoorNo0_HI.AutoSize = True
        Me.rbtnDoorNo0_HI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnDoorNo0_HI.Name = "rbtnDoorNo0_HI"
        Me.rbtnDoorNo0_HI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnDoorNo0_HI.TabIndex = 11
        Me.rbtnDoorNo0_HI.TabStop = True
        Me.rbtnDoorNo0_HI.Text = "と等しい"
        Me.rbtnDoorNo0_HI.UseVisualStyleBackColor = True
        '
        'rbtnDoorNo1_HI
        '
        Me.rbtnDoorNo1_HI.AutoSize = True
        Me.rbtnDoorNo1_HI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnDoorNo1_HI.Name = "rbtnDoorNo1_HI"
        Me.rbtnDoorNo1_HI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnDoorNo1_HI.TabIndex = 12
        Me.rbtnDoorNo1_HI.TabStop = True
        Me.rbtnDoorNo1_HI.Text = "を含む"
        Me.rbtnDoorNo1_HI.UseVisualStyleBackColor = True
        '
        'pnlUserName_HI
        '
        Me.pnlUserName_HI.Controls.Add(Me.rbtnUserName0_HI)
        Me.pnlUserName_HI.Controls.Add(Me.rbtnUserName1_HI)
        Me.pnlUserName_HI.Location = New System.Drawing.Point(663, 48)
        Me.pnlUserName_HI.Name = "pnlUserName_HI"
        Me.pnlUserName_HI.Size = New System.Drawing.Size(190, 27)
        Me.pnlUserName_HI.TabIndex = 6
        '
        'rbtnUserName0_HI
        '
        Me.rbtnUserName0_HI.AutoSize = True
        Me.rbtnUserName0_HI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnUserName0_HI.Name = "rbtnUserName0_HI"
        Me.rbtnUserName0_HI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnUserName0_HI.TabIndex = 7
        Me.rbtnUserName0_HI.TabStop = True
        Me.rbtnUserName0_HI.Text = "と等しい"
        Me.rbtnUserName0_HI.UseVisualStyleBackColor = True
        '
        'rbtnUserName1_HI
        '
        Me.rbtnUserName1_HI.AutoSize = True
        Me.rbtnUserName1_HI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnUserName1_HI.Name = "rbtnUserName1_HI"
        Me.rbtnUserName1_HI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnUserName1_HI.TabIndex = 8
        Me.rbtnUserName1_HI.TabStop = True
        Me.rbtnUserName1_HI.Text = "を含む"
        Me.rbtnUserName1_HI.UseVisualStyleBackColor = True
        '
        'pnlIDm_HI
        '
        Me.pnlIDm_HI.Controls.Add(Me.rbtnIdm0_HI)
        Me.pnlIDm_HI.Controls.Add(Me.rbtnIdm1_HI)
        Me.pnlIDm_HI.Location = New System.Drawing.Point(663, 20)
        Me.pnlIDm_HI.Name = "pnlIDm_HI"
        Me.pnlIDm_HI.Size = New System.Drawing.Size(190, 27)
        Me.pnlIDm_HI.TabIndex = 2
        '
        'rbtnIdm0_HI
        '
        Me.rbtnIdm0_HI.AutoSize = True
        Me.rbtnIdm0_HI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnIdm0_HI.Name = "rbtnIdm0_HI"
        Me.rbtnIdm0_HI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnIdm0_HI.TabIndex = 3
        Me.rbtnIdm0_HI.TabStop = True
        Me.rbtnIdm0_HI.Text = "と等しい"
        Me.rbtnIdm0_HI.UseVisualStyleBackColor = True
        '
        'rbtnIdm1_HI
        '
        Me.rbtnIdm1_HI.AutoSize = True
        Me.rbtnIdm1_HI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnIdm1_HI.Name = "rbtnIdm1_HI"
        Me.rbtnIdm1_HI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnIdm1_HI.TabIndex = 4
        Me.rbtnIdm1_HI.TabStop = True
        Me.rbtnIdm1_HI.Text = "を含む"
        Me.rbtnIdm1_HI.UseVisualStyleBackColor = True
        '
        'btnClear_HI
        '
        Me.btnClear_HI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClear_HI.Location = New System.Drawing.Point(846, 538)
        Me.btnClear_HI.Name = "btnClear_HI"
        Me.btnClear_HI.Size = New System.Drawing.Size(120, 48)
        Me.btnClear_HI.TabIndex = 46
        Me.btnClear_HI.Text = "クリア"
        Me.btnClear_HI.UseVisualStyleBackColor = True
        '
        'btnSearch_HI
        '
        Me.btnSearch_HI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSearch_HI.Location = New System.Drawing.Point(720, 538)
        Me.btnSearch_HI.Name = "btnSearch_HI"
        Me.btnSearch_HI.Size = New System.Drawing.Size(120, 48)
        Me.btnSearch_HI.TabIndex = 45
        Me.btnSearch_HI.Text = "履歴検索"
        Me.btnSearch_HI.UseVisualStyleBackColor = True
        '
        'btnGetHistFromCard_HI
        '
        Me.btnGetHistFromCard_HI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGetHistFromCard_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnGetHistFromCard_HI.Location = New System.Drawing.Point(468, 538)
        Me.btnGetHistFromCard_HI.Name = "btnGetHistFromCard_HI"
        Me.btnGetHistFromCard_HI.Size = New System.Drawing.Size(120, 48)
        Me.btnGetHistFromCard_HI.TabIndex = 43
        Me.btnGetHistFromCard_HI.Text = "ﾛｸﾞｶｰﾄﾞから" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "履歴取得"
        Me.btnGetHistFromCard_HI.UseVisualStyleBackColor = True
        '
        'btnOutputExcel_HI
        '
        Me.btnOutputExcel_HI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOutputExcel_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOutputExcel_HI.Location = New System.Drawing.Point(594, 538)
        Me.btnOutputExcel_HI.Name = "btnOutputExcel_HI"
        Me.btnOutputExcel_HI.Size = New System.Drawing.Size(120, 48)
        Me.btnOutputExcel_HI.TabIndex = 44
        Me.btnOutputExcel_HI.Text = "Excel" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "書き出し"
        Me.btnOutputExcel_HI.UseVisualStyleBackColor = True
        '
        'btnGetHistFromLocker_HI
        '
        Me.btnGetHistFromLocker_HI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGetHistFromLocker_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnGetHistFromLocker_HI.Location = New System.Drawing.Point(342, 538)
        Me.btnGetHistFromLocker_HI.Name = "btnGetHistFromLocker_HI"
        Me.btnGetHistFromLocker_HI.Size = New System.Drawing.Size(120, 48)
        Me.btnGetHistFromLocker_HI.TabIndex = 42
        Me.btnGetHistFromLocker_HI.Text = "ﾛｯｶｰから" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "履歴取得"
        Me.btnGetHistFromLocker_HI.UseVisualStyleBackColor = True
        '
        'pnlOption_HI
        '
        Me.pnlOption_HI.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOption_HI.Controls.Add(Me.pnlRemark_HI)
        Me.pnlOption_HI.Controls.Add(Me.pnlUserKanaName_HI)
        Me.pnlOption_HI.Controls.Add(Me.pnlID_HI)
        Me.pnlOption_HI.Controls.Add(Me.txtExpDate_HI)
        Me.pnlOption_HI.Controls.Add(Me.Label27)
        Me.pnlOption_HI.Controls.Add(Me.txtRemark_HI)
        Me.pnlOption_HI.Controls.Add(Me.txtId_HI)
        Me.pnlOption_HI.Controls.Add(Me.Label28)
        Me.pnlOption_HI.Controls.Add(Me.cmbCertFlg_HI)
        Me.pnlOption_HI.Controls.Add(Me.Label29)
        Me.pnlOption_HI.Controls.Add(Me.Label30)
        Me.pnlOption_HI.Controls.Add(Me.cmbVldFlg_HI)
        Me.pnlOption_HI.Controls.Add(Me.Label31)
        Me.pnlOption_HI.Controls.Add(Me.Label32)
        Me.pnlOption_HI.Controls.Add(Me.txtUserKanaName_HI)
        Me.pnlOption_HI.Location = New System.Drawing.Point(22, 136)
        Me.pnlOption_HI.Name = "pnlOption_HI"
        Me.pnlOption_HI.Size = New System.Drawing.Size(843, 127)
        Me.pnlOption_HI.TabIndex = 38
        Me.pnlOption_HI.Visible = False
        '
        'pnlRemark_HI
        '
        Me.pnlRemark_HI.Controls.Add(Me.rbtnRemark0_HI)
        Me.pnlRemark_HI.Controls.Add(Me.rbtnRemark1_HI)
        Me.pnlRemark_HI.Location = New System.Drawing.Point(640, 92)
        Me.pnlRemark_HI.Name = "pnlRemark_HI"
        Me.pnlRemark_HI.Size = New System.Drawing.Size(190, 27)
        Me.pnlRemark_HI.TabIndex = 76
        '
        'rbtnRemark0_HI
        '
        Me.rbtnRemark0_HI.AutoSize = True
        Me.rbtnRemark0_HI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnRemark0_HI.Name = "rbtnRemark0_HI"
        Me.rbtnRemark0_HI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnRemark0_HI.TabIndex = 0
        Me.rbtnRemark0_HI.TabStop = True
        Me.rbtnRemark0_HI.Text = "と等しい"
        Me.rbtnRemark0_HI.UseVisualStyleBackColor = True
        '
        'rbtnRemark1_HI
        '
        Me.rbtnRemark1_HI.AutoSize = True
        Me.rbtnRemark1_HI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnRemark1_HI.Name = "rbtnRemark1_HI"
        Me.rbtnRemark1_HI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnRemark1_HI.TabIndex = 1
        Me.rbtnRemark1_HI.TabStop = True
        Me.rbtnRemark1_HI.Text = "を含む"
        Me.rbtnRemark1_HI.UseVisualStyleBackColor = True
        '
        'pnlUserKanaName_HI
        '
        Me.pnlUserKanaName_HI.Controls.Add(Me.rbtnUserKanaName0_HI)
        Me.pnlUserKanaName_HI.Controls.Add(Me.rbtnUserKanaName1_HI)
        Me.pnlUserKanaName_HI.Location = New System.Drawing.Point(640, 34)
        Me.pnlUserKanaName_HI.Name = "pnlUserKanaName_HI"
        Me.pnlUserKanaName_HI.Size = New System.Drawing.Size(190, 27)
        Me.pnlUserKanaName_HI.TabIndex = 77
        '
        'rbtnUserKanaName0_HI
        '
        Me.rbtnUserKanaName0_HI.AutoSize = True
        Me.rbtnUserKanaName0_HI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnUserKanaName0_HI.Name = "rbtnUserKanaName0_HI"
        Me.rbtnUserKanaName0_HI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnUserKanaName0_HI.TabIndex = 0
        Me.rbtnUserKanaName0_HI.TabStop = True
        Me.rbtnUserKanaName0_HI.Text = "と等しい"
        Me.rbtnUserKanaName0_HI.UseVisualStyleBackColor = True
        '
        'rbtnUserKanaName1_HI
        '
        Me.rbtnUserKanaName1_HI.AutoSize = True
        Me.rbtnUserKanaName1_HI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnUserKanaName1_HI.Name = "rbtnUserKanaName1_HI"
        Me.rbtnUserKanaName1_HI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnUserKanaName1_HI.TabIndex = 1
        Me.rbtnUserKanaName1_HI.TabStop = True
        Me.rbtnUserKanaName1_HI.Text = "を含む"
        Me.rbtnUserKanaName1_HI.UseVisualStyleBackColor = True
        '
        'pnlID_HI
        '
        Me.pnlID_HI.Controls.Add(Me.rbtnId0_HI)
        Me.pnlID_HI.Controls.Add(Me.rbtnId1_HI)
        Me.pnlID_HI.Location = New System.Drawing.Point(640, 6)
        Me.pnlID_HI.Name = "pnlID_HI"
        Me.pnlID_HI.Size = New System.Drawing.Size(190, 27)
        Me.pnlID_HI.TabIndex = 78
        '
        'rbtnId0_HI
        '
        Me.rbtnId0_HI.AutoSize = True
        Me.rbtnId0_HI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnId0_HI.Name = "rbtnId0_HI"
        Me.rbtnId0_HI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnId0_HI.TabIndex = 0
        Me.rbtnId0_HI.TabStop = True
        Me.rbtnId0_HI.Text = "と等しい"
        Me.rbtnId0_HI.UseVisualStyleBackColor = True
        '
        'rbtnId1_HI
        '
        Me.rbtnId1_HI.AutoSize = True
        Me.rbtnId1_HI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnId1_HI.Name = "rbtnId1_HI"
        Me.rbtnId1_HI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnId1_HI.TabIndex = 1
        Me.rbtnId1_HI.TabStop = True
        Me.rbtnId1_HI.Text = "を含む"
        Me.rbtnId1_HI.UseVisualStyleBackColor = True
        '
        'txtExpDate_HI
        '
        Me.txtExpDate_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtExpDate_HI.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtExpDate_HI.Location = New System.Drawing.Point(403, 64)
        Me.txtExpDate_HI.Name = "txtExpDate_HI"
        Me.txtExpDate_HI.Size = New System.Drawing.Size(136, 26)
        Me.txtExpDate_HI.TabIndex = 64
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label27.Location = New System.Drawing.Point(9, 89)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(108, 19)
        Me.Label27.TabIndex = 75
        Me.Label27.Text = "利用者備考:"
        '
        'txtRemark_HI
        '
        Me.txtRemark_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtRemark_HI.ImeMode = System.Windows.Forms.ImeMode.Hiragana
        Me.txtRemark_HI.Location = New System.Drawing.Point(249, 93)
        Me.txtRemark_HI.Name = "txtRemark_HI"
        Me.txtRemark_HI.Size = New System.Drawing.Size(385, 26)
        Me.txtRemark_HI.TabIndex = 74
        '
        'txtId_HI
        '
        Me.txtId_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtId_HI.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtId_HI.Location = New System.Drawing.Point(249, 6)
        Me.txtId_HI.Name = "txtId_HI"
        Me.txtId_HI.Size = New System.Drawing.Size(385, 26)
        Me.txtId_HI.TabIndex = 73
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label28.Location = New System.Drawing.Point(9, 9)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(30, 19)
        Me.Label28.TabIndex = 72
        Me.Label28.Text = "ID:"
        '
        'cmbCertFlg_HI
        '
        Me.cmbCertFlg_HI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCertFlg_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbCertFlg_HI.FormattingEnabled = True
        Me.cmbCertFlg_HI.Location = New System.Drawing.Point(640, 63)
        Me.cmbCertFlg_HI.Name = "cmbCertFlg_HI"
        Me.cmbCertFlg_HI.Size = New System.Drawing.Size(136, 27)
        Me.cmbCertFlg_HI.TabIndex = 70
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label29.Location = New System.Drawing.Point(545, 64)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(92, 19)
        Me.Label29.TabIndex = 71
        Me.Label29.Text = "認証フラグ:"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label30.Location = New System.Drawing.Point(264, 64)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(133, 19)
        Me.Label30.TabIndex = 69
        Me.Label30.Text = "カード有効期限:"
        '
        'cmbVldFlg_HI
        '
        Me.cmbVldFlg_HI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVldFlg_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbVldFlg_HI.FormattingEnabled = True
        Me.cmbVldFlg_HI.Location = New System.Drawing.Point(122, 63)
        Me.cmbVldFlg_HI.Name = "cmbVldFlg_HI"
        Me.cmbVldFlg_HI.Size = New System.Drawing.Size(136, 27)
        Me.cmbVldFlg_HI.TabIndex = 65
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label31.Location = New System.Drawing.Point(9, 63)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(111, 19)
        Me.Label31.TabIndex = 68
        Me.Label31.Text = "有無効フラグ:"
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label32.Location = New System.Drawing.Point(9, 35)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(80, 19)
        Me.Label32.TabIndex = 66
        Me.Label32.Text = "カナ氏名:"
        '
        'txtUserKanaName_HI
        '
        Me.txtUserKanaName_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtUserKanaName_HI.ImeMode = System.Windows.Forms.ImeMode.Katakana
        Me.txtUserKanaName_HI.Location = New System.Drawing.Point(249, 35)
        Me.txtUserKanaName_HI.Name = "txtUserKanaName_HI"
        Me.txtUserKanaName_HI.Size = New System.Drawing.Size(385, 26)
        Me.txtUserKanaName_HI.TabIndex = 67
        '
        'btnOption_HI
        '
        Me.btnOption_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOption_HI.Location = New System.Drawing.Point(3, 105)
        Me.btnOption_HI.Name = "btnOption_HI"
        Me.btnOption_HI.Size = New System.Drawing.Size(30, 30)
        Me.btnOption_HI.TabIndex = 39
        Me.btnOption_HI.Text = "＋"
        Me.btnOption_HI.UseVisualStyleBackColor = True
        Me.btnOption_HI.Visible = False
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label22.Location = New System.Drawing.Point(32, 111)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(82, 19)
        Me.Label22.TabIndex = 37
        Me.Label22.Text = "オプション:"
        Me.Label22.Visible = False
        '
        'cmbUserName_HI
        '
        Me.cmbUserName_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbUserName_HI.FormattingEnabled = True
        Me.cmbUserName_HI.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.cmbUserName_HI.Location = New System.Drawing.Point(272, 48)
        Me.cmbUserName_HI.MaxLength = 30
        Me.cmbUserName_HI.Name = "cmbUserName_HI"
        Me.cmbUserName_HI.Size = New System.Drawing.Size(385, 27)
        Me.cmbUserName_HI.TabIndex = 5
        '
        'cmbDoorNo_HI
        '
        Me.cmbDoorNo_HI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDoorNo_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbDoorNo_HI.FormattingEnabled = True
        Me.cmbDoorNo_HI.Location = New System.Drawing.Point(272, 76)
        Me.cmbDoorNo_HI.Name = "cmbDoorNo_HI"
        Me.cmbDoorNo_HI.Size = New System.Drawing.Size(385, 27)
        Me.cmbDoorNo_HI.TabIndex = 9
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label13.Location = New System.Drawing.Point(32, 79)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(70, 19)
        Me.Label13.TabIndex = 33
        Me.Label13.Text = "扉番号:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label14.Location = New System.Drawing.Point(32, 51)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(51, 19)
        Me.Label14.TabIndex = 31
        Me.Label14.Text = "氏名:"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label15.Location = New System.Drawing.Point(32, 23)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(218, 19)
        Me.Label15.TabIndex = 30
        Me.Label15.Text = "IDm:(Felica) UID:(MIFARE)"
        '
        'txtIdm_HI
        '
        Me.txtIdm_HI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtIdm_HI.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtIdm_HI.Location = New System.Drawing.Point(272, 21)
        Me.txtIdm_HI.MaxLength = 16
        Me.txtIdm_HI.Name = "txtIdm_HI"
        Me.txtIdm_HI.Size = New System.Drawing.Size(385, 26)
        Me.txtIdm_HI.TabIndex = 1
        '
        'dgv_HI
        '
        Me.dgv_HI.AllowUserToAddRows = False
        Me.dgv_HI.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv_HI.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgv_HI.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_HI.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.HI_Column1, Me.HI_Column2, Me.HI_Column3, Me.HI_Column4, Me.HI_Column5, Me.HI_Column6, Me.HI_Column7, Me.HI_Column8})
        Me.dgv_HI.Location = New System.Drawing.Point(6, 136)
        Me.dgv_HI.Name = "dgv_HI"
        Me.dgv_HI.RowTemplate.Height = 21
        Me.dgv_HI.Size = New System.Drawing.Size(960, 396)
        Me.dgv_HI.StandardTab = True
        Me.dgv_HI.TabIndex = 40
        '
        'tabUserInfo
        '
        Me.tabUserInfo.Controls.Add(Me.btnOutputExcel_UI)
        Me.tabUserInfo.Controls.Add(Me.pnlDoorNo_UI)
        Me.tabUserInfo.Controls.Add(Me.pnlUserName_UI)
        Me.tabUserInfo.Controls.Add(Me.pnlIDm_UI)
        Me.tabUserInfo.Controls.Add(Me.cmbUserName_UI)
        Me.tabUserInfo.Controls.Add(Me.cmbDoorNo_UI)
        Me.tabUserInfo.Controls.Add(Me.btnUPD_UI)
        Me.tabUserInfo.Controls.Add(Me.btnReadPasori_UI)
        Me.tabUserInfo.Controls.Add(Me.btnSearch_UI)
        Me.tabUserInfo.Controls.Add(Me.btnClear_UI)
        Me.tabUserInfo.Controls.Add(Me.pnlOption_UI)
        Me.tabUserInfo.Controls.Add(Me.btnOption_UI)
        Me.tabUserInfo.Controls.Add(Me.Label6)
        Me.tabUserInfo.Controls.Add(Me.Label5)
        Me.tabUserInfo.Controls.Add(Me.Label4)
        Me.tabUserInfo.Controls.Add(Me.Label3)
        Me.tabUserInfo.Controls.Add(Me.txtIdm_UI)
        Me.tabUserInfo.Controls.Add(Me.dgv_UI)
        Me.tabUserInfo.Location = New System.Drawing.Point(4, 34)
        Me.tabUserInfo.Name = "tabUserInfo"
        Me.tabUserInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tabUserInfo.Size = New System.Drawing.Size(972, 592)
        Me.tabUserInfo.TabIndex = 0
        Me.tabUserInfo.Text = "ユーザー情報"
        Me.tabUserInfo.UseVisualStyleBackColor = True
        '
        'btnOutputExcel_UI
        '
        Me.btnOutputExcel_UI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOutputExcel_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOutputExcel_UI.Location = New System.Drawing.Point(468, 538)
        Me.btnOutputExcel_UI.Name = "btnOutputExcel_UI"
        Me.btnOutputExcel_UI.Size = New System.Drawing.Size(120, 48)
        Me.btnOutputExcel_UI.TabIndex = 32
        Me.btnOutputExcel_UI.Text = "Excel" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "書き出し"
        Me.btnOutputExcel_UI.UseVisualStyleBackColor = True
        '
        'pnlDoorNo_UI
        '
        Me.pnlDoorNo_UI.Controls.Add(Me.rbtnDoorNo0_UI)
        Me.pnlDoorNo_UI.Controls.Add(Me.rbtnDoorNo1_UI)
        Me.pnlDoorNo_UI.Location = New System.Drawing.Point(663, 76)
        Me.pnlDoorNo_UI.Name = "pnlDoorNo_UI"
        Me.pnlDoorNo_UI.Size = New System.Drawing.Size(190, 27)
        Me.pnlDoorNo_UI.TabIndex = 10
        '
        'rbtnDoorNo0_UI
        '
        Me.rbtnDoorNo0_UI.AutoSize = True
        Me.rbtnDoorNo0_UI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnDoorNo0_UI.Name = "rbtnDoorNo0_UI"
        Me.rbtnDoorNo0_UI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnDoorNo0_UI.TabIndex = 11
        Me.rbtnDoorNo0_UI.TabStop = True
        Me.rbtnDoorNo0_UI.Text = "と等しい"
        Me.rbtnDoorNo0_UI.UseVisualStyleBackColor = True
        '
        'rbtnDoorNo1_UI
        '
        Me.rbtnDoorNo1_UI.AutoSize = True
        Me.rbtnDoorNo1_UI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnDoorNo1_UI.Name = "rbtnDoorNo1_UI"
        Me.rbtnDoorNo1_UI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnDoorNo1_UI.TabIndex = 12
        Me.rbtnDoorNo1_UI.TabStop = True
        Me.rbtnDoorNo1_UI.Text = "を含む"
        Me.rbtnDoorNo1_UI.UseVisualStyleBackColor = True
        '
        'pnlUserName_UI
        '
        Me.pnlUserName_UI.Controls.Add(Me.rbtnUserName0_UI)
        Me.pnlUserName_UI.Controls.Add(Me.rbtnUserName1_UI)
        Me.pnlUserName_UI.Location = New System.Drawing.Point(663, 48)
        Me.pnlUserName_UI.Name = "pnlUserName_UI"
        Me.pnlUserName_UI.Size = New System.Drawing.Size(190, 27)
        Me.pnlUserName_UI.TabIndex = 6
        '
        'rbtnUserName0_UI
        '
        Me.rbtnUserName0_UI.AutoSize = True
        Me.rbtnUserName0_UI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnUserName0_UI.Name = "rbtnUserName0_UI"
        Me.rbtnUserName0_UI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnUserName0_UI.TabIndex = 7
        Me.rbtnUserName0_UI.TabStop = True
        Me.rbtnUserName0_UI.Text = "と等しい"
        Me.rbtnUserName0_UI.UseVisualStyleBackColor = True
        '
        'rbtnUserName1_UI
        '
        Me.rbtnUserName1_UI.AutoSize = True
        Me.rbtnUserName1_UI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnUserName1_UI.Name = "rbtnUserName1_UI"
        Me.rbtnUserName1_UI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnUserName1_UI.TabIndex = 8
        Me.rbtnUserName1_UI.TabStop = True
        Me.rbtnUserName1_UI.Text = "を含む"
        Me.rbtnUserName1_UI.UseVisualStyleBackColor = True
        '
        'pnlIDm_UI
        '
        Me.pnlIDm_UI.Controls.Add(Me.rbtnIdm0_UI)
        Me.pnlIDm_UI.Controls.Add(Me.rbtnIdm1_UI)
        Me.pnlIDm_UI.Location = New System.Drawing.Point(663, 20)
        Me.pnlIDm_UI.Name = "pnlIDm_UI"
        Me.pnlIDm_UI.Size = New System.Drawing.Size(190, 27)
        Me.pnlIDm_UI.TabIndex = 2
        '
        'rbtnIdm0_UI
        '
        Me.rbtnIdm0_UI.AutoSize = True
        Me.rbtnIdm0_UI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnIdm0_UI.Name = "rbtnIdm0_UI"
        Me.rbtnIdm0_UI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnIdm0_UI.TabIndex = 3
        Me.rbtnIdm0_UI.TabStop = True
        Me.rbtnIdm0_UI.Text = "と等しい"
        Me.rbtnIdm0_UI.UseVisualStyleBackColor = True
        '
        'rbtnIdm1_UI
        '
        Me.rbtnIdm1_UI.AutoSize = True
        Me.rbtnIdm1_UI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnIdm1_UI.Name = "rbtnIdm1_UI"
        Me.rbtnIdm1_UI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnIdm1_UI.TabIndex = 4
        Me.rbtnIdm1_UI.TabStop = True
        Me.rbtnIdm1_UI.Text = "を含む"
        Me.rbtnIdm1_UI.UseVisualStyleBackColor = True
        '
        'cmbUserName_UI
        '
        Me.cmbUserName_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbUserName_UI.FormattingEnabled = True
        Me.cmbUserName_UI.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.cmbUserName_UI.Location = New System.Drawing.Point(272, 48)
        Me.cmbUserName_UI.MaxLength = 30
        Me.cmbUserName_UI.Name = "cmbUserName_UI"
        Me.cmbUserName_UI.Size = New System.Drawing.Size(385, 27)
        Me.cmbUserName_UI.TabIndex = 5
        '
        'cmbDoorNo_UI
        '
        Me.cmbDoorNo_UI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDoorNo_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbDoorNo_UI.FormattingEnabled = True
        Me.cmbDoorNo_UI.Location = New System.Drawing.Point(272, 76)
        Me.cmbDoorNo_UI.Name = "cmbDoorNo_UI"
        Me.cmbDoorNo_UI.Size = New System.Drawing.Size(385, 27)
        Me.cmbDoorNo_UI.TabIndex = 9
        '
        'btnUPD_UI
        '
        Me.btnUPD_UI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUPD_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnUPD_UI.Location = New System.Drawing.Point(342, 538)
        Me.btnUPD_UI.Name = "btnUPD_UI"
        Me.btnUPD_UI.Size = New System.Drawing.Size(120, 48)
        Me.btnUPD_UI.TabIndex = 31
        Me.btnUPD_UI.Text = "更新"
        Me.btnUPD_UI.UseVisualStyleBackColor = True
        '
        'btnReadPasori_UI
        '
        Me.btnReadPasori_UI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReadPasori_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnReadPasori_UI.Location = New System.Drawing.Point(594, 538)
        Me.btnReadPasori_UI.Name = "btnReadPasori_UI"
        Me.btnReadPasori_UI.Size = New System.Drawing.Size(120, 48)
        Me.btnReadPasori_UI.TabIndex = 33
        Me.btnReadPasori_UI.Text = "PaSoRi" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "読込み"
        Me.btnReadPasori_UI.UseVisualStyleBackColor = True
        '
        'btnSearch_UI
        '
        Me.btnSearch_UI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSearch_UI.Location = New System.Drawing.Point(720, 538)
        Me.btnSearch_UI.Name = "btnSearch_UI"
        Me.btnSearch_UI.Size = New System.Drawing.Size(120, 48)
        Me.btnSearch_UI.TabIndex = 34
        Me.btnSearch_UI.Text = "ユーザー" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "検索"
        Me.btnSearch_UI.UseVisualStyleBackColor = True
        '
        'btnClear_UI
        '
        Me.btnClear_UI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClear_UI.Location = New System.Drawing.Point(846, 538)
        Me.btnClear_UI.Name = "btnClear_UI"
        Me.btnClear_UI.Size = New System.Drawing.Size(120, 48)
        Me.btnClear_UI.TabIndex = 35
        Me.btnClear_UI.Text = "クリア"
        Me.btnClear_UI.UseVisualStyleBackColor = True
        '
        'pnlOption_UI
        '
        Me.pnlOption_UI.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOption_UI.Controls.Add(Me.pnlRemark_UI)
        Me.pnlOption_UI.Controls.Add(Me.pnlUserKanaName_UI)
        Me.pnlOption_UI.Controls.Add(Me.pnlID_UI)
        Me.pnlOption_UI.Controls.Add(Me.Label12)
        Me.pnlOption_UI.Controls.Add(Me.txtExpDate_UI)
        Me.pnlOption_UI.Controls.Add(Me.txtRemark_UI)
        Me.pnlOption_UI.Controls.Add(Me.txtId_UI)
        Me.pnlOption_UI.Controls.Add(Me.Label11)
        Me.pnlOption_UI.Controls.Add(Me.cmbCertFlg_UI)
        Me.pnlOption_UI.Controls.Add(Me.Label10)
        Me.pnlOption_UI.Controls.Add(Me.Label9)
        Me.pnlOption_UI.Controls.Add(Me.cmbVldFlg_UI)
        Me.pnlOption_UI.Controls.Add(Me.Label8)
        Me.pnlOption_UI.Controls.Add(Me.Label7)
        Me.pnlOption_UI.Controls.Add(Me.txtUserKanaName_UI)
        Me.pnlOption_UI.Location = New System.Drawing.Point(22, 136)
        Me.pnlOption_UI.Name = "pnlOption_UI"
        Me.pnlOption_UI.Size = New System.Drawing.Size(843, 127)
        Me.pnlOption_UI.TabIndex = 14
        Me.pnlOption_UI.Visible = False
        '
        'pnlRemark_UI
        '
        Me.pnlRemark_UI.Controls.Add(Me.rbtnRemark0_UI)
        Me.pnlRemark_UI.Controls.Add(Me.rbtnRemark1_UI)
        Me.pnlRemark_UI.Location = New System.Drawing.Point(640, 92)
        Me.pnlRemark_UI.Name = "pnlRemark_UI"
        Me.pnlRemark_UI.Size = New System.Drawing.Size(190, 27)
        Me.pnlRemark_UI.TabIndex = 27
        '
        'rbtnRemark0_UI
        '
        Me.rbtnRemark0_UI.AutoSize = True
        Me.rbtnRemark0_UI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnRemark0_UI.Name = "rbtnRemark0_UI"
        Me.rbtnRemark0_UI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnRemark0_UI.TabIndex = 28
        Me.rbtnRemark0_UI.TabStop = True
        Me.rbtnRemark0_UI.Text = "と等しい"
        Me.rbtnRemark0_UI.UseVisualStyleBackColor = True
        '
        'rbtnRemark1_UI
        '
        Me.rbtnRemark1_UI.AutoSize = True
        Me.rbtnRemark1_UI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnRemark1_UI.Name = "rbtnRemark1_UI"
        Me.rbtnRemark1_UI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnRemark1_UI.TabIndex = 29
        Me.rbtnRemark1_UI.TabStop = True
        Me.rbtnRemark1_UI.Text = "を含む"
        Me.rbtnRemark1_UI.UseVisualStyleBackColor = True
        '
        'pnlUserKanaName_UI
        '
        Me.pnlUserKanaName_UI.Controls.Add(Me.rbtnUserKanaName0_UI)
        Me.pnlUserKanaName_UI.Controls.Add(Me.rbtnUserKanaName1_UI)
        Me.pnlUserKanaName_UI.Location = New System.Drawing.Point(640, 34)
        Me.pnlUserKanaName_UI.Name = "pnlUserKanaName_UI"
        Me.pnlUserKanaName_UI.Size = New System.Drawing.Size(190, 27)
        Me.pnlUserKanaName_UI.TabIndex = 20
        '
        'rbtnUserKanaName0_UI
        '
        Me.rbtnUserKanaName0_UI.AutoSize = True
        Me.rbtnUserKanaName0_UI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnUserKanaName0_UI.Name = "rbtnUserKanaName0_UI"
        Me.rbtnUserKanaName0_UI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnUserKanaName0_UI.TabIndex = 21
        Me.rbtnUserKanaName0_UI.TabStop = True
        Me.rbtnUserKanaName0_UI.Text = "と等しい"
        Me.rbtnUserKanaName0_UI.UseVisualStyleBackColor = True
        '
        'rbtnUserKanaName1_UI
        '
        Me.rbtnUserKanaName1_UI.AutoSize = True
        Me.rbtnUserKanaName1_UI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnUserKanaName1_UI.Name = "rbtnUserKanaName1_UI"
        Me.rbtnUserKanaName1_UI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnUserKanaName1_UI.TabIndex = 22
        Me.rbtnUserKanaName1_UI.TabStop = True
        Me.rbtnUserKanaName1_UI.Text = "を含む"
        Me.rbtnUserKanaName1_UI.UseVisualStyleBackColor = True
        '
        'pnlID_UI
        '
        Me.pnlID_UI.Controls.Add(Me.rbtnId0_UI)
        Me.pnlID_UI.Controls.Add(Me.rbtnId1_UI)
        Me.pnlID_UI.Location = New System.Drawing.Point(640, 6)
        Me.pnlID_UI.Name = "pnlID_UI"
        Me.pnlID_UI.Size = New System.Drawing.Size(190, 27)
        Me.pnlID_UI.TabIndex = 16
        '
        'rbtnId0_UI
        '
        Me.rbtnId0_UI.AutoSize = True
        Me.rbtnId0_UI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnId0_UI.Name = "rbtnId0_UI"
        Me.rbtnId0_UI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnId0_UI.TabIndex = 17
        Me.rbtnId0_UI.TabStop = True
        Me.rbtnId0_UI.Text = "と等しい"
        Me.rbtnId0_UI.UseVisualStyleBackColor = True
        '
        'rbtnId1_UI
        '
        Me.rbtnId1_UI.AutoSize = True
        Me.rbtnId1_UI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnId1_UI.Name = "rbtnId1_UI"
        Me.rbtnId1_UI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnId1_UI.TabIndex = 18
        Me.rbtnId1_UI.TabStop = True
        Me.rbtnId1_UI.Text = "を含む"
        Me.rbtnId1_UI.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label12.Location = New System.Drawing.Point(9, 89)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(108, 19)
        Me.Label12.TabIndex = 30
        Me.Label12.Text = "利用者備考:"
        '
        'txtExpDate_UI
        '
        Me.txtExpDate_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtExpDate_UI.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtExpDate_UI.Location = New System.Drawing.Point(403, 63)
        Me.txtExpDate_UI.MaxLength = 8
        Me.txtExpDate_UI.Name = "txtExpDate_UI"
        Me.txtExpDate_UI.Size = New System.Drawing.Size(136, 26)
        Me.txtExpDate_UI.TabIndex = 24
        '
        'txtRemark_UI
        '
        Me.txtRemark_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtRemark_UI.ImeMode = System.Windows.Forms.ImeMode.Hiragana
        Me.txtRemark_UI.Location = New System.Drawing.Point(249, 93)
        Me.txtRemark_UI.MaxLength = 50
        Me.txtRemark_UI.Name = "txtRemark_UI"
        Me.txtRemark_UI.Size = New System.Drawing.Size(385, 26)
        Me.txtRemark_UI.TabIndex = 26
        '
        'txtId_UI
        '
        Me.txtId_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtId_UI.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtId_UI.Location = New System.Drawing.Point(249, 6)
        Me.txtId_UI.MaxLength = 16
        Me.txtId_UI.Name = "txtId_UI"
        Me.txtId_UI.Size = New System.Drawing.Size(385, 26)
        Me.txtId_UI.TabIndex = 15
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label11.Location = New System.Drawing.Point(9, 9)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(30, 19)
        Me.Label11.TabIndex = 26
        Me.Label11.Text = "ID:"
        '
        'cmbCertFlg_UI
        '
        Me.cmbCertFlg_UI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCertFlg_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbCertFlg_UI.FormattingEnabled = True
        Me.cmbCertFlg_UI.Location = New System.Drawing.Point(640, 63)
        Me.cmbCertFlg_UI.Name = "cmbCertFlg_UI"
        Me.cmbCertFlg_UI.Size = New System.Drawing.Size(136, 27)
        Me.cmbCertFlg_UI.TabIndex = 25
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label10.Location = New System.Drawing.Point(545, 64)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(92, 19)
        Me.Label10.TabIndex = 25
        Me.Label10.Text = "認証フラグ:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label9.Location = New System.Drawing.Point(264, 64)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(133, 19)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "カード有効期限:"
        '
        'cmbVldFlg_UI
        '
        Me.cmbVldFlg_UI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVldFlg_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbVldFlg_UI.FormattingEnabled = True
        Me.cmbVldFlg_UI.Location = New System.Drawing.Point(122, 63)
        Me.cmbVldFlg_UI.Name = "cmbVldFlg_UI"
        Me.cmbVldFlg_UI.Size = New System.Drawing.Size(136, 27)
        Me.cmbVldFlg_UI.TabIndex = 23
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.Location = New System.Drawing.Point(9, 63)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(111, 19)
        Me.Label8.TabIndex = 21
        Me.Label8.Text = "有無効フラグ:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.Location = New System.Drawing.Point(9, 35)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 19)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "カナ氏名:"
        '
        'txtUserKanaName_UI
        '
        Me.txtUserKanaName_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtUserKanaName_UI.ImeMode = System.Windows.Forms.ImeMode.Katakana
        Me.txtUserKanaName_UI.Location = New System.Drawing.Point(249, 35)
        Me.txtUserKanaName_UI.MaxLength = 30
        Me.txtUserKanaName_UI.Name = "txtUserKanaName_UI"
        Me.txtUserKanaName_UI.Size = New System.Drawing.Size(385, 26)
        Me.txtUserKanaName_UI.TabIndex = 19
        '
        'btnOption_UI
        '
        Me.btnOption_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOption_UI.Location = New System.Drawing.Point(3, 105)
        Me.btnOption_UI.Name = "btnOption_UI"
        Me.btnOption_UI.Size = New System.Drawing.Size(30, 30)
        Me.btnOption_UI.TabIndex = 13
        Me.btnOption_UI.Text = "＋"
        Me.btnOption_UI.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.Location = New System.Drawing.Point(32, 111)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(82, 19)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "オプション:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(32, 79)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 19)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "扉番号:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(32, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(51, 19)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "氏名:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(32, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(218, 19)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "IDm:(Felica) UID:(MIFARE)"
        '
        'txtIdm_UI
        '
        Me.txtIdm_UI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtIdm_UI.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtIdm_UI.Location = New System.Drawing.Point(272, 21)
        Me.txtIdm_UI.MaxLength = 16
        Me.txtIdm_UI.Name = "txtIdm_UI"
        Me.txtIdm_UI.Size = New System.Drawing.Size(385, 26)
        Me.txtIdm_UI.TabIndex = 1
        '
        'dgv_UI
        '
        Me.dgv_UI.AllowUserToAddRows = False
        Me.dgv_UI.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv_UI.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgv_UI.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_UI.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.UI_Column1, Me.UI_Column2, Me.UI_Column3, Me.UI_Column4, Me.UI_Column5, Me.UI_Column6, Me.UI_Column7, Me.UI_Column8, Me.UI_Column9, Me.UI_Column10, Me.UI_Column11, Me.UI_Column12, Me.UI_Column13, Me.UI_Column14, Me.UI_Column15})
        Me.dgv_UI.Location = New System.Drawing.Point(6, 136)
        Me.dgv_UI.Name = "dgv_UI"
        Me.dgv_UI.RowTemplate.Height = 21
        Me.dgv_UI.Size = New System.Drawing.Size(960, 396)
        Me.dgv_UI.StandardTab = True
        Me.dgv_UI.TabIndex = 30
        '
        'UI_Column1
        '
        Me.UI_Column1.HeaderText = "削除"
        Me.UI_Column1.Name = "UI_Column1"
        Me.UI_Column1.Text = "削除"
        Me.UI_Column1.UseColumnTextForButtonValue = True
        Me.UI_Column1.Width = 75
        '
        'UI_Column2
        '
        Me.UI_Column2.HeaderText = "IDm UID"
        Me.UI_Column2.MaxInputLength = 16
        Me.UI_Column2.Name = "UI_Column2"
        Me.UI_Column2.Width = 250
        '
        'UI_Column3
        '
        Me.UI_Column3.HeaderText = "氏名"
        Me.UI_Column3.MaxInputLength = 30
        Me.UI_Column3.Name = "UI_Column3"
        Me.UI_Column3.Width = 125
        '
        'UI_Column4
        '
        Me.UI_Column4.HeaderText = "扉番号"
        Me.UI_Column4.Name = "UI_Column4"
        Me.UI_Column4.ReadOnly = True
        '
        'UI_Column5
        '
        Me.UI_Column5.HeaderText = "開錠権限"
        Me.UI_Column5.Name = "UI_Column5"
        Me.UI_Column5.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.UI_Column5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.UI_Column5.Text = "権限設定"
        Me.UI_Column5.UseColumnTextForButtonValue = True
        Me.UI_Column5.Width = 125
        '
        'UI_Column6
        '
        Me.UI_Column6.HeaderText = "ID"
        Me.UI_Column6.MaxInputLength = 16
        Me.UI_Column6.Name = "UI_Column6"
        Me.UI_Column6.Width = 125
        '
        'UI_Column7
        '
        Me.UI_Column7.HeaderText = "カナ氏名"
        Me.UI_Column7.MaxInputLength = 30
        Me.UI_Column7.Name = "UI_Column7"
        Me.UI_Column7.Width = 125
        '
        'UI_Column8
        '
        Me.UI_Column8.HeaderText = "有無効フラグ"
        Me.UI_Column8.Name = "UI_Column8"
        Me.UI_Column8.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.UI_Column8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.UI_Column8.Width = 150
        '
        'UI_Column9
        '
        Me.UI_Column9.HeaderText = "カード有効期限"
        Me.UI_Column9.MaxInputLength = 8
        Me.UI_Column9.Name = "UI_Column9"
        Me.UI_Column9.Width = 175
        '
        'UI_Column10
        '
        Me.UI_Column10.HeaderText = "認証フラグ"
        Me.UI_Column10.Name = "UI_Column10"
        Me.UI_Column10.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.UI_Column10.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.UI_Column10.Width = 125
        '
        'UI_Column11
        '
        Me.UI_Column11.HeaderText = "利用者備考"
        Me.UI_Column11.MaxInputLength = 50
        Me.UI_Column11.Name = "UI_Column11"
        Me.UI_Column11.Width = 150
        '
        'UI_Column12
        '
        Me.UI_Column12.HeaderText = "ユーザーID"
        Me.UI_Column12.Name = "UI_Column12"
        Me.UI_Column12.Visible = False
        '
        'UI_Column13
        '
        Me.UI_Column13.HeaderText = "モード"
        Me.UI_Column13.Name = "UI_Column13"
        Me.UI_Column13.Visible = False
        '
        'UI_Column14
        '
        Me.UI_Column14.HeaderText = "EncryptID"
        Me.UI_Column14.Name = "UI_Column14"
        Me.UI_Column14.Visible = False
        '
        'UI_Column15
        '
        Me.UI_Column15.HeaderText = "DoorNo"
        Me.UI_Column15.Name = "UI_Column15"
        Me.UI_Column15.Visible = False
        '
        'tabDoorInfo
        '
        Me.tabDoorInfo.Controls.Add(Me.btnOutputExcel_DI)
        Me.tabDoorInfo.Controls.Add(Me.pnlDoorNo_DI)
        Me.tabDoorInfo.Controls.Add(Me.pnlUserName_DI)
        Me.tabDoorInfo.Controls.Add(Me.pnlIDm_DI)
        Me.tabDoorInfo.Controls.Add(Me.btnUpd_DI)
        Me.tabDoorInfo.Controls.Add(Me.btnOutputCsv_DI)
        Me.tabDoorInfo.Controls.Add(Me.btnInputCsv_DI)
        Me.tabDoorInfo.Controls.Add(Me.btnSearch_DI)
        Me.tabDoorInfo.Controls.Add(Me.btnClear_DI)
        Me.tabDoorInfo.Controls.Add(Me.pnlOption_DI)
        Me.tabDoorInfo.Controls.Add(Me.btnOption_DI)
        Me.tabDoorInfo.Controls.Add(Me.Label16)
        Me.tabDoorInfo.Controls.Add(Me.cmbUserName_DI)
        Me.tabDoorInfo.Controls.Add(Me.cmbDoorNo_DI)
        Me.tabDoorInfo.Controls.Add(Me.Label17)
        Me.tabDoorInfo.Controls.Add(Me.Label18)
        Me.tabDoorInfo.Controls.Add(Me.Label19)
        Me.tabDoorInfo.Controls.Add(Me.txtIdm_DI)
        Me.tabDoorInfo.Controls.Add(Me.dgv_DI)
        Me.tabDoorInfo.Location = New System.Drawing.Point(4, 34)
        Me.tabDoorInfo.Name = "tabDoorInfo"
        Me.tabDoorInfo.Size = New System.Drawing.Size(972, 592)
        Me.tabDoorInfo.TabIndex = 2
        Me.tabDoorInfo.Text = "扉情報"
        Me.tabDoorInfo.UseVisualStyleBackColor = True
        '
        'btnOutputExcel_DI
        '
        Me.btnOutputExcel_DI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOutputExcel_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOutputExcel_DI.Location = New System.Drawing.Point(594, 538)
        Me.btnOutputExcel_DI.Name = "btnOutputExcel_DI"
        Me.btnOutputExcel_DI.Size = New System.Drawing.Size(120, 48)
        Me.btnOutputExcel_DI.TabIndex = 32
        Me.btnOutputExcel_DI.Text = "Excel" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "書き出し"
        Me.btnOutputExcel_DI.UseVisualStyleBackColor = True
        '
        'pnlDoorNo_DI
        '
        Me.pnlDoorNo_DI.Controls.Add(Me.rbtnDoorNo0_DI)
        Me.pnlDoorNo_DI.Controls.Add(Me.rbtnDoorNo1_DI)
        Me.pnlDoorNo_DI.Location = New System.Drawing.Point(663, 76)
        Me.pnlDoorNo_DI.Name = "pnlDoorNo_DI"
        Me.pnlDoorNo_DI.Size = New System.Drawing.Size(190, 27)
        Me.pnlDoorNo_DI.TabIndex = 10
        '
        'rbtnDoorNo0_DI
        '
        Me.rbtnDoorNo0_DI.AutoSize = True
        Me.rbtnDoorNo0_DI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnDoorNo0_DI.Name = "rbtnDoorNo0_DI"
        Me.rbtnDoorNo0_DI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnDoorNo0_DI.TabIndex = 11
        Me.rbtnDoorNo0_DI.TabStop = True
        Me.rbtnDoorNo0_DI.Text = "と等しい"
        Me.rbtnDoorNo0_DI.UseVisualStyleBackColor = True
        '
        'rbtnDoorNo1_DI
        '
        Me.rbtnDoorNo1_DI.AutoSize = True
        Me.rbtnDoorNo1_DI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnDoorNo1_DI.Name = "rbtnDoorNo1_DI"
        Me.rbtnDoorNo1_DI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnDoorNo1_DI.TabIndex = 12
        Me.rbtnDoorNo1_DI.TabStop = True
        Me.rbtnDoorNo1_DI.Text = "を含む"
        Me.rbtnDoorNo1_DI.UseVisualStyleBackColor = True
        '
        'pnlUserName_DI
        '
        Me.pnlUserName_DI.Controls.Add(Me.rbtnUserName0_DI)
        Me.pnlUserName_DI.Controls.Add(Me.rbtnUserName1_DI)
        Me.pnlUserName_DI.Location = New System.Drawing.Point(663, 48)
        Me.pnlUserName_DI.Name = "pnlUserName_DI"
        Me.pnlUserName_DI.Size = New System.Drawing.Size(190, 27)
        Me.pnlUserName_DI.TabIndex = 6
        '
        'rbtnUserName0_DI
        '
        Me.rbtnUserName0_DI.AutoSize = True
        Me.rbtnUserName0_DI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnUserName0_DI.Name = "rbtnUserName0_DI"
        Me.rbtnUserName0_DI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnUserName0_DI.TabIndex = 7
        Me.rbtnUserName0_DI.TabStop = True
        Me.rbtnUserName0_DI.Text = "と等しい"
        Me.rbtnUserName0_DI.UseVisualStyleBackColor = True
        '
        'rbtnUserName1_DI
        '
        Me.rbtnUserName1_DI.AutoSize = True
        Me.rbtnUserName1_DI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnUserName1_DI.Name = "rbtnUserName1_DI"
        Me.rbtnUserName1_DI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnUserName1_DI.TabIndex = 8
        Me.rbtnUserName1_DI.TabStop = True
        Me.rbtnUserName1_DI.Text = "を含む"
        Me.rbtnUserName1_DI.UseVisualStyleBackColor = True
        '
        'pnlIDm_DI
        '
        Me.pnlIDm_DI.Controls.Add(Me.rbtnIDm0_DI)
        Me.pnlIDm_DI.Controls.Add(Me.rbtnIDm1_DI)
        Me.pnlIDm_DI.Location = New System.Drawing.Point(663, 20)
        Me.pnlIDm_DI.Name = "pnlIDm_DI"
        Me.pnlIDm_DI.Size = New System.Drawing.Size(190, 27)
        Me.pnlIDm_DI.TabIndex = 2
        '
        'rbtnIDm0_DI
        '
        Me.rbtnIDm0_DI.AutoSize = True
        Me.rbtnIDm0_DI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnIDm0_DI.Name = "rbtnIDm0_DI"
        Me.rbtnIDm0_DI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnIDm0_DI.TabIndex = 3
        Me.rbtnIDm0_DI.TabStop = True
        Me.rbtnIDm0_DI.Text = "と等しい"
        Me.rbtnIDm0_DI.UseVisualStyleBackColor = True
        '
        'rbtnIDm1_DI
        '
        Me.rbtnIDm1_DI.AutoSize = True
        Me.rbtnIDm1_DI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnIDm1_DI.Name = "rbtnIDm1_DI"
        Me.rbtnIDm1_DI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnIDm1_DI.TabIndex = 4
        Me.rbtnIDm1_DI.TabStop = True
        Me.rbtnIDm1_DI.Text = "を含む"
        Me.rbtnIDm1_DI.UseVisualStyleBackColor = True
        '
        'btnUpd_DI
        '
        Me.btnUpd_DI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpd_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnUpd_DI.Location = New System.Drawing.Point(468, 538)
        Me.btnUpd_DI.Name = "btnUpd_DI"
        Me.btnUpd_DI.Size = New System.Drawing.Size(120, 48)
        Me.btnUpd_DI.TabIndex = 31
        Me.btnUpd_DI.Text = "更新"
        Me.btnUpd_DI.UseVisualStyleBackColor = True
        '
        'btnOutputCsv_DI
        '
        Me.btnOutputCsv_DI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOutputCsv_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOutputCsv_DI.Location = New System.Drawing.Point(3, 538)
        Me.btnOutputCsv_DI.Name = "btnOutputCsv_DI"
        Me.btnOutputCsv_DI.Size = New System.Drawing.Size(120, 48)
        Me.btnOutputCsv_DI.TabIndex = 33
        Me.btnOutputCsv_DI.Text = "CSV" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "書き出し"
        Me.btnOutputCsv_DI.UseVisualStyleBackColor = True
        '
        'btnInputCsv_DI
        '
        Me.btnInputCsv_DI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInputCsv_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnInputCsv_DI.Location = New System.Drawing.Point(129, 538)
        Me.btnInputCsv_DI.Name = "btnInputCsv_DI"
        Me.btnInputCsv_DI.Size = New System.Drawing.Size(120, 48)
        Me.btnInputCsv_DI.TabIndex = 34
        Me.btnInputCsv_DI.Text = "CSV" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "読込み"
        Me.btnInputCsv_DI.UseVisualStyleBackColor = True
        '
        'btnSearch_DI
        '
        Me.btnSearch_DI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnSearch_DI.Location = New System.Drawing.Point(720, 538)
        Me.btnSearch_DI.Name = "btnSearch_DI"
        Me.btnSearch_DI.Size = New System.Drawing.Size(120, 48)
        Me.btnSearch_DI.TabIndex = 35
        Me.btnSearch_DI.Text = "扉検索"
        Me.btnSearch_DI.UseVisualStyleBackColor = True
        '
        'btnClear_DI
        '
        Me.btnClear_DI.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnClear_DI.Location = New System.Drawing.Point(846, 538)
        Me.btnClear_DI.Name = "btnClear_DI"
        Me.btnClear_DI.Size = New System.Drawing.Size(120, 48)
        Me.btnClear_DI.TabIndex = 36
        Me.btnClear_DI.Text = "クリア"
        Me.btnClear_DI.UseVisualStyleBackColor = True
        '
        'pnlOption_DI
        '
        Me.pnlOption_DI.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOption_DI.Controls.Add(Me.Panel3)
        Me.pnlOption_DI.Controls.Add(Me.Panel4)
        Me.pnlOption_DI.Controls.Add(Me.pnlID_DI)
        Me.pnlOption_DI.Controls.Add(Me.Label33)
        Me.pnlOption_DI.Controls.Add(Me.txtExpDate_DI)
        Me.pnlOption_DI.Controls.Add(Me.txtRemark_DI)
        Me.pnlOption_DI.Controls.Add(Me.txtId_DI)
        Me.pnlOption_DI.Controls.Add(Me.Label34)
        Me.pnlOption_DI.Controls.Add(Me.cmbCertFlg_DI)
        Me.pnlOption_DI.Controls.Add(Me.Label35)
        Me.pnlOption_DI.Controls.Add(Me.Label36)
        Me.pnlOption_DI.Controls.Add(Me.cmbVldFlg_DI)
        Me.pnlOption_DI.Controls.Add(Me.Label37)
        Me.pnlOption_DI.Controls.Add(Me.Label38)
        Me.pnlOption_DI.Controls.Add(Me.txtUserKanaName_DI)
        Me.pnlOption_DI.Location = New System.Drawing.Point(22, 136)
        Me.pnlOption_DI.Name = "pnlOption_DI"
        Me.pnlOption_DI.Size = New System.Drawing.Size(843, 127)
        Me.pnlOption_DI.TabIndex = 14
        Me.pnlOption_DI.Visible = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.rbtnRemark0_DI)
        Me.Panel3.Controls.Add(Me.rbtnRemark1_DI)
        Me.Panel3.Location = New System.Drawing.Point(640, 92)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(190, 27)
        Me.Panel3.TabIndex = 27
        '
        'rbtnRemark0_DI
        '
        Me.rbtnRemark0_DI.AutoSize = True
        Me.rbtnRemark0_DI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnRemark0_DI.Name = "rbtnRemark0_DI"
        Me.rbtnRemark0_DI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnRemark0_DI.TabIndex = 28
        Me.rbtnRemark0_DI.TabStop = True
        Me.rbtnRemark0_DI.Text = "と等しい"
        Me.rbtnRemark0_DI.UseVisualStyleBackColor = True
        '
        'rbtnRemark1_DI
        '
        Me.rbtnRemark1_DI.AutoSize = True
        Me.rbtnRemark1_DI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnRemark1_DI.Name = "rbtnRemark1_DI"
        Me.rbtnRemark1_DI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnRemark1_DI.TabIndex = 29
        Me.rbtnRemark1_DI.TabStop = True
        Me.rbtnRemark1_DI.Text = "を含む"
        Me.rbtnRemark1_DI.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.rbtnUserKanaName0_DI)
        Me.Panel4.Controls.Add(Me.rbtnUserKanaName1_DI)
        Me.Panel4.Location = New System.Drawing.Point(640, 34)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(190, 27)
        Me.Panel4.TabIndex = 20
        '
        'rbtnUserKanaName0_DI
        '
        Me.rbtnUserKanaName0_DI.AutoSize = True
        Me.rbtnUserKanaName0_DI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnUserKanaName0_DI.Name = "rbtnUserKanaName0_DI"
        Me.rbtnUserKanaName0_DI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnUserKanaName0_DI.TabIndex = 21
        Me.rbtnUserKanaName0_DI.TabStop = True
        Me.rbtnUserKanaName0_DI.Text = "と等しい"
        Me.rbtnUserKanaName0_DI.UseVisualStyleBackColor = True
        '
        'rbtnUserKanaName1_DI
        '
        Me.rbtnUserKanaName1_DI.AutoSize = True
        Me.rbtnUserKanaName1_DI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnUserKanaName1_DI.Name = "rbtnUserKanaName1_DI"
        Me.rbtnUserKanaName1_DI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnUserKanaName1_DI.TabIndex = 22
        Me.rbtnUserKanaName1_DI.TabStop = True
        Me.rbtnUserKanaName1_DI.Text = "を含む"
        Me.rbtnUserKanaName1_DI.UseVisualStyleBackColor = True
        '
        'pnlID_DI
        '
        Me.pnlID_DI.Controls.Add(Me.rbtnId0_DI)
        Me.pnlID_DI.Controls.Add(Me.rbtnId1_DI)
        Me.pnlID_DI.Location = New System.Drawing.Point(640, 6)
        Me.pnlID_DI.Name = "pnlID_DI"
        Me.pnlID_DI.Size = New System.Drawing.Size(190, 27)
        Me.pnlID_DI.TabIndex = 16
        '
        'rbtnId0_DI
        '
        Me.rbtnId0_DI.AutoSize = True
        Me.rbtnId0_DI.Location = New System.Drawing.Point(3, 3)
        Me.rbtnId0_DI.Name = "rbtnId0_DI"
        Me.rbtnId0_DI.Size = New System.Drawing.Size(88, 23)
        Me.rbtnId0_DI.TabIndex = 17
        Me.rbtnId0_DI.TabStop = True
        Me.rbtnId0_DI.Text = "と等しい"
        Me.rbtnId0_DI.UseVisualStyleBackColor = True
        '
        'rbtnId1_DI
        '
        Me.rbtnId1_DI.AutoSize = True
        Me.rbtnId1_DI.Location = New System.Drawing.Point(105, 2)
        Me.rbtnId1_DI.Name = "rbtnId1_DI"
        Me.rbtnId1_DI.Size = New System.Drawing.Size(76, 23)
        Me.rbtnId1_DI.TabIndex = 18
        Me.rbtnId1_DI.TabStop = True
        Me.rbtnId1_DI.Text = "を含む"
        Me.rbtnId1_DI.UseVisualStyleBackColor = True
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label33.Location = New System.Drawing.Point(9, 89)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(108, 19)
        Me.Label33.TabIndex = 60
        Me.Label33.Text = "利用者備考:"
        '
        'txtExpDate_DI
        '
        Me.txtExpDate_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtExpDate_DI.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtExpDate_DI.Location = New System.Drawing.Point(403, 63)
        Me.txtExpDate_DI.MaxLength = 8
        Me.txtExpDate_DI.Name = "txtExpDate_DI"
        Me.txtExpDate_DI.Size = New System.Drawing.Size(136, 26)
        Me.txtExpDate_DI.TabIndex = 24
        '
        'txtRemark_DI
        '
        Me.txtRemark_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtRemark_DI.ImeMode = System.Windows.Forms.ImeMode.Hiragana
        Me.txtRemark_DI.Location = New System.Drawing.Point(249, 93)
        Me.txtRemark_DI.MaxLength = 50
        Me.txtRemark_DI.Name = "txtRemark_DI"
        Me.txtRemark_DI.Size = New System.Drawing.Size(385, 26)
        Me.txtRemark_DI.TabIndex = 26
        '
        'txtId_DI
        '
        Me.txtId_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtId_DI.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtId_DI.Location = New System.Drawing.Point(249, 6)
        Me.txtId_DI.MaxLength = 16
        Me.txtId_DI.Name = "txtId_DI"
        Me.txtId_DI.Size = New System.Drawing.Size(385, 26)
        Me.txtId_DI.TabIndex = 15
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label34.Location = New System.Drawing.Point(9, 9)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(30, 19)
        Me.Label34.TabIndex = 57
        Me.Label34.Text = "ID:"
        '
        'cmbCertFlg_DI
        '
        Me.cmbCertFlg_DI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCertFlg_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbCertFlg_DI.FormattingEnabled = True
        Me.cmbCertFlg_DI.Location = New System.Drawing.Point(640, 63)
        Me.cmbCertFlg_DI.Name = "cmbCertFlg_DI"
        Me.cmbCertFlg_DI.Size = New System.Drawing.Size(136, 27)
        Me.cmbCertFlg_DI.TabIndex = 25
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label35.Location = New System.Drawing.Point(545, 64)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(92, 19)
        Me.Label35.TabIndex = 56
        Me.Label35.Text = "認証フラグ:"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label36.Location = New System.Drawing.Point(264, 64)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(133, 19)
        Me.Label36.TabIndex = 54
        Me.Label36.Text = "カード有効期限:"
        '
        'cmbVldFlg_DI
        '
        Me.cmbVldFlg_DI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVldFlg_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbVldFlg_DI.FormattingEnabled = True
        Me.cmbVldFlg_DI.Location = New System.Drawing.Point(122, 63)
        Me.cmbVldFlg_DI.Name = "cmbVldFlg_DI"
        Me.cmbVldFlg_DI.Size = New System.Drawing.Size(136, 27)
        Me.cmbVldFlg_DI.TabIndex = 23
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label37.Location = New System.Drawing.Point(9, 63)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(111, 19)
        Me.Label37.TabIndex = 53
        Me.Label37.Text = "有無効フラグ:"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label38.Location = New System.Drawing.Point(9, 35)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(80, 19)
        Me.Label38.TabIndex = 51
        Me.Label38.Text = "カナ氏名:"
        '
        'txtUserKanaName_DI
        '
        Me.txtUserKanaName_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtUserKanaName_DI.ImeMode = System.Windows.Forms.ImeMode.Katakana
        Me.txtUserKanaName_DI.Location = New System.Drawing.Point(249, 35)
        Me.txtUserKanaName_DI.MaxLength = 30
        Me.txtUserKanaName_DI.Name = "txtUserKanaName_DI"
        Me.txtUserKanaName_DI.Size = New System.Drawing.Size(385, 26)
        Me.txtUserKanaName_DI.TabIndex = 19
        '
        'btnOption_DI
        '
        Me.btnOption_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnOption_DI.Location = New System.Drawing.Point(3, 105)
        Me.btnOption_DI.Name = "btnOption_DI"
        Me.btnOption_DI.Size = New System.Drawing.Size(30, 30)
        Me.btnOption_DI.TabIndex = 13
        Me.btnOption_DI.Text = "＋"
        Me.btnOption_DI.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label16.Location = New System.Drawing.Point(32, 111)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(82, 19)
        Me.Label16.TabIndex = 50
        Me.Label16.Text = "オプション:"
        '
        'cmbUserName_DI
        '
        Me.cmbUserName_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbUserName_DI.FormattingEnabled = True
        Me.cmbUserName_DI.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.cmbUserName_DI.Location = New System.Drawing.Point(272, 48)
        Me.cmbUserName_DI.MaxLength = 30
        Me.cmbUserName_DI.Name = "cmbUserName_DI"
        Me.cmbUserName_DI.Size = New System.Drawing.Size(385, 27)
        Me.cmbUserName_DI.TabIndex = 5
        '
        'cmbDoorNo_DI
        '
        Me.cmbDoorNo_DI.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDoorNo_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbDoorNo_DI.FormattingEnabled = True
        Me.cmbDoorNo_DI.Location = New System.Drawing.Point(272, 76)
        Me.cmbDoorNo_DI.Name = "cmbDoorNo_DI"
        Me.cmbDoorNo_DI.Size = New System.Drawing.Size(385, 27)
        Me.cmbDoorNo_DI.TabIndex = 9
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label17.Location = New System.Drawing.Point(32, 79)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(70, 19)
        Me.Label17.TabIndex = 46
        Me.Label17.Text = "扉番号:"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label18.Location = New System.Drawing.Point(32, 51)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(51, 19)
        Me.Label18.TabIndex = 44
        Me.Label18.Text = "氏名:"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label19.Location = New System.Drawing.Point(32, 23)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(218, 19)
        Me.Label19.TabIndex = 43
        Me.Label19.Text = "IDm:(Felica) UID:(MIFARE)"
        '
        'txtIdm_DI
        '
        Me.txtIdm_DI.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtIdm_DI.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtIdm_DI.Location = New System.Drawing.Point(272, 21)
        Me.txtIdm_DI.MaxLength = 16
        Me.txtIdm_DI.Name = "txtIdm_DI"
        Me.txtIdm_DI.Size = New System.Drawing.Size(385, 26)
        Me.txtIdm_DI.TabIndex = 1
        '
        'dgv_DI
        '
        Me.dgv_DI.AllowUserToAddRows = False
        Me.dgv_DI.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv_DI.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgv_DI.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_DI.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DI_Column1, Me.DI_Column2, Me.DI_Column3, Me.DI_Column4, Me.DI_Column5, Me.DI_Column6, Me.DI_Column7, Me.DI_Column8, Me.DI_Column9, Me.DI_Column10, Me.DI_Column11, Me.DI_Column12, Me.DI_Column13})
        Me.dgv_DI.Location = New System.Drawing.Point(6, 136)
        Me.dgv_DI.Name = "dgv_DI"
        Me.dgv_DI.RowTemplate.Height = 21
        Me.dgv_DI.Size = New System.Drawing.Size(960, 396)
        Me.dgv_DI.StandardTab = True
        Me.dgv_DI.TabIndex = 30
        '
        'DI_Column1
        '
        Me.DI_Column1.HeaderText = "削除"
        Me.DI_Column1.Name = "DI_Column1"
        Me.DI_Column1.ReadOnly = True
        Me.DI_Column1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DI_Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.DI_Column1.Text = "削除"
        Me.DI_Column1.UseColumnTextForButtonValue = True
        Me.DI_Column1.Width = 75
        '
        'DI_Column2
        '
        Me.DI_Column2.HeaderText = "扉番号"
        Me.DI_Column2.MaxInputLength = 3
        Me.DI_Column2.Name = "DI_Column2"
        '
        'DI_Column3
        '
        Me.DI_Column3.HeaderText = "備考"
        Me.DI_Column3.MaxInputLength = 50
        Me.DI_Column3.Name = "DI_Column3"
        '
        'DI_Column4
        '
        Me.DI_Column4.HeaderText = "R/Wタイプ"
        Me.DI_Column4.Name = "DI_Column4"
        Me.DI_Column4.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DI_Column4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.DI_Column4.Width = 175
        '
        'DI_Column5
        '
        Me.DI_Column5.HeaderText = "IDm UID"
        Me.DI_Column5.Name = "DI_Column5"
        Me.DI_Column5.ReadOnly = True
        '
        'DI_Column6
        '
        Me.DI_Column6.HeaderText = "開錠権限"
        Me.DI_Column6.Name = "DI_Column6"
        Me.DI_Column6.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DI_Column6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.DI_Column6.Text = "権限設定"
        Me.DI_Column6.UseColumnTextForButtonValue = True
        Me.DI_Column6.Width = 125
        '
        'DI_Column7
        '
        Me.DI_Column7.HeaderText = "企業コード"
        Me.DI_Column7.MaxInputLength = 4
        Me.DI_Column7.Name = "DI_Column7"
        Me.DI_Column7.Width = 125
        '
        'DI_Column8
        '
        Me.DI_Column8.HeaderText = "基板番号"
        Me.DI_Column8.MaxInputLength = 30
        Me.DI_Column8.Name = "DI_Column8"
        Me.DI_Column8.Width = 125
        '
        'DI_Column9
        '
        Me.DI_Column9.HeaderText = "シリアル番号"
        Me.DI_Column9.MaxInputLength = 9
        Me.DI_Column9.Name = "DI_Column9"
        Me.DI_Column9.Width = 150
        '
        'DI_Column10
        '
        Me.DI_Column10.HeaderText = "ロット番号"
        Me.DI_Column10.MaxInputLength = 10
        Me.DI_Column10.Name = "DI_Column10"
        Me.DI_Column10.Width = 150
        '
        'DI_Column11
        '
        Me.DI_Column11.HeaderText = "履歴取得日"
        Me.DI_Column11.Name = "DI_Column11"
        Me.DI_Column11.ReadOnly = True
        Me.DI_Column11.Width = 225
        '
        'DI_Column12
        '
        Me.DI_Column12.HeaderText = "モード"
        Me.DI_Column12.Name = "DI_Column12"
        Me.DI_Column12.Visible = False
        '
        'DI_Column13
        '
        Me.DI_Column13.HeaderText = "UsersId"
        Me.DI_Column13.Name = "DI_Column13"
        Me.DI_Column13.Visible = False
        '
        'tabTimeSetting
        '
        Me.tabTimeSetting.Controls.Add(Me.dgv_TS)
        Me.tabTimeSetting.Controls.Add(Me.btnSetting_TS)
        Me.tabTimeSetting.Controls.Add(Me.pnlSelectTime_TS)
        Me.tabTimeSetting.Controls.Add(Me.txtTime_TS)
        Me.tabTimeSetting.Controls.Add(Me.txtDate_TS)
        Me.tabTimeSetting.Location = New System.Drawing.Point(4, 34)
        Me.tabTimeSetting.Name = "tabTimeSetting"
        Me.tabTimeSetting.Size = New System.Drawing.Size(972, 592)
        Me.tabTimeSetting.TabIndex = 3
        Me.tabTimeSetting.Text = "時刻設定"
        Me.tabTimeSetting.UseVisualStyleBackColor = True
        '
        'dgv_TS
        '
        Me.dgv_TS.AllowUserToAddRows = False
        Me.dgv_TS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgv_TS.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgv_TS.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_TS.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TS_Column1, Me.TS_Column2, Me.TS_Column3, Me.TS_Column4, Me.TS_Column5})
        Me.dgv_TS.Location = New System.Drawing.Point(48, 66)
        Me.dgv_TS.Name = "dgv_TS"
        Me.dgv_TS.RowTemplate.Height = 21
        Me.dgv_TS.Size = New System.Drawing.Size(820, 523)
        Me.dgv_TS.StandardTab = True
        Me.dgv_TS.TabIndex = 7
        '
        'TS_Column1
        '
        Me.TS_Column1.HeaderText = "扉番号"
        Me.TS_Column1.Name = "TS_Column1"
        Me.TS_Column1.ReadOnly = True
        Me.TS_Column1.Width = 150
        '
        'TS_Column2
        '
        Me.TS_Column2.HeaderText = "備考"
        Me.TS_Column2.Name = "TS_Column2"
        Me.TS_Column2.ReadOnly = True
        '
        'TS_Column3
        '
        Me.TS_Column3.HeaderText = "Ｒ／Ｗ基盤番号"
        Me.TS_Column3.Name = "TS_Column3"
        Me.TS_Column3.ReadOnly = True
        Me.TS_Column3.Width = 175
        '
        'TS_Column4
        '
        Me.TS_Column4.HeaderText = "前回の同期時刻"
        Me.TS_Column4.Name = "TS_Column4"
        Me.TS_Column4.ReadOnly = True
        Me.TS_Column4.Width = 175
        '
        'TS_Column5
        '
        Me.TS_Column5.HeaderText = "今回の同期時刻"
        Me.TS_Column5.Name = "TS_Column5"
        Me.TS_Column5.ReadOnly = True
        Me.TS_Column5.Width = 175
        '
        'btnSetting_TS
        '
        Me.btnSetting_TS.Location = New System.Drawing.Point(654, 18)
        Me.btnSetting_TS.Name = "btnSetting_TS"
        Me.btnSetting_TS.Size = New System.Drawing.Size(100, 30)
        Me.btnSetting_TS.TabIndex = 6
        Me.btnSetting_TS.Text = "時刻同期"
        Me.btnSetting_TS.UseVisualStyleBackColor = True
        '
        'pnlSelectTime_TS
        '
        Me.pnlSelectTime_TS.Controls.Add(Me.rbtnSelectTime0_TS)
        Me.pnlSelectTime_TS.Controls.Add(Me.rbtnSelectTime1_TS)
        Me.pnlSelectTime_TS.Location = New System.Drawing.Point(27, 21)
        Me.pnlSelectTime_TS.Name = "pnlSelectTime_TS"
        Me.pnlSelectTime_TS.Size = New System.Drawing.Size(401, 27)
        Me.pnlSelectTime_TS.TabIndex = 1
        '
        'rbtnSelectTime0_TS
        '
        Me.rbtnSelectTime0_TS.AutoSize = True
        Me.rbtnSelectTime0_TS.Location = New System.Drawing.Point(3, 3)
        Me.rbtnSelectTime0_TS.Name = "rbtnSelectTime0_TS"
        Me.rbtnSelectTime0_TS.Size = New System.Drawing.Size(197, 23)
        Me.rbtnSelectTime0_TS.TabIndex = 2
        Me.rbtnSelectTime0_TS.TabStop = True
        Me.rbtnSelectTime0_TS.Text = "現在のPC時刻に設定"
        Me.rbtnSelectTime0_TS.UseVisualStyleBackColor = True
        '
        'rbtnSelectTime1_TS
        '
        Me.rbtnSelectTime1_TS.AutoSize = True
        Me.rbtnSelectTime1_TS.Location = New System.Drawing.Point(211, 2)
        Me.rbtnSelectTime1_TS.Name = "rbtnSelectTime1_TS"
        Me.rbtnSelectTime1_TS.Size = New System.Drawing.Size(185, 23)
        Me.rbtnSelectTime1_TS.TabIndex = 3
        Me.rbtnSelectTime1_TS.TabStop = True
        Me.rbtnSelectTime1_TS.Text = "指定した日時に設定"
        Me.rbtnSelectTime1_TS.UseVisualStyleBackColor = True
        '
        'txtTime_TS
        '
        Me.txtTime_TS.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtTime_TS.Location = New System.Drawing.Point(550, 21)
        Me.txtTime_TS.MaxLength = 8
        Me.txtTime_TS.Name = "txtTime_TS"
        Me.txtTime_TS.Size = New System.Drawing.Size(98, 26)
        Me.txtTime_TS.TabIndex = 5
        '
        'txtDate_TS
        '
        Me.txtDate_TS.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtDate_TS.Location = New System.Drawing.Point(434, 21)
        Me.txtDate_TS.MaxLength = 10
        Me.txtDate_TS.Name = "txtDate_TS"
        Me.txtDate_TS.Size = New System.Drawing.Size(110, 26)
        Me.txtDate_TS.TabIndex = 4
        '
        'tabSetting
        '
        Me.tabSetting.Controls.Add(Me.pnlShowCsv)
        Me.tabSetting.Controls.Add(Me.btnUpdFontColor_Set)
        Me.tabSetting.Controls.Add(Me.Label39)
        Me.tabSetting.Controls.Add(Me.dgvColor_Set)
        Me.tabSetting.Controls.Add(Me.cmbDataType_Set)
        Me.tabSetting.Controls.Add(Me.btnUpdCertificate_Set)
        Me.tabSetting.Controls.Add(Me.dgv_SET)
        Me.tabSetting.Controls.Add(Me.Label20)
        Me.tabSetting.Controls.Add(Me.btnRefDefaultLogDir_Set)
        Me.tabSetting.Controls.Add(Me.btnUpdDefaultLogDir_Set)
        Me.tabSetting.Controls.Add(Me.txtDefaultLogDir_Set)
        Me.tabSetting.Controls.Add(Me.Label21)
        Me.tabSetting.Controls.Add(Me.btnUpdDataType_Set)
        Me.tabSetting.Controls.Add(Me.Label23)
        Me.tabSetting.Controls.Add(Me.btnUpdSsfcflg_Set)
        Me.tabSetting.Controls.Add(Me.Panel1)
        Me.tabSetting.Controls.Add(Me.Label24)
        Me.tabSetting.Controls.Add(Me.btnUpdDoLogin_Set)
        Me.tabSetting.Controls.Add(Me.pnlDoLogin_Set)
        Me.tabSetting.Controls.Add(Me.Label25)
        Me.tabSetting.Controls.Add(Me.Label26)
        Me.tabSetting.Location = New System.Drawing.Point(4, 34)
        Me.tabSetting.Name = "tabSetting"
        Me.tabSetting.Size = New System.Drawing.Size(972, 592)
        Me.tabSetting.TabIndex = 4
        Me.tabSetting.Text = "設定"
        Me.tabSetting.UseVisualStyleBackColor = True
        '
        'pnlShowCsv
        '
        Me.pnlShowCsv.Location = New System.Drawing.Point(3, 3)
        Me.pnlShowCsv.Name = "pnlShowCsv"
        Me.pnlShowCsv.Size = New System.Drawing.Size(10, 10)
        Me.pnlShowCsv.TabIndex = 47
        '
        'btnUpdFontColor_Set
        '
        Me.btnUpdFontColor_Set.Location = New System.Drawing.Point(199, 420)
        Me.btnUpdFontColor_Set.Name = "btnUpdFontColor_Set"
        Me.btnUpdFontColor_Set.Size = New System.Drawing.Size(80, 30)
        Me.btnUpdFontColor_Set.TabIndex = 45
        Me.btnUpdFontColor_Set.Text = "変更"
        Me.btnUpdFontColor_Set.UseVisualStyleBackColor = True
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label39.Location = New System.Drawing.Point(41, 426)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(152, 19)
        Me.Label39.TabIndex = 46
        Me.Label39.Text = "・履歴情報文字色"
        '
        'dgvColor_Set
        '
        Me.dgvColor_Set.AllowUserToAddRows = False
        Me.dgvColor_Set.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgvColor_Set.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvColor_Set.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SET_C_Column1, Me.SET_C_Column2, Me.SET_C_Column3, Me.SET_C_Column4, Me.SET_C_Column5})
        Me.dgvColor_Set.Location = New System.Drawing.Point(40, 453)
        Me.dgvColor_Set.Name = "dgvColor_Set"
        Me.dgvColor_Set.RowHeadersWidth = 60
        Me.dgvColor_Set.RowTemplate.Height = 21
        Me.dgvColor_Set.Size = New System.Drawing.Size(562, 81)
        Me.dgvColor_Set.StandardTab = True
        Me.dgvColor_Set.TabIndex = 44
        '
        'SET_C_Column1
        '
        DataGridViewCellStyle1.Format = "t"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.SET_C_Column1.DefaultCellStyle = DataGridViewCellStyle1
        Me.SET_C_Column1.HeaderText = "開始時刻"
        Me.SET_C_Column1.MaxInputLength = 5
        Me.SET_C_Column1.Name = "SET_C_Column1"
        Me.SET_C_Column1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SET_C_Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.SET_C_Column1.Width = 150
        '
        'SET_C_Column2
        '
        DataGridViewCellStyle2.Format = "t"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.SET_C_Column2.DefaultCellStyle = DataGridViewCellStyle2
        Me.SET_C_Column2.HeaderText = "終了時刻"
        Me.SET_C_Column2.MaxInputLength = 5
        Me.SET_C_Column2.Name = "SET_C_Column2"
        Me.SET_C_Column2.Width = 150
        '
        'SET_C_Column3
        '
        Me.SET_C_Column3.HeaderText = "表示色"
        Me.SET_C_Column3.Name = "SET_C_Column3"
        Me.SET_C_Column3.ReadOnly = True
        '
        'SET_C_Column4
        '
        Me.SET_C_Column4.HeaderText = "色設定"
        Me.SET_C_Column4.Name = "SET_C_Column4"
        Me.SET_C_Column4.Text = "色設定"
        Me.SET_C_Column4.UseColumnTextForButtonValue = True
        '
        'SET_C_Column5
        '
        Me.SET_C_Column5.HeaderText = "value"
        Me.SET_C_Column5.Name = "SET_C_Column5"
        Me.SET_C_Column5.Visible = False
        '
        'cmbDataType_Set
        '
        Me.cmbDataType_Set.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDataType_Set.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbDataType_Set.FormattingEnabled = True
        Me.cmbDataType_Set.Location = New System.Drawing.Point(211, 332)
        Me.cmbDataType_Set.Name = "cmbDataType_Set"
        Me.cmbDataType_Set.Size = New System.Drawing.Size(313, 27)
        Me.cmbDataType_Set.TabIndex = 10
        '
        'btnUpdCertificate_Set
        '
        Me.btnUpdCertificate_Set.Location = New System.Drawing.Point(156, 86)
        Me.btnUpdCertificate_Set.Name = "btnUpdCertificate_Set"
        Me.btnUpdCertificate_Set.Size = New System.Drawing.Size(80, 30)
        Me.btnUpdCertificate_Set.TabIndex = 5
        Me.btnUpdCertificate_Set.Text = "変更"
        Me.btnUpdCertificate_Set.UseVisualStyleBackColor = True
        '
        'dgv_SET
        '
        Me.dgv_SET.AllowUserToAddRows = False
        Me.dgv_SET.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.dgv_SET.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_SET.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.SET_Column1, Me.SET_Column2, Me.SET_Column3, Me.SET_Column4, Me.SET_Column5, Me.SET_Column6, Me.SET_Column7})
        Me.dgv_SET.Location = New System.Drawing.Point(49, 122)
        Me.dgv_SET.Name = "dgv_SET"
        Me.dgv_SET.RowHeadersWidth = 60
        Me.dgv_SET.RowTemplate.Height = 21
        Me.dgv_SET.Size = New System.Drawing.Size(888, 127)
        Me.dgv_SET.StandardTab = True
        Me.dgv_SET.TabIndex = 6
        '
        'SET_Column1
        '
        Me.SET_Column1.HeaderText = "削除"
        Me.SET_Column1.Name = "SET_Column1"
        Me.SET_Column1.Text = "削除"
        Me.SET_Column1.UseColumnTextForButtonValue = True
        Me.SET_Column1.Width = 75
        '
        'SET_Column2
        '
        Me.SET_Column2.HeaderText = "ユーザーID"
        Me.SET_Column2.MaxInputLength = 20
        Me.SET_Column2.Name = "SET_Column2"
        Me.SET_Column2.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SET_Column2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'SET_Column3
        '
        Me.SET_Column3.HeaderText = "パスワード"
        Me.SET_Column3.MaxInputLength = 20
        Me.SET_Column3.Name = "SET_Column3"
        Me.SET_Column3.Width = 175
        '
        'SET_Column4
        '
        Me.SET_Column4.HeaderText = "パスワード確認用"
        Me.SET_Column4.MaxInputLength = 20
        Me.SET_Column4.Name = "SET_Column4"
        Me.SET_Column4.Width = 175
        '
        'SET_Column5
        '
        Me.SET_Column5.HeaderText = "利用者名"
        Me.SET_Column5.MaxInputLength = 20
        Me.SET_Column5.Name = "SET_Column5"
        Me.SET_Column5.Width = 150
        '
        'SET_Column6
        '
        Me.SET_Column6.HeaderText = "利用者権限"
        Me.SET_Column6.Name = "SET_Column6"
        Me.SET_Column6.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SET_Column6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.SET_Column6.Width = 150
        '
        'SET_Column7
        '
        Me.SET_Column7.HeaderText = "モード"
        Me.SET_Column7.Name = "SET_Column7"
        Me.SET_Column7.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label20.Location = New System.Drawing.Point(36, 91)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(114, 19)
        Me.Label20.TabIndex = 43
        Me.Label20.Text = "・管理者情報"
        '
        'btnRefDefaultLogDir_Set
        '
        Me.btnRefDefaultLogDir_Set.Location = New System.Drawing.Point(525, 289)
        Me.btnRefDefaultLogDir_Set.Name = "btnRefDefaultLogDir_Set"
        Me.btnRefDefaultLogDir_Set.Size = New System.Drawing.Size(80, 30)
        Me.btnRefDefaultLogDir_Set.TabIndex = 8
        Me.btnRefDefaultLogDir_Set.Text = "参照"
        Me.btnRefDefaultLogDir_Set.UseVisualStyleBackColor = True
        '
        'btnUpdDefaultLogDir_Set
        '
        Me.btnUpdDefaultLogDir_Set.Location = New System.Drawing.Point(610, 289)
        Me.btnUpdDefaultLogDir_Set.Name = "btnUpdDefaultLogDir_Set"
        Me.btnUpdDefaultLogDir_Set.Size = New System.Drawing.Size(80, 30)
        Me.btnUpdDefaultLogDir_Set.TabIndex = 9
        Me.btnUpdDefaultLogDir_Set.Text = "変更"
        Me.btnUpdDefaultLogDir_Set.UseVisualStyleBackColor = True
        '
        'txtDefaultLogDir_Set
        '
        Me.txtDefaultLogDir_Set.Location = New System.Drawing.Point(54, 289)
        Me.txtDefaultLogDir_Set.Name = "txtDefaultLogDir_Set"
        Me.txtDefaultLogDir_Set.Size = New System.Drawing.Size(468, 26)
        Me.txtDefaultLogDir_Set.TabIndex = 7
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label21.Location = New System.Drawing.Point(41, 267)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(218, 19)
        Me.Label21.TabIndex = 39
        Me.Label21.Text = "・ログファイル初期ディレクトリ"
        '
        'btnUpdDataType_Set
        '
        Me.btnUpdDataType_Set.Location = New System.Drawing.Point(611, 330)
        Me.btnUpdDataType_Set.Name = "btnUpdDataType_Set"
        Me.btnUpdDataType_Set.Size = New System.Drawing.Size(80, 30)
        Me.btnUpdDataType_Set.TabIndex = 11
        Me.btnUpdDataType_Set.Text = "変更"
        Me.btnUpdDataType_Set.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label23.Location = New System.Drawing.Point(41, 332)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(98, 19)
        Me.Label23.TabIndex = 36
        Me.Label23.Text = "・運用タイプ"
        '
        'btnUpdSsfcflg_Set
        '
        Me.btnUpdSsfcflg_Set.Location = New System.Drawing.Point(611, 366)
        Me.btnUpdSsfcflg_Set.Name = "btnUpdSsfcflg_Set"
        Me.btnUpdSsfcflg_Set.Size = New System.Drawing.Size(80, 30)
        Me.btnUpdSsfcflg_Set.TabIndex = 15
        Me.btnUpdSsfcflg_Set.Text = "変更"
        Me.btnUpdSsfcflg_Set.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.rbtnSsfcFlg0_Set)
        Me.Panel1.Controls.Add(Me.rbtnSsfcFlg1_Set)
        Me.Panel1.Location = New System.Drawing.Point(211, 366)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(394, 27)
        Me.Panel1.TabIndex = 12
        '
        'rbtnSsfcFlg0_Set
        '
        Me.rbtnSsfcFlg0_Set.AutoSize = True
        Me.rbtnSsfcFlg0_Set.Location = New System.Drawing.Point(17, 3)
        Me.rbtnSsfcFlg0_Set.Name = "rbtnSsfcFlg0_Set"
        Me.rbtnSsfcFlg0_Set.Size = New System.Drawing.Size(84, 23)
        Me.rbtnSsfcFlg0_Set.TabIndex = 13
        Me.rbtnSsfcFlg0_Set.TabStop = True
        Me.rbtnSsfcFlg0_Set.Text = "非対応"
        Me.rbtnSsfcFlg0_Set.UseVisualStyleBackColor = True
        '
        'rbtnSsfcFlg1_Set
        '
        Me.rbtnSsfcFlg1_Set.AutoSize = True
        Me.rbtnSsfcFlg1_Set.Location = New System.Drawing.Point(220, 3)
        Me.rbtnSsfcFlg1_Set.Name = "rbtnSsfcFlg1_Set"
        Me.rbtnSsfcFlg1_Set.Size = New System.Drawing.Size(65, 23)
        Me.rbtnSsfcFlg1_Set.TabIndex = 14
        Me.rbtnSsfcFlg1_Set.TabStop = True
        Me.rbtnSsfcFlg1_Set.Text = "対応"
        Me.rbtnSsfcFlg1_Set.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label24.Location = New System.Drawing.Point(41, 366)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(64, 19)
        Me.Label24.TabIndex = 33
        Me.Label24.Text = "・SSFC"
        '
        'btnUpdDoLogin_Set
        '
        Me.btnUpdDoLogin_Set.Location = New System.Drawing.Point(613, 42)
        Me.btnUpdDoLogin_Set.Name = "btnUpdDoLogin_Set"
        Me.btnUpdDoLogin_Set.Size = New System.Drawing.Size(80, 30)
        Me.btnUpdDoLogin_Set.TabIndex = 4
        Me.btnUpdDoLogin_Set.Text = "変更"
        Me.btnUpdDoLogin_Set.UseVisualStyleBackColor = True
        '
        'pnlDoLogin_Set
        '
        Me.pnlDoLogin_Set.Controls.Add(Me.rbtnDoLogin0_Set)
        Me.pnlDoLogin_Set.Controls.Add(Me.rbtnDoLogin1_Set)
        Me.pnlDoLogin_Set.Location = New System.Drawing.Point(206, 44)
        Me.pnlDoLogin_Set.Name = "pnlDoLogin_Set"
        Me.pnlDoLogin_Set.Size = New System.Drawing.Size(401, 27)
        Me.pnlDoLogin_Set.TabIndex = 1
        '
        'rbtnDoLogin0_Set
        '
        Me.rbtnDoLogin0_Set.AutoSize = True
        Me.rbtnDoLogin0_Set.Location = New System.Drawing.Point(17, 3)
        Me.rbtnDoLogin0_Set.Name = "rbtnDoLogin0_Set"
        Me.rbtnDoLogin0_Set.Size = New System.Drawing.Size(150, 23)
        Me.rbtnDoLogin0_Set.TabIndex = 2
        Me.rbtnDoLogin0_Set.TabStop = True
        Me.rbtnDoLogin0_Set.Text = "ログイン画面あり"
        Me.rbtnDoLogin0_Set.UseVisualStyleBackColor = True
        '
        'rbtnDoLogin1_Set
        '
        Me.rbtnDoLogin1_Set.AutoSize = True
        Me.rbtnDoLogin1_Set.Location = New System.Drawing.Point(221, 3)
        Me.rbtnDoLogin1_Set.Name = "rbtnDoLogin1_Set"
        Me.rbtnDoLogin1_Set.Size = New System.Drawing.Size(152, 23)
        Me.rbtnDoLogin1_Set.TabIndex = 3
        Me.rbtnDoLogin1_Set.TabStop = True
        Me.rbtnDoLogin1_Set.Text = "ログイン画面なし"
        Me.rbtnDoLogin1_Set.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label25.Location = New System.Drawing.Point(36, 47)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(152, 19)
        Me.Label25.TabIndex = 30
        Me.Label25.Text = "・ログイン画面表示"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label26.Location = New System.Drawing.Point(14, 12)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(627, 19)
        Me.Label26.TabIndex = 29
        Me.Label26.Text = "設定を変更される際は、取扱説明書をよくお読みいただいた上でお願いいたします。"
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnExit.Location = New System.Drawing.Point(924, 674)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(80, 48)
        Me.btnExit.TabIndex = 50
        Me.btnExit.Text = "終了"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'btnUpdPort
        '
        Me.btnUpdPort.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnUpdPort.Location = New System.Drawing.Point(640, 8)
        Me.btnUpdPort.Name = "btnUpdPort"
        Me.btnUpdPort.Size = New System.Drawing.Size(80, 30)
        Me.btnUpdPort.TabIndex = 3
        Me.btnUpdPort.Text = "変更"
        Me.btnUpdPort.UseVisualStyleBackColor = True
        '
        'HI_Column1
        '
        Me.HI_Column1.HeaderText = "扉番号"
        Me.HI_Column1.Name = "HI_Column1"
        Me.HI_Column1.ReadOnly = True
        '
        'HI_Column2
        '
        Me.HI_Column2.HeaderText = "備考"
        Me.HI_Column2.Name = "HI_Column2"
        Me.HI_Column2.ReadOnly = True
        '
        'HI_Column3
        '
        Me.HI_Column3.HeaderText = "開錠時刻"
        Me.HI_Column3.Name = "HI_Column3"
        Me.HI_Column3.ReadOnly = True
        Me.HI_Column3.Width = 225
        '
        'HI_Column4
        '
        Me.HI_Column4.HeaderText = "IDm UID"
        Me.HI_Column4.Name = "HI_Column4"
        Me.HI_Column4.ReadOnly = True
        Me.HI_Column4.Width = 225
        '
        'HI_Column5
        '
        Me.HI_Column5.HeaderText = "氏名"
        Me.HI_Column5.Name = "HI_Column5"
        Me.HI_Column5.ReadOnly = True
        '
        'HI_Column6
        '
        Me.HI_Column6.HeaderText = "状態"
        Me.HI_Column6.Name = "HI_Column6"
        Me.HI_Column6.ReadOnly = True
        Me.HI_Column6.Width = 125
        '
        'HI_Column7
        '
        Me.HI_Column7.HeaderText = "カード分類"
        Me.HI_Column7.Name = "HI_Column7"
        Me.HI_Column7.ReadOnly = True
        Me.HI_Column7.Visible = False
        Me.HI_Column7.Width = 125
        '
        'HI_Column8
        '
        Me.HI_Column8.HeaderText = "履歴取得日"
        Me.HI_Column8.Name = "HI_Column8"
        Me.HI_Column8.ReadOnly = True
        Me.HI_Column8.Width = 225
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1016, 734)
        Me.Controls.Add(Me.btnUpdPort)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.tabControl)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbInfraredPort)
        Me.Controls.Add(Me.cmbUsbPort)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.Text = "メイン"
        Me.tabControl.ResumeLayout(False)
        Me.tabHistoryInfo.ResumeLayout(False)
        Me.tabHistoryInfo.PerformLayout()
        Me.pnlDoorNo_HI.ResumeLayout(False)
        Me.pnlDoorNo_HI.PerformLayout()
        Me.pnlUserName_HI.ResumeLayout(False)
        Me.pnlUserName_HI.PerformLayout()
        Me.pnlIDm_HI.ResumeLayout(False)
        Me.pnlIDm_HI.PerformLayout()
        Me.pnlOption_HI.ResumeLayout(False)
        Me.pnlOption_HI.PerformLayout()
        Me.pnlRemark_HI.ResumeLayout(False)
        Me.pnlRemark_HI.PerformLayout()
        Me.pnlUserKanaName_HI.ResumeLayout(False)
        Me.pnlUserKanaName_HI.PerformLayout()
        Me.pnlID_HI.ResumeLayout(False)
        Me.pnlID_HI.PerformLayout()
        CType(Me.dgv_HI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabUserInfo.ResumeLayout(False)
        Me.tabUserInfo.PerformLayout()
        Me.pnlDoorNo_UI.ResumeLayout(False)
        Me.pnlDoorNo_UI.PerformLayout()
        Me.pnlUserName_UI.ResumeLayout(False)
        Me.pnlUserName_UI.PerformLayout()
        Me.pnlIDm_UI.ResumeLayout(False)
        Me.pnlIDm_UI.PerformLayout()
        Me.pnlOption_UI.ResumeLayout(False)
        Me.pnlOption_UI.PerformLayout()
        Me.pnlRemark_UI.ResumeLayout(False)
        Me.pnlRemark_UI.PerformLayout()
        Me.pnlUserKanaName_UI.ResumeLayout(False)
        Me.pnlUserKanaName_UI.PerformLayout()
        Me.pnlID_UI.ResumeLayout(False)
        Me.pnlID_UI.PerformLayout()
        CType(Me.dgv_UI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDoorInfo.ResumeLayout(False)
        Me.tabDoorInfo.PerformLayout()
        Me.pnlDoorNo_DI.ResumeLayout(False)
        Me.pnlDoorNo_DI.PerformLayout()
        Me.pnlUserName_DI.ResumeLayout(False)
        Me.pnlUserName_DI.PerformLayout()
        Me.pnlIDm_DI.ResumeLayout(False)
        Me.pnlIDm_DI.PerformLayout()
        Me.pnlOption_DI.ResumeLayout(False)
        Me.pnlOption_DI.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.pnlID_DI.ResumeLayout(False)
        Me.pnlID_DI.PerformLayout()
        CType(Me.dgv_DI, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabTimeSetting.ResumeLayout(False)
        Me.tabTimeSetting.PerformLayout()
        CType(Me.dgv_TS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSelectTime_TS.ResumeLayout(False)
        Me.pnlSelectTime_TS.PerformLayout()
        Me.tabSetting.ResumeLayout(False)
        Me.tabSetting.PerformLayout()
        CType(Me.dgvColor_Set, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgv_SET, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlDoLogin_Set.ResumeLayout(False)
        Me.pnlDoLogin_Set.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
