<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnOpenPsrFile1 As System.Windows.Forms.Button
    Friend WithEvents btnOpenPsrFile0 As System.Windows.Forms.Button
    Friend WithEvents btnWritePsrFile1 As System.Windows.Forms.Button
    Friend WithEvents txtPsrFile1 As System.Windows.Forms.TextBox
    Friend WithEvents btnWritePsrFile0 As System.Windows.Forms.Button
    Friend WithEvents txtPsrFile0 As System.Windows.Forms.TextBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents cmbBTvox As System.Windows.Forms.ComboBox
    Friend WithEvents btnCmd31 As System.Windows.Forms.Button
    Friend WithEvents btnCmd0 As System.Windows.Forms.Button
    Friend WithEvents btnCmd1 As System.Windows.Forms.Button
    Friend WithEvents btnCmd10 As System.Windows.Forms.Button
    Friend WithEvents btnCmd11 As System.Windows.Forms.Button
    Friend WithEvents btnCmd12 As System.Windows.Forms.Button
    Friend WithEvents btnCmd13 As System.Windows.Forms.Button
    Friend WithEvents btnCmd14 As System.Windows.Forms.Button
    Friend WithEvents btnCmd15 As System.Windows.Forms.Button
    Friend WithEvents btnCmd16 As System.Windows.Forms.Button
    Friend WithEvents btnCmd17 As System.Windows.Forms.Button
    Friend WithEvents btnCmd18 As System.Windows.Forms.Button
    Friend WithEvents btnCmd19 As System.Windows.Forms.Button
    Friend WithEvents btnCmd2 As System.Windows.Forms.Button
    Friend WithEvents btnCmd20 As System.Windows.Forms.Button
    Friend WithEvents btnCmd21 As System.Windows.Forms.Button
    Friend WithEvents btnCmd22 As System.Windows.Forms.Button
    Friend WithEvents btnCmd23 As System.Windows.Forms.Button
    Friend WithEvents btnCmd24 As System.Windows.Forms.Button
    Friend WithEvents btnCmd25 As System.Windows.Forms.Button
    Friend WithEvents btnCmd26 As System.Windows.Forms.Button
    Friend WithEvents btnCmd27 As System.Windows.Forms.Button
    Friend WithEvents btnCmd28 As System.Windows.Forms.Button
    Friend WithEvents btnCmd29 As System.Windows.Forms.Button
    Friend WithEvents btnCmd3 As System.Windows.Forms.Button
    Friend WithEvents btnCmd30 As System.Windows.Forms.Button
    Friend WithEvents btnCmd4 As System.Windows.Forms.Button
    Friend WithEvents btnCmd5 As System.Windows.Forms.Button
    Friend WithEvents btnCmd6 As System.Windows.Forms.Button
    Friend WithEvents btnCmd7 As System.Windows.Forms.Button
    Friend WithEvents btnCmd8 As System.Windows.Forms.Button
    Friend WithEvents btnCmd9 As System.Windows.Forms.Button
    Friend WithEvents txtCmd31 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd0 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd1 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd10 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd11 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd12 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd13 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd14 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd15 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd16 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd17 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd18 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd19 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd2 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd20 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd21 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd22 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd23 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd24 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd25 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd26 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd27 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd28 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd29 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd3 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd30 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd4 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd5 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd6 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd7 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd8 As System.Windows.Forms.TextBox
    Friend WithEvents txtCmd9 As System.Windows.Forms.TextBox
    Friend WithEvents grpCommSettings As System.Windows.Forms.GroupBox
    Friend WithEvents btnVerifyPsrFile1 As System.Windows.Forms.Button
    Friend WithEvents btnVerifyPsrFile0 As System.Windows.Forms.Button
    Friend WithEvents btnRestart As System.Windows.Forms.Button
    Friend WithEvents txtMacAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblMacAddress As System.Windows.Forms.Label
    Friend WithEvents lblMinus1 As System.Windows.Forms.Label
    Friend WithEvents lblMinus1BT As System.Windows.Forms.Label
    Friend WithEvents lblMinus3 As System.Windows.Forms.Label
    Friend WithEvents lblMinus3BT As System.Windows.Forms.Label
    Friend WithEvents CvcButton As System.Windows.Forms.Button
    Friend WithEvents txtConfirmEMS87cmd As System.Windows.Forms.TextBox
    Friend WithEvents Timer5 As System.Windows.Forms.Timer
    Friend WithEvents btnOpenClosePWA As System.Windows.Forms.Button
    Friend WithEvents Text1 As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjBatt2 As System.Windows.Forms.TextBox
    Friend WithEvents chkAdjBatt2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAdjBatt1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestBatt As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestBER As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestBER26V As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestBERbt As System.Windows.Forms.CheckBox
    Friend WithEvents txtTestBatt As System.Windows.Forms.TextBox
    Friend WithEvents txtTestBER As System.Windows.Forms.TextBox
    Friend WithEvents txtTestBER26V As System.Windows.Forms.TextBox
    Friend WithEvents txtTestBERbt As System.Windows.Forms.TextBox
    Friend WithEvents chkTexio As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestCurrent As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestCS As System.Windows.Forms.CheckBox
    Friend WithEvents txtTestCurrent As System.Windows.Forms.TextBox
    Friend WithEvents txtTestCS As System.Windows.Forms.TextBox
    Friend WithEvents txtTestCounter As System.Windows.Forms.TextBox
    Friend WithEvents lblPARcorrectionValue As System.Windows.Forms.Label
    Friend WithEvents lblPlus1 As System.Windows.Forms.Label
    Friend WithEvents lblPlus1BT As System.Windows.Forms.Label
    Friend WithEvents lblPlus3 As System.Windows.Forms.Label
    Friend WithEvents lblPlus3BT As System.Windows.Forms.Label
    Friend WithEvents txtPARcorrectionValue As System.Windows.Forms.TextBox
    Friend WithEvents btnClearWho As System.Windows.Forms.Button
    Friend WithEvents txtWho As System.Windows.Forms.TextBox
    Friend WithEvents btnWho As System.Windows.Forms.Button
    Friend WithEvents btnPlus4 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rdoCmdBank3 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank30 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank31 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank8 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank9 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank20 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank21 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank22 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank23 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank24 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank25 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank26 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank27 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank28 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank29 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank10 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank11 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank12 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank13 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank14 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank15 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank16 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank17 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank18 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank19 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank0 As System.Windows.Forms.RadioButton
    Friend WithEvents lblTexioInit As System.Windows.Forms.Label
    Friend WithEvents txtTexioInit As System.Windows.Forms.TextBox
    Friend WithEvents btnMotArrange As System.Windows.Forms.Button
    Friend WithEvents btnShutdown As System.Windows.Forms.Button
    Friend WithEvents txtNoSinc As System.Windows.Forms.TextBox
    Friend WithEvents txtSinc As System.Windows.Forms.TextBox
    Friend WithEvents lblBBtest As System.Windows.Forms.Label
    Friend WithEvents rdoModelSTJR As System.Windows.Forms.RadioButton
    Friend WithEvents chk1024 As System.Windows.Forms.CheckBox
    Friend WithEvents btnPsKeyNewCmdTest As System.Windows.Forms.Button
    Friend WithEvents cmbBaud3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBaud2 As System.Windows.Forms.ComboBox
    Friend WithEvents rdoCmdBank7 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank6 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank5 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCmdBank4 As System.Windows.Forms.RadioButton
    Friend WithEvents chkSameCharacter As System.Windows.Forms.CheckBox
    Friend WithEvents txtMaxDelay As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxDelay As System.Windows.Forms.Label
    Friend WithEvents txtPsKeyNewCmdTest As System.Windows.Forms.TextBox
    Friend WithEvents btn232C As System.Windows.Forms.Button
    Friend WithEvents btn256 As System.Windows.Forms.Button
    Friend WithEvents btn384 As System.Windows.Forms.Button
    Friend WithEvents btn512 As System.Windows.Forms.Button
    Friend WithEvents btnGotoAging As System.Windows.Forms.Button
    Friend WithEvents btnGotoAndStartAging As System.Windows.Forms.Button
    Friend WithEvents btnHSbtClear As System.Windows.Forms.Button
    Friend WithEvents btnHSpairingMode As System.Windows.Forms.Button
    Friend WithEvents chk0 As System.Windows.Forms.CheckBox
    Friend WithEvents chk2 As System.Windows.Forms.CheckBox
    Friend WithEvents chk3 As System.Windows.Forms.CheckBox
    Friend WithEvents chk4 As System.Windows.Forms.CheckBox
    Friend WithEvents chk5 As System.Windows.Forms.CheckBox
    Friend WithEvents chk6 As System.Windows.Forms.CheckBox
    Friend WithEvents chk7 As System.Windows.Forms.CheckBox
    Friend WithEvents chk8 As System.Windows.Forms.CheckBox
    Friend WithEvents chk9 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPortNoClose As System.Windows.Forms.CheckBox
    Friend WithEvents chkVoice As System.Windows.Forms.CheckBox
    Friend WithEvents grpAdj As System.Windows.Forms.GroupBox
    Friend WithEvents grpTest As System.Windows.Forms.GroupBox
    Friend WithEvents lblHScommPort As System.Windows.Forms.Label
    Friend WithEvents txt5Wadj As System.Windows.Forms.TextBox
    Friend WithEvents txt5Wjudge As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.txt014freq = New System.Windows.Forms.TextBox()
        Me.txtRF014ser = New System.Windows.Forms.TextBox()
        Me.txtROM = New System.Windows.Forms.TextBox()
        Me.txt014dev = New System.Windows.Forms.TextBox()
        Me.txt014fskErr = New System.Windows.Forms.TextBox()
        Me.txt014Pow = New System.Windows.Forms.TextBox()
        Me.txtAdjFreq = New System.Windows.Forms.TextBox()
        Me.txtAdjPowH = New System.Windows.Forms.TextBox()
        Me.txtAdjPowL = New System.Windows.Forms.TextBox()
        Me.txtAdjPowM = New System.Windows.Forms.TextBox()
        Me.txtLossAdj = New System.Windows.Forms.TextBox()
        Me.txtLastVoiceNumber = New System.Windows.Forms.TextBox()
        Me.txtLossTest = New System.Windows.Forms.TextBox()
        Me.grpModel = New System.Windows.Forms.GroupBox()
        Me.rdoModelBU70D = New System.Windows.Forms.RadioButton()
        Me.txtAdjFreq2 = New System.Windows.Forms.TextBox()
        Me.chkJapanese = New System.Windows.Forms.CheckBox()
        Me.chkAlarmCheck = New System.Windows.Forms.CheckBox()
        Me.txtAdjCS = New System.Windows.Forms.TextBox()
        Me.txtAdjSmt3 = New System.Windows.Forms.TextBox()
        Me.txtAdjSmt1 = New System.Windows.Forms.TextBox()
        Me.txtAdjSql9 = New System.Windows.Forms.TextBox()
        Me.txtAdjSql1 = New System.Windows.Forms.TextBox()
        Me.txtAdjAGCstart = New System.Windows.Forms.TextBox()
        Me.txtAdjDev = New System.Windows.Forms.TextBox()
        Me.txtAdjSens = New System.Windows.Forms.TextBox()
        Me.txtAdjBatt1 = New System.Windows.Forms.TextBox()
        Me.txtAdjBER = New System.Windows.Forms.TextBox()
        Me.txtAdjBERbt = New System.Windows.Forms.TextBox()
        Me.txtAdjSmt212 = New System.Windows.Forms.TextBox()
        Me.txtAdjSmt21 = New System.Windows.Forms.TextBox()
        Me.txtAdjAGCstop = New System.Windows.Forms.TextBox()
        Me.txtAdjCSopp = New System.Windows.Forms.TextBox()
        Me.rdoModelS70 = New System.Windows.Forms.RadioButton()
        Me.rdoModelDPX1 = New System.Windows.Forms.RadioButton()
        Me.rdoModelDC46 = New System.Windows.Forms.RadioButton()
        Me.rdoModelDC15 = New System.Windows.Forms.RadioButton()
        Me.rdoModelBU60D = New System.Windows.Forms.RadioButton()
        Me.txtAdjVox = New System.Windows.Forms.TextBox()
        Me.txtAdjDev2 = New System.Windows.Forms.TextBox()
        Me.rdoModelDPX2 = New System.Windows.Forms.RadioButton()
        Me.rdoModelS71 = New System.Windows.Forms.RadioButton()
        Me.txtAdjDevBT = New System.Windows.Forms.TextBox()
        Me.rdoModelGSCR = New System.Windows.Forms.RadioButton()
        Me.rdoModelGen = New System.Windows.Forms.RadioButton()
        Me.rdoModelSTJRT = New System.Windows.Forms.RadioButton()
        Me.rdoModelGSCRT = New System.Windows.Forms.RadioButton()
        Me.cmbBaud = New System.Windows.Forms.ComboBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.txtSoundCodeRead = New System.Windows.Forms.TextBox()
        Me.txtSound001 = New System.Windows.Forms.TextBox()
        Me.txtSound002 = New System.Windows.Forms.TextBox()
        Me.txtSound003 = New System.Windows.Forms.TextBox()
        Me.txtSound004 = New System.Windows.Forms.TextBox()
        Me.txtSound005 = New System.Windows.Forms.TextBox()
        Me.txtSound006 = New System.Windows.Forms.TextBox()
        Me.txtSound007 = New System.Windows.Forms.TextBox()
        Me.txtSound008 = New System.Windows.Forms.TextBox()
        Me.txtSound009 = New System.Windows.Forms.TextBox()
        Me.txtSound010 = New System.Windows.Forms.TextBox()
        Me.txtSound011 = New System.Windows.Forms.TextBox()
        Me.txtSound012 = New System.Windows.Forms.TextBox()
        Me.txtSound013 = New System.Windows.Forms.TextBox()
        Me.txtSound014 = New System.Windows.Forms.TextBox()
        Me.txtSound015 = New System.Windows.Forms.TextBox()
        Me.txtSound016 = New System.Windows.Forms.TextBox()
        Me.txtSound017 = New System.Windows.Forms.TextBox()
        Me.txtSound018 = New System.Windows.Forms.TextBox()
        Me.txtSound019 = New System.Windows.Forms.TextBox()
        Me.txtSound020 = New System.Windows.Forms.TextBox()
        Me.txtSound021 = New System.Windows.Forms.TextBox()
        Me.txtSound022 = New System.Windows.Forms.TextBox()
        Me.txtSound023 = New System.Windows.Forms.TextBox()
        Me.txtSound024 = New System.Windows.Forms.TextBox()
        Me.txtSound025 = New System.Windows.Forms.TextBox()
        Me.txtSound026 = New System.Windows.Forms.TextBox()
        Me.txtSound027 = New System.Windows.Forms.TextBox()
        Me.txtSound028 = New System.Windows.Forms.TextBox()
        Me.txtSound029 = New System.Windows.Forms.TextBox()
        Me.txtSound030 = New System.Windows.Forms.TextBox()
        Me.txtSound031 = New System.Windows.Forms.TextBox()
        Me.txtSound032 = New System.Windows.Forms.TextBox()
        Me.txtSound033 = New System.Windows.Forms.TextBox()
        Me.txtSound034 = New System.Windows.Forms.TextBox()
        Me.txtSound035 = New System.Windows.Forms.TextBox()
        Me.txtSound036 = New System.Windows.Forms.TextBox()
        Me.txtSound037 = New System.Windows.Forms.TextBox()
        Me.txtSound038 = New System.Windows.Forms.TextBox()
        Me.txtSound039 = New System.Windows.Forms.TextBox()
        Me.txtSound040 = New System.Windows.Forms.TextBox()
        Me.txtSound041 = New System.Windows.Forms.TextBox()
        Me.txtSound042 = New System.Windows.Forms.TextBox()
        Me.txtSound043 = New System.Windows.Forms.TextBox()
        Me.txtSound044 = New System.Windows.Forms.TextBox()
        Me.txtSound045 = New System.Windows.Forms.TextBox()
        Me.txtSound046 = New System.Windows.Forms.TextBox()
        Me.txtSound047 = New System.Windows.Forms.TextBox()
        Me.txtSound048 = New System.Windows.Forms.TextBox()
        Me.txtSound049 = New System.Windows.Forms.TextBox()
        Me.txtSound050 = New System.Windows.Forms.TextBox()
        Me.txtSound051 = New System.Windows.Forms.TextBox()
        Me.txtSound052 = New System.Windows.Forms.TextBox()
        Me.txtSound053 = New System.Windows.Forms.TextBox()
        Me.txtSound054 = New System.Windows.Forms.TextBox()
        Me.txtSound055 = New System.Windows.Forms.TextBox()
        Me.txtSound056 = New System.Windows.Forms.TextBox()
        Me.txtSound057 = New System.Windows.Forms.TextBox()
        Me.txtSound058 = New System.Windows.Forms.TextBox()
        Me.txtSound059 = New System.Windows.Forms.TextBox()
        Me.txtSound060 = New System.Windows.Forms.TextBox()
        Me.txtSound061 = New System.Windows.Forms.TextBox()
        Me.txtSound062 = New System.Windows.Forms.TextBox()
        Me.txtSound063 = New System.Windows.Forms.TextBox()
        Me.txtSound064 = New System.Windows.Forms.TextBox()
        Me.txtSound065 = New System.Windows.Forms.TextBox()
        Me.txtSound066 = New System.Windows.Forms.TextBox()
        Me.txtSound067 = New System.Windows.Forms.TextBox()
        Me.txtSound068 = New System.Windows.Forms.TextBox()
        Me.txtSound069 = New System.Windows.Forms.TextBox()
        Me.txtSound070 = New System.Windows.Forms.TextBox()
        Me.txtSound071 = New System.Windows.Forms.TextBox()
        Me.txtSound072 = New System.Windows.Forms.TextBox()
        Me.txtSound073 = New System.Windows.Forms.TextBox()
        Me.txtSound074 = New System.Windows.Forms.TextBox()
        Me.txtSound075 = New System.Windows.Forms.TextBox()
        Me.txtSound076 = New System.Windows.Forms.TextBox()
        Me.txtSound077 = New System.Windows.Forms.TextBox()
        Me.txtSound078 = New System.Windows.Forms.TextBox()
        Me.txtSound079 = New System.Windows.Forms.TextBox()
        Me.txtSound080 = New System.Windows.Forms.TextBox()
        Me.txtSound081 = New System.Windows.Forms.TextBox()
        Me.txtSound082 = New System.Windows.Forms.TextBox()
        Me.txtSound083 = New System.Windows.Forms.TextBox()
        Me.txtSound084 = New System.Windows.Forms.TextBox()
        Me.txtSound085 = New System.Windows.Forms.TextBox()
        Me.txtSound086 = New System.Windows.Forms.TextBox()
        Me.txtSound087 = New System.Windows.Forms.TextBox()
        Me.txtSound088 = New System.Windows.Forms.TextBox()
        Me.txtSound089 = New System.Windows.Forms.TextBox()
        Me.txtSound090 = New System.Windows.Forms.TextBox()
        Me.txtSound091 = New System.Windows.Forms.TextBox()
        Me.txtSound092 = New System.Windows.Forms.TextBox()
        Me.txtSound093 = New System.Windows.Forms.TextBox()
        Me.txtSound094 = New System.Windows.Forms.TextBox()
        Me.txtSound095 = New System.Windows.Forms.TextBox()
        Me.txtSound096 = New System.Windows.Forms.TextBox()
        Me.txtSound097 = New System.Windows.Forms.TextBox()
        Me.txtSound098 = New System.Windows.Forms.TextBox()
        Me.txtSound099 = New System.Windows.Forms.TextBox()
        Me.txtSound100 = New System.Windows.Forms.TextBox()
        Me.txtSound101 = New System.Windows.Forms.TextBox()
        Me.txtSound102 = New System.Windows.Forms.TextBox()
        Me.txtSound103 = New System.Windows.Forms.TextBox()
        Me.txtSound104 = New System.Windows.Forms.TextBox()
        Me.txtSound105 = New System.Windows.Forms.TextBox()
        Me.txtSound106 = New System.Windows.Forms.TextBox()
        Me.txtSound107 = New System.Windows.Forms.TextBox()
        Me.txtSound108 = New System.Windows.Forms.TextBox()
        Me.txtSound109 = New System.Windows.Forms.TextBox()
        Me.txtSound110 = New System.Windows.Forms.TextBox()
        Me.txtSound111 = New System.Windows.Forms.TextBox()
        Me.txtSound112 = New System.Windows.Forms.TextBox()
        Me.txtSound113 = New System.Windows.Forms.TextBox()
        Me.txtSound114 = New System.Windows.Forms.TextBox()
        Me.txtSound115 = New System.Windows.Forms.TextBox()
        Me.txtSound116 = New System.Windows.Forms.TextBox()
        Me.txtSound117 = New System.Windows.Forms.TextBox()
        Me.txtSound118 = New System.Windows.Forms.TextBox()
        Me.txtSound119 = New System.Windows.Forms.TextBox()
        Me.txtSound120 = New System.Windows.Forms.TextBox()
        Me.txtSound121 = New System.Windows.Forms.TextBox()
        Me.txtSound122 = New System.Windows.Forms.TextBox()
        Me.txtSound123 = New System.Windows.Forms.TextBox()
        Me.txtSound124 = New System.Windows.Forms.TextBox()
        Me.txtSound125 = New System.Windows.Forms.TextBox()
        Me.txtSound126 = New System.Windows.Forms.TextBox()
        Me.txtSound127 = New System.Windows.Forms.TextBox()
        Me.txtSound128 = New System.Windows.Forms.TextBox()
        Me.txtSound129 = New System.Windows.Forms.TextBox()
        Me.txtSound130 = New System.Windows.Forms.TextBox()
        Me.txtSound131 = New System.Windows.Forms.TextBox()
        Me.txtSound132 = New System.Windows.Forms.TextBox()
        Me.txtSound133 = New System.Windows.Forms.TextBox()
        Me.txtSound134 = New System.Windows.Forms.TextBox()
        Me.txtSound135 = New System.Windows.Forms.TextBox()
        Me.txtSound136 = New System.Windows.Forms.TextBox()
        Me.txtSound137 = New System.Windows.Forms.TextBox()
        Me.txtSound138 = New System.Windows.Forms.TextBox()
        Me.txtSound139 = New System.Windows.Forms.TextBox()
        Me.txtSound140 = New System.Windows.Forms.TextBox()
        Me.txtSound141 = New System.Windows.Forms.TextBox()
        Me.txtSound142 = New System.Windows.Forms.TextBox()
        Me.txtSound143 = New System.Windows.Forms.TextBox()
        Me.txtSound144 = New System.Windows.Forms.TextBox()
        Me.txtSound145 = New System.Windows.Forms.TextBox()
        Me.txtSound146 = New System.Windows.Forms.TextBox()
        Me.txtSound147 = New System.Windows.Forms.TextBox()
        Me.txtSound148 = New System.Windows.Forms.TextBox()
        Me.txtSound149 = New System.Windows.Forms.TextBox()
        Me.txtSound150 = New System.Windows.Forms.TextBox()
        Me.txtSound151 = New System.Windows.Forms.TextBox()
        Me.txtSound152 = New System.Windows.Forms.TextBox()
        Me.txtSound153 = New System.Windows.Forms.TextBox()
        Me.txtSound154 = New System.Windows.Forms.TextBox()
        Me.txtSound155 = New System.Windows.Forms.TextBox()
        Me.txtSound156 = New System.Windows.Forms.TextBox()
        Me.txtSound157 = New System.Windows.Forms.TextBox()
        Me.txtSound158 = New System.Windows.Forms.TextBox()
        Me.txtSound159 = New System.Windows.Forms.TextBox()
        Me.txtSound160 = New System.Windows.Forms.TextBox()
        Me.txtSound161 = New System.Windows.Forms.TextBox()
        Me.txtSound162 = New System.Windows.Forms.TextBox()
        Me.txtSound163 = New System.Windows.Forms.TextBox()
        Me.txtSound164 = New System.Windows.Forms.TextBox()
        Me.txtSound165 = New System.Windows.Forms.TextBox()
        Me.txtSound166 = New System.Windows.Forms.TextBox()
        Me.txtSound167 = New System.Windows.Forms.TextBox()
        Me.txtSound168 = New System.Windows.Forms.TextBox()
        Me.txtSound169 = New System.Windows.Forms.TextBox()
        Me.txtSound170 = New System.Windows.Forms.TextBox()
        Me.txtSound171 = New System.Windows.Forms.TextBox()
        Me.txtSound172 = New System.Windows.Forms.TextBox()
        Me.txtSound173 = New System.Windows.Forms.TextBox()
        Me.txtSound174 = New System.Windows.Forms.TextBox()
        Me.txtSound175 = New System.Windows.Forms.TextBox()
        Me.txtSound176 = New System.Windows.Forms.TextBox()
        Me.txtSound177 = New System.Windows.Forms.TextBox()
        Me.txtSound178 = New System.Windows.Forms.TextBox()
        Me.txtSound179 = New System.Windows.Forms.TextBox()
        Me.txtSound180 = New System.Windows.Forms.TextBox()
        Me.txtSound181 = New System.Windows.Forms.TextBox()
        Me.txtSound182 = New System.Windows.Forms.TextBox()
        Me.txtSound183 = New System.Windows.Forms.TextBox()
        Me.txtSound184 = New System.Windows.Forms.TextBox()
        Me.txtSound185 = New System.Windows.Forms.TextBox()
        Me.txtSound186 = New System.Windows.Forms.TextBox()
        Me.txtSound187 = New System.Windows.Forms.TextBox()
        Me.txtSound188 = New System.Windows.Forms.TextBox()
        Me.txtSound189 = New System.Windows.Forms.TextBox()
        Me.txtSound190 = New System.Windows.Forms.TextBox()
        Me.txtSound191 = New System.Windows.Forms.TextBox()
        Me.txtSound192 = New System.Windows.Forms.TextBox()
        Me.txtSound193 = New System.Windows.Forms.TextBox()
        Me.txtSound194 = New System.Windows.Forms.TextBox()
        Me.txtSound195 = New System.Windows.Forms.TextBox()
        Me.txtSound196 = New System.Windows.Forms.TextBox()
        Me.txtSound197 = New System.Windows.Forms.TextBox()
        Me.txtSound198 = New System.Windows.Forms.TextBox()
        Me.txtSound199 = New System.Windows.Forms.TextBox()
        Me.txtSound200 = New System.Windows.Forms.TextBox()
        Me.txtSoundDummy = New System.Windows.Forms.TextBox()
        Me.txtSoundCode = New System.Windows.Forms.TextBox()
        Me.txtSoundModel = New System.Windows.Forms.TextBox()
        Me.txtSoundMax = New System.Windows.Forms.TextBox()
        Me.txtMemoryMax = New System.Windows.Forms.TextBox()
        Me.txtMemo = New System.Windows.Forms.TextBox()
        Me.txtMinus1 = New System.Windows.Forms.TextBox()
        Me.txtMinus1BT = New System.Windows.Forms.TextBox()
        Me.txtMinus3 = New System.Windows.Forms.TextBox()
        Me.txtMinus3BT = New System.Windows.Forms.TextBox()
        Me.ProgMemoryBar = New System.Windows.Forms.ProgressBar()
        Me.txtMemoryPer = New System.Windows.Forms.TextBox()
        Me.txtMemoryNow = New System.Windows.Forms.TextBox()
        Me.chkOnlyINFO = New System.Windows.Forms.CheckBox()
        Me.chkShuttle = New System.Windows.Forms.CheckBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.txtMOT113 = New System.Windows.Forms.TextBox()
        Me.txtFC = New System.Windows.Forms.TextBox()
        Me.btnFlashX1 = New System.Windows.Forms.Button()
        Me.txtMOTx1 = New System.Windows.Forms.TextBox()
        Me.txtWriteMax = New System.Windows.Forms.TextBox()
        Me.ProgWriteBar = New System.Windows.Forms.ProgressBar()
        Me.txtWritePer = New System.Windows.Forms.TextBox()
        Me.txtWriteNow = New System.Windows.Forms.TextBox()
        Me.MSComm1 = New System.IO.Ports.SerialPort(Me.components)
        Me.txtDSPver = New System.Windows.Forms.TextBox()
        Me.btnFlashX1_2 = New System.Windows.Forms.Button()
        Me.txtMOTx1_2 = New System.Windows.Forms.TextBox()
        Me.txtMOTx1_3 = New System.Windows.Forms.TextBox()
        Me.btnFlashX1_3 = New System.Windows.Forms.Button()
        Me.txtMOTx1ver = New System.Windows.Forms.TextBox()
        Me.txtManualCmd = New System.Windows.Forms.TextBox()
        Me.txtCQohm = New System.Windows.Forms.TextBox()
        Me.txtCRC = New System.Windows.Forms.TextBox()
        Me.txtCTSRTS = New System.Windows.Forms.TextBox()
        Me.txtCTSRTS2 = New System.Windows.Forms.TextBox()
        Me.txtCert = New System.Windows.Forms.TextBox()
        Me.txtLCDbmpConvert = New System.Windows.Forms.TextBox()
        Me.txtMOTx1model = New System.Windows.Forms.TextBox()
        Me.txtFontConvert = New System.Windows.Forms.TextBox()
        Me.chkBMPtoBINonly = New System.Windows.Forms.CheckBox()
        Me.btnKeyVM = New System.Windows.Forms.Button()
        Me.btnKey9 = New System.Windows.Forms.Button()
        Me.btnKey8 = New System.Windows.Forms.Button()
        Me.btnKey7 = New System.Windows.Forms.Button()
        Me.btnKeyStep = New System.Windows.Forms.Button()
        Me.btnKey6 = New System.Windows.Forms.Button()
        Me.btnKey5 = New System.Windows.Forms.Button()
        Me.btnKey4 = New System.Windows.Forms.Button()
        Me.btnKeyMode = New System.Windows.Forms.Button()
        Me.btnKey3 = New System.Windows.Forms.Button()
        Me.btnKey2 = New System.Windows.Forms.Button()
        Me.btnKey1 = New System.Windows.Forms.Button()
        Me.btnKeyReR = New System.Windows.Forms.Button()
        Me.btnKeyReL = New System.Windows.Forms.Button()
        Me.btnKeyVolR = New System.Windows.Forms.Button()
        Me.btnKeyVolL = New System.Windows.Forms.Button()
        Me.chkKeyLP = New System.Windows.Forms.CheckBox()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.txtKeyboardKey = New System.Windows.Forms.TextBox()
        Me.btnEMS87BNC = New System.Windows.Forms.Button()
        Me.btnEME80 = New System.Windows.Forms.Button()
        Me.btnEME80W = New System.Windows.Forms.Button()
        Me.btnEME83W = New System.Windows.Forms.Button()
        Me.btnEMS87B = New System.Windows.Forms.Button()
        Me.btnERW7 = New System.Windows.Forms.Button()
        Me.chkIO127 = New System.Windows.Forms.CheckBox()
        Me.chkIO000 = New System.Windows.Forms.CheckBox()
        Me.chkIO001 = New System.Windows.Forms.CheckBox()
        Me.chkIO002 = New System.Windows.Forms.CheckBox()
        Me.chkIO003 = New System.Windows.Forms.CheckBox()
        Me.chkIO004 = New System.Windows.Forms.CheckBox()
        Me.chkIO005 = New System.Windows.Forms.CheckBox()
        Me.chkIO006 = New System.Windows.Forms.CheckBox()
        Me.chkIO007 = New System.Windows.Forms.CheckBox()
        Me.chkIO010 = New System.Windows.Forms.CheckBox()
        Me.chkIO011 = New System.Windows.Forms.CheckBox()
        Me.chkIO012 = New System.Windows.Forms.CheckBox()
        Me.chkIO013 = New System.Windows.Forms.CheckBox()
        Me.chkIO014 = New System.Windows.Forms.CheckBox()
        Me.chkIO015 = New System.Windows.Forms.CheckBox()
        Me.chkIO016 = New System.Windows.Forms.CheckBox()
        Me.chkIO017 = New System.Windows.Forms.CheckBox()
        Me.chkIO100 = New System.Windows.Forms.CheckBox()
        Me.chkIO101 = New System.Windows.Forms.CheckBox()
        Me.chkIO102 = New System.Windows.Forms.CheckBox()
        Me.chkIO103 = New System.Windows.Forms.CheckBox()
        Me.chkIO104 = New System.Windows.Forms.CheckBox()
        Me.chkIO105 = New System.Windows.Forms.CheckBox()
        Me.chkIO106 = New System.Windows.Forms.CheckBox()
        Me.chkIO107 = New System.Windows.Forms.CheckBox()
        Me.chkIO110 = New System.Windows.Forms.CheckBox()
        Me.chkIO111 = New System.Windows.Forms.CheckBox()
        Me.chkIO112 = New System.Windows.Forms.CheckBox()
        Me.chkIO113 = New System.Windows.Forms.CheckBox()
        Me.chkIO114 = New System.Windows.Forms.CheckBox()
        Me.chkIO115 = New System.Windows.Forms.CheckBox()
        Me.chkIO116 = New System.Windows.Forms.CheckBox()
        Me.chkIO117 = New System.Windows.Forms.CheckBox()
        Me.chkISRI = New System.Windows.Forms.CheckBox()
        Me.chkIgnore2442BC = New System.Windows.Forms.CheckBox()
        Me.chkIO126 = New System.Windows.Forms.CheckBox()
        Me.chkIO125 = New System.Windows.Forms.CheckBox()
        Me.chkIO124 = New System.Windows.Forms.CheckBox()
        Me.chkIO123 = New System.Windows.Forms.CheckBox()
        Me.chkIO122 = New System.Windows.Forms.CheckBox()
        Me.chkIO121 = New System.Windows.Forms.CheckBox()
        Me.chkIO120 = New System.Windows.Forms.CheckBox()
        Me.rdoModelBU61D = New System.Windows.Forms.RadioButton()
        Me.txtMOTforCompare = New System.Windows.Forms.TextBox()
        Me.btnMOTcompare = New System.Windows.Forms.Button()
        Me.cmbMOT113 = New System.Windows.Forms.ComboBox()
        Me.btnClearHist = New System.Windows.Forms.Button()
        Me.chk1100byte = New System.Windows.Forms.CheckBox()
        Me.chk1 = New System.Windows.Forms.CheckBox()
        Me.chkOSinOre = New System.Windows.Forms.CheckBox()
        Me.btnDSPwrite = New System.Windows.Forms.Button()
        Me.txtDSP = New System.Windows.Forms.TextBox()
        Me.cmbDSP = New System.Windows.Forms.ComboBox()
        Me.btnALTHRU0 = New System.Windows.Forms.Button()
        Me.btnFileTxRxTest = New System.Windows.Forms.Button()
        Me.txtSaveFileNameTxRxTest = New System.Windows.Forms.TextBox()
        Me.btnSaveTimestamp = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnStopTest = New System.Windows.Forms.Button()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.TabPageSense = New System.Windows.Forms.TabPage()
        Me.TabPageBluetooth = New System.Windows.Forms.TabPage()
        Me.TabPageCommand = New System.Windows.Forms.TabPage()
        Me.TabPageDataTest = New System.Windows.Forms.TabPage()
        Me.TabPageFirmware = New System.Windows.Forms.TabPage()
        Me.TabPageForOre = New System.Windows.Forms.TabPage()
        Me.TabPageIO = New System.Windows.Forms.TabPage()
        Me.TabPageNote = New System.Windows.Forms.TabPage()
        Me.TabPageSound = New System.Windows.Forms.TabPage()
        Me.btnSenseStart = New System.Windows.Forms.Button()
        Me.txtRF014arib = New System.Windows.Forms.TextBox()
        Me.chkX100berQPSK = New System.Windows.Forms.CheckBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.txtStep07 = New System.Windows.Forms.TextBox()
        Me.txtStop07 = New System.Windows.Forms.TextBox()
        Me.txtStart07 = New System.Windows.Forms.TextBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.txtStep06 = New System.Windows.Forms.TextBox()
        Me.txtStop06 = New System.Windows.Forms.TextBox()
        Me.txtStart06 = New System.Windows.Forms.TextBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.txtStep05 = New System.Windows.Forms.TextBox()
        Me.txtStep04 = New System.Windows.Forms.TextBox()
        Me.btnFlash = New System.Windows.Forms.Button()
        Me.txtCS1 = New System.Windows.Forms.TextBox()
        Me.txtCS1x1 = New System.Windows.Forms.TextBox()
        Me.txtCS2 = New System.Windows.Forms.TextBox()
        Me.txtCS2x1 = New System.Windows.Forms.TextBox()
        Me.txtCSM = New System.Windows.Forms.TextBox()
        Me.txtCS0 = New System.Windows.Forms.TextBox()
        Me.txtCS0x1 = New System.Windows.Forms.TextBox()
        Me.txtMOTmodel = New System.Windows.Forms.TextBox()
        Me.txtMOTver = New System.Windows.Forms.TextBox()
        Me.txtManualRes = New System.Windows.Forms.TextBox()
        Me.txtMOTcomment = New System.Windows.Forms.TextBox()
        Me.txtMotDspVer = New System.Windows.Forms.TextBox()
        Me.chkEcho = New System.Windows.Forms.CheckBox()
        Me.chkCrLf = New System.Windows.Forms.CheckBox()
        Me.chkNoCr = New System.Windows.Forms.CheckBox()
        Me.chkNonStop = New System.Windows.Forms.CheckBox()
        Me.chkTailOnly = New System.Windows.Forms.CheckBox()
        Me.chkTimeout = New System.Windows.Forms.CheckBox()
        Me.btnBTstart = New System.Windows.Forms.Button()
        Me.btnBK2write = New System.Windows.Forms.Button()
        Me.btnBKwrite = New System.Windows.Forms.Button()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.btnBTpairing = New System.Windows.Forms.Button()
        Me.btnBTvox = New System.Windows.Forms.Button()
        Me.btnBTcb = New System.Windows.Forms.Button()
        Me.btnWriteVoxThresh = New System.Windows.Forms.Button()
        Me.btnReadVoxThresh = New System.Windows.Forms.Button()
        Me.btnRxTest = New System.Windows.Forms.Button()
        Me.btnRxTestSTJR = New System.Windows.Forms.Button()
        Me.btnRxTestSTJRT = New System.Windows.Forms.Button()
        Me.btnBtVoice = New System.Windows.Forms.Button()
        Me.btnBTserialSave = New System.Windows.Forms.Button()
        Me.txtBTserial = New System.Windows.Forms.TextBox()
        Me.txtBTreply = New System.Windows.Forms.TextBox()
        Me.txtBTserialSaveFile = New System.Windows.Forms.TextBox()
        Me.txtBtVoiceNumber = New System.Windows.Forms.TextBox()
        Me.txtByte = New System.Windows.Forms.TextBox()
        Me.btnBTserialSaveFile = New System.Windows.Forms.Button()
        Me.btnBTportReset = New System.Windows.Forms.Button()
        Me.cmbBTchan = New System.Windows.Forms.ComboBox()
        Me.chkTest = New System.Windows.Forms.CheckBox()
        Me.chkTest1KHZ = New System.Windows.Forms.CheckBox()
        Me.chkTestAcprH = New System.Windows.Forms.CheckBox()
        Me.chkTestAcprL = New System.Windows.Forms.CheckBox()
        Me.chkTestAcprM = New System.Windows.Forms.CheckBox()
        Me.chkTestAgc = New System.Windows.Forms.CheckBox()
        Me.chkTestDev = New System.Windows.Forms.CheckBox()
        Me.chkTestDev2 = New System.Windows.Forms.CheckBox()
        Me.chkTestDevBT = New System.Windows.Forms.CheckBox()
        Me.chkTestFreq = New System.Windows.Forms.CheckBox()
        Me.chkTestFreq2 = New System.Windows.Forms.CheckBox()
        Me.chkTestFskError = New System.Windows.Forms.CheckBox()
        Me.chkTestFskErrorBT = New System.Windows.Forms.CheckBox()
        Me.chkTestHarmH = New System.Windows.Forms.CheckBox()
        Me.chkTestHarmL = New System.Windows.Forms.CheckBox()
        Me.chkTestHarmM = New System.Windows.Forms.CheckBox()
        Me.chkTestObw = New System.Windows.Forms.CheckBox()
        Me.chkTestPowH = New System.Windows.Forms.CheckBox()
        Me.chkTestPowL = New System.Windows.Forms.CheckBox()
        Me.chkTestPowM = New System.Windows.Forms.CheckBox()
        Me.chkTestSmt = New System.Windows.Forms.CheckBox()
        Me.chkTestSmt2 = New System.Windows.Forms.CheckBox()
        Me.chkTestSql = New System.Windows.Forms.CheckBox()
        Me.chkTestTemp = New System.Windows.Forms.CheckBox()
        Me.txtDebug = New System.Windows.Forms.TextBox()
        Me.listPairing = New System.Windows.Forms.ListBox()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.txtHFname = New System.Windows.Forms.TextBox()
        Me.chkEMS87 = New System.Windows.Forms.CheckBox()
        Me.chkNoAG = New System.Windows.Forms.CheckBox()
        Me.txtProgress = New System.Windows.Forms.TextBox()
        Me.txtPassBorder = New System.Windows.Forms.TextBox()
        Me.txtPlus1 = New System.Windows.Forms.TextBox()
        Me.txtPlus1BT = New System.Windows.Forms.TextBox()
        Me.txtPlus3 = New System.Windows.Forms.TextBox()
        Me.txtPlus3BT = New System.Windows.Forms.TextBox()
        Me.chkAutoSave = New System.Windows.Forms.CheckBox()
        Me.btnAllWrite = New System.Windows.Forms.Button()
        Me.chkDisableMacAddressCheck = New System.Windows.Forms.CheckBox()
        Me.txtCharCode = New System.Windows.Forms.TextBox()
        Me.txtCharacter = New System.Windows.Forms.TextBox()
        Me.txt2571 = New System.Windows.Forms.TextBox()
        Me.txtIO = New System.Windows.Forms.TextBox()
        Me.pbar = New System.Windows.Forms.ProgressBar()
        Me.pbar2 = New System.Windows.Forms.ProgressBar()
        Me.pbar3 = New System.Windows.Forms.ProgressBar()
        Me.TabPageAdjTest = New System.Windows.Forms.TabPage()
        Me.txtTestFreqWFM = New System.Windows.Forms.TextBox()
        Me.txtTest1KHZ = New System.Windows.Forms.TextBox()
        Me.txtTestAcprH = New System.Windows.Forms.TextBox()
        Me.txtTestAcprL = New System.Windows.Forms.TextBox()
        Me.txtTestAcprM = New System.Windows.Forms.TextBox()
        Me.txtTestAgc = New System.Windows.Forms.TextBox()
        Me.txtTestDev = New System.Windows.Forms.TextBox()
        Me.txtTestDev2 = New System.Windows.Forms.TextBox()
        Me.txtTestDevBT = New System.Windows.Forms.TextBox()
        Me.txtTestFreq = New System.Windows.Forms.TextBox()
        Me.txtTestFreq2 = New System.Windows.Forms.TextBox()
        Me.txtTestFskError = New System.Windows.Forms.TextBox()
        Me.txtTestFskErrorBT = New System.Windows.Forms.TextBox()
        Me.txtTestHarmH = New System.Windows.Forms.TextBox()
        Me.txtTestHarmL = New System.Windows.Forms.TextBox()
        Me.txtTestHarmM = New System.Windows.Forms.TextBox()
        Me.txtTestObw = New System.Windows.Forms.TextBox()
        Me.txtTestPowH = New System.Windows.Forms.TextBox()
        Me.txtTestPowL = New System.Windows.Forms.TextBox()
        Me.txtTestPowM = New System.Windows.Forms.TextBox()
        Me.txtTestRx = New System.Windows.Forms.TextBox()
        Me.txtTestSmt = New System.Windows.Forms.TextBox()
        Me.txtTestSmt2 = New System.Windows.Forms.TextBox()
        Me.txtTestSql = New System.Windows.Forms.TextBox()
        Me.txtTestStatus = New System.Windows.Forms.TextBox()
        Me.txtTimeout = New System.Windows.Forms.TextBox()
        Me.txtHFnameM62W = New System.Windows.Forms.TextBox()
        Me.chkSkipDSPverCheck = New System.Windows.Forms.CheckBox()
        Me.rdoRewrite87wnc = New System.Windows.Forms.RadioButton()
        Me.rdoRetry1 = New System.Windows.Forms.RadioButton()
        Me.rdoRetry2 = New System.Windows.Forms.RadioButton()
        Me.txtFlash = New System.Windows.Forms.TextBox()
        Me.txtFlashX1 = New System.Windows.Forms.TextBox()
        Me.cmbBaudFlash = New System.Windows.Forms.ComboBox()
        Me.rdoManual = New System.Windows.Forms.RadioButton()
        Me.rdoAuto = New System.Windows.Forms.RadioButton()
        Me.chkOS = New System.Windows.Forms.CheckBox()
        Me.chkSkipFont = New System.Windows.Forms.CheckBox()
        Me.chkSkipModel = New System.Windows.Forms.CheckBox()
        Me.chkSkipModelX1 = New System.Windows.Forms.CheckBox()
        Me.txtSMS = New System.Windows.Forms.TextBox()
        Me.lblUpdateTime = New System.Windows.Forms.Label()
        Me.lblUpdateProgress = New System.Windows.Forms.Label()
        Me.chkEEPROMarea2 = New System.Windows.Forms.CheckBox()
        Me.chkX100sqlMode8 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode7 = New System.Windows.Forms.TextBox()
        Me.chkX100sqlMode7 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode6 = New System.Windows.Forms.TextBox()
        Me.chkX100sqlMode6 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode5 = New System.Windows.Forms.TextBox()
        Me.chkX100sqlMode5 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode4 = New System.Windows.Forms.TextBox()
        Me.chkX100sqlMode4 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode3 = New System.Windows.Forms.TextBox()
        Me.chkX100sqlMode3 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode2 = New System.Windows.Forms.TextBox()
        Me.chkX100sqlMode2 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode1 = New System.Windows.Forms.TextBox()
        Me.chkX100sqlMode1 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode0 = New System.Windows.Forms.TextBox()
        Me.chkX100sqlMode0 = New System.Windows.Forms.CheckBox()
        Me.chkX100fmSenseBand4 = New System.Windows.Forms.CheckBox()
        Me.txtX100fmSenseBand4 = New System.Windows.Forms.TextBox()
        Me.chkX100fmSenseBand3 = New System.Windows.Forms.CheckBox()
        Me.txtX100fmSenseBand3 = New System.Windows.Forms.TextBox()
        Me.chkX100fmSenseBand2 = New System.Windows.Forms.CheckBox()
        Me.txtX100fmSenseBand2 = New System.Windows.Forms.TextBox()
        Me.chkX100fmSenseBand1 = New System.Windows.Forms.CheckBox()
        Me.txtX100fmSenseBand1 = New System.Windows.Forms.TextBox()
        Me.chkX100nfmSenseBand4 = New System.Windows.Forms.CheckBox()
        Me.txtX100nfmSenseBand4 = New System.Windows.Forms.TextBox()
        Me.chkX100nfmSenseBand3 = New System.Windows.Forms.CheckBox()
        Me.txtX100nfmSenseBand3 = New System.Windows.Forms.TextBox()
        Me.chkX100nfmSenseBand2 = New System.Windows.Forms.CheckBox()
        Me.txtX100nfmSenseBand2 = New System.Windows.Forms.TextBox()
        Me.chkX100nfmSenseBand1 = New System.Windows.Forms.CheckBox()
        Me.txtX100nfmSenseBand1 = New System.Windows.Forms.TextBox()
        Me.chkX100amSenseBand4 = New System.Windows.Forms.CheckBox()
        Me.txtX100amSenseBand4 = New System.Windows.Forms.TextBox()
        Me.chkX100amSenseBand3 = New System.Windows.Forms.CheckBox()
        Me.txtX100amSenseBand3 = New System.Windows.Forms.TextBox()
        Me.chkX100amSenseBand2 = New System.Windows.Forms.CheckBox()
        Me.txtX100amSenseBand2 = New System.Windows.Forms.TextBox()
        Me.chkX100amSenseBand1 = New System.Windows.Forms.CheckBox()
        Me.txtX100amSenseBand1 = New System.Windows.Forms.TextBox()
        Me.lblDSPeraseOnly = New System.Windows.Forms.Label()
        Me.chkAlertBeepAfterFactTest = New System.Windows.Forms.CheckBox()
        Me.chkDoOScheck = New System.Windows.Forms.CheckBox()
        Me.lblTestFreqWFM = New System.Windows.Forms.Label()
        Me.lblTxRxTest = New System.Windows.Forms.Label()
        Me.btnClearHFnameM62W = New System.Windows.Forms.Button()
        Me.btnReadHFnameM62W = New System.Windows.Forms.Button()
        Me.btnReadHFname = New System.Windows.Forms.Button()
        Me.btnWriteHFnameM62W = New System.Windows.Forms.Button()
        Me.btnWriteHFname = New System.Windows.Forms.Button()
        Me.chkSkipCPUverCheck = New System.Windows.Forms.CheckBox()
        Me.btnCPUandDSPupdate = New System.Windows.Forms.Button()
        Me.grpVersionRead = New System.Windows.Forms.GroupBox()
        Me.grpSerialCSM = New System.Windows.Forms.GroupBox()
        Me.grpDSP = New System.Windows.Forms.GroupBox()
        Me.btnDmy2 = New System.Windows.Forms.Button()
        Me.btnDmy1 = New System.Windows.Forms.Button()
        Me.txtStop05 = New System.Windows.Forms.TextBox()
        Me.txtStart05 = New System.Windows.Forms.TextBox()
        Me.txtStop04 = New System.Windows.Forms.TextBox()
        Me.txtStart04 = New System.Windows.Forms.TextBox()
        Me.txtX100ber = New System.Windows.Forms.TextBox()
        Me.btnX100ber = New System.Windows.Forms.Button()
        Me.Label798 = New System.Windows.Forms.Label()
        Me.txtSGlvQPSK = New System.Windows.Forms.TextBox()
        Me.txtSenseNowFreq = New System.Windows.Forms.TextBox()
        Me.txtSer = New System.Windows.Forms.TextBox()
        Me.btnlSaveFileSelect = New System.Windows.Forms.Button()
        Me.txtSaveFileName = New System.Windows.Forms.TextBox()
        Me.Label800 = New System.Windows.Forms.Label()
        Me.txtStep03 = New System.Windows.Forms.TextBox()
        Me.txtStop03 = New System.Windows.Forms.TextBox()
        Me.txtStart03 = New System.Windows.Forms.TextBox()
        Me.Label799 = New System.Windows.Forms.Label()
        Me.txtStep02 = New System.Windows.Forms.TextBox()
        Me.txtStop02 = New System.Windows.Forms.TextBox()
        Me.txtStart02 = New System.Windows.Forms.TextBox()
        Me.Label797 = New System.Windows.Forms.Label()
        Me.Label796 = New System.Windows.Forms.Label()
        Me.txtStep01 = New System.Windows.Forms.TextBox()
        Me.txtStep00 = New System.Windows.Forms.TextBox()
        Me.txtStop01 = New System.Windows.Forms.TextBox()
        Me.txtStart01 = New System.Windows.Forms.TextBox()
        Me.txtStop00 = New System.Windows.Forms.TextBox()
        Me.txtStart00 = New System.Windows.Forms.TextBox()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.chkSenseW4 = New System.Windows.Forms.CheckBox()
        Me.chkSenseW3 = New System.Windows.Forms.CheckBox()
        Me.chkSenseW1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseW0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseW2 = New System.Windows.Forms.CheckBox()
        Me.txtStartW0 = New System.Windows.Forms.TextBox()
        Me.txtStopW0 = New System.Windows.Forms.TextBox()
        Me.txtStartW1 = New System.Windows.Forms.TextBox()
        Me.txtStopW1 = New System.Windows.Forms.TextBox()
        Me.txtStepW0 = New System.Windows.Forms.TextBox()
        Me.txtStepW1 = New System.Windows.Forms.TextBox()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.txtStartW2 = New System.Windows.Forms.TextBox()
        Me.txtStopW2 = New System.Windows.Forms.TextBox()
        Me.txtStepW2 = New System.Windows.Forms.TextBox()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.txtStartW3 = New System.Windows.Forms.TextBox()
        Me.txtStopW3 = New System.Windows.Forms.TextBox()
        Me.txtStepW3 = New System.Windows.Forms.TextBox()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.chkSenseT61W2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseT98W2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNAMW2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseAMW2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNFMW2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseFMW2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNAM2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseAM2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNFM2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseFM2 = New System.Windows.Forms.CheckBox()
        Me.chkSenseT612 = New System.Windows.Forms.CheckBox()
        Me.chkSenseT982 = New System.Windows.Forms.CheckBox()
        Me.txtStart20 = New System.Windows.Forms.TextBox()
        Me.txtStop20 = New System.Windows.Forms.TextBox()
        Me.txtStart21 = New System.Windows.Forms.TextBox()
        Me.txtStop21 = New System.Windows.Forms.TextBox()
        Me.txtStep20 = New System.Windows.Forms.TextBox()
        Me.txtStep21 = New System.Windows.Forms.TextBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.txtStart22 = New System.Windows.Forms.TextBox()
        Me.txtStop22 = New System.Windows.Forms.TextBox()
        Me.txtStep22 = New System.Windows.Forms.TextBox()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.txtStart23 = New System.Windows.Forms.TextBox()
        Me.txtStop23 = New System.Windows.Forms.TextBox()
        Me.txtStep23 = New System.Windows.Forms.TextBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.txtStart24 = New System.Windows.Forms.TextBox()
        Me.txtStop24 = New System.Windows.Forms.TextBox()
        Me.txtStart25 = New System.Windows.Forms.TextBox()
        Me.txtStop25 = New System.Windows.Forms.TextBox()
        Me.txtStep24 = New System.Windows.Forms.TextBox()
        Me.txtStep25 = New System.Windows.Forms.TextBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.txtStart26 = New System.Windows.Forms.TextBox()
        Me.txtStop26 = New System.Windows.Forms.TextBox()
        Me.txtStep26 = New System.Windows.Forms.TextBox()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.txtStart27 = New System.Windows.Forms.TextBox()
        Me.txtStop27 = New System.Windows.Forms.TextBox()
        Me.txtStep27 = New System.Windows.Forms.TextBox()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.chkSenseT61W1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseT98W1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNAMW1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseAMW1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNFMW1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseFMW1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNAM1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseAM1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNFM1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseFM1 = New System.Windows.Forms.CheckBox()
        Me.chkSenseT611 = New System.Windows.Forms.CheckBox()
        Me.chkSenseT981 = New System.Windows.Forms.CheckBox()
        Me.txtStart10 = New System.Windows.Forms.TextBox()
        Me.txtStop10 = New System.Windows.Forms.TextBox()
        Me.txtStart11 = New System.Windows.Forms.TextBox()
        Me.txtStop11 = New System.Windows.Forms.TextBox()
        Me.txtStep10 = New System.Windows.Forms.TextBox()
        Me.txtStep11 = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.txtStart12 = New System.Windows.Forms.TextBox()
        Me.txtStop12 = New System.Windows.Forms.TextBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.txtStart13 = New System.Windows.Forms.TextBox()
        Me.txtStop13 = New System.Windows.Forms.TextBox()
        Me.txtStep13 = New System.Windows.Forms.TextBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.txtStart14 = New System.Windows.Forms.TextBox()
        Me.txtStop14 = New System.Windows.Forms.TextBox()
        Me.txtStart15 = New System.Windows.Forms.TextBox()
        Me.txtStop15 = New System.Windows.Forms.TextBox()
        Me.txtStep14 = New System.Windows.Forms.TextBox()
        Me.txtStep15 = New System.Windows.Forms.TextBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.txtStart16 = New System.Windows.Forms.TextBox()
        Me.txtStop16 = New System.Windows.Forms.TextBox()
        Me.txtStep16 = New System.Windows.Forms.TextBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.txtStart17 = New System.Windows.Forms.TextBox()
        Me.txtStop17 = New System.Windows.Forms.TextBox()
        Me.txtStep17 = New System.Windows.Forms.TextBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.chkSenseT61W0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseT98W0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNAMW0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseAMW0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNFMW0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseFMW0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNAM0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseAM0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseNFM0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseFM0 = New System.Windows.Forms.CheckBox()
        Me.chkSenseT610 = New System.Windows.Forms.CheckBox()
        Me.chkSenseT980 = New System.Windows.Forms.CheckBox()
        Me.txtStep12 = New System.Windows.Forms.TextBox()
        Me.txtRF035mode = New System.Windows.Forms.TextBox()
        Me.txtX100senseProgress = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.LabelX100progress = New System.Windows.Forms.Label()
        Me.chkNoFileSave = New System.Windows.Forms.CheckBox()
        Me.txtSensePosition = New System.Windows.Forms.TextBox()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.txtRadioVol = New System.Windows.Forms.TextBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.txtVCOvol = New System.Windows.Forms.TextBox()
        Me.txtVer = New System.Windows.Forms.TextBox()
        Me.txtVoxThresh = New System.Windows.Forms.TextBox()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.txtSGlvFSK = New System.Windows.Forms.TextBox()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.txtSNmax = New System.Windows.Forms.TextBox()
        Me.txtSNmin = New System.Windows.Forms.TextBox()
        Me.txtSenseRetry = New System.Windows.Forms.TextBox()
        Me.txtSINADmax = New System.Windows.Forms.TextBox()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.txtSINADmin = New System.Windows.Forms.TextBox()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.txtFileNameTest = New System.Windows.Forms.Button()
        Me.txtFile1 = New System.Windows.Forms.TextBox()
        Me.txtFile2 = New System.Windows.Forms.TextBox()
        Me.btnSenseAbort = New System.Windows.Forms.Button()
        Me.chkDisableFinishBeep = New System.Windows.Forms.CheckBox()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.txtAMvol = New System.Windows.Forms.TextBox()
        Me.chkAdjX100sqlAM101 = New System.Windows.Forms.CheckBox()
        Me.chkAdjAGCstart = New System.Windows.Forms.CheckBox()
        Me.chkAdjAGCstop = New System.Windows.Forms.CheckBox()
        Me.chkAdjAndTest = New System.Windows.Forms.CheckBox()
        Me.chkAdjCS = New System.Windows.Forms.CheckBox()
        Me.chkAdjCSopp = New System.Windows.Forms.CheckBox()
        Me.chkAdjDev = New System.Windows.Forms.CheckBox()
        Me.chkAdjDev2 = New System.Windows.Forms.CheckBox()
        Me.chkAdjDevBT = New System.Windows.Forms.CheckBox()
        Me.chkAdjPowH = New System.Windows.Forms.CheckBox()
        Me.chkAdjPowL = New System.Windows.Forms.CheckBox()
        Me.chkAdjPowM = New System.Windows.Forms.CheckBox()
        Me.chkAdjSens = New System.Windows.Forms.CheckBox()
        Me.chkAdjSmt1 = New System.Windows.Forms.CheckBox()
        Me.chkAdjSmt21 = New System.Windows.Forms.CheckBox()
        Me.chkAdjSmt212 = New System.Windows.Forms.CheckBox()
        Me.chkAdjSmt3 = New System.Windows.Forms.CheckBox()
        Me.chkAdjSql1 = New System.Windows.Forms.CheckBox()
        Me.chkAdjSql9 = New System.Windows.Forms.CheckBox()
        Me.chkAdjVox = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlAM132 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtAM101 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtAM114 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlFM401 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlFM432 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtFM401 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtFM414 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlFM301 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlFM332 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtFM301 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtFM314 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlFM201 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlFM232 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtFM201 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtFM214 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlFM101 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlFM132 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtFM101 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtFM114 = New System.Windows.Forms.CheckBox()
        Me.btnAdjustX100 = New System.Windows.Forms.Button()
        Me.btnAdj = New System.Windows.Forms.Button()
        Me.TabPageX100adjust = New System.Windows.Forms.TabPage()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.chkAdjX100sqlAM401 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlAM432 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtAM401 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtAM414 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlAM301 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlAM332 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtAM301 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtAM314 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlAM201 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100sqlAM232 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtAM201 = New System.Windows.Forms.CheckBox()
        Me.chkAdjX100smtAM214 = New System.Windows.Forms.CheckBox()
        Me.btnCheckX100adj = New System.Windows.Forms.Button()
        Me.btnDebug035AM = New System.Windows.Forms.Button()
        Me.btnDebug035FM = New System.Windows.Forms.Button()
        Me.btnExitFact2 = New System.Windows.Forms.Button()
        Me.chkDSPeraseOnly = New System.Windows.Forms.CheckBox()
        Me.Label84 = New System.Windows.Forms.Label()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.txtWFMcomeBackWait = New System.Windows.Forms.TextBox()
        Me.Label85 = New System.Windows.Forms.Label()
        Me.txtWFMleaveWait = New System.Windows.Forms.TextBox()
        Me.chkWFMccw = New System.Windows.Forms.CheckBox()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.txtWFMleaveSteps = New System.Windows.Forms.TextBox()
        Me.btnLeaveComeBackTest = New System.Windows.Forms.Button()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.txt035freqOffset = New System.Windows.Forms.TextBox()
        Me.btnClearHFname = New System.Windows.Forms.Button()
        Me.grpCSM = New System.Windows.Forms.CheckBox()
        Me.btnFlashRX_2 = New System.Windows.Forms.Button()
        Me.lblX100osCheckResult = New System.Windows.Forms.Label()
        Me.chkModelNameAndSerialNumber = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.OptionCheckBox = New System.Windows.Forms.CheckBox()
        Me.btnEMS938W = New System.Windows.Forms.Button()
        Me.txtAdjFreqBand1 = New System.Windows.Forms.TextBox()
        Me.txtAdjFreqBand2 = New System.Windows.Forms.TextBox()
        Me.txtAdjFreqBand3 = New System.Windows.Forms.TextBox()
        Me.txtAdjFreqBand4 = New System.Windows.Forms.TextBox()
        Me.txtAdjSGsql1 = New System.Windows.Forms.TextBox()
        Me.txtAdjSGsql32 = New System.Windows.Forms.TextBox()
        Me.txtAdjSGsmt1 = New System.Windows.Forms.TextBox()
        Me.txtAdjSGsmt14 = New System.Windows.Forms.TextBox()
        Me.Label93 = New System.Windows.Forms.Label()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.chkX100berQPSKfree = New System.Windows.Forms.CheckBox()
        Me.chkX100berQPSKband4 = New System.Windows.Forms.CheckBox()
        Me.chkX100berQPSKband3 = New System.Windows.Forms.CheckBox()
        Me.chkX100berQPSKband2 = New System.Windows.Forms.CheckBox()
        Me.chkX100berQPSKband1 = New System.Windows.Forms.CheckBox()
        Me.chkX100berT98free = New System.Windows.Forms.CheckBox()
        Me.chkX100berT98band4 = New System.Windows.Forms.CheckBox()
        Me.chkX100berT98band3 = New System.Windows.Forms.CheckBox()
        Me.chkX100berT98band2 = New System.Windows.Forms.CheckBox()
        Me.chkX100berT98band1 = New System.Windows.Forms.CheckBox()
        Me.chkX100clockShift = New System.Windows.Forms.CheckBox()
        Me.chkX100fcount = New System.Windows.Forms.CheckBox()
        Me.chkX100att = New System.Windows.Forms.CheckBox()
        Me.chkX100dcs = New System.Windows.Forms.CheckBox()
        Me.chkX100ctcss = New System.Windows.Forms.CheckBox()
        Me.chkX100extAF = New System.Windows.Forms.CheckBox()
        Me.chkX100fmSN = New System.Windows.Forms.CheckBox()
        Me.chkX100fmDist = New System.Windows.Forms.CheckBox()
        Me.chkX100wfmSmeter = New System.Windows.Forms.CheckBox()
        Me.chkX100wfmSense = New System.Windows.Forms.CheckBox()
        Me.txtX100berQPSKband3 = New System.Windows.Forms.TextBox()
        Me.txtX100berQPSKband2 = New System.Windows.Forms.TextBox()
        Me.txtX100berQPSKband1 = New System.Windows.Forms.TextBox()
        Me.txtX100berT98free = New System.Windows.Forms.TextBox()
        Me.txtX100berT98band4 = New System.Windows.Forms.TextBox()
        Me.txtX100berT98band3 = New System.Windows.Forms.TextBox()
        Me.txtX100berT98band2 = New System.Windows.Forms.TextBox()
        Me.txtX100berT98band1 = New System.Windows.Forms.TextBox()
        Me.txtX100dcs = New System.Windows.Forms.TextBox()
        Me.txtX100ctcss = New System.Windows.Forms.TextBox()
        Me.txtX100extAF = New System.Windows.Forms.TextBox()
        Me.txtX100fmSN = New System.Windows.Forms.TextBox()
        Me.txtX100fmDist = New System.Windows.Forms.TextBox()
        Me.txtX100wfmSmeter = New System.Windows.Forms.TextBox()
        Me.txtX100wfmSense = New System.Windows.Forms.TextBox()
        Me.txtX100clockShift = New System.Windows.Forms.TextBox()
        Me.txtX100fcount = New System.Windows.Forms.TextBox()
        Me.txtX100att = New System.Windows.Forms.TextBox()
        Me.txtX100berQPSKfree = New System.Windows.Forms.TextBox()
        Me.txtX100berQPSKband4 = New System.Windows.Forms.TextBox()
        Me.btnTestX100 = New System.Windows.Forms.Button()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.btnTestCS = New System.Windows.Forms.Button()
        Me.btnTestMode = New System.Windows.Forms.Button()
        Me.btnTxRxModeCSR = New System.Windows.Forms.RadioButton()
        Me.btnTxRxModeDRARALIN = New System.Windows.Forms.RadioButton()
        Me.btnTxRxTest = New System.Windows.Forms.Button()
        Me.btnTxRxTestSTJRT = New System.Windows.Forms.Button()
        Me.btnTxTest = New System.Windows.Forms.Button()
        Me.btnTxTestSTJRT = New System.Windows.Forms.Button()
        Me.btnCheckX100test = New System.Windows.Forms.Button()
        Me.btnClearX100test = New System.Windows.Forms.Button()
        Me.btnCopyTestResult = New System.Windows.Forms.Button()
        Me.btnCon = New System.Windows.Forms.Button()
        Me.chkX100adjAndTest = New System.Windows.Forms.CheckBox()
        Me.btnAllBlack2 = New System.Windows.Forms.Button()
        Me.btnAllBlack = New System.Windows.Forms.Button()
        Me.txtX100attOn = New System.Windows.Forms.TextBox()
        Me.btnTestHowling2 = New System.Windows.Forms.Button()
        Me.btnTestHowling = New System.Windows.Forms.Button()
        Me.btnEarAnt = New System.Windows.Forms.Button()
        Me.btnDisconnectRF035 = New System.Windows.Forms.Button()
        Me.btnDis = New System.Windows.Forms.Button()
        Me.btnX100factAbort = New System.Windows.Forms.Button()
        Me.btnDebugX100 = New System.Windows.Forms.Button()
        Me.txtX100clockShiftOn = New System.Windows.Forms.TextBox()
        Me.btnX100buttonEnable = New System.Windows.Forms.Button()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.GroupBox18 = New System.Windows.Forms.GroupBox()
        Me.chkAutoSaveX100 = New System.Windows.Forms.CheckBox()
        Me.GroupBox19 = New System.Windows.Forms.GroupBox()
        Me.lblBattTestSGon = New System.Windows.Forms.Label()
        Me.lblBTbatt = New System.Windows.Forms.Label()
        Me.lblBTdansen = New System.Windows.Forms.Label()
        Me.lblBTdn = New System.Windows.Forms.Label()
        Me.lblBTpowerKey = New System.Windows.Forms.Label()
        Me.lblBTptt = New System.Windows.Forms.Label()
        Me.lblBTup = New System.Windows.Forms.Label()
        Me.btnBattTestStop = New System.Windows.Forms.Button()
        Me.btnBattTestT98start = New System.Windows.Forms.Button()
        Me.btnBattTestFMstart = New System.Windows.Forms.Button()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.txtBattTestSGoffTime = New System.Windows.Forms.TextBox()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.txtBattTestSGonTime = New System.Windows.Forms.TextBox()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.txtBattTestFreq = New System.Windows.Forms.TextBox()
        Me.btnALLCDB1W = New System.Windows.Forms.Button()
        Me.btnALLCDSYNC = New System.Windows.Forms.Button()
        Me.txtVPbackPorchDriver = New System.Windows.Forms.TextBox()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtHPbackPorchDriver = New System.Windows.Forms.TextBox()
        Me.Label104 = New System.Windows.Forms.Label()
        Me.txtVPfrontPorchTop = New System.Windows.Forms.TextBox()
        Me.Label101 = New System.Windows.Forms.Label()
        Me.txtVPbackPorch = New System.Windows.Forms.TextBox()
        Me.Label102 = New System.Windows.Forms.Label()
        Me.txtVPfrontPorchLast = New System.Windows.Forms.TextBox()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.txtHPfrontPorchTop = New System.Windows.Forms.TextBox()
        Me.Label100 = New System.Windows.Forms.Label()
        Me.txtHPbackPorch = New System.Windows.Forms.TextBox()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.txtHPfrontPorchLast = New System.Windows.Forms.TextBox()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.txtSGlvC4FM = New System.Windows.Forms.TextBox()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.txtSGlvDMR = New System.Windows.Forms.TextBox()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.txtSGlvDSTAR = New System.Windows.Forms.TextBox()
        Me.btnSaveCheckedItemX100 = New System.Windows.Forms.Button()
        Me.btnSaveCheckedItem = New System.Windows.Forms.Button()
        Me.btnReadSaveX100 = New System.Windows.Forms.Button()
        Me.btnReadSave = New System.Windows.Forms.Button()
        Me.btnSaveX100 = New System.Windows.Forms.Button()
        Me.lblTestElapsedTime = New System.Windows.Forms.Label()
        Me.lblAutoSaveX100 = New System.Windows.Forms.Label()
        Me.btnFromRadioToMe = New System.Windows.Forms.Button()
        Me.chkX100clockShiftOn = New System.Windows.Forms.CheckBox()
        Me.chkX100attOn = New System.Windows.Forms.CheckBox()
        Me.btnCheckX100testNGitem = New System.Windows.Forms.Button()
        Me.chkAdjFreqBand4 = New System.Windows.Forms.CheckBox()
        Me.chkAdjFreq = New System.Windows.Forms.CheckBox()
        Me.chkAdjFreq2 = New System.Windows.Forms.CheckBox()
        Me.chkAdjFreqBand3 = New System.Windows.Forms.CheckBox()
        Me.chkAdjFreqBand2 = New System.Windows.Forms.CheckBox()
        Me.chkAdjFreqBand1 = New System.Windows.Forms.CheckBox()
        Me.btnEMS87WNC = New System.Windows.Forms.Button()
        Me.btnEMS87W = New System.Windows.Forms.Button()
        Me.txtUSBvendorID = New System.Windows.Forms.TextBox()
        Me.lblDetailedSINAD = New System.Windows.Forms.Label()
        Me.chkDetailedSINAD = New System.Windows.Forms.CheckBox()
        Me.rdoModelM62 = New System.Windows.Forms.RadioButton()
        Me.rdoModelM60 = New System.Windows.Forms.RadioButton()
        Me.rdoModelM61 = New System.Windows.Forms.RadioButton()
        Me.chkSql32GetEnable = New System.Windows.Forms.CheckBox()
        Me.GroupBox20 = New System.Windows.Forms.GroupBox()
        Me.CheckAdjBand4Mode0 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode9 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode8 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode7 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode6 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode5 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode4 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode3 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode2 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode1 = New System.Windows.Forms.CheckBox()
        Me.CheckAdjBand3Mode0 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M9 = New System.Windows.Forms.CheckBox()
        Me.chkAdjBER = New System.Windows.Forms.CheckBox()
        Me.chkAdjBERbt = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M8 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M7 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M6 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M5 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M4 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M3 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M2 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M1 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB2M0 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M9 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M8 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M7 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M6 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M5 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M4 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M3 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M2 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M1 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB1M0 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB4M9 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB4M8 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB4M7 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB4M6 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB4M5 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB4M4 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB4M3 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB4M2 = New System.Windows.Forms.CheckBox()
        Me.chkAdjB4M1 = New System.Windows.Forms.CheckBox()
        Me.btnWriteHFnameDSP48 = New System.Windows.Forms.Button()
        Me.btnReadHFnameDSP48 = New System.Windows.Forms.Button()
        Me.lblDSP48 = New System.Windows.Forms.Label()
        Me.txtDSP48 = New System.Windows.Forms.TextBox()
        Me.btnResetHFnameDSP48 = New System.Windows.Forms.Button()
        Me.txtAllReadAdr = New System.Windows.Forms.TextBox()
        Me.btnRegExTest = New System.Windows.Forms.Button()
        Me.grpHFrewriteModel = New System.Windows.Forms.GroupBox()
        Me.rdoRewrite87w = New System.Windows.Forms.RadioButton()
        Me.rdoRewrite83 = New System.Windows.Forms.RadioButton()
        Me.rdoRewrite80 = New System.Windows.Forms.RadioButton()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.txtX100smtMode9 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode9 = New System.Windows.Forms.CheckBox()
        Me.txtX100smtMode8 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode8 = New System.Windows.Forms.CheckBox()
        Me.txtX100smtMode7 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode7 = New System.Windows.Forms.CheckBox()
        Me.txtX100smtMode6 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode6 = New System.Windows.Forms.CheckBox()
        Me.txtX100smtMode5 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode5 = New System.Windows.Forms.CheckBox()
        Me.txtX100smtMode4 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode4 = New System.Windows.Forms.CheckBox()
        Me.txtX100smtMode3 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode3 = New System.Windows.Forms.CheckBox()
        Me.txtX100smtMode2 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode2 = New System.Windows.Forms.CheckBox()
        Me.txtX100smtMode1 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode1 = New System.Windows.Forms.CheckBox()
        Me.txtX100smtMode0 = New System.Windows.Forms.TextBox()
        Me.chkX100smtMode0 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode9 = New System.Windows.Forms.TextBox()
        Me.chkX100sqlMode9 = New System.Windows.Forms.CheckBox()
        Me.txtX100sqlMode8 = New System.Windows.Forms.TextBox()
        Me.txtRes = New System.Windows.Forms.TextBox()
        Me.txtRes2 = New System.Windows.Forms.TextBox()
        Me.txtRetryCount = New System.Windows.Forms.TextBox()
        Me.cmbCHtest = New System.Windows.Forms.ComboBox()
        Me.cmbCHadj = New System.Windows.Forms.ComboBox()
        Me.txtTestTemp = New System.Windows.Forms.TextBox()
        Me.chkAllCh = New System.Windows.Forms.CheckBox()
        Me.btnOpenPsrFile1 = New System.Windows.Forms.Button()
        Me.btnOpenPsrFile0 = New System.Windows.Forms.Button()
        Me.btnWritePsrFile1 = New System.Windows.Forms.Button()
        Me.txtPsrFile1 = New System.Windows.Forms.TextBox()
        Me.btnWritePsrFile0 = New System.Windows.Forms.Button()
        Me.txtPsrFile0 = New System.Windows.Forms.TextBox()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.cmbBTvox = New System.Windows.Forms.ComboBox()
        Me.btnCmd31 = New System.Windows.Forms.Button()
        Me.btnCmd0 = New System.Windows.Forms.Button()
        Me.btnCmd1 = New System.Windows.Forms.Button()
        Me.btnCmd10 = New System.Windows.Forms.Button()
        Me.btnCmd11 = New System.Windows.Forms.Button()
        Me.btnCmd12 = New System.Windows.Forms.Button()
        Me.btnCmd13 = New System.Windows.Forms.Button()
        Me.btnCmd14 = New System.Windows.Forms.Button()
        Me.btnCmd15 = New System.Windows.Forms.Button()
        Me.btnCmd16 = New System.Windows.Forms.Button()
        Me.btnCmd17 = New System.Windows.Forms.Button()
        Me.btnCmd18 = New System.Windows.Forms.Button()
        Me.btnCmd19 = New System.Windows.Forms.Button()
        Me.btnCmd2 = New System.Windows.Forms.Button()
        Me.btnCmd20 = New System.Windows.Forms.Button()
        Me.btnCmd21 = New System.Windows.Forms.Button()
        Me.btnCmd22 = New System.Windows.Forms.Button()
        Me.btnCmd23 = New System.Windows.Forms.Button()
        Me.btnCmd24 = New System.Windows.Forms.Button()
        Me.btnCmd25 = New System.Windows.Forms.Button()
        Me.btnCmd26 = New System.Windows.Forms.Button()
        Me.btnCmd27 = New System.Windows.Forms.Button()
        Me.btnCmd28 = New System.Windows.Forms.Button()
        Me.btnCmd29 = New System.Windows.Forms.Button()
        Me.btnCmd3 = New System.Windows.Forms.Button()
        Me.btnCmd30 = New System.Windows.Forms.Button()
        Me.btnCmd4 = New System.Windows.Forms.Button()
        Me.btnCmd5 = New System.Windows.Forms.Button()
        Me.btnCmd6 = New System.Windows.Forms.Button()
        Me.btnCmd7 = New System.Windows.Forms.Button()
        Me.btnCmd8 = New System.Windows.Forms.Button()
        Me.btnCmd9 = New System.Windows.Forms.Button()
        Me.txtCmd31 = New System.Windows.Forms.TextBox()
        Me.txtCmd0 = New System.Windows.Forms.TextBox()
        Me.txtCmd1 = New System.Windows.Forms.TextBox()
        Me.txtCmd10 = New System.Windows.Forms.TextBox()
        Me.txtCmd11 = New System.Windows.Forms.TextBox()
        Me.txtCmd12 = New System.Windows.Forms.TextBox()
        Me.txtCmd13 = New System.Windows.Forms.TextBox()
        Me.txtCmd14 = New System.Windows.Forms.TextBox()
        Me.txtCmd15 = New System.Windows.Forms.TextBox()
        Me.txtCmd16 = New System.Windows.Forms.TextBox()
        Me.txtCmd17 = New System.Windows.Forms.TextBox()
        Me.txtCmd18 = New System.Windows.Forms.TextBox()
        Me.txtCmd19 = New System.Windows.Forms.TextBox()
        Me.txtCmd2 = New System.Windows.Forms.TextBox()
        Me.txtCmd20 = New System.Windows.Forms.TextBox()
        Me.txtCmd21 = New System.Windows.Forms.TextBox()
        Me.txtCmd22 = New System.Windows.Forms.TextBox()
        Me.txtCmd23 = New System.Windows.Forms.TextBox()
        Me.txtCmd24 = New System.Windows.Forms.TextBox()
        Me.txtCmd25 = New System.Windows.Forms.TextBox()
        Me.txtCmd26 = New System.Windows.Forms.TextBox()
        Me.txtCmd27 = New System.Windows.Forms.TextBox()
        Me.txtCmd28 = New System.Windows.Forms.TextBox()
        Me.txtCmd29 = New System.Windows.Forms.TextBox()
        Me.txtCmd3 = New System.Windows.Forms.TextBox()
        Me.txtCmd30 = New System.Windows.Forms.TextBox()
        Me.txtCmd4 = New System.Windows.Forms.TextBox()
        Me.txtCmd5 = New System.Windows.Forms.TextBox()
        Me.txtCmd6 = New System.Windows.Forms.TextBox()
        Me.txtCmd7 = New System.Windows.Forms.TextBox()
        Me.txtCmd8 = New System.Windows.Forms.TextBox()
        Me.txtCmd9 = New System.Windows.Forms.TextBox()
        Me.grpCommSettings = New System.Windows.Forms.GroupBox()
        Me.btnVerifyPsrFile1 = New System.Windows.Forms.Button()
        Me.btnVerifyPsrFile0 = New System.Windows.Forms.Button()
        Me.btnRestart = New System.Windows.Forms.Button()
        Me.txtMacAddress = New System.Windows.Forms.TextBox()
        Me.lblMacAddress = New System.Windows.Forms.Label()
        Me.lblMinus1 = New System.Windows.Forms.Label()
        Me.lblMinus1BT = New System.Windows.Forms.Label()
        Me.lblMinus3 = New System.Windows.Forms.Label()
        Me.lblMinus3BT = New System.Windows.Forms.Label()
        Me.CvcButton = New System.Windows.Forms.Button()
        Me.txtConfirmEMS87cmd = New System.Windows.Forms.TextBox()
        Me.Timer5 = New System.Windows.Forms.Timer(Me.components)
        Me.btnOpenClosePWA = New System.Windows.Forms.Button()
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.txtAdjBatt2 = New System.Windows.Forms.TextBox()
        Me.chkAdjBatt2 = New System.Windows.Forms.CheckBox()
        Me.chkAdjBatt1 = New System.Windows.Forms.CheckBox()
        Me.chkTestBatt = New System.Windows.Forms.CheckBox()
        Me.chkTestBER = New System.Windows.Forms.CheckBox()
        Me.chkTestBER26V = New System.Windows.Forms.CheckBox()
        Me.chkTestBERbt = New System.Windows.Forms.CheckBox()
        Me.txtTestBatt = New System.Windows.Forms.TextBox()
        Me.txtTestBER = New System.Windows.Forms.TextBox()
        Me.txtTestBER26V = New System.Windows.Forms.TextBox()
        Me.txtTestBERbt = New System.Windows.Forms.TextBox()
        Me.chkTexio = New System.Windows.Forms.CheckBox()
        Me.chkTestCurrent = New System.Windows.Forms.CheckBox()
        Me.chkTestCS = New System.Windows.Forms.CheckBox()
        Me.txtTestCurrent = New System.Windows.Forms.TextBox()
        Me.txtTestCS = New System.Windows.Forms.TextBox()
        Me.txtTestCounter = New System.Windows.Forms.TextBox()
        Me.lblPARcorrectionValue = New System.Windows.Forms.Label()
        Me.lblPlus1 = New System.Windows.Forms.Label()
        Me.lblPlus1BT = New System.Windows.Forms.Label()
        Me.lblPlus3 = New System.Windows.Forms.Label()
        Me.lblPlus3BT = New System.Windows.Forms.Label()
        Me.txtPARcorrectionValue = New System.Windows.Forms.TextBox()
        Me.btnClearWho = New System.Windows.Forms.Button()
        Me.txtWho = New System.Windows.Forms.TextBox()
        Me.btnWho = New System.Windows.Forms.Button()
        Me.btnPlus4 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rdoCmdBank3 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank30 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank31 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank8 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank9 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank2 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank20 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank21 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank22 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank23 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank24 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank25 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank26 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank27 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank28 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank29 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank1 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank10 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank11 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank12 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank13 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank14 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank15 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank16 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank17 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank18 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank19 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank0 = New System.Windows.Forms.RadioButton()
        Me.lblTexioInit = New System.Windows.Forms.Label()
        Me.txtTexioInit = New System.Windows.Forms.TextBox()
        Me.btnMotArrange = New System.Windows.Forms.Button()
        Me.btnShutdown = New System.Windows.Forms.Button()
        Me.txtNoSinc = New System.Windows.Forms.TextBox()
        Me.txtSinc = New System.Windows.Forms.TextBox()
        Me.lblBBtest = New System.Windows.Forms.Label()
        Me.rdoModelSTJR = New System.Windows.Forms.RadioButton()
        Me.chk1024 = New System.Windows.Forms.CheckBox()
        Me.btnPsKeyNewCmdTest = New System.Windows.Forms.Button()
        Me.cmbBaud3 = New System.Windows.Forms.ComboBox()
        Me.cmbBaud2 = New System.Windows.Forms.ComboBox()
        Me.rdoCmdBank7 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank6 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank5 = New System.Windows.Forms.RadioButton()
        Me.rdoCmdBank4 = New System.Windows.Forms.RadioButton()
        Me.chkSameCharacter = New System.Windows.Forms.CheckBox()
        Me.txtMaxDelay = New System.Windows.Forms.TextBox()
        Me.lblMaxDelay = New System.Windows.Forms.Label()
        Me.txtPsKeyNewCmdTest = New System.Windows.Forms.TextBox()
        Me.btn232C = New System.Windows.Forms.Button()
        Me.btn256 = New System.Windows.Forms.Button()
        Me.btn384 = New System.Windows.Forms.Button()
        Me.btn512 = New System.Windows.Forms.Button()
        Me.btnGotoAging = New System.Windows.Forms.Button()
        Me.btnGotoAndStartAging = New System.Windows.Forms.Button()
        Me.btnHSbtClear = New System.Windows.Forms.Button()
        Me.btnHSpairingMode = New System.Windows.Forms.Button()
        Me.chk0 = New System.Windows.Forms.CheckBox()
        Me.chk2 = New System.Windows.Forms.CheckBox()
        Me.chk3 = New System.Windows.Forms.CheckBox()
        Me.chk4 = New System.Windows.Forms.CheckBox()
        Me.chk5 = New System.Windows.Forms.CheckBox()
        Me.chk6 = New System.Windows.Forms.CheckBox()
        Me.chk7 = New System.Windows.Forms.CheckBox()
        Me.chk8 = New System.Windows.Forms.CheckBox()
        Me.chk9 = New System.Windows.Forms.CheckBox()
        Me.chkPortNoClose = New System.Windows.Forms.CheckBox()
        Me.chkVoice = New System.Windows.Forms.CheckBox()
        Me.grpAdj = New System.Windows.Forms.GroupBox()
        Me.grpTest = New System.Windows.Forms.GroupBox()
        Me.lblHScommPort = New System.Windows.Forms.Label()
        Me.txt5Wadj = New System.Windows.Forms.TextBox()
        Me.txt5Wjudge = New System.Windows.Forms.TextBox()
        Me.cmbComm1 = New System.Windows.Forms.ComboBox()
        Me.cmbCom2 = New System.Windows.Forms.ComboBox()
        Me.cmbCom3 = New System.Windows.Forms.ComboBox()
        Me.cmbCommBT = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'btnCPUandDSPupdate
        '
        Me.btnCPUandDSPupdate.Text = "更新"
        '
        'lblUpdateProgress
        '
        Me.lblUpdateProgress.AutoSize = True
        '
        'lblUpdateTime
        '
        Me.lblUpdateTime.AutoSize = True
        Me.lblUpdateTime.Location = New System.Drawing.Point(17, 90)
        '
        'CvcButton
        '
        Me.CvcButton.Location = New System.Drawing.Point(150, 18)
        Me.CvcButton.Text = "CVC書込"
        '
        'chkDoOScheck
        '
        Me.chkDoOScheck.AutoSize = True
        Me.chkDoOScheck.Location = New System.Drawing.Point(240, 22)
        Me.chkDoOScheck.Text = "OSチェック"
        '
        'Form1
        '
        Me.AutoScroll = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.rdoCmdBank3, Me.rdoCmdBank30, Me.rdoCmdBank31, Me.rdoCmdBank8, Me.rdoCmdBank9, Me.rdoCmdBank2,
            Me.rdoCmdBank20, Me.rdoCmdBank21, Me.rdoCmdBank22, Me.rdoCmdBank23, Me.rdoCmdBank24, Me.rdoCmdBank25,
            Me.rdoCmdBank26, Me.rdoCmdBank27, Me.rdoCmdBank28, Me.rdoCmdBank29, Me.rdoCmdBank1, Me.rdoCmdBank10,
            Me.rdoCmdBank11, Me.rdoCmdBank12, Me.rdoCmdBank13, Me.rdoCmdBank14, Me.rdoCmdBank15, Me.rdoCmdBank16,
            Me.rdoCmdBank17, Me.rdoCmdBank18, Me.rdoCmdBank19, Me.rdoCmdBank0, Me.rdoCmdBank7, Me.rdoCmdBank6,
            Me.rdoCmdBank5, Me.rdoCmdBank4})
        '
        'grpModel
        '
        Me.grpModel.Controls.AddRange(New System.Windows.Forms.Control() {Me.rdoModelBU70D, Me.rdoModelS70, Me.rdoModelDPX1, Me.rdoModelDC46, Me.rdoModelDC15, Me.rdoModelBU60D,
            Me.rdoModelDPX2, Me.rdoModelS71, Me.rdoModelGSCR, Me.rdoModelGen, Me.rdoModelSTJRT, Me.rdoModelGSCRT,
            Me.rdoModelBU61D, Me.rdoModelM62, Me.rdoModelM60, Me.rdoModelM61, Me.rdoModelSTJR})
        '
        'grpHFrewriteModel
        '
        Me.grpHFrewriteModel.Controls.AddRange(New System.Windows.Forms.Control() {Me.rdoRewrite87wnc, Me.rdoRewrite87w, Me.rdoRewrite83, Me.rdoRewrite80})
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.AddRange(New System.Windows.Forms.Control() {Me.rdoRetry1, Me.rdoRetry2})
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnTxRxModeCSR, Me.btnTxRxModeDRARALIN})
        '
        'TabPageAdjTest
        '
        Me.TabPageAdjTest.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtProgress})
        '
        'TabPageFirmware
        '
        Me.TabPageFirmware.Controls.AddRange(New System.Windows.Forms.Control() {Me.txt014freq, Me.txtRF014ser, Me.txtROM, Me.txt014dev, Me.txt014fskErr, Me.txt014Pow,
            Me.txtAdjFreq, Me.txtAdjPowH, Me.txtAdjPowL, Me.txtAdjPowM, Me.txtLossAdj, Me.txtLastVoiceNumber,
            Me.txtLossTest, Me.grpModel, Me.txtAdjFreq2, Me.chkJapanese, Me.chkAlarmCheck, Me.txtAdjCS,
            Me.txtAdjSmt3, Me.txtAdjSmt1, Me.txtAdjSql9, Me.txtAdjSql1, Me.txtAdjAGCstart, Me.txtAdjDev,
            Me.txtAdjSens, Me.txtAdjBatt1, Me.txtAdjBER, Me.txtAdjBERbt, Me.txtAdjSmt212, Me.txtAdjSmt21,
            Me.txtAdjAGCstop, Me.txtAdjCSopp, Me.txtAdjVox, Me.txtAdjDev2, Me.txtAdjDevBT, Me.cmbBaud,
            Me.txtSoundCodeRead, Me.txtSound001, Me.txtSound002, Me.txtSound003, Me.txtSound004, Me.txtSound005,
            Me.txtSound006, Me.txtSound007, Me.txtSound008, Me.txtSound009, Me.txtSound010, Me.txtSound011,
            Me.txtSound012, Me.txtSound013, Me.txtSound014, Me.txtSound015, Me.txtSound016, Me.txtSound017,
            Me.txtSound018, Me.txtSound019, Me.txtSound020, Me.txtSound021, Me.txtSound022, Me.txtSound023,
            Me.txtSound024, Me.txtSound025, Me.txtSound026, Me.txtSound027, Me.txtSound028, Me.txtSound029,
            Me.txtSound030, Me.txtSound031, Me.txtSound032, Me.txtSound033, Me.txtSound034, Me.txtSound035,
            Me.txtSound036, Me.txtSound037, Me.txtSound038, Me.txtSound039, Me.txtSound040, Me.txtSound041,
            Me.txtSound042, Me.txtSound043, Me.txtSound044, Me.txtSound045, Me.txtSound046, Me.txtSound047,
            Me.txtSound048, Me.txtSound049, Me.txtSound050, Me.txtSound051, Me.txtSound052, Me.txtSound053,
            Me.txtSound054, Me.txtSound055, Me.txtSound056, Me.txtSound057, Me.txtSound058, Me.txtSound059,
            Me.txtSound060, Me.txtSound061, Me.txtSound062, Me.txtSound063, Me.txtSound064, Me.txtSound065,
            Me.txtSound066, Me.txtSound067, Me.txtSound068, Me.txtSound069, Me.txtSound070, Me.txtSound071,
            Me.txtSound072, Me.txtSound073, Me.txtSound074, Me.txtSound075, Me.txtSound076, Me.txtSound077,
            Me.txtSound078, Me.txtSound079, Me.txtSound080, Me.txtSound081, Me.txtSound082, Me.txtSound083,
            Me.txtSound084, Me.txtSound085, Me.txtSound086, Me.txtSound087, Me.txtSound088, Me.txtSound089,
            Me.txtSound090, Me.txtSound091, Me.txtSound092, Me.txtSound093, Me.txtSound094, Me.txtSound095,
            Me.txtSound096, Me.txtSound097, Me.txtSound098, Me.txtSound099, Me.txtSound100, Me.txtSound101,
            Me.txtSound102, Me.txtSound103, Me.txtSound104, Me.txtSound105, Me.txtSound106, Me.txtSound107,
            Me.txtSound108, Me.txtSound109, Me.txtSound110, Me.txtSound111, Me.txtSound112, Me.txtSound113,
            Me.txtSound114, Me.txtSound115, Me.txtSound116, Me.txtSound117, Me.txtSound118, Me.txtSound119,
            Me.txtSound120, Me.txtSound121, Me.txtSound122, Me.txtSound123, Me.txtSound124, Me.txtSound125,
            Me.txtSound126, Me.txtSound127, Me.txtSound128, Me.txtSound129, Me.txtSound130, Me.txtSound131,
            Me.txtSound132, Me.txtSound133, Me.txtSound134, Me.txtSound135, Me.txtSound136, Me.txtSound137,
            Me.txtSound138, Me.txtSound139, Me.txtSound140, Me.txtSound141, Me.txtSound142, Me.txtSound143,
            Me.txtSound144, Me.txtSound145, Me.txtSound146, Me.txtSound147, Me.txtSound148, Me.txtSound149,
            Me.txtSound150, Me.txtSound151, Me.txtSound152, Me.txtSound153, Me.txtSound154, Me.txtSound155,
            Me.txtSound156, Me.txtSound157, Me.txtSound158, Me.txtSound159, Me.txtSound160, Me.txtSound161,
            Me.txtSound162, Me.txtSound163, Me.txtSound164, Me.txtSound165, Me.txtSound166, Me.txtSound167,
            Me.txtSound168, Me.txtSound169, Me.txtSound170, Me.txtSound171, Me.txtSound172, Me.txtSound173,
            Me.txtSound174, Me.txtSound175, Me.txtSound176, Me.txtSound177, Me.txtSound178, Me.txtSound179,
            Me.txtSound180, Me.txtSound181, Me.txtSound182, Me.txtSound183, Me.txtSound184, Me.txtSound185,
            Me.txtSound186, Me.txtSound187, Me.txtSound188, Me.txtSound189, Me.txtSound190, Me.txtSound191,
            Me.txtSound192, Me.txtSound193, Me.txtSound194, Me.txtSound195, Me.txtSound196, Me.txtSound197,
            Me.txtSound198, Me.txtSound199, Me.txtSound200, Me.txtSoundDummy, Me.txtSoundCode, Me.txtSoundModel,
            Me.txtSoundMax, Me.txtMemoryMax, Me.txtMemo, Me.txtMinus1, Me.txtMinus1BT, Me.txtMinus3,
            Me.txtMinus3BT, Me.ProgMemoryBar, Me.txtMemoryPer, Me.txtMemoryNow, Me.chkOnlyINFO, Me.chkShuttle,
            Me.txtMOT113, Me.txtFC, Me.btnFlashX1, Me.txtMOTx1, Me.txtWriteMax, Me.ProgWriteBar,
            Me.txtWritePer, Me.txtWriteNow, Me.txtDSPver, Me.btnFlashX1_2, Me.txtMOTx1_2, Me.txtMOTx1_3,
            Me.btnFlashX1_3, Me.txtMOTx1ver, Me.txtManualCmd, Me.txtCQohm, Me.txtCRC, Me.txtCTSRTS,
            Me.txtCTSRTS2, Me.txtCert, Me.txtLCDbmpConvert, Me.txtMOTx1model, Me.txtFontConvert, Me.chkBMPtoBINonly,
            Me.btnKeyVM, Me.btnKey9, Me.btnKey8, Me.btnKey7, Me.btnKeyStep, Me.btnKey6,
            Me.btnKey5, Me.btnKey4, Me.btnKeyMode, Me.btnKey3, Me.btnKey2, Me.btnKey1,
            Me.btnKeyReR, Me.btnKeyReL, Me.btnKeyVolR, Me.btnKeyVolL, Me.chkKeyLP, Me.Label45,
            Me.txtKeyboardKey, Me.btnEMS87BNC, Me.btnEME80, Me.btnEME80W, Me.btnEME83W, Me.btnEMS87B,
            Me.btnERW7, Me.chkIO127, Me.chkIO000, Me.chkIO001, Me.chkIO002, Me.chkIO003,
            Me.chkIO004, Me.chkIO005, Me.chkIO006, Me.chkIO007, Me.chkIO010, Me.chkIO011,
            Me.chkIO012, Me.chkIO013, Me.chkIO014, Me.chkIO015, Me.chkIO016, Me.chkIO017,
            Me.chkIO100, Me.chkIO101, Me.chkIO102, Me.chkIO103, Me.chkIO104, Me.chkIO105,
            Me.chkIO106, Me.chkIO107, Me.chkIO110, Me.chkIO111, Me.chkIO112, Me.chkIO113,
            Me.chkIO114, Me.chkIO115, Me.chkIO116, Me.chkIO117, Me.chkISRI, Me.chkIgnore2442BC,
            Me.chkIO126, Me.chkIO125, Me.chkIO124, Me.chkIO123, Me.chkIO122, Me.chkIO121,
            Me.chkIO120, Me.txtMOTforCompare, Me.btnMOTcompare, Me.cmbMOT113, Me.btnClearHist, Me.chk1100byte,
            Me.chk1, Me.chkOSinOre, Me.btnDSPwrite, Me.txtDSP, Me.cmbDSP, Me.btnALTHRU0,
            Me.btnFileTxRxTest, Me.txtSaveFileNameTxRxTest, Me.btnSaveTimestamp, Me.btnSave, Me.btnStop, Me.btnStopTest,
            Me.Label50, Me.btnSenseStart, Me.txtRF014arib, Me.chkX100berQPSK, Me.Label46, Me.txtStep07,
            Me.txtStop07, Me.txtStart07, Me.Label47, Me.txtStep06, Me.txtStop06, Me.txtStart06,
            Me.Label48, Me.Label49, Me.txtStep05, Me.txtStep04, Me.btnFlash, Me.txtCS1,
            Me.txtCS1x1, Me.txtCS2, Me.txtCS2x1, Me.txtCSM, Me.txtCS0, Me.txtCS0x1,
            Me.txtMOTmodel, Me.txtMOTver, Me.txtManualRes, Me.txtMOTcomment, Me.txtMotDspVer, Me.chkEcho,
            Me.chkCrLf, Me.chkNoCr, Me.chkNonStop, Me.chkTailOnly, Me.chkTimeout, Me.btnBTstart,
            Me.btnBK2write, Me.btnBKwrite, Me.btnBTpairing, Me.btnBTvox, Me.btnBTcb, Me.btnWriteVoxThresh,
            Me.btnReadVoxThresh, Me.btnRxTest, Me.btnRxTestSTJR, Me.btnRxTestSTJRT, Me.btnBtVoice, Me.btnBTserialSave,
            Me.txtBTserial, Me.txtBTreply, Me.txtBTserialSaveFile, Me.txtBtVoiceNumber, Me.txtByte, Me.btnBTserialSaveFile,
            Me.btnBTportReset, Me.cmbBTchan, Me.chkTest, Me.chkTest1KHZ, Me.chkTestAcprH, Me.chkTestAcprL,
            Me.chkTestAcprM, Me.chkTestAgc, Me.chkTestDev, Me.chkTestDev2, Me.chkTestDevBT, Me.chkTestFreq,
            Me.chkTestFreq2, Me.chkTestFskError, Me.chkTestFskErrorBT, Me.chkTestHarmH, Me.chkTestHarmL, Me.chkTestHarmM,
            Me.chkTestObw, Me.chkTestPowH, Me.chkTestPowL, Me.chkTestPowM, Me.chkTestSmt, Me.chkTestSmt2,
            Me.chkTestSql, Me.chkTestTemp, Me.txtDebug, Me.listPairing, Me.txtComment, Me.txtHFname,
            Me.chkEMS87, Me.chkNoAG, Me.txtPassBorder, Me.txtPlus1, Me.txtPlus1BT, Me.txtPlus3,
            Me.txtPlus3BT, Me.chkAutoSave, Me.btnAllWrite, Me.chkDisableMacAddressCheck, Me.txtCharCode, Me.txtCharacter,
            Me.txt2571, Me.txtIO, Me.pbar, Me.pbar2, Me.pbar3, Me.txtTestFreqWFM,
            Me.txtTest1KHZ, Me.txtTestAcprH, Me.txtTestAcprL, Me.txtTestAcprM, Me.txtTestAgc, Me.txtTestDev,
            Me.txtTestDev2, Me.txtTestDevBT, Me.txtTestFreq, Me.txtTestFreq2, Me.txtTestFskError, Me.txtTestFskErrorBT,
            Me.txtTestHarmH, Me.txtTestHarmL, Me.txtTestHarmM, Me.txtTestObw, Me.txtTestPowH, Me.txtTestPowL,
            Me.txtTestPowM, Me.txtTestRx, Me.txtTestSmt, Me.txtTestSmt2, Me.txtTestSql, Me.txtTestStatus,
            Me.txtTimeout, Me.txtHFnameM62W, Me.chkSkipDSPverCheck, Me.txtFlash, Me.txtFlashX1, Me.cmbBaudFlash,
            Me.rdoManual, Me.rdoAuto, Me.chkOS, Me.chkSkipFont, Me.chkSkipModel, Me.chkSkipModelX1,
            Me.txtSMS, Me.lblUpdateProgress, Me.chkEEPROMarea2, Me.chkX100sqlMode8, Me.txtX100sqlMode7, Me.chkX100sqlMode7,
            Me.txtX100sqlMode6, Me.chkX100sqlMode6, Me.txtX100sqlMode5, Me.chkX100sqlMode5, Me.txtX100sqlMode4, Me.chkX100sqlMode4,
            Me.txtX100sqlMode3, Me.chkX100sqlMode3, Me.txtX100sqlMode2, Me.chkX100sqlMode2, Me.txtX100sqlMode1, Me.chkX100sqlMode1,
            Me.txtX100sqlMode0, Me.chkX100sqlMode0, Me.chkX100fmSenseBand4, Me.txtX100fmSenseBand4, Me.chkX100fmSenseBand3, Me.txtX100fmSenseBand3,
            Me.chkX100fmSenseBand2, Me.txtX100fmSenseBand2, Me.chkX100fmSenseBand1, Me.txtX100fmSenseBand1, Me.chkX100nfmSenseBand4, Me.txtX100nfmSenseBand4,
            Me.chkX100nfmSenseBand3, Me.txtX100nfmSenseBand3, Me.chkX100nfmSenseBand2, Me.txtX100nfmSenseBand2, Me.chkX100nfmSenseBand1, Me.txtX100nfmSenseBand1,
            Me.chkX100amSenseBand4, Me.txtX100amSenseBand4, Me.chkX100amSenseBand3, Me.txtX100amSenseBand3, Me.chkX100amSenseBand2, Me.txtX100amSenseBand2,
            Me.chkX100amSenseBand1, Me.txtX100amSenseBand1, Me.lblDSPeraseOnly, Me.chkAlertBeepAfterFactTest, Me.lblTestFreqWFM, Me.lblTxRxTest,
            Me.btnClearHFnameM62W, Me.btnReadHFnameM62W, Me.btnReadHFname, Me.btnWriteHFnameM62W, Me.btnWriteHFname, Me.chkSkipCPUverCheck,
            Me.btnCPUandDSPupdate, Me.grpVersionRead, Me.grpSerialCSM, Me.grpDSP, Me.btnDmy2, Me.btnDmy1,
            Me.txtStop05, Me.txtStart05, Me.txtStop04, Me.txtStart04, Me.txtX100ber, Me.btnX100ber,
            Me.Label798, Me.txtSGlvQPSK, Me.txtSenseNowFreq, Me.txtSer, Me.btnlSaveFileSelect, Me.txtSaveFileName,
            Me.Label800, Me.txtStep03, Me.txtStop03, Me.txtStart03, Me.Label799, Me.txtStep02,
            Me.txtStop02, Me.txtStart02, Me.Label797, Me.Label796, Me.txtStep01, Me.txtStep00,
            Me.txtStop01, Me.txtStart01, Me.txtStop00, Me.txtStart00, Me.GroupBox15, Me.chkSenseW4,
            Me.chkSenseW3, Me.chkSenseW1, Me.chkSenseW0, Me.chkSenseW2, Me.txtStartW0, Me.txtStopW0,
            Me.txtStartW1, Me.txtStopW1, Me.txtStepW0, Me.txtStepW1, Me.Label75, Me.Label76,
            Me.txtStartW2, Me.txtStopW2, Me.txtStepW2, Me.Label77, Me.txtStartW3, Me.txtStopW3,
            Me.txtStepW3, Me.Label78, Me.GroupBox14, Me.chkSenseT61W2, Me.chkSenseT98W2, Me.chkSenseNAMW2,
            Me.chkSenseAMW2, Me.chkSenseNFMW2, Me.chkSenseFMW2, Me.chkSenseNAM2, Me.chkSenseAM2, Me.chkSenseNFM2,
            Me.chkSenseFM2, Me.chkSenseT612, Me.chkSenseT982, Me.txtStart20, Me.txtStop20, Me.txtStart21,
            Me.txtStop21, Me.txtStep20, Me.txtStep21, Me.Label63, Me.Label64, Me.txtStart22,
            Me.txtStop22, Me.txtStep22, Me.Label65, Me.txtStart23, Me.txtStop23, Me.txtStep23,
            Me.Label66, Me.txtStart24, Me.txtStop24, Me.txtStart25, Me.txtStop25, Me.txtStep24,
            Me.txtStep25, Me.Label67, Me.Label68, Me.txtStart26, Me.txtStop26, Me.txtStep26,
            Me.Label69, Me.txtStart27, Me.txtStop27, Me.txtStep27, Me.Label70, Me.GroupBox13,
            Me.chkSenseT61W1, Me.chkSenseT98W1, Me.chkSenseNAMW1, Me.chkSenseAMW1, Me.chkSenseNFMW1, Me.chkSenseFMW1,
            Me.chkSenseNAM1, Me.chkSenseAM1, Me.chkSenseNFM1, Me.chkSenseFM1, Me.chkSenseT611, Me.chkSenseT981,
            Me.txtStart10, Me.txtStop10, Me.txtStart11, Me.txtStop11, Me.txtStep10, Me.txtStep11,
            Me.Label55, Me.Label56, Me.txtStart12, Me.txtStop12, Me.Label57, Me.txtStart13,
            Me.txtStop13, Me.txtStep13, Me.Label58, Me.txtStart14, Me.txtStop14, Me.txtStart15,
            Me.txtStop15, Me.txtStep14, Me.txtStep15, Me.Label59, Me.Label60, Me.txtStart16,
            Me.txtStop16, Me.txtStep16, Me.Label61, Me.txtStart17, Me.txtStop17, Me.txtStep17,
            Me.Label62, Me.GroupBox12, Me.chkSenseT61W0, Me.chkSenseT98W0, Me.chkSenseNAMW0, Me.chkSenseAMW0,
            Me.chkSenseNFMW0, Me.chkSenseFMW0, Me.chkSenseNAM0, Me.chkSenseAM0, Me.chkSenseNFM0, Me.chkSenseFM0,
            Me.chkSenseT610, Me.chkSenseT980, Me.txtStep12, Me.txtRF035mode, Me.txtX100senseProgress, Me.TextBox2,
            Me.Button1, Me.LabelX100progress, Me.chkNoFileSave, Me.txtSensePosition, Me.Label72, Me.txtRadioVol,
            Me.Label71, Me.txtVCOvol, Me.txtVer, Me.txtVoxThresh, Me.Label79, Me.txtSGlvFSK,
            Me.Label74, Me.txtSNmax, Me.txtSNmin, Me.txtSenseRetry, Me.txtSINADmax, Me.Label73,
            Me.txtSINADmin, Me.Label80, Me.txtFileNameTest, Me.txtFile1, Me.txtFile2, Me.btnSenseAbort,
            Me.chkDisableFinishBeep, Me.Label81, Me.txtAMvol, Me.chkAdjX100sqlAM101, Me.chkAdjAGCstart, Me.chkAdjAGCstop,
            Me.chkAdjAndTest, Me.chkAdjCS, Me.chkAdjCSopp, Me.chkAdjDev, Me.chkAdjDev2, Me.chkAdjDevBT,
            Me.chkAdjPowH, Me.chkAdjPowL, Me.chkAdjPowM, Me.chkAdjSens, Me.chkAdjSmt1, Me.chkAdjSmt21,
            Me.chkAdjSmt212, Me.chkAdjSmt3, Me.chkAdjSql1, Me.chkAdjSql9, Me.chkAdjVox, Me.chkAdjX100sqlAM132,
            Me.chkAdjX100smtAM101, Me.chkAdjX100smtAM114, Me.chkAdjX100sqlFM401, Me.chkAdjX100sqlFM432, Me.chkAdjX100smtFM401, Me.chkAdjX100smtFM414,
            Me.chkAdjX100sqlFM301, Me.chkAdjX100sqlFM332, Me.chkAdjX100smtFM301, Me.chkAdjX100smtFM314, Me.chkAdjX100sqlFM201, Me.chkAdjX100sqlFM232,
            Me.chkAdjX100smtFM201, Me.chkAdjX100smtFM214, Me.chkAdjX100sqlFM101, Me.chkAdjX100sqlFM132, Me.chkAdjX100smtFM101, Me.chkAdjX100smtFM114,
            Me.btnAdjustX100, Me.btnAdj, Me.GroupBox16, Me.chkAdjX100sqlAM401, Me.chkAdjX100sqlAM432, Me.chkAdjX100smtAM401,
            Me.chkAdjX100smtAM414, Me.chkAdjX100sqlAM301, Me.chkAdjX100sqlAM332, Me.chkAdjX100smtAM301, Me.chkAdjX100smtAM314, Me.chkAdjX100sqlAM201,
            Me.chkAdjX100sqlAM232, Me.chkAdjX100smtAM201, Me.chkAdjX100smtAM214, Me.btnCheckX100adj, Me.btnDebug035AM, Me.btnDebug035FM,
            Me.btnExitFact2, Me.chkDSPeraseOnly, Me.Label84, Me.Label86, Me.txtWFMcomeBackWait, Me.Label85,
            Me.txtWFMleaveWait, Me.chkWFMccw, Me.Label87, Me.txtWFMleaveSteps, Me.btnLeaveComeBackTest, Me.Label88,
            Me.txt035freqOffset, Me.btnClearHFname, Me.grpCSM, Me.btnFlashRX_2, Me.lblX100osCheckResult, Me.chkModelNameAndSerialNumber,
            Me.Button2, Me.OptionCheckBox, Me.btnEMS938W, Me.txtAdjFreqBand1, Me.txtAdjFreqBand2, Me.txtAdjFreqBand3,
            Me.txtAdjFreqBand4, Me.txtAdjSGsql1, Me.txtAdjSGsql32, Me.txtAdjSGsmt1, Me.txtAdjSGsmt14, Me.Label93,
            Me.Label94, Me.Label95, Me.Label96, Me.Label92, Me.Label91, Me.Label90,
            Me.Label89, Me.chkX100berQPSKfree, Me.chkX100berQPSKband4, Me.chkX100berQPSKband3, Me.chkX100berQPSKband2, Me.chkX100berQPSKband1,
            Me.chkX100berT98free, Me.chkX100berT98band4, Me.chkX100berT98band3, Me.chkX100berT98band2, Me.chkX100berT98band1, Me.chkX100clockShift,
            Me.chkX100fcount, Me.chkX100att, Me.chkX100dcs, Me.chkX100ctcss, Me.chkX100extAF, Me.chkX100fmSN,
            Me.chkX100fmDist, Me.chkX100wfmSmeter, Me.chkX100wfmSense, Me.txtX100berQPSKband3, Me.txtX100berQPSKband2, Me.txtX100berQPSKband1,
            Me.txtX100berT98free, Me.txtX100berT98band4, Me.txtX100berT98band3, Me.txtX100berT98band2, Me.txtX100berT98band1, Me.txtX100dcs,
            Me.txtX100ctcss, Me.txtX100extAF, Me.txtX100fmSN, Me.txtX100fmDist, Me.txtX100wfmSmeter, Me.txtX100wfmSense,
            Me.txtX100clockShift, Me.txtX100fcount, Me.txtX100att, Me.txtX100berQPSKfree, Me.txtX100berQPSKband4, Me.btnTestX100,
            Me.btnTest, Me.btnTestCS, Me.btnTestMode, Me.btnTxRxTest, Me.btnTxRxTestSTJRT, Me.btnTxTest,
            Me.btnTxTestSTJRT, Me.btnCheckX100test, Me.btnClearX100test, Me.btnCopyTestResult, Me.btnCon, Me.chkX100adjAndTest,
            Me.btnAllBlack2, Me.btnAllBlack, Me.txtX100attOn, Me.btnTestHowling2, Me.btnTestHowling, Me.btnEarAnt,
            Me.btnDisconnectRF035, Me.btnDis, Me.btnX100factAbort, Me.btnDebugX100, Me.txtX100clockShiftOn, Me.btnX100buttonEnable,
            Me.GroupBox17, Me.GroupBox18, Me.chkAutoSaveX100, Me.GroupBox19, Me.lblBattTestSGon, Me.lblBTbatt,
            Me.lblBTdansen, Me.lblBTdn, Me.lblBTpowerKey, Me.lblBTptt, Me.lblBTup, Me.btnBattTestStop,
            Me.btnBattTestT98start, Me.btnBattTestFMstart, Me.Label83, Me.txtBattTestSGoffTime, Me.Label82, Me.txtBattTestSGonTime,
            Me.Label97, Me.txtBattTestFreq, Me.btnALLCDB1W, Me.btnALLCDSYNC, Me.txtVPbackPorchDriver, Me.Label105,
            Me.Label1, Me.txtHPbackPorchDriver, Me.Label104, Me.txtVPfrontPorchTop, Me.Label101, Me.txtVPbackPorch,
            Me.Label102, Me.txtVPfrontPorchLast, Me.Label103, Me.txtHPfrontPorchTop, Me.Label100, Me.txtHPbackPorch,
            Me.Label99, Me.txtHPfrontPorchLast, Me.Label98, Me.Label108, Me.txtSGlvC4FM, Me.Label106,
            Me.txtSGlvDMR, Me.Label107, Me.txtSGlvDSTAR, Me.btnSaveCheckedItemX100, Me.btnSaveCheckedItem, Me.btnReadSaveX100,
            Me.btnReadSave, Me.btnSaveX100, Me.lblTestElapsedTime, Me.lblAutoSaveX100, Me.btnFromRadioToMe, Me.chkX100clockShiftOn,
            Me.chkX100attOn, Me.btnCheckX100testNGitem, Me.chkAdjFreqBand4, Me.chkAdjFreq, Me.chkAdjFreq2, Me.chkAdjFreqBand3,
            Me.chkAdjFreqBand2, Me.chkAdjFreqBand1, Me.btnEMS87WNC, Me.btnEMS87W, Me.txtUSBvendorID, Me.lblDetailedSINAD,
            Me.chkDetailedSINAD, Me.chkSql32GetEnable, Me.GroupBox20, Me.CheckAdjBand4Mode0, Me.CheckAdjBand3Mode9, Me.CheckAdjBand3Mode8,
            Me.CheckAdjBand3Mode7, Me.CheckAdjBand3Mode6, Me.CheckAdjBand3Mode5, Me.CheckAdjBand3Mode4, Me.CheckAdjBand3Mode3, Me.CheckAdjBand3Mode2,
            Me.CheckAdjBand3Mode1, Me.CheckAdjBand3Mode0, Me.chkAdjB2M9, Me.chkAdjBER, Me.chkAdjBERbt, Me.chkAdjB2M8,
            Me.chkAdjB2M7, Me.chkAdjB2M6, Me.chkAdjB2M5, Me.chkAdjB2M4, Me.chkAdjB2M3, Me.chkAdjB2M2,
            Me.chkAdjB2M1, Me.chkAdjB2M0, Me.chkAdjB1M9, Me.chkAdjB1M8, Me.chkAdjB1M7, Me.chkAdjB1M6,
            Me.chkAdjB1M5, Me.chkAdjB1M4, Me.chkAdjB1M3, Me.chkAdjB1M2, Me.chkAdjB1M1, Me.chkAdjB1M0,
            Me.chkAdjB4M9, Me.chkAdjB4M8, Me.chkAdjB4M7, Me.chkAdjB4M6, Me.chkAdjB4M5, Me.chkAdjB4M4,
            Me.chkAdjB4M3, Me.chkAdjB4M2, Me.chkAdjB4M1, Me.btnWriteHFnameDSP48, Me.btnReadHFnameDSP48, Me.lblDSP48,
            Me.txtDSP48, Me.btnResetHFnameDSP48, Me.txtAllReadAdr, Me.btnRegExTest, Me.grpHFrewriteModel, Me.TextBox11,
            Me.TextBox12, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox5,
            Me.TextBox6, Me.TextBox4, Me.TextBox3, Me.txtX100smtMode9, Me.chkX100smtMode9, Me.txtX100smtMode8,
            Me.chkX100smtMode8, Me.txtX100smtMode7, Me.chkX100smtMode7, Me.txtX100smtMode6, Me.chkX100smtMode6, Me.txtX100smtMode5,
            Me.chkX100smtMode5, Me.txtX100smtMode4, Me.chkX100smtMode4, Me.txtX100smtMode3, Me.chkX100smtMode3, Me.txtX100smtMode2,
            Me.chkX100smtMode2, Me.txtX100smtMode1, Me.chkX100smtMode1, Me.txtX100smtMode0, Me.chkX100smtMode0, Me.txtX100sqlMode9,
            Me.chkX100sqlMode9, Me.txtX100sqlMode8, Me.txtRes, Me.txtRes2, Me.txtRetryCount, Me.cmbCHtest,
            Me.cmbCHadj, Me.txtTestTemp, Me.chkAllCh, Me.btnOpenPsrFile1, Me.btnOpenPsrFile0, Me.btnWritePsrFile1,
            Me.txtPsrFile1, Me.btnWritePsrFile0, Me.txtPsrFile0, Me.Label43, Me.cmbBTvox, Me.btnCmd31,
            Me.btnCmd0, Me.btnCmd1, Me.btnCmd10, Me.btnCmd11, Me.btnCmd12, Me.btnCmd13,
            Me.btnCmd14, Me.btnCmd15, Me.btnCmd16, Me.btnCmd17, Me.btnCmd18, Me.btnCmd19,
            Me.btnCmd2, Me.btnCmd20, Me.btnCmd21, Me.btnCmd22, Me.btnCmd23, Me.btnCmd24,
            Me.btnCmd25, Me.btnCmd26, Me.btnCmd27, Me.btnCmd28, Me.btnCmd29, Me.btnCmd3,
            Me.btnCmd30, Me.btnCmd4, Me.btnCmd5, Me.btnCmd6, Me.btnCmd7, Me.btnCmd8,
            Me.btnCmd9, Me.txtCmd31, Me.txtCmd0, Me.txtCmd1, Me.txtCmd10, Me.txtCmd11,
            Me.txtCmd12, Me.txtCmd13, Me.txtCmd14, Me.txtCmd15, Me.txtCmd16, Me.txtCmd17,
            Me.txtCmd18, Me.txtCmd19, Me.txtCmd2, Me.txtCmd20, Me.txtCmd21, Me.txtCmd22,
            Me.txtCmd23, Me.txtCmd24, Me.txtCmd25, Me.txtCmd26, Me.txtCmd27, Me.txtCmd28,
            Me.txtCmd29, Me.txtCmd3, Me.txtCmd30, Me.txtCmd4, Me.txtCmd5, Me.txtCmd6,
            Me.txtCmd7, Me.txtCmd8, Me.txtCmd9, Me.btnVerifyPsrFile1, Me.btnVerifyPsrFile0, Me.btnRestart,
            Me.txtMacAddress, Me.lblMacAddress, Me.lblMinus1, Me.lblMinus1BT, Me.lblMinus3, Me.lblMinus3BT,
            Me.txtConfirmEMS87cmd, Me.btnOpenClosePWA, Me.Text1, Me.txtAdjBatt2, Me.chkAdjBatt2, Me.chkAdjBatt1,
            Me.chkTestBatt, Me.chkTestBER, Me.chkTestBER26V, Me.chkTestBERbt, Me.txtTestBatt, Me.txtTestBER,
            Me.txtTestBER26V, Me.txtTestBERbt, Me.chkTexio, Me.chkTestCurrent, Me.chkTestCS, Me.txtTestCurrent,
            Me.txtTestCS, Me.txtTestCounter, Me.lblPARcorrectionValue, Me.lblPlus1, Me.lblPlus1BT, Me.lblPlus3,
            Me.lblPlus3BT, Me.txtPARcorrectionValue, Me.btnClearWho, Me.txtWho, Me.btnWho, Me.btnPlus4,
            Me.GroupBox1, Me.lblTexioInit, Me.txtTexioInit, Me.btnMotArrange, Me.btnShutdown, Me.txtNoSinc,
            Me.txtSinc, Me.lblBBtest, Me.chk1024, Me.btnPsKeyNewCmdTest, Me.cmbBaud3, Me.cmbBaud2,
            Me.chkSameCharacter, Me.txtMaxDelay, Me.lblMaxDelay, Me.txtPsKeyNewCmdTest, Me.btn232C, Me.btn256,
            Me.btn384, Me.btn512, Me.btnGotoAging, Me.btnGotoAndStartAging, Me.btnHSbtClear, Me.btnHSpairingMode,
            Me.chk0, Me.chk2, Me.chk3, Me.chk4, Me.chk5, Me.chk6,
            Me.chk7, Me.chk8, Me.chk9, Me.chkPortNoClose, Me.chkVoice, Me.grpAdj,
            Me.grpTest, Me.lblHScommPort, Me.txt5Wadj, Me.txt5Wjudge, Me.cmbComm1, Me.cmbCom2,
            Me.cmbCom3, Me.cmbCommBT})
        '
        'TabControl1
        '
        Me.TabControl1.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabPageFirmware, Me.TabPageCommand, Me.TabPageAdjTest, Me.TabPageBluetooth, Me.TabPageForOre, Me.TabPageDataTest,
            Me.TabPageSound, Me.TabPageNote, Me.TabPageIO, Me.TabPageX100adjust, Me.TabPageSense})
        '
        'Form1
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControl1, Me.grpCommSettings, Me.CvcButton, Me.chkDoOScheck, Me.lblUpdateTime})
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
