' Runs the serial steps of a sound-memory writer. Each button handler calls the step functions in
' a fixed order. Each step that uses the port sets the baud rate from cmbBaud, opens the port and
' sends either ASCII "AL~SD" commands or 264-byte binary frames. It then closes the port at its
' TransExit label. The steps share state through form fields: SoundWriteData holds the image,
' SoundSetSize, SoundFlashSize and SoundAllSize bound the sound and info regions, and
' SoundSectionFlg gates most device steps. A full write runs size check, model check, optional
' section setup, erase, frame write and verification, while an add reads unit states first and
' writes only the new tail.
Partial Public Class Form1
	Inherits System.Windows.Forms.Form
	
	'=======================================================================================
	'   COMポートを定義
	'=======================================================================================
	
	Private Const PrmStrError As String = "ERROR"
	
	''' <summary>
	''' Serves both as the payload size of one binary frame (256 bytes, sent as 255 in the length
	''' byte) and as the base of two-byte big-endian values, as in the unit-state check in
	''' SoundAddWrite.
	''' </summary>
	Private Const SOUND_NUMBER As Integer = 256
	Private Const SOUND_MAX_NUMBER As Integer = 200
	''' <summary>
	''' &amp;H1000000 is 16,777,216 bytes, the whole span a three-byte address like the one carried
	''' in each write frame can reach.
	''' </summary>
	Private Const SOUND_MAX_SIZE As Integer = &H1000000
	
	''' <summary>
	''' Image sent to the device, indexed by the same address that goes into each frame, so it must
	''' hold at least SoundSetSize bytes for the sound region and SoundAllSize bytes for the info
	''' region.
	''' </summary>
	Dim SoundWriteData() As Byte
	Dim SoundReadData(SOUND_MAX_SIZE - 1) As Byte
	Dim SoundReadState(SOUND_STATE_BIT - 1) As Byte
	''' <summary>
	''' Expected 24-byte state record per unit; SoundAddWrite compares these row by row with the
	''' records it reads back into SoundUnitState.
	''' </summary>
	Dim SoundFileState(,) As Byte
	''' <summary>
	''' Per-unit state records read from the device by SoundAddWrite, 24 bytes per row, cleared at
	''' the start of each add.
	''' </summary>
	Dim SoundUnitState(,) As Byte
	''' <summary>
	''' Value SoundReadSum expects back from the device, compared with the eight hex digits it
	''' reads.
	''' </summary>
	Dim SoundSetSum As Long
	''' <summary>
	''' Exclusive end address of the sound region SoundWrite sends; SoundSizeCheck requires it to be
	''' from 1 to SoundFlashSize.
	''' </summary>
	Dim SoundSetSize As Integer
	Dim SoundStateSum As Long
	Dim SoundStateSize As Integer
	''' <summary>
	''' Number of units in the set; bounds the SDSTREAD loop in SoundAddWrite and must be from 1 to
	''' SoundNumber.
	''' </summary>
	Dim SoundSetNumber As Short
	''' <summary>
	''' Code stored by SoundWriteCode as eight hex digits; zero makes that step refuse, and
	''' ProgMemoryBarState shows it padded to eight digits in txtSoundCode.
	''' </summary>
	Dim SoundSetCode As Long
	''' <summary>
	''' When False, SoundCheckSum, SoundCheckSumAdd, SoundAddWrite and SoundWrite return 1 right
	''' after opening the port, and SoundErase uses a fixed progress scale of 100 instead of
	''' SoundFlashSize.
	''' </summary>
	Dim SoundSectionFlg As Boolean
	
	Dim SoundModel As String
	''' <summary>
	''' Model name accepted by SoundModelCheck; the write handler uses it to choose the verification
	''' path.
	''' </summary>
	Dim SoundSetModel As String
	''' <summary>
	''' Largest sound count; it bounds SoundSetNumber in SoundSizeCheck and is sent as two hex
	''' digits by SoundSectionWrite.
	''' </summary>
	Dim SoundNumber As Integer
	''' <summary>
	''' Exclusive end of the info region that SoundWrite sends after the sound data.
	''' </summary>
	Dim SoundAllSize As Integer
	''' <summary>
	''' Start of the info region and upper bound for SoundSetSize; also the progress bar maximum and
	''' the value SoundSectionWrite sends as six hex digits.
	''' </summary>
	Dim SoundFlashSize As Integer
	Dim intErrCode As Integer
	
	''' <summary>
	''' ASCII command for the next SendAscData call; each step clears it before opening the port and
	''' then sets a command ending in vbCr.
	''' </summary>
	Dim OutBuffStr As String
	''' <summary>
	''' One 264-byte binary frame: three ASCII tag bytes, a three-byte big-endian address, a length
	''' byte, 256 payload bytes and a checksum byte at index 263.
	''' </summary>
	Dim OutBuff1(263) As Byte
	''' <summary>
	''' Reply bytes read after each exchange; the steps look for reply data starting at index
	''' ReadSize.
	''' </summary>
	Dim InBuff() As Byte
	
	Friend WithEvents cmbBaud As System.Windows.Forms.ComboBox
	Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
	Friend WithEvents txtSoundCodeRead As System.Windows.Forms.TextBox
	Friend WithEvents txtSound001 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound002 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound003 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound004 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound005 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound006 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound007 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound008 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound009 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound010 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound011 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound012 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound013 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound014 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound015 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound016 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound017 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound018 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound019 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound020 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound021 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound022 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound023 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound024 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound025 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound026 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound027 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound028 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound029 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound030 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound031 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound032 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound033 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound034 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound035 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound036 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound037 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound038 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound039 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound040 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound041 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound042 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound043 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound044 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound045 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound046 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound047 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound048 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound049 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound050 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound051 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound052 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound053 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound054 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound055 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound056 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound057 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound058 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound059 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound060 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound061 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound062 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound063 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound064 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound065 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound066 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound067 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound068 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound069 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound070 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound071 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound072 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound073 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound074 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound075 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound076 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound077 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound078 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound079 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound080 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound081 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound082 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound083 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound084 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound085 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound086 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound087 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound088 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound089 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound090 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound091 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound092 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound093 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound094 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound095 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound096 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound097 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound098 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound099 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound100 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound101 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound102 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound103 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound104 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound105 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound106 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound107 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound108 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound109 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound110 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound111 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound112 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound113 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound114 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound115 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound116 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound117 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound118 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound119 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound120 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound121 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound122 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound123 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound124 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound125 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound126 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound127 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound128 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound129 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound130 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound131 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound132 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound133 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound134 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound135 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound136 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound137 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound138 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound139 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound140 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound141 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound142 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound143 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound144 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound145 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound146 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound147 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound148 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound149 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound150 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound151 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound152 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound153 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound154 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound155 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound156 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound157 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound158 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound159 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound160 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound161 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound162 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound163 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound164 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound165 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound166 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound167 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound168 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound169 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound170 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound171 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound172 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound173 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound174 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound175 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound176 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound177 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound178 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound179 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound180 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound181 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound182 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound183 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound184 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound185 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound186 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound187 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound188 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound189 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound190 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound191 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound192 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound193 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound194 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound195 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound196 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound197 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound198 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound199 As System.Windows.Forms.TextBox
	Friend WithEvents txtSound200 As System.Windows.Forms.TextBox
	Friend WithEvents txtSoundDummy As System.Windows.Forms.TextBox
	Friend WithEvents txtSoundCode As System.Windows.Forms.TextBox
	Friend WithEvents txtSoundModel As System.Windows.Forms.TextBox
	Friend WithEvents txtSoundMax As System.Windows.Forms.TextBox
	Friend WithEvents txtMemoryMax As System.Windows.Forms.TextBox
	Friend WithEvents txtMemo As System.Windows.Forms.TextBox
	Friend WithEvents txtMinus1 As System.Windows.Forms.TextBox
	Friend WithEvents txtMinus1BT As System.Windows.Forms.TextBox
	Friend WithEvents txtMinus3 As System.Windows.Forms.TextBox
	Friend WithEvents txtMinus3BT As System.Windows.Forms.TextBox
	Friend WithEvents ProgMemoryBar As System.Windows.Forms.ProgressBar
	Friend WithEvents txtMemoryPer As System.Windows.Forms.TextBox
	Friend WithEvents txtMemoryNow As System.Windows.Forms.TextBox
	Friend WithEvents chkOnlyINFO As System.Windows.Forms.CheckBox
	Friend WithEvents chkShuttle As System.Windows.Forms.CheckBox
	
	''' <summary>
	''' Connects and erases the sound memory. SDCONNECT must give OKorNG code 3 and SDERASE code 0.
	''' The result is 0 on success, 1 when the connect fails, and 8 when the erase reply is short or
	''' has another code, or on a runtime error.
	''' </summary>
	Private Function SoundErase() As Short
		Dim SioRet As Integer
		Dim ReadSize As Short
		Dim SendSize As Short
		Dim RecvCode As Short
		Dim StartAddress As Integer
		Dim FractionSize As Integer
		Dim CheckPeriod As Boolean
		
		'通信速度設定
		SetBaudRate(cmbBaud.SelectedItem)
		
		OutBuffStr = ""
		
		On Error GoTo ErrCatch
		
		'COMポートをオープン
		OpenPort()
		
		' Without a section, the progress bar runs on a fixed scale of 100 with the connect
		' marking 50; with one, it runs to SoundFlashSize and the connect marks the halfway point.
		If SoundSectionFlg = False Then
			StartAddress = 100
			FractionSize = 50
			CheckPeriod = True
		Else
			StartAddress = SoundFlashSize
			FractionSize = SoundFlashSize \ 2
		End If
		
		ProgWriteBarState(0, StartAddress)
		
		ReadSize = 13
		SendSize = 17
		OutBuffStr = "AL~SDCONNECT" & vbCr
		SioRet = SendAscData(ReadSize, SendSize, 1)
		' A SendAscData result smaller than SendSize is treated as a failed exchange and jumps to
		' the error label.
		If SioRet >= SendSize Then
			RecvCode = OKorNG(ReadSize)
			If RecvCode <> 3 Then GoTo ErrTimeOutFor
		Else
			GoTo ErrTimeOutFor
		End If
		ProgWriteBarState(FractionSize, StartAddress)
		
		ReadSize = 11
		SendSize = 15
		OutBuffStr = "AL~SDERASE" & vbCr
		' The erase gets a third argument of 60 where the connect used 1.
		SioRet = SendAscData(ReadSize, SendSize, 60)
		If SioRet >= SendSize Then
			RecvCode = OKorNG(ReadSize)
			If RecvCode = 0 Then
				ProgWriteBarState(StartAddress, StartAddress)
				
				SoundErase = RecvCode
			Else
				SoundErase = 8
			End If
		Else
			SoundErase = 8
		End If
		GoTo TransExit
		
' Any runtime error after On Error lands here and still passes through TransExit, so the port is
' closed.
ErrCatch: 
		SoundErase = 8
		GoTo TransExit
		
ErrTimeOutFor: 
		SoundErase = 1
		
' Every path, success or failure, ends here, so ClosePort runs once per call.
TransExit: 
		'COMポートをクローズ
		ClosePort()
	End Function
	
	''' <summary>
	''' Asks the device for its sum check with SDSUM once a section exists; returns 0 when OKorNG
	''' gives 0, 1 without a section, and 8 on a short reply, another code or a runtime error.
	''' </summary>
	Private Function SoundCheckSum() As Short
		
		Dim SioRet As Integer
		Dim ReadSize As Short
		Dim SendSize As Short
		Dim RecvCode As Short
		
		'通信速度設定
		SetBaudRate(cmbBaud.SelectedItem)
		
		OutBuffStr = ""
		
		On Error GoTo ErrCatch
		
		'COMポートをオープン
		OpenPort()
		
		If SoundSectionFlg = False Then
			GoTo ErrTimeOutFor
		End If
		
		ProgWriteBarState(0, SoundFlashSize)
		
		ReadSize = 9
		SendSize = 13
		OutBuffStr = "AL~SDSUM" & vbCr
		SioRet = SendAscData(ReadSize, SendSize, 1)
		If SioRet >= SendSize Then
			RecvCode = OKorNG(ReadSize)
			If RecvCode = 0 Then
				ProgWriteBarState(SoundFlashSize, SoundFlashSize)
				
				SoundCheckSum = RecvCode
			Else
				SoundCheckSum = 8
			End If
		Else
			SoundCheckSum = 8
		End If
		GoTo TransExit
		
ErrCatch: 
		SoundCheckSum = 8
		GoTo TransExit
		
ErrTimeOutFor: 
		SoundCheckSum = 1
		
TransExit: 
		'COMポートをクローズ
		ClosePort()
	End Function
	
	''' <summary>
	''' Sends SDASUM followed by four hex digits, two for UnitNumber and two for SetNumber, each
	''' taken from its low byte; UnitNumber 3 and SetNumber 10 give "AL~SDASUM030A". Return codes
	''' follow SoundCheckSum.
	''' </summary>
	Private Function SoundCheckSumAdd(ByVal UnitNumber As Short, ByVal SetNumber As Short) As Short
		
		Dim SioRet As Integer
		Dim ReadSize As Short
		Dim SendSize As Short
		Dim RecvCode As Short
		
		'通信速度設定
		SetBaudRate(cmbBaud.SelectedItem)
		
		OutBuffStr = ""
		
		On Error GoTo ErrCatch
		
		'COMポートをオープン
		OpenPort()
		
		If SoundSectionFlg = False Then
			GoTo ErrTimeOutFor
		End If
		
		ProgWriteBarState(0, SoundFlashSize)
		
		Dim Buff As String
		Buff = ""
		' Each Hex call yields one digit: x \ 16 Mod 16 is the high nibble and x Mod 16 the low
		' nibble of the low byte.
		Buff = Buff & Hex(((UnitNumber \ 16) Mod 16))
		Buff = Buff & Hex(((UnitNumber \ 1) Mod 16))
		Buff = Buff & Hex(((SetNumber \ 16) Mod 16))
		Buff = Buff & Hex(((SetNumber \ 1) Mod 16))
		
		ReadSize = 14
		SendSize = 18
		OutBuffStr = "AL~SDASUM" & Buff & vbCr
		SioRet = SendAscData(ReadSize, SendSize, 2)
		If SioRet >= SendSize Then
			RecvCode = OKorNG(ReadSize)
			If RecvCode = 0 Then
				ProgWriteBarState(SoundFlashSize, SoundFlashSize)
				
				SoundCheckSumAdd = RecvCode
			Else
				SoundCheckSumAdd = 8
			End If
		Else
			SoundCheckSumAdd = 8
		End If
		GoTo TransExit
		
ErrCatch: 
		SoundCheckSumAdd = 8
		GoTo TransExit
		
ErrTimeOutFor: 
		SoundCheckSumAdd = 1
		
TransExit: 
		'COMポートをクローズ
		ClosePort()
	End Function
	
	''' <summary>
	''' Reads the device sum with SDRSUM and compares it with SoundSetSum; returns 0 on a match, 1
	''' on a mismatch or short reply, and 8 on a runtime error.
	''' </summary>
	Private Function SoundReadSum() As Short
		
		Dim SioRet As Integer
		Dim ReadSize As Short
		Dim SendSize As Short
		Dim RecvStr As String
		Dim RecvData As Long
		
		'通信速度設定
		SetBaudRate(cmbBaud.SelectedItem)
		
		OutBuffStr = ""
		
		On Error GoTo ErrCatch
		
		'COMポートをオープン
		OpenPort()
		
		ReadSize = 10
		SendSize = 20
		OutBuffStr = "AL~SDRSUM" & vbCr
		SioRet = SendAscData(ReadSize, SendSize, 1)
		If SioRet >= SendSize Then
			
			' Eight ASCII hex characters are taken from InBuff starting two bytes past ReadSize;
			' for example "0001A2F0" parses to 107248.
			RecvStr = Chr(InBuff(ReadSize + 2)) & Chr(InBuff(ReadSize + 3)) & Chr(InBuff(ReadSize + 4)) & Chr(InBuff(ReadSize + 5)) & Chr(InBuff(ReadSize + 6)) & Chr(InBuff(ReadSize + 7)) & Chr(InBuff(ReadSize + 8)) & Chr(InBuff(ReadSize + 9))
			RecvData = Val("&H" & RecvStr)
			
			If SoundSetSum = RecvData Then
				SoundReadSum = 0
			Else
				GoTo ErrTimeOutFor
			End If
		Else
			GoTo ErrTimeOutFor
		End If
		GoTo TransExit
		
ErrCatch: 
		SoundReadSum = 8
		GoTo TransExit
		
ErrTimeOutFor: 
		SoundReadSum = 1
		
TransExit: 
		'COMポートをクローズ
		ClosePort()
	End Function
	
	''' <summary>
	''' Reads the stored code with SDCDR and returns the eight received characters as they are,
	''' without checking that they are hex; any failure returns the ERROR string, which the caller
	''' tests for.
	''' </summary>
	Private Function SoundReadCode() As String
		
		Dim SioRet As Integer
		Dim ReadSize As Short
		Dim SendSize As Short
		Dim RecvStr As String
		
		'通信速度設定
		SetBaudRate(cmbBaud.SelectedItem)
		
		OutBuffStr = ""
		
		On Error GoTo ErrCatch
		
		'COMポートをオープン
		OpenPort()
		
		ReadSize = 9
		SendSize = 19
		OutBuffStr = "AL~SDCDR" & vbCr
		SioRet = SendAscData(ReadSize, SendSize, 1)
		If SioRet >= SendSize Then
			
			RecvStr = Chr(InBuff(ReadSize + 2)) & Chr(InBuff(ReadSize + 3)) & Chr(InBuff(ReadSize + 4)) & Chr(InBuff(ReadSize + 5)) & Chr(InBuff(ReadSize + 6)) & Chr(InBuff(ReadSize + 7)) & Chr(InBuff(ReadSize + 8)) & Chr(InBuff(ReadSize + 9))
			SoundReadCode = RecvStr
		Else
			SoundReadCode = PrmStrError
		End If
		GoTo TransExit
		
ErrCatch: 
		SoundReadCode = PrmStrError
		GoTo TransExit
		
ErrTimeOutFor: 
		SoundReadCode = PrmStrError
		
TransExit: 
		'COMポートをクローズ
		ClosePort()
	End Function
	
	''' <summary>
	''' Builds SDCDW followed by SoundSetCode as eight hex digits, most significant first, so
	''' &amp;H12AB becomes "000012AB". It sends through SetRfUnitCmd without opening the port itself
	''' and treats a True result as failure.
	''' </summary>
	Private Function SoundWriteCode() As Short
		
		' A zero code is refused with 1 before anything is sent.
		If SoundSetCode = 0 Then GoTo ErrExit
		Dim OutStr As String = "AL~SDCDW"
		OutStr = OutStr & Hex(((SoundSetCode \ 268435456) Mod 16))
		OutStr = OutStr & Hex(((SoundSetCode \ 16777216) Mod 16))
		OutStr = OutStr & Hex(((SoundSetCode \ 1048576) Mod 16))
		OutStr = OutStr & Hex(((SoundSetCode \ 65536) Mod 16))
		OutStr = OutStr & Hex(((SoundSetCode \ 4096) Mod 16))
		OutStr = OutStr & Hex(((SoundSetCode \ 256) Mod 16))
		OutStr = OutStr & Hex(((SoundSetCode \ 16) Mod 16))
		OutStr = OutStr & Hex(((SoundSetCode \ 1) Mod 16))
		If SetRfUnitCmd(OutStr, True) Then GoTo ErrExit
		
		Return 0
ErrExit: 
		Return 1
	End Function

	''' <summary>
	''' Reads each unit's 24-byte state, checks that the units already stored match SoundFileState,
	''' then writes only the data after their combined size and registers the new count. Returns 0
	''' on success and 11 when every unit already answers. A present unit that differs from the file
	''' gives 9. A failure before the device is changed gives 1 or 8, and a failure after it gives
	''' 10, which the click handler reports as needing a full rewrite.
	''' </summary>
	Private Function SoundAddWrite() As Short

		Dim StartAddress As Integer  '読込・書込アドレス
		Dim SioRet As Integer
		Dim ReadSize As Short
		Dim SendSize As Short
		Dim RecvCode As Short
		Dim UnitNumber As Short  '機器のID
		Dim UnitCounter As Short
		Dim ItemCounter As Integer
		Dim GotData As Integer  '取得データ
		Dim SoundSum As Integer
		Dim ReadCnt As Integer
		Dim NextNumber As Short
		Dim ReadCode As Short

		' Set to 1 once the write phase begins, so any later failure returns 10 instead of 1 or 8.
		Dim AddEnable As Short = 0

		'通信速度設定
		SetBaudRate(cmbBaud.SelectedItem)

		OutBuffStr = ""

		On Error GoTo ErrCatch

		'COMポートをオープン
		OpenPort()
		If SoundSectionFlg = False Then
			GoTo ErrTimeOutFor
		End If

		ProgWriteBarState(0, SoundFlashSize)
		' The progress bar jumps to halfway for the read phase and to full once the state area is
		' erased; SoundWrite then drives it itself.
		ProgWriteBarState(SoundFlashSize \ 2, SoundFlashSize)

		' Rows for all SoundSetNumber units are cleared so units that do not answer keep all-zero
		' records.
		For UnitCounter = 0 To SoundSetNumber - 1
			For ItemCounter = 0 To 23
				SoundUnitState(UnitCounter, ItemCounter) = 0
			Next
		Next

		ReadCnt = 0
		' Each unit is queried by its number as two hex digits starting from 1; unit 12 sends
		' "AL~SDSTREAD0C".
		For UnitNumber = 1 To SoundSetNumber
			Dim Buff As String
			Buff = ""
			Buff = Buff & Hex(((UnitNumber \ 16) Mod 16))
			Buff = Buff & Hex(((UnitNumber \ 1) Mod 16))

			ReadSize = 14
			SendSize = 40
			OutBuffStr = "AL~SDSTREAD" & Buff & vbCr
			SioRet = SendAscData(ReadSize, SendSize, 10)
			If SioRet >= SendSize Then
				' A nonzero first reply byte marks a stored unit; a zero byte skips the unit
				' without counting it.
				If InBuff(ReadSize) <> 0 Then
					' The record carries its own check: bytes 0 to 21 are summed and must equal
					' bytes 22 and 23 read as a big-endian 16-bit value, so 0x03 and 0x1F require
					' a sum of 799.
					SoundSum = 0
					For ItemCounter = 0 To 21
						SoundSum = SoundSum + InBuff(ReadSize + ItemCounter)
					Next
					GotData = InBuff(ReadSize + 22) * SOUND_NUMBER + InBuff(ReadSize + 23)
					If SoundSum <> GotData Then GoTo ErrTimeOutFor

					For ItemCounter = 0 To 23
						' Records go to row UnitNumber - 1, while the comparison below walks rows
						' 0 to ReadCnt - 1, so it relies on the stored units being the
						' lowest-numbered ones.
						SoundUnitState(UnitNumber - 1, ItemCounter) = InBuff(ReadSize + ItemCounter)
					Next
					ReadCnt = ReadCnt + 1
				End If
			Else
				GoTo ErrTimeOutFor
			End If
		Next

		' If every unit in the set already has data, there is nothing to add.
		If ReadCnt >= SoundSetNumber Then
			SoundAddWrite = 11
			GoTo TransExit
		End If

		' All 24 bytes of each present unit must match the file record; a single difference ends
		' with code 9 and nothing is written.
		For UnitCounter = 0 To ReadCnt - 1
			For ItemCounter = 0 To 23
				If SoundUnitState(UnitCounter, ItemCounter) <> SoundFileState(UnitCounter, ItemCounter) Then
					GoTo GetNextNumber
				End If
			Next
		Next

		' Bytes 4 to 6 of each record are read as a 24-bit big-endian size and summed to find
		' where the new data starts; 0x001000 plus 0x000800 gives 0x1800.
		SoundSum = 0
		GotData = 0
		For UnitCounter = 0 To ReadCnt - 1
			SoundSum = SoundUnitState(UnitCounter, 4) * 65536 + SoundUnitState(UnitCounter, 5) * 256 + SoundUnitState(UnitCounter, 6)
			GotData = GotData + SoundSum
		Next

		StartAddress = GotData
		' The first frame is shortened to reach the next 256-byte boundary: StartAddress 0x1234
		' gives 256 - 0x34 = 204 bytes, landing on 0x1300, while an aligned start gives a full
		' 256.
		ReadCode = 256 - StartAddress Mod 256
		NextNumber = ReadCnt
		AddEnable = 1

		' The connect must give OKorNG code 3 and SDSTERASE must give 0 before any data goes out.
		ReadSize = 13
		SendSize = 17
		OutBuffStr = "AL~SDCONNECT" & vbCr
		SioRet = SendAscData(ReadSize, SendSize, 1)
		If SioRet >= SendSize Then
			RecvCode = OKorNG(ReadSize)
			If RecvCode <> 3 Then GoTo ErrTimeOutFor
		Else
			GoTo ErrTimeOutFor
		End If

		ReadSize = 13
		SendSize = 17
		OutBuffStr = "AL~SDSTERASE" & vbCr
		SioRet = SendAscData(ReadSize, SendSize, 10)
		If SioRet >= SendSize Then
			RecvCode = OKorNG(ReadSize)
			If RecvCode <> 0 Then GoTo ErrTimeOutFor
		Else
			GoTo ErrTimeOutFor
		End If

		ProgWriteBarState(SoundFlashSize, SoundFlashSize)

		RecvCode = SoundWrite(StartAddress, ReadCode)
		If RecvCode <> 0 Then GoTo ErrTimeOutFor

		' The count registered is ReadCnt, the number of units already present, passed with the
		' set size.
		RecvCode = SoundCheckSumAdd(NextNumber, SoundSetNumber)
		If RecvCode <> 0 Then GoTo ErrTimeOutFor

		' The success path never assigns the function result, so it returns the Short default of
		' 0.
		GoTo TransExit

ErrCatch:
		If AddEnable Then
			SoundAddWrite = 10
		Else
			SoundAddWrite = 8
		End If
		GoTo TransExit

ErrTimeOutFor:
		If AddEnable Then
			SoundAddWrite = 10
		Else
			SoundAddWrite = 1
		End If
		GoTo TransExit

GetNextNumber:

		SoundAddWrite = 9

TransExit:
		AddEnable = 0
		'COMポートをクローズ
		ClosePort()

	End Function

	''' <summary>
	''' Streams SoundWriteData in binary frames. Once SDWRITE is accepted, it sends the sound region
	''' from StartAddress up to SoundSetSize, then the info region from SoundFlashSize up to
	''' SoundAllSize, then a closing frame tagged SDE. A nonzero FractionSize sets the length of the
	''' first frame only. Returns 0 on success, 1 when a frame fails ten times or SendBinData is
	''' negative, and 8 on a runtime error.
	''' </summary>
	Private Function SoundWrite(ByVal StartAddress As Integer, ByVal FractionSize As Integer) As Short
		
		Dim ArrayCounter As Integer
		Dim ItemCounter As Short
		Dim SioRet As Integer
		Dim ReadSize As Short
		Dim SendSize As Short
		Dim RecvCode As Short
		Dim OutTotal As Integer
		Dim BinaryTotal As Integer
		Dim RemainNumber As Integer
		Dim MinNum As Integer
		Dim UnitEnd As Integer
		Dim FractionFlg As Short
		
		'通信速度設定
		SetBaudRate(cmbBaud.SelectedItem)
		
		OutBuffStr = ""
		
		On Error GoTo ErrCatch
		
		'COMポートをオープン
		OpenPort()
		
		If SoundSectionFlg = False Then
			GoTo ErrTimeOutFor
		End If
		
		ReadSize = 11
		SendSize = 15
		OutBuffStr = "AL~SDWRITE" & vbCr
		SioRet = SendAscData(ReadSize, SendSize, 1)
		If SioRet >= SendSize Then
			RecvCode = OKorNG(ReadSize)
			If RecvCode <> 0 Then GoTo ErrTimeOutFor
		Else
			GoTo ErrTimeOutFor
		End If
		
		' With only the info option checked, the sound region is skipped, and only the info region
		' and the closing frame are sent.
		If chkOnlyINFO.Checked = True Then GoTo InfoWrite
		
		ReadSize = 264
		SendSize = 268
		
		MinNum = StartAddress
		UnitEnd = SoundSetSize
		
		RemainNumber = UnitEnd - MinNum
		' Comparing an Integer with Nothing compares it with 0, so a FractionSize of 0 means no
		' short first frame.
		If FractionSize <> Nothing Then
			FractionFlg = 1
		Else
			FractionFlg = 0
		End If
		
		ProgWriteBarState(MinNum, UnitEnd)
		
		' Each pass sends one chunk and resends the same frame until OKorNG returns 5; ten failed
		' tries abort the whole write with 1.
		While MinNum < UnitEnd
			ItemCounter = 0
			Do 
				OutBuff1(0) = Asc("S")
				OutBuff1(1) = Asc("D")
				OutBuff1(2) = Asc("W")
				If FractionFlg = 1 Then
					OutTotal = Math.Min(FractionSize, UnitEnd - MinNum)
				Else
					If UnitEnd - MinNum < SOUND_NUMBER Then
						OutTotal = UnitEnd - MinNum
					Else
						OutTotal = SOUND_NUMBER
					End If
				End If
				' The address goes out as three big-endian bytes, so 0x012345 is sent as 01 23 45,
				' and the length byte holds the count less one, so 256 is sent as 255.
				OutBuff1(3) = (MinNum >> 16 And &HFF)
				OutBuff1(4) = (MinNum >> 8 And &HFF)
				OutBuff1(5) = (MinNum And &HFF)
				OutBuff1(6) = (OutTotal - 1) And &HFF
				For ArrayCounter = 0 To (OutTotal - 1)
					OutBuff1(7 + ArrayCounter) = SoundWriteData(MinNum + ArrayCounter)
				Next ArrayCounter
				' The checksum is the low byte of the sum of bytes 0 to 262 and covers all 256
				' payload slots whatever OutTotal is; slots beyond a short chunk keep their
				' earlier contents.
				BinaryTotal = 0
				For ArrayCounter = 0 To 262
					BinaryTotal = BinaryTotal + OutBuff1(ArrayCounter)
				Next ArrayCounter
				
				OutBuff1(263) = (BinaryTotal And &HFF)
				
				' A negative SendBinData result stops the write at once instead of counting as a
				' retry.
				SioRet = SendBinData(1, 2)
				If SioRet < 0 Then
					SoundWrite = 1
					GoTo TransExit
				End If
				
				If SioRet >= SendSize Then
					RecvCode = OKorNG(ReadSize)
					If RecvCode = 5 Then Exit Do
					ItemCounter = ItemCounter + 1
				Else
					ItemCounter = ItemCounter + 1
				End If
				
				If ItemCounter >= 10 Then
					SoundWrite = 1
					GoTo TransExit
				End If
				
			Loop 
			
			' Clearing the flag after the first chunk makes every later chunk follow the normal
			' 256-byte rule.
			FractionFlg = 0
			MinNum = MinNum + OutTotal
			ProgWriteBarState(MinNum, UnitEnd)
		End While

InfoWrite: 

		ReadSize = 264
		SendSize = 268

		' The info region always starts at SoundFlashSize and uses plain 256-byte chunks, with no
		' short first frame and no progress updates.
		MinNum = SoundFlashSize
		UnitEnd = SoundAllSize

		While MinNum < UnitEnd
			ItemCounter = 0
			Do
				OutBuff1(0) = Asc("S")
				OutBuff1(1) = Asc("D")
				OutBuff1(2) = Asc("W")
				If UnitEnd - MinNum < SOUND_NUMBER Then
					OutTotal = UnitEnd - MinNum
				Else
					OutTotal = SOUND_NUMBER
				End If
				OutBuff1(3) = (MinNum >> 16 And &HFF)
				OutBuff1(4) = (MinNum >> 8 And &HFF)
				OutBuff1(5) = (MinNum And &HFF)
				OutBuff1(6) = (OutTotal - 1) And &HFF
				For ArrayCounter = 0 To (OutTotal - 1)
					OutBuff1(7 + ArrayCounter) = SoundWriteData(MinNum + ArrayCounter)
				Next ArrayCounter
				BinaryTotal = 0
				For ArrayCounter = 0 To 262
					BinaryTotal = BinaryTotal + OutBuff1(ArrayCounter)
				Next ArrayCounter

				OutBuff1(263) = (BinaryTotal And &HFF)

				SioRet = SendBinData(1, 2)
				If SioRet < 0 Then
					SoundWrite = 1
					GoTo TransExit
				End If

				If SioRet >= SendSize Then
					RecvCode = OKorNG(ReadSize)
					If RecvCode = 5 Then Exit Do
					ItemCounter = ItemCounter + 1
				Else
					ItemCounter = ItemCounter + 1
				End If

				If ItemCounter >= 10 Then
					SoundWrite = 1
					GoTo TransExit
				End If

			Loop

			MinNum = MinNum + OutTotal
		End While
		
		' The closing frame changes only the tag to SDE and recomputes the checksum over the
		' buffer as the last data frame left it; it is resent until OKorNG returns 0.
		ReadSize = 264
		SendSize = 268
		ItemCounter = 0
		Do 
			OutBuff1(0) = Asc("S")
			OutBuff1(1) = Asc("D")
			OutBuff1(2) = Asc("E")
			BinaryTotal = 0
			For ArrayCounter = 0 To 262
				BinaryTotal = BinaryTotal + OutBuff1(ArrayCounter)
			Next ArrayCounter
			
			OutBuff1(263) = (BinaryTotal And &HFF)
			
			SioRet = SendBinData(1, 2)
			If SioRet < 0 Then
				SoundWrite = 1
				GoTo TransExit
			End If
			
			If SioRet >= SendSize Then
				RecvCode = OKorNG(ReadSize)
				If RecvCode = 0 Then Exit Do
				ItemCounter = ItemCounter + 1
			Else
				ItemCounter = ItemCounter + 1
			End If
			
			If ItemCounter >= 10 Then
				SoundWrite = 1
				GoTo TransExit
			End If
			
		Loop 
		
		SoundWrite = 0
		GoTo TransExit
		
ErrCatch: 
		SoundWrite = 8
		GoTo TransExit
		
ErrTimeOutFor: 
		SoundWrite = 1
		
TransExit: 
		'COMポートをクローズ
		ClosePort()
	End Function
	
	''' <summary>
	''' Sends SDADD with SoundFlashSize as six hex digits and SoundNumber as two, most significant
	''' first; a size of &amp;H200000 and 200 sounds give "AL~SDADD200000C8". Only the low 24 bits
	''' of the size and the low 8 bits of the count are sent.
	''' </summary>
	Private Function SoundSectionWrite() As Short
		Dim OutStr As String = "AL~SDADD"
		OutStr = OutStr & Hex(((SoundFlashSize \ 1048576) Mod 16))
		OutStr = OutStr & Hex(((SoundFlashSize \ 65536) Mod 16))
		OutStr = OutStr & Hex(((SoundFlashSize \ 4096) Mod 16))
		OutStr = OutStr & Hex(((SoundFlashSize \ 256) Mod 16))
		OutStr = OutStr & Hex(((SoundFlashSize \ 16) Mod 16))
		OutStr = OutStr & Hex(((SoundFlashSize \ 1) Mod 16))
		OutStr = OutStr & Hex(((SoundNumber \ 16) Mod 16))
		OutStr = OutStr & Hex(((SoundNumber \ 1) Mod 16))
		If SetRfUnitCmd(OutStr, True) Then GoTo ErrExit
		
		Return 0
ErrExit: 
		Return 1
	End Function
	
	''' <summary>
	''' Returns 0 only when SoundSetSize is from 1 to SoundFlashSize and SoundSetNumber is from 1 to
	''' SoundNumber, both inclusive, so the sound region may fill right up to the start of the info
	''' region.
	''' </summary>
	Private Function SoundSizeCheck() As Short
		
		If (SoundSetSize < 1 Or SoundSetSize > SoundFlashSize) Or (SoundSetNumber < 1 Or SoundSetNumber > SoundNumber) Then GoTo ErrExit
		
		Return 0
ErrExit: 
		Return 1
	End Function
	
	''' <summary>
	''' Compares the model in PrmModel with SoundModel and records the accepted name in
	''' SoundSetModel. The tests run in order. The jig model returns 3, which makes the write
	''' handler send the section layout first. An all-type setting accepts the model read, and the
	''' ERROR string fails. Otherwise an exact match, or either of two fixed names compared with
	''' their trailing space, returns 0, and anything else returns 1.
	''' </summary>
	Private Function SoundModelCheck() As Short
		Dim GotModel As String
		
		GotModel = PrmModel
		If (GotModel = "MN_SND-JIG") Then
			SoundSetModel = GotModel
			SoundModelCheck = 3
			Exit Function
		End If
		If (SoundModel = "MN_ALLTYPE") Then
			SoundSetModel = GotModel
			SoundModelCheck = 0
			Exit Function
		End If
		If (GotModel = PrmStrError) Then GoTo ErrExit
		If (SoundModel = GotModel) Or (GotModel = "DJ-DPX1 ") Or (GotModel = "DJ-DPX2 ") Then
			SoundSetModel = GotModel
			Return 0
		End If
ErrExit: 
		Return 1
	End Function
	
	' ==============================================================================
	'   処理概要 : サウンド全てクリアする
	Private Sub cmdEraseSound_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim RetValue As Short
		
		' The tab control stays disabled during the blocking serial work so no other command
		' starts, and it is re-enabled at the end.
		TabControl1.Enabled = False
		
		RetValue = SoundErase()
		If RetValue <> 0 Then
			MessageBox.Show("Erase NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Else
			MessageBox.Show("Erase OK", "OK", MessageBoxButtons.OK)
		End If
		
		' Setting the progress bar to 0 of 0 clears the display after either outcome.
		ProgWriteBarState(0, 0)
		TabControl1.Enabled = True
	End Sub
	
	' ==============================================================================
	'   処理概要 : サウンドの整合をとる
	Private Sub cmdCheckSound_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim RetValue As Short
		
		TabControl1.Enabled = False
		
		' Same blocking pattern as the erase; the message reflects only whether SoundCheckSum
		' returned 0.
		RetValue = SoundCheckSum()
		If RetValue <> 0 Then
			MessageBox.Show("Matching NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Else
			MessageBox.Show("Matching OK", "OK", MessageBoxButtons.OK)
		End If
		
		ProgWriteBarState(0, 0)
		TabControl1.Enabled = True
	End Sub
	
	' ==============================================================================
	'   処理概要 : サウンドの書込
	Private Sub cmdAddSound_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim RetValue As Short
		
		TabControl1.Enabled = False
		
		' Unless the shuttle box is checked, the LCD output is stopped first with up to five
		' AL~LCDX attempts and Wait(100) between them, and the port is closed before the add step
		' opens it again.
		If chkShuttle.Checked = False Then
			Dim TryControl As Integer = 5
			Do While TryControl
				If _serialIo.SioSendData("AL~LCDX", 50) = "OK" Then Exit Do
				TryControl = TryControl - 1
				Wait(100)
			Loop 
			_serialIo.SioClose()
			' TryControl reaches 0 only when all five tries fail, because an OK reply exits the
			' loop before the decrement.
			If TryControl = 0 Then
				MessageBox.Show("LCD output can't be stopped.", "NG", MessageBoxButtons.OK, MessageBoxIcon.Error)
				GoTo ExitOccured
			End If
		End If

		RetValue = SoundAddWrite()
		' The codes 10, 9 and 11 are tested before the generic nonzero case so each gets its own
		' message.
		If RetValue = 10 Then
			MessageBox.Show("Add NG. Need to write again.", "NG", MessageBoxButtons.OK, MessageBoxIcon.Error)
		ElseIf RetValue = 9 Then
			MessageBox.Show("Can't add sound", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		ElseIf RetValue = 11 Then
			MessageBox.Show("Already wrtten", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
		ElseIf RetValue <> 0 Then
			MessageBox.Show("Add NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Else
			MessageBox.Show("Add OK", "OK", MessageBoxButtons.OK)
		End If

ExitOccured:

		ProgWriteBarState(0, 0)
		TabControl1.Enabled = True
	End Sub
	
	' ==============================================================================
	'   処理概要 : サウンドのコマンド読込
	Private Sub cmdSoundCodeRead_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		TabControl1.Enabled = False
		txtSoundCodeRead.Text = ""
		txtSoundCodeRead.BackColor = Color.White
		' The code read is shown green only when it equals the txtSoundCode text, which
		' ProgMemoryBarState fills with SoundSetCode as eight uppercase hex digits; the comparison
		' is exact text.
		Dim RetValue As String = SoundReadCode()
		If RetValue = PrmStrError Then
			txtSoundCodeRead.Text = PrmStrError
			txtSoundCodeRead.BackColor = Color.LightPink
			MessageBox.Show("Sound Code Read NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		Else
			txtSoundCodeRead.Text = RetValue
			If txtSoundCodeRead.Text = txtSoundCode.Text Then
				txtSoundCodeRead.BackColor = Color.LightGreen
			Else
				txtSoundCodeRead.BackColor = Color.LightPink
			End If
		End If
		TabControl1.Enabled = True
	End Sub
	
	' ==============================================================================
	'   処理概要 : サウンドの書込
	Private Sub cmdWriteSound_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim RetValue As Short
		
		TabControl1.Enabled = False
		
		If chkShuttle.Checked = False Then
			Dim TryControl As Integer = 5
			Do While TryControl
				If _serialIo.SioSendData("AL~LCDX", 50) = "OK" Then Exit Do
				TryControl = TryControl - 1
				Wait(100)
			Loop 
			_serialIo.SioClose()
			If TryControl = 0 Then
				MessageBox.Show("LCD output can't be stopped.", "NG", MessageBoxButtons.OK, MessageBoxIcon.Error)
				GoTo ExitOccured
			End If
		End If
		
		' Steps run in fixed order, and each failure shows its message and skips the rest: size
		' check, model check, optional section setup, erase unless only info is written, the frame
		' write, then verification.
		RetValue = SoundSizeCheck()
		If RetValue <> 0 Then
			MessageBox.Show("Size NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			GoTo ExitOccured
		End If
		
		RetValue = SoundModelCheck()
		' A jig model first needs the section layout sent by SoundSectionWrite; other accepted
		' models go straight on.
		If RetValue = 3 Then
			RetValue = SoundSectionWrite()
			If RetValue <> 0 Then
				MessageBox.Show("Add NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				GoTo ExitOccured
			End If
		ElseIf RetValue <> 0 Then
			MessageBox.Show("Model NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			GoTo ExitOccured
		End If

		' Writing only the info region skips the erase, so the sound region already on the device
		' is kept.
		If chkOnlyINFO.Checked = True Then GoTo SoundOnlyWrite

		RetValue = SoundErase()

		If RetValue <> 0 Then
			MessageBox.Show("Erase NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			GoTo ExitOccured
		End If

SoundOnlyWrite:

		' SoundWrite(0, 0) writes the sound region from address 0 with no short first frame.
		RetValue = SoundWrite(0, 0)
		If RetValue <> 0 Then
			MessageBox.Show("Write NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			GoTo ExitOccured
		End If

		
		' The jig path checks the device sum against SoundSetSum and then stores SoundSetCode;
		' other models use the device's own SDSUM check, which is skipped when only info was
		' written.
		If SoundSetModel = "MN_SND-JIG" Then
			RetValue = SoundReadSum()
			If RetValue <> 0 Then
				MessageBox.Show("Matching NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				GoTo ExitOccured
			End If
			
			RetValue = SoundWriteCode()
			If RetValue <> 0 Then
				MessageBox.Show("Matching NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				GoTo ExitOccured
			End If
		Else
			If chkOnlyINFO.Checked = True Then GoTo SkipCheckSum
			RetValue = SoundCheckSum()
			If RetValue <> 0 Then
				MessageBox.Show("Matching NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				GoTo ExitOccured
			End If
		End If
		
SkipCheckSum: 
		MessageBox.Show("Write OK", "OK", MessageBoxButtons.OK)
		
ExitOccured: 
		
		ProgWriteBarState(0, 0)
		TabControl1.Enabled = True
	End Sub

	' ==============================================================================
	'   処理概要 : サウンドのリセット
	Private Sub cmdResetSound_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		TabControl1.Enabled = False
		ResetSoundData()
		TabControl1.Enabled = True
	End Sub

	' ==============================================================================
	'   処理概要 : 読込・書込のバーを表示
	'   引数1　：読込・書込の終了アドレス
	Private Sub ProgMemoryBarState(ByVal NowValue As Integer)
		' Maximum is set before Value because a ProgressBar rejects a Value above its current
		' Maximum.
		ProgMemoryBar.Maximum = SoundFlashSize
		ProgMemoryBar.Value = NowValue
		' Zero is handled on its own; otherwise the percentage is floored, so 0x180000 of 0x200000
		' shows 75.
		If NowValue = 0 Then
			txtMemoryPer.Text = "0"
		Else
			txtMemoryPer.Text = CStr(Math.Floor(NowValue / SoundFlashSize * 100))
		End If
		txtMemoryNow.Text = Hex(NowValue)
		txtMemoryMax.Text = Hex(SoundFlashSize)
		txtSoundMax.Text = CStr(SoundNumber)
		' Mid takes seven characters starting at the fourth, so "MN_ALLTYPE" displays as
		' "ALLTYPE".
		txtSoundModel.Text = Mid(SoundModel, 4, 7)
		txtSoundCode.Text = Hex(SoundSetCode).PadLeft(8, "0"c)
	End Sub

End Class
