' Prepares the form when it loads. It first gathers the designer's individual controls into
' indexed arrays and wires shared event handlers to them. It then fills the serial-port,
' baud-rate, channel and frequency lists, picks defaults, and copies the chosen values into the
' serial link objects. After loading stored settings, it removes the listed tab pages, hides the
' tab control and moves a small set of update controls straight onto a shrunk form; certain
' machine names unlock extra controls or colors. Finally it reads an embedded DSP image and boot
' image from the assembly's resources, feeds the MOT data to cpu, and builds the window title from
' both, so every step that reads an array, list or box comes after the step that fills it.
Partial Public Class Form1
	Inherits System.Windows.Forms.Form

	Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		' z and i are shared loop counters; the value i holds after the command-bank loop near the
		' end is read to tell whether that loop ended early.
		Dim z, i As Integer

		' The form is hidden while its control tables and layout are rebuilt below.
		Me.Visible = False

		' ReDim takes the upper bound, so chkBlock(9) holds ten slots (0 to 9) and chkIO(39) holds
		' forty. Each slot is then filled with a reference to an existing designer control, which
		' lets later code address controls by number instead of by name.
		ReDim chkBlock(9)
		ReDim chkIO(39)
		ReDim btnCommand(31)
		ReDim txtCommand(31)
		ReDim chkAdjPow(2), txtAdjPow(2)
		ReDim chkTestPow(2), txtTestPow(2)
		ReDim chkTestAcpr(2), txtTestAcpr(2)
		ReDim chkTestHarm(2), txtTestHarm(2)
		' Sized from SOUND_NUMBER. The assignments further down write up to index 255, so the
		' array needs at least 256 slots for them to succeed.
		ReDim txtSound(SOUND_NUMBER - 1)
		ReDim txtX100test(57), chkX100test(57)
		' The first index picks a row of range boxes (0 to 3) and the second picks a column (0 to
		' 7). Each cell holds the start, stop or step text box for that slot.
		ReDim txtSenseMeasureStart(3, 7), txtSenseMeasureStop(3, 7), txtSenseMeasureStep(3, 7)
		ReDim rdoCmdBank(31)

		' Rows 0 to 2 map one to one onto boxes named with the row and column digits; for example,
		' txtSenseMeasureStart(1, 5) is txtStart15.
		txtSenseMeasureStart(0, 0) = txtStart00 : txtSenseMeasureStart(0, 1) = txtStart01 : txtSenseMeasureStart(0, 2) = txtStart02 : txtSenseMeasureStart(0, 3) = txtStart03
		txtSenseMeasureStart(0, 4) = txtStart04 : txtSenseMeasureStart(0, 5) = txtStart05 : txtSenseMeasureStart(0, 6) = txtStart06 : txtSenseMeasureStart(0, 7) = txtStart07
		txtSenseMeasureStop(0, 0) = txtStop00 : txtSenseMeasureStop(0, 1) = txtStop01 : txtSenseMeasureStop(0, 2) = txtStop02 : txtSenseMeasureStop(0, 3) = txtStop03
		txtSenseMeasureStop(0, 4) = txtStop04 : txtSenseMeasureStop(0, 5) = txtStop05 : txtSenseMeasureStop(0, 6) = txtStop06 : txtSenseMeasureStop(0, 7) = txtStop07
		txtSenseMeasureStep(0, 0) = txtStep00 : txtSenseMeasureStep(0, 1) = txtStep01 : txtSenseMeasureStep(0, 2) = txtStep02 : txtSenseMeasureStep(0, 3) = txtStep03
		txtSenseMeasureStep(0, 4) = txtStep04 : txtSenseMeasureStep(0, 5) = txtStep05 : txtSenseMeasureStep(0, 6) = txtStep06 : txtSenseMeasureStep(0, 7) = txtStep07
		txtSenseMeasureStart(1, 0) = txtStart10 : txtSenseMeasureStart(1, 1) = txtStart11 : txtSenseMeasureStart(1, 2) = txtStart12 : txtSenseMeasureStart(1, 3) = txtStart13
		txtSenseMeasureStart(1, 4) = txtStart14 : txtSenseMeasureStart(1, 5) = txtStart15 : txtSenseMeasureStart(1, 6) = txtStart16 : txtSenseMeasureStart(1, 7) = txtStart17
		txtSenseMeasureStop(1, 0) = txtStop10 : txtSenseMeasureStop(1, 1) = txtStop11 : txtSenseMeasureStop(1, 2) = txtStop12 : txtSenseMeasureStop(1, 3) = txtStop13
		txtSenseMeasureStop(1, 4) = txtStop14 : txtSenseMeasureStop(1, 5) = txtStop15 : txtSenseMeasureStop(1, 6) = txtStop16 : txtSenseMeasureStop(1, 7) = txtStop17
		txtSenseMeasureStep(1, 0) = txtStep10 : txtSenseMeasureStep(1, 1) = txtStep11 : txtSenseMeasureStep(1, 2) = txtStep12 : txtSenseMeasureStep(1, 3) = txtStep13
		txtSenseMeasureStep(1, 4) = txtStep14 : txtSenseMeasureStep(1, 5) = txtStep15 : txtSenseMeasureStep(1, 6) = txtStep16 : txtSenseMeasureStep(1, 7) = txtStep17
		txtSenseMeasureStart(2, 0) = txtStart20 : txtSenseMeasureStart(2, 1) = txtStart21 : txtSenseMeasureStart(2, 2) = txtStart22 : txtSenseMeasureStart(2, 3) = txtStart23
		txtSenseMeasureStart(2, 4) = txtStart24 : txtSenseMeasureStart(2, 5) = txtStart25 : txtSenseMeasureStart(2, 6) = txtStart26 : txtSenseMeasureStart(2, 7) = txtStart27
		txtSenseMeasureStop(2, 0) = txtStop20 : txtSenseMeasureStop(2, 1) = txtStop21 : txtSenseMeasureStop(2, 2) = txtStop22 : txtSenseMeasureStop(2, 3) = txtStop23
		txtSenseMeasureStop(2, 4) = txtStop24 : txtSenseMeasureStop(2, 5) = txtStop25 : txtSenseMeasureStop(2, 6) = txtStop26 : txtSenseMeasureStop(2, 7) = txtStop27
		txtSenseMeasureStep(2, 0) = txtStep20 : txtSenseMeasureStep(2, 1) = txtStep21 : txtSenseMeasureStep(2, 2) = txtStep22 : txtSenseMeasureStep(2, 3) = txtStep23
		txtSenseMeasureStep(2, 4) = txtStep24 : txtSenseMeasureStep(2, 5) = txtStep25 : txtSenseMeasureStep(2, 6) = txtStep26 : txtSenseMeasureStep(2, 7) = txtStep27
		' Row 3 has only four distinct boxes of each kind, and columns 0 to 3 get the W boxes
		' here.
		txtSenseMeasureStart(3, 0) = txtStartW0 : txtSenseMeasureStart(3, 1) = txtStartW1 : txtSenseMeasureStart(3, 2) = txtStartW2 : txtSenseMeasureStart(3, 3) = txtStartW3
		txtSenseMeasureStop(3, 0) = txtStopW0 : txtSenseMeasureStop(3, 1) = txtStopW1 : txtSenseMeasureStop(3, 2) = txtStopW2 : txtSenseMeasureStop(3, 3) = txtStopW3
		txtSenseMeasureStep(3, 0) = txtStepW0 : txtSenseMeasureStep(3, 1) = txtStepW1 : txtSenseMeasureStep(3, 2) = txtStepW2 : txtSenseMeasureStep(3, 3) = txtStepW3
		' Columns 4 to 7 of row 3 point back at the same W0 to W3 boxes as columns 0 to 3. Reading
		' or writing cell (3, 4) therefore touches the same control as (3, 0), and (3, 7) the same
		' as (3, 3).
		txtSenseMeasureStart(3, 4) = txtStartW0 : txtSenseMeasureStart(3, 5) = txtStartW1 : txtSenseMeasureStart(3, 6) = txtStartW2 : txtSenseMeasureStart(3, 7) = txtStartW3
		txtSenseMeasureStop(3, 4) = txtStopW0 : txtSenseMeasureStop(3, 5) = txtStopW1 : txtSenseMeasureStop(3, 6) = txtStopW2 : txtSenseMeasureStop(3, 7) = txtStopW3
		txtSenseMeasureStep(3, 4) = txtStepW0 : txtSenseMeasureStep(3, 5) = txtStepW1 : txtSenseMeasureStep(3, 6) = txtStepW2 : txtSenseMeasureStep(3, 7) = txtStepW3
		' Each of the three rows of chkSenseMeasure holds twelve check boxes. The row number
		' matches the trailing digit in the control names, columns 0 to 7 hold the FM, NFM, AM and
		' NAM boxes with their W variants, and columns 8 to 11 hold the T98 and T61 boxes.
		chkSenseMeasure(0, 0) = chkSenseFM0 : chkSenseMeasure(0, 1) = chkSenseNFM0 : chkSenseMeasure(0, 2) = chkSenseAM0 : chkSenseMeasure(0, 3) = chkSenseNAM0
		chkSenseMeasure(0, 4) = chkSenseFMW0 : chkSenseMeasure(0, 5) = chkSenseNFMW0 : chkSenseMeasure(0, 6) = chkSenseAMW0 : chkSenseMeasure(0, 7) = chkSenseNAMW0
		chkSenseMeasure(0, 8) = chkSenseT980 : chkSenseMeasure(0, 9) = chkSenseT98W0 : chkSenseMeasure(0, 10) = chkSenseT610 : chkSenseMeasure(0, 11) = chkSenseT61W0
		chkSenseMeasure(1, 0) = chkSenseFM1 : chkSenseMeasure(1, 1) = chkSenseNFM1 : chkSenseMeasure(1, 2) = chkSenseAM1 : chkSenseMeasure(1, 3) = chkSenseNAM1
		chkSenseMeasure(1, 4) = chkSenseFMW1 : chkSenseMeasure(1, 5) = chkSenseNFMW1 : chkSenseMeasure(1, 6) = chkSenseAMW1 : chkSenseMeasure(1, 7) = chkSenseNAMW1
		chkSenseMeasure(1, 8) = chkSenseT981 : chkSenseMeasure(1, 9) = chkSenseT98W1 : chkSenseMeasure(1, 10) = chkSenseT611 : chkSenseMeasure(1, 11) = chkSenseT61W1
		chkSenseMeasure(2, 0) = chkSenseFM2 : chkSenseMeasure(2, 1) = chkSenseNFM2 : chkSenseMeasure(2, 2) = chkSenseAM2 : chkSenseMeasure(2, 3) = chkSenseNAM2
		chkSenseMeasure(2, 4) = chkSenseFMW2 : chkSenseMeasure(2, 5) = chkSenseNFMW2 : chkSenseMeasure(2, 6) = chkSenseAMW2 : chkSenseMeasure(2, 7) = chkSenseNAMW2
		chkSenseMeasure(2, 8) = chkSenseT982 : chkSenseMeasure(2, 9) = chkSenseT98W2 : chkSenseMeasure(2, 10) = chkSenseT612 : chkSenseMeasure(2, 11) = chkSenseT61W2
		' The first index selects FM (0) or AM (1), and the second runs 0 to 3, following the
		' first digit after FM or AM in the name minus one. The third index chooses between the
		' two boxes of that pair; for example, chkAdjX100sql(1, 2, 1) is chkAdjX100sqlAM332.
		chkAdjX100sql(0, 0, 0) = chkAdjX100sqlFM101 : chkAdjX100sql(0, 0, 1) = chkAdjX100sqlFM132 : chkAdjX100sql(0, 1, 0) = chkAdjX100sqlFM201 : chkAdjX100sql(0, 1, 1) = chkAdjX100sqlFM232
		chkAdjX100sql(0, 2, 0) = chkAdjX100sqlFM301 : chkAdjX100sql(0, 2, 1) = chkAdjX100sqlFM332 : chkAdjX100sql(0, 3, 0) = chkAdjX100sqlFM401 : chkAdjX100sql(0, 3, 1) = chkAdjX100sqlFM432
		chkAdjX100sql(1, 0, 0) = chkAdjX100sqlAM101 : chkAdjX100sql(1, 0, 1) = chkAdjX100sqlAM132 : chkAdjX100sql(1, 1, 0) = chkAdjX100sqlAM201 : chkAdjX100sql(1, 1, 1) = chkAdjX100sqlAM232
		chkAdjX100sql(1, 2, 0) = chkAdjX100sqlAM301 : chkAdjX100sql(1, 2, 1) = chkAdjX100sqlAM332 : chkAdjX100sql(1, 3, 0) = chkAdjX100sqlAM401 : chkAdjX100sql(1, 3, 1) = chkAdjX100sqlAM432
		' Same layout as chkAdjX100sql: modulation first, then the digit from the name minus one,
		' then which of the two boxes.
		chkAdjX100smt(0, 0, 0) = chkAdjX100smtFM101 : chkAdjX100smt(0, 0, 1) = chkAdjX100smtFM114 : chkAdjX100smt(0, 1, 0) = chkAdjX100smtFM201 : chkAdjX100smt(0, 1, 1) = chkAdjX100smtFM214
		chkAdjX100smt(0, 2, 0) = chkAdjX100smtFM301 : chkAdjX100smt(0, 2, 1) = chkAdjX100smtFM314 : chkAdjX100smt(0, 3, 0) = chkAdjX100smtFM401 : chkAdjX100smt(0, 3, 1) = chkAdjX100smtFM414
		chkAdjX100smt(1, 0, 0) = chkAdjX100smtAM101 : chkAdjX100smt(1, 0, 1) = chkAdjX100smtAM114 : chkAdjX100smt(1, 1, 0) = chkAdjX100smtAM201 : chkAdjX100smt(1, 1, 1) = chkAdjX100smtAM214
		chkAdjX100smt(1, 2, 0) = chkAdjX100smtAM301 : chkAdjX100smt(1, 2, 1) = chkAdjX100smtAM314 : chkAdjX100smt(1, 3, 0) = chkAdjX100smtAM401 : chkAdjX100smt(1, 3, 1) = chkAdjX100smtAM414

		' chkAdjX100new is indexed as (mode, band). The first index is the digit after M or Mode
		' in the name, and the second is the band digit minus one, so chkAdjX100new(4, 2) is
		' CheckAdjBand3Mode4 even though it follows a different naming pattern.
		chkAdjX100new(0, 0) = chkAdjB1M0 : chkAdjX100new(1, 0) = chkAdjB1M1 : chkAdjX100new(2, 0) = chkAdjB1M2 : chkAdjX100new(3, 0) = chkAdjB1M3 : chkAdjX100new(4, 0) = chkAdjB1M4 : chkAdjX100new(5, 0) = chkAdjB1M5 : chkAdjX100new(6, 0) = chkAdjB1M6 : chkAdjX100new(7, 0) = chkAdjB1M7 : chkAdjX100new(8, 0) = chkAdjB1M8 : chkAdjX100new(9, 0) = chkAdjB1M9
		chkAdjX100new(0, 1) = chkAdjB2M0 : chkAdjX100new(1, 1) = chkAdjB2M1 : chkAdjX100new(2, 1) = chkAdjB2M2 : chkAdjX100new(3, 1) = chkAdjB2M3 : chkAdjX100new(4, 1) = chkAdjB2M4 : chkAdjX100new(5, 1) = chkAdjB2M5 : chkAdjX100new(6, 1) = chkAdjB2M6 : chkAdjX100new(7, 1) = chkAdjB2M7 : chkAdjX100new(8, 1) = chkAdjB2M8 : chkAdjX100new(9, 1) = chkAdjB2M9
		chkAdjX100new(0, 2) = CheckAdjBand3Mode0 : chkAdjX100new(1, 2) = CheckAdjBand3Mode1 : chkAdjX100new(2, 2) = CheckAdjBand3Mode2 : chkAdjX100new(3, 2) = CheckAdjBand3Mode3 : chkAdjX100new(4, 2) = CheckAdjBand3Mode4 : chkAdjX100new(5, 2) = CheckAdjBand3Mode5 : chkAdjX100new(6, 2) = CheckAdjBand3Mode6 : chkAdjX100new(7, 2) = CheckAdjBand3Mode7 : chkAdjX100new(8, 2) = CheckAdjBand3Mode8 : chkAdjX100new(9, 2) = CheckAdjBand3Mode9
		chkAdjX100new(0, 3) = CheckAdjBand4Mode0 : chkAdjX100new(1, 3) = chkAdjB4M1 : chkAdjX100new(2, 3) = chkAdjB4M2 : chkAdjX100new(3, 3) = chkAdjB4M3 : chkAdjX100new(4, 3) = chkAdjB4M4 : chkAdjX100new(5, 3) = chkAdjB4M5 : chkAdjX100new(6, 3) = chkAdjB4M6 : chkAdjX100new(7, 3) = chkAdjB4M7 : chkAdjX100new(8, 3) = chkAdjB4M8 : chkAdjX100new(9, 3) = chkAdjB4M9

		' txtX100test and chkX100test are parallel tables of 58 test items, 0 to 57. Because both
		' are filled in the same order, a single index pairs each check box with its result box,
		' and any new item must be added at the same index in both.
		txtX100test(0) = txtAdjFreqBand1 : txtX100test(1) = txtAdjFreqBand2 : txtX100test(2) = txtAdjFreqBand3 : txtX100test(3) = txtAdjFreqBand4
		txtX100test(4) = txtX100wfmSense : txtX100test(5) = txtX100wfmSmeter
		txtX100test(6) = txtX100fmSenseBand1 : txtX100test(7) = txtX100fmSenseBand2 : txtX100test(8) = txtX100fmSenseBand3 : txtX100test(9) = txtX100fmSenseBand4
		txtX100test(10) = txtX100nfmSenseBand1 : txtX100test(11) = txtX100nfmSenseBand2 : txtX100test(12) = txtX100nfmSenseBand3 : txtX100test(13) = txtX100nfmSenseBand4
		txtX100test(14) = txtX100fmDist : txtX100test(15) = txtX100fmSN : txtX100test(16) = txtX100extAF : txtX100test(17) = txtX100ctcss : txtX100test(18) = txtX100dcs
		txtX100test(19) = txtX100amSenseBand1 : txtX100test(20) = txtX100amSenseBand2 : txtX100test(21) = txtX100amSenseBand3 : txtX100test(22) = txtX100amSenseBand4
		txtX100test(23) = txtX100berT98band1 : txtX100test(24) = txtX100berT98band2 : txtX100test(25) = txtX100berT98band3 : txtX100test(26) = txtX100berT98band4 : txtX100test(27) = txtX100berT98free
		txtX100test(28) = txtX100berQPSKband1 : txtX100test(29) = txtX100berQPSKband2 : txtX100test(30) = txtX100berQPSKband3 : txtX100test(31) = txtX100berQPSKband4 : txtX100test(32) = txtX100berQPSKfree
		txtX100test(33) = txtX100sqlMode0 : txtX100test(34) = txtX100sqlMode1 : txtX100test(35) = txtX100sqlMode2 : txtX100test(36) = txtX100sqlMode3 : txtX100test(37) = txtX100sqlMode4
		txtX100test(38) = txtX100sqlMode5 : txtX100test(39) = txtX100sqlMode6 : txtX100test(40) = txtX100sqlMode7 : txtX100test(41) = txtX100sqlMode8 : txtX100test(42) = txtX100sqlMode9
		txtX100test(43) = txtX100smtMode0 : txtX100test(44) = txtX100smtMode1 : txtX100test(45) = txtX100smtMode2 : txtX100test(46) = txtX100smtMode3 : txtX100test(47) = txtX100smtMode4
		txtX100test(48) = txtX100smtMode5 : txtX100test(49) = txtX100smtMode6 : txtX100test(50) = txtX100smtMode7 : txtX100test(51) = txtX100smtMode8 : txtX100test(52) = txtX100smtMode9
		txtX100test(53) = txtX100att : txtX100test(54) = txtX100attOn

		' Indexes 55 to 57 continue the same sequence after the attenuator pair; the check box
		' table mirrors them below.
		txtX100test(55) = txtX100fcount
		txtX100test(56) = txtX100clockShift : txtX100test(57) = txtX100clockShiftOn

		' The check box counterpart of txtX100test, filled in exactly the same index order.
		chkX100test(0) = chkAdjFreqBand1 : chkX100test(1) = chkAdjFreqBand2 : chkX100test(2) = chkAdjFreqBand3 : chkX100test(3) = chkAdjFreqBand4
		chkX100test(4) = chkX100wfmSense : chkX100test(5) = chkX100wfmSmeter
		chkX100test(6) = chkX100fmSenseBand1 : chkX100test(7) = chkX100fmSenseBand2 : chkX100test(8) = chkX100fmSenseBand3 : chkX100test(9) = chkX100fmSenseBand4
		chkX100test(10) = chkX100nfmSenseBand1 : chkX100test(11) = chkX100nfmSenseBand2 : chkX100test(12) = chkX100nfmSenseBand3 : chkX100test(13) = chkX100nfmSenseBand4
		chkX100test(14) = chkX100fmDist : chkX100test(15) = chkX100fmSN : chkX100test(16) = chkX100extAF : chkX100test(17) = chkX100ctcss : chkX100test(18) = chkX100dcs
		chkX100test(19) = chkX100amSenseBand1 : chkX100test(20) = chkX100amSenseBand2 : chkX100test(21) = chkX100amSenseBand3 : chkX100test(22) = chkX100amSenseBand4
		chkX100test(23) = chkX100berT98band1 : chkX100test(24) = chkX100berT98band2 : chkX100test(25) = chkX100berT98band3 : chkX100test(26) = chkX100berT98band4 : chkX100test(27) = chkX100berT98free
		chkX100test(28) = chkX100berQPSKband1 : chkX100test(29) = chkX100berQPSKband2 : chkX100test(30) = chkX100berQPSKband3 : chkX100test(31) = chkX100berQPSKband4 : chkX100test(32) = chkX100berQPSKfree
		chkX100test(33) = chkX100sqlMode0 : chkX100test(34) = chkX100sqlMode1 : chkX100test(35) = chkX100sqlMode2 : chkX100test(36) = chkX100sqlMode3 : chkX100test(37) = chkX100sqlMode4
		chkX100test(38) = chkX100sqlMode5 : chkX100test(39) = chkX100sqlMode6 : chkX100test(40) = chkX100sqlMode7 : chkX100test(41) = chkX100sqlMode8 : chkX100test(42) = chkX100sqlMode9
		chkX100test(43) = chkX100smtMode0 : chkX100test(44) = chkX100smtMode1 : chkX100test(45) = chkX100smtMode2 : chkX100test(46) = chkX100smtMode3 : chkX100test(47) = chkX100smtMode4
		chkX100test(48) = chkX100smtMode5 : chkX100test(49) = chkX100smtMode6 : chkX100test(50) = chkX100smtMode7 : chkX100test(51) = chkX100smtMode8 : chkX100test(52) = chkX100smtMode9
		chkX100test(53) = chkX100att : chkX100test(54) = chkX100attOn

		chkX100test(55) = chkX100fcount
		chkX100test(56) = chkX100clockShift : chkX100test(57) = chkX100clockShiftOn

		' chkIO fills forty slots in groups of eight, from the top down. Within each group the
		' name suffix ends in 0 to 7, so index 8 is chkIO010, index 16 is chkIO100 and index 39 is
		' chkIO127.
		chkIO(39) = chkIO127 : chkIO(38) = chkIO126 : chkIO(37) = chkIO125 : chkIO(36) = chkIO124 : chkIO(35) = chkIO123 : chkIO(34) = chkIO122 : chkIO(33) = chkIO121 : chkIO(32) = chkIO120
		chkIO(31) = chkIO117 : chkIO(30) = chkIO116 : chkIO(29) = chkIO115 : chkIO(28) = chkIO114 : chkIO(27) = chkIO113 : chkIO(26) = chkIO112 : chkIO(25) = chkIO111 : chkIO(24) = chkIO110
		chkIO(23) = chkIO107 : chkIO(22) = chkIO106 : chkIO(21) = chkIO105 : chkIO(20) = chkIO104 : chkIO(19) = chkIO103 : chkIO(18) = chkIO102 : chkIO(17) = chkIO101 : chkIO(16) = chkIO100
		chkIO(15) = chkIO017 : chkIO(14) = chkIO016 : chkIO(13) = chkIO015 : chkIO(12) = chkIO014 : chkIO(11) = chkIO013 : chkIO(10) = chkIO012 : chkIO(9) = chkIO011 : chkIO(8) = chkIO010
		chkIO(7) = chkIO007 : chkIO(6) = chkIO006 : chkIO(5) = chkIO005 : chkIO(4) = chkIO004 : chkIO(3) = chkIO003 : chkIO(2) = chkIO002 : chkIO(1) = chkIO001 : chkIO(0) = chkIO000

		' rdoCmdBank holds the 32 bank radio buttons in name order. The check near the end of this
		' method makes sure one of them is selected.
		rdoCmdBank(0) = rdoCmdBank0 : rdoCmdBank(1) = rdoCmdBank1 : rdoCmdBank(2) = rdoCmdBank2 : rdoCmdBank(3) = rdoCmdBank3 : rdoCmdBank(4) = rdoCmdBank4 : rdoCmdBank(5) = rdoCmdBank5 : rdoCmdBank(6) = rdoCmdBank6 : rdoCmdBank(7) = rdoCmdBank7 : rdoCmdBank(8) = rdoCmdBank8 : rdoCmdBank(9) = rdoCmdBank9
		rdoCmdBank(10) = rdoCmdBank10 : rdoCmdBank(11) = rdoCmdBank11 : rdoCmdBank(12) = rdoCmdBank12 : rdoCmdBank(13) = rdoCmdBank13 : rdoCmdBank(14) = rdoCmdBank14 : rdoCmdBank(15) = rdoCmdBank15 : rdoCmdBank(16) = rdoCmdBank16 : rdoCmdBank(17) = rdoCmdBank17 : rdoCmdBank(18) = rdoCmdBank18 : rdoCmdBank(19) = rdoCmdBank19
		rdoCmdBank(20) = rdoCmdBank20 : rdoCmdBank(21) = rdoCmdBank21 : rdoCmdBank(22) = rdoCmdBank22 : rdoCmdBank(23) = rdoCmdBank23 : rdoCmdBank(24) = rdoCmdBank24 : rdoCmdBank(25) = rdoCmdBank25 : rdoCmdBank(26) = rdoCmdBank26 : rdoCmdBank(27) = rdoCmdBank27 : rdoCmdBank(28) = rdoCmdBank28 : rdoCmdBank(29) = rdoCmdBank29
		rdoCmdBank(30) = rdoCmdBank30 : rdoCmdBank(31) = rdoCmdBank31

		' chkBlock receives the ten check boxes chk0 to chk9 in index order.
		chkBlock(0) = chk0 : chkBlock(1) = chk1 : chkBlock(2) = chk2 : chkBlock(3) = chk3 : chkBlock(4) = chk4 : chkBlock(5) = chk5 : chkBlock(6) = chk6 : chkBlock(7) = chk7 : chkBlock(8) = chk8 : chkBlock(9) = chk9

		' btnCommand(n) and txtCommand(n) are paired by index, so the same n links a button to its
		' command box for the shared handlers wired below.
		btnCommand(0) = btnCmd0 : btnCommand(1) = btnCmd1 : btnCommand(2) = btnCmd2 : btnCommand(3) = btnCmd3 : btnCommand(4) = btnCmd4 : btnCommand(5) = btnCmd5 : btnCommand(6) = btnCmd6 : btnCommand(7) = btnCmd7 : btnCommand(8) = btnCmd8 : btnCommand(9) = btnCmd9
		btnCommand(10) = btnCmd10 : btnCommand(11) = btnCmd11 : btnCommand(12) = btnCmd12 : btnCommand(13) = btnCmd13 : btnCommand(14) = btnCmd14 : btnCommand(15) = btnCmd15 : btnCommand(16) = btnCmd16 : btnCommand(17) = btnCmd17 : btnCommand(18) = btnCmd18 : btnCommand(19) = btnCmd19
		btnCommand(20) = btnCmd20 : btnCommand(21) = btnCmd21 : btnCommand(22) = btnCmd22 : btnCommand(23) = btnCmd23 : btnCommand(24) = btnCmd24 : btnCommand(25) = btnCmd25 : btnCommand(26) = btnCmd26 : btnCommand(27) = btnCmd27 : btnCommand(28) = btnCmd28 : btnCommand(29) = btnCmd29
		btnCommand(30) = btnCmd30 : btnCommand(31) = btnCmd31

		txtCommand(0) = txtCmd0 : txtCommand(1) = txtCmd1 : txtCommand(2) = txtCmd2 : txtCommand(3) = txtCmd3 : txtCommand(4) = txtCmd4 : txtCommand(5) = txtCmd5 : txtCommand(6) = txtCmd6 : txtCommand(7) = txtCmd7 : txtCommand(8) = txtCmd8 : txtCommand(9) = txtCmd9
		txtCommand(10) = txtCmd10 : txtCommand(11) = txtCmd11 : txtCommand(12) = txtCmd12 : txtCommand(13) = txtCmd13 : txtCommand(14) = txtCmd14 : txtCommand(15) = txtCmd15 : txtCommand(16) = txtCmd16 : txtCommand(17) = txtCmd17 : txtCommand(18) = txtCmd18 : txtCommand(19) = txtCmd19
		txtCommand(20) = txtCmd20 : txtCommand(21) = txtCmd21 : txtCommand(22) = txtCmd22 : txtCommand(23) = txtCmd23 : txtCommand(24) = txtCmd24 : txtCommand(25) = txtCmd25 : txtCommand(26) = txtCmd26 : txtCommand(27) = txtCmd27 : txtCommand(28) = txtCmd28 : txtCommand(29) = txtCmd29
		txtCommand(30) = txtCmd30 : txtCommand(31) = txtCmd31

		' In all four power, ACPR and harmonic pairs, index 0, 1 and 2 follow the L, M and H
		' suffixes. One index therefore selects the same level across both the check boxes and the
		' text boxes.
		chkAdjPow(0) = chkAdjPowL : chkAdjPow(1) = chkAdjPowM : chkAdjPow(2) = chkAdjPowH
		txtAdjPow(0) = txtAdjPowL : txtAdjPow(1) = txtAdjPowM : txtAdjPow(2) = txtAdjPowH

		chkTestPow(0) = chkTestPowL : chkTestPow(1) = chkTestPowM : chkTestPow(2) = chkTestPowH
		txtTestPow(0) = txtTestPowL : txtTestPow(1) = txtTestPowM : txtTestPow(2) = txtTestPowH

		chkTestAcpr(0) = chkTestAcprL : chkTestAcpr(1) = chkTestAcprM : chkTestAcpr(2) = chkTestAcprH
		txtTestAcpr(0) = txtTestAcprL : txtTestAcpr(1) = txtTestAcprM : txtTestAcpr(2) = txtTestAcprH

		chkTestHarm(0) = chkTestHarmL : chkTestHarm(1) = chkTestHarmM : chkTestHarm(2) = chkTestHarmH
		txtTestHarm(0) = txtTestHarmL : txtTestHarm(1) = txtTestHarmM : txtTestHarm(2) = txtTestHarmH

		' Slot 0 is left unassigned, and slots 1 to 200 each get their own numbered box.
		txtSound(1) = txtSound001 : txtSound(2) = txtSound002 : txtSound(3) = txtSound003 : txtSound(4) = txtSound004 : txtSound(5) = txtSound005 : txtSound(6) = txtSound006 : txtSound(7) = txtSound007 : txtSound(8) = txtSound008 : txtSound(9) = txtSound009 : txtSound(10) = txtSound010
		txtSound(11) = txtSound011 : txtSound(12) = txtSound012 : txtSound(13) = txtSound013 : txtSound(14) = txtSound014 : txtSound(15) = txtSound015 : txtSound(16) = txtSound016 : txtSound(17) = txtSound017 : txtSound(18) = txtSound018 : txtSound(19) = txtSound019 : txtSound(20) = txtSound020
		txtSound(21) = txtSound021 : txtSound(22) = txtSound022 : txtSound(23) = txtSound023 : txtSound(24) = txtSound024 : txtSound(25) = txtSound025 : txtSound(26) = txtSound026 : txtSound(27) = txtSound027 : txtSound(28) = txtSound028 : txtSound(29) = txtSound029 : txtSound(30) = txtSound030
		txtSound(31) = txtSound031 : txtSound(32) = txtSound032 : txtSound(33) = txtSound033 : txtSound(34) = txtSound034 : txtSound(35) = txtSound035 : txtSound(36) = txtSound036 : txtSound(37) = txtSound037 : txtSound(38) = txtSound038 : txtSound(39) = txtSound039 : txtSound(40) = txtSound040
		txtSound(41) = txtSound041 : txtSound(42) = txtSound042 : txtSound(43) = txtSound043 : txtSound(44) = txtSound044 : txtSound(45) = txtSound045 : txtSound(46) = txtSound046 : txtSound(47) = txtSound047 : txtSound(48) = txtSound048 : txtSound(49) = txtSound049 : txtSound(50) = txtSound050
		txtSound(51) = txtSound051 : txtSound(52) = txtSound052 : txtSound(53) = txtSound053 : txtSound(54) = txtSound054 : txtSound(55) = txtSound055 : txtSound(56) = txtSound056 : txtSound(57) = txtSound057 : txtSound(58) = txtSound058 : txtSound(59) = txtSound059 : txtSound(60) = txtSound060
		txtSound(61) = txtSound061 : txtSound(62) = txtSound062 : txtSound(63) = txtSound063 : txtSound(64) = txtSound064 : txtSound(65) = txtSound065 : txtSound(66) = txtSound066 : txtSound(67) = txtSound067 : txtSound(68) = txtSound068 : txtSound(69) = txtSound069 : txtSound(70) = txtSound070
		txtSound(71) = txtSound071 : txtSound(72) = txtSound072 : txtSound(73) = txtSound073 : txtSound(74) = txtSound074 : txtSound(75) = txtSound075 : txtSound(76) = txtSound076 : txtSound(77) = txtSound077 : txtSound(78) = txtSound078 : txtSound(79) = txtSound079 : txtSound(80) = txtSound080
		txtSound(81) = txtSound081 : txtSound(82) = txtSound082 : txtSound(83) = txtSound083 : txtSound(84) = txtSound084 : txtSound(85) = txtSound085 : txtSound(86) = txtSound086 : txtSound(87) = txtSound087 : txtSound(88) = txtSound088 : txtSound(89) = txtSound089 : txtSound(90) = txtSound090
		txtSound(91) = txtSound091 : txtSound(92) = txtSound092 : txtSound(93) = txtSound093 : txtSound(94) = txtSound094 : txtSound(95) = txtSound095 : txtSound(96) = txtSound096 : txtSound(97) = txtSound097 : txtSound(98) = txtSound098 : txtSound(99) = txtSound099 : txtSound(100) = txtSound100
		txtSound(101) = txtSound101 : txtSound(102) = txtSound102 : txtSound(103) = txtSound103 : txtSound(104) = txtSound104 : txtSound(105) = txtSound105 : txtSound(106) = txtSound106 : txtSound(107) = txtSound107 : txtSound(108) = txtSound108 : txtSound(109) = txtSound109 : txtSound(110) = txtSound110
		txtSound(111) = txtSound111 : txtSound(112) = txtSound112 : txtSound(113) = txtSound113 : txtSound(114) = txtSound114 : txtSound(115) = txtSound115 : txtSound(116) = txtSound116 : txtSound(117) = txtSound117 : txtSound(118) = txtSound118 : txtSound(119) = txtSound119 : txtSound(120) = txtSound120
		txtSound(121) = txtSound121 : txtSound(122) = txtSound122 : txtSound(123) = txtSound123 : txtSound(124) = txtSound124 : txtSound(125) = txtSound125 : txtSound(126) = txtSound126 : txtSound(127) = txtSound127 : txtSound(128) = txtSound128 : txtSound(129) = txtSound129 : txtSound(130) = txtSound130
		txtSound(131) = txtSound131 : txtSound(132) = txtSound132 : txtSound(133) = txtSound133 : txtSound(134) = txtSound134 : txtSound(135) = txtSound135 : txtSound(136) = txtSound136 : txtSound(137) = txtSound137 : txtSound(138) = txtSound138 : txtSound(139) = txtSound139 : txtSound(140) = txtSound140
		txtSound(141) = txtSound141 : txtSound(142) = txtSound142 : txtSound(143) = txtSound143 : txtSound(144) = txtSound144 : txtSound(145) = txtSound145 : txtSound(146) = txtSound146 : txtSound(147) = txtSound147 : txtSound(148) = txtSound148 : txtSound(149) = txtSound149 : txtSound(150) = txtSound150
		txtSound(151) = txtSound151 : txtSound(152) = txtSound152 : txtSound(153) = txtSound153 : txtSound(154) = txtSound154 : txtSound(155) = txtSound155 : txtSound(156) = txtSound156 : txtSound(157) = txtSound157 : txtSound(158) = txtSound158 : txtSound(159) = txtSound159 : txtSound(160) = txtSound160
		txtSound(161) = txtSound161 : txtSound(162) = txtSound162 : txtSound(163) = txtSound163 : txtSound(164) = txtSound164 : txtSound(165) = txtSound165 : txtSound(166) = txtSound166 : txtSound(167) = txtSound167 : txtSound(168) = txtSound168 : txtSound(169) = txtSound169 : txtSound(170) = txtSound170
		txtSound(171) = txtSound171 : txtSound(172) = txtSound172 : txtSound(173) = txtSound173 : txtSound(174) = txtSound174 : txtSound(175) = txtSound175 : txtSound(176) = txtSound176 : txtSound(177) = txtSound177 : txtSound(178) = txtSound178 : txtSound(179) = txtSound179 : txtSound(180) = txtSound180
		txtSound(181) = txtSound181 : txtSound(182) = txtSound182 : txtSound(183) = txtSound183 : txtSound(184) = txtSound184 : txtSound(185) = txtSound185 : txtSound(186) = txtSound186 : txtSound(187) = txtSound187 : txtSound(188) = txtSound188 : txtSound(189) = txtSound189 : txtSound(190) = txtSound190
		txtSound(191) = txtSound191 : txtSound(192) = txtSound192 : txtSound(193) = txtSound193 : txtSound(194) = txtSound194 : txtSound(195) = txtSound195 : txtSound(196) = txtSound196 : txtSound(197) = txtSound197 : txtSound(198) = txtSound198 : txtSound(199) = txtSound199 : txtSound(200) = txtSound200
		' Slots 201 to 255 all refer to one shared txtSoundDummy box, so every index up to 255
		' resolves to a control.
		txtSound(201) = txtSoundDummy : txtSound(202) = txtSoundDummy : txtSound(203) = txtSoundDummy : txtSound(204) = txtSoundDummy : txtSound(205) = txtSoundDummy : txtSound(206) = txtSoundDummy : txtSound(207) = txtSoundDummy : txtSound(208) = txtSoundDummy : txtSound(209) = txtSoundDummy : txtSound(210) = txtSoundDummy
		txtSound(211) = txtSoundDummy : txtSound(212) = txtSoundDummy : txtSound(213) = txtSoundDummy : txtSound(214) = txtSoundDummy : txtSound(215) = txtSoundDummy : txtSound(216) = txtSoundDummy : txtSound(217) = txtSoundDummy : txtSound(218) = txtSoundDummy : txtSound(219) = txtSoundDummy : txtSound(220) = txtSoundDummy
		txtSound(221) = txtSoundDummy : txtSound(222) = txtSoundDummy : txtSound(223) = txtSoundDummy : txtSound(224) = txtSoundDummy : txtSound(225) = txtSoundDummy : txtSound(226) = txtSoundDummy : txtSound(227) = txtSoundDummy : txtSound(228) = txtSoundDummy : txtSound(229) = txtSoundDummy : txtSound(230) = txtSoundDummy
		txtSound(231) = txtSoundDummy : txtSound(232) = txtSoundDummy : txtSound(233) = txtSoundDummy : txtSound(234) = txtSoundDummy : txtSound(235) = txtSoundDummy : txtSound(236) = txtSoundDummy : txtSound(237) = txtSoundDummy : txtSound(238) = txtSoundDummy : txtSound(239) = txtSoundDummy : txtSound(240) = txtSoundDummy
		txtSound(241) = txtSoundDummy : txtSound(242) = txtSoundDummy : txtSound(243) = txtSoundDummy : txtSound(244) = txtSoundDummy : txtSound(245) = txtSoundDummy : txtSound(246) = txtSoundDummy : txtSound(247) = txtSoundDummy : txtSound(248) = txtSoundDummy : txtSound(249) = txtSoundDummy : txtSound(250) = txtSoundDummy
		txtSound(251) = txtSoundDummy : txtSound(252) = txtSoundDummy : txtSound(253) = txtSoundDummy : txtSound(254) = txtSoundDummy : txtSound(255) = txtSoundDummy

		' Every button sends Click to one shared handler and sends KeyDown to the same handler the
		' command text boxes use. Those handlers tell controls apart only through sender.
		For i = 0 To btnCommand.Length - 1
			AddHandler btnCommand(i).Click, AddressOf btnCommand_click
			AddHandler btnCommand(i).KeyDown, AddressOf txtCommand_KeyDown
		Next
		' Buttons from index 10 upward get a fixed caption, while buttons 0 to 9 keep the
		' designer's caption.
		For i = 10 To btnCommand.Length - 1
			btnCommand(i).Text = "←書"
		Next
		' Each command text box shares txtCommand_KeyDown with the buttons above.
		For i = 0 To txtCommand.Length - 1
			AddHandler txtCommand(i).KeyDown, AddressOf txtCommand_KeyDown
		Next
		' Starts at 1 because slot 0 holds no control, and stops at Length - 2, so the last slot
		' gets no handlers.
		For i = 1 To txtSound.Length - 2
			AddHandler txtSound(i).KeyDown, AddressOf txtSound_KeyDown
			AddHandler txtSound(i).DoubleClick, AddressOf txtSound_DoubleClick
		Next
		' These handlers are wired before the default bank is chosen further down, so that
		' selection also raises rdoCmdBank_CheckedChanged.
		For i = 0 To rdoCmdBank.Length - 1
			AddHandler rdoCmdBank(i).CheckedChanged, AddressOf rdoCmdBank_CheckedChanged
		Next

		' This caption is temporary, because the method ends by overwriting Text with the version
		' title.
		Text = Me.GetType.Assembly.GetName.Name

		' Split yields one entry per comma-separated heading. intX100testItemNumber keeps the
		' highest index, not the count, so a heading string "a,b,c" gives three items and the
		' value 2.
		X100testItems = Split(strFactTestSaveItemHeadingX100, ",")
		intX100testItemNumber = X100testItems.Length - 1

		' Each of the four port lists receives the same set of port names, in the order the system
		' reports them.
		For Each sSerialPort As String In My.Computer.Ports.SerialPortNames
			cmbComm1.Items.Add(sSerialPort)
			cmbCom2.Items.Add(sSerialPort)
			cmbCom3.Items.Add(sSerialPort)
			cmbCommBT.Items.Add(sSerialPort)
		Next

		' A list is given a selection only when a port exists. With no ports, SelectedIndex stays
		' -1 and the serial objects below receive Nothing as their port.
		If cmbComm1.Items.Count > 0 Then cmbComm1.SelectedIndex = 0
		If cmbCom2.Items.Count > 0 Then cmbCom2.SelectedIndex = 0
		If cmbCom3.Items.Count > 0 Then cmbCom3.SelectedIndex = 0
		If cmbCommBT.Items.Count > 0 Then cmbCommBT.SelectedIndex = 0

		' All four baud lists share the entries of arBaud, so one index means the same rate in
		' each of them.
		For i = 0 To arBaud.Length - 1
			cmbBaud.Items.Add(arBaud(i))
			cmbBaud2.Items.Add(arBaud(i))
			cmbBaud3.Items.Add(arBaud(i))
			cmbBaudFlash.Items.Add(arBaud(i))
		Next
		' Scans arBaud by text: the entry equal to "115200" becomes the default for cmbBaud and
		' cmbBaudFlash, and "38400" the default for cmbBaud2 and cmbBaud3. If an entry is missing,
		' its lists stay unselected and SelectedItem is Nothing.
		For z = 0 To arBaud.Length - 1
			If arBaud(z) = "115200" Then
				cmbBaud.SelectedIndex = z
				cmbBaudFlash.SelectedIndex = z
			End If
			If arBaud(z) = "38400" Then
				cmbBaud2.SelectedIndex = z
				cmbBaud3.SelectedIndex = z
			End If
		Next

		' Both channel lists get the same registered entries. Setting SelectedIndex to 0 below
		' requires arFreqRegistered to hold at least one entry.
		For i = 0 To arFreqRegistered.Length - 1
			cmbCHadj.Items.Add(arFreqRegistered(i))
			cmbCHtest.Items.Add(arFreqRegistered(i))
		Next
		cmbCHadj.SelectedIndex = 0
		cmbCHtest.SelectedIndex = 0
		' Takes up to ten characters starting at the eighth of the selected entry, parses them
		' with Val and multiplies by one million. If those characters read "145.50", Val gives
		' 145.5 and the result is 145500000; Val stops at the first character it cannot parse and
		' returns 0 when none is numeric.
		dblFreqAdj = Val(Mid(cmbCHadj.Text, 8, 10)) * 1000000
		dblFreqTest = Val(Mid(cmbCHtest.Text, 8, 10)) * 1000000

		' Defaults for the echo and line-ending options, set before they are copied into
		' _serialIo.
		chkEcho.Checked = True
		chkNoCr.Checked = False
		chkCrLf.Checked = False
		chkTailOnly.Checked = False
		chkSkipFont.Checked = True
		chkEMS87.Checked = True

		' The main link takes its port, rate and line options from the controls just set up. These
		' values are copied now, before LoadSettingsFromIni runs, so this method passes none of
		' that routine's later changes to the controls on to _serialIo.
		_serialIo.COMM = cmbComm1.SelectedItem
		_serialIo.BAUD_RATE = cmbBaud.SelectedItem
		_serialIo.ECHO = chkEcho.Checked
		_serialIo.CRLF = chkCrLf.Checked
		_serialIo.TAIL_ONLY = chkTailOnly.Checked
		_serialIo.NO_CR = chkNoCr.Checked

		' sio2 and sio3 take their port and rate from their own lists but use fixed options: no
		' echo, CR LF endings and tail-only mode.
		sio2.COMM = cmbCom2.SelectedItem
		sio2.BAUD_RATE = cmbBaud2.SelectedItem
		sio2.ECHO = False
		sio2.CRLF = True
		sio2.TAIL_ONLY = True
		sio2.NO_CR = False
		sio3.COMM = cmbCom3.SelectedItem
		sio3.BAUD_RATE = cmbBaud3.SelectedItem
		sio3.ECHO = False
		sio3.CRLF = True
		sio3.TAIL_ONLY = True
		sio3.NO_CR = False
		' sio4 uses the Bluetooth port list with a fixed rate of 38400, independent of any baud
		' list, and keeps echo on.
		sio4.COMM = cmbCommBT.SelectedItem
		sio4.BAUD_RATE = 38400
		sio4.ECHO = True
		sio4.CRLF = True
		sio4.TAIL_ONLY = True
		sio4.NO_CR = False

		' Runs after the lists are filled and defaults chosen, so any selections it makes replace
		' the defaults chosen above.
		LoadSettingsFromIni()

		' cmbDSP is given a first selection only if it holds items at this point.
		If cmbDSP.Items.Count > 0 Then cmbDSP.SelectedIndex = 0

		rdoAuto.Checked = True

		' Each caption spans three lines, joined with Environment.NewLine.
		btnSave.Text = "File Save" & Environment.NewLine & "(Utility's ALL" & Environment.NewLine & "Test item)"
		btnSaveCheckedItem.Text = "Write to RADIO" & Environment.NewLine & "(Checked Test" & Environment.NewLine & "item only)"
		btnReadSave.Text = "File Save" & Environment.NewLine & "(Radio's ALL" & Environment.NewLine & "Test item)"

		PutControlS70()

		' OpenR8C runs only when txtMOTx1 is non-empty at this point, which comes after the
		' settings load and PutControlS70.
		If txtMOTx1.Text <> "" Then OpenR8C(txtMOTx1.Text)

		' Format(i, "00") pads to two digits, giving CH01 to CH30.
		For i = 1 To 30
			cmbBTchan.Items.Add("CH" & Format(i, "00"))
		Next
		cmbBTchan.SelectedIndex = 0
		For i = 1 To 7
			cmbBTvox.Items.Add(i)
		Next
		' Index 3 selects the fourth entry, the value 4.
		cmbBTvox.SelectedIndex = 3

		' TabPageFirmware is made the selected tab before the other listed pages are removed.
		TabControl1.SelectedTab = TabPageFirmware
		TabControl1.TabPages.Remove(TabPageBluetooth)
		TabControl1.TabPages.Remove(TabPageCommand)
		TabControl1.TabPages.Remove(TabPageAdjTest)
		TabControl1.TabPages.Remove(TabPageForOre)
		TabControl1.TabPages.Remove(TabPageDataTest)
		TabControl1.TabPages.Remove(TabPageSound)
		TabControl1.TabPages.Remove(TabPageNote)
		TabControl1.TabPages.Remove(TabPageIO)
		TabControl1.TabPages.Remove(TabPageSense)
		TabControl1.TabPages.Remove(TabPageX100adjust)

		'設定系
		grpCommSettings.Visible = False
		' With the tab control and settings group hidden, the update controls are moved onto the
		' form itself. Adding a control to Me.Controls takes it out of its previous container, so
		' it stays visible and is positioned in form coordinates.
		TabControl1.Visible = False
		Me.Controls.Add(btnCPUandDSPupdate)
		Me.Controls.Add(cmbComm1)
		Me.Controls.Add(pbar)
		Me.Controls.Add(txtDSP)
		Me.Controls.Add(lblUpdateProgress)
		cmbComm1.Left = 17 : cmbComm1.Top = 20
		btnCPUandDSPupdate.Left = 17 : btnCPUandDSPupdate.Top = 50
		pbar.Visible = False : txtDSP.Visible = False
		pbar.Left = 100 : pbar.Top = 55 : pbar.Width = 295
		txtDSP.Left = 100 : txtDSP.Top = 90
		lblUpdateProgress.Left = 100 : lblUpdateProgress.Top = 90 : lblUpdateProgress.Text = "" : lblUpdateProgress.Visible = True
		' The form is shrunk to fit only this compact update layout.
		Me.Width = 470 : Me.Height = 180

		' The model and version boxes are moved onto the form too; txtMOTver's text is read again
		' when the title is built at the end.
		Me.Controls.Add(txtMOTmodel)
		Me.Controls.Add(txtMOTver)
		txtMOTmodel.Left = 17 : txtMOTmodel.Top = 150
		txtMOTver.Left = 130 : txtMOTver.Top = 150

		CvcButton.Visible = False

		chkDoOScheck.Visible = False

		' Only certain machine names unlock extra controls. One name shows the extra buttons and
		' the OS check box, and two others highlight command slots 15 to 30 and show CvcButton.
		If Environment.MachineName = "PD351" Then
			txtComment_TextChanged(sender, e)
			btnPlus4.Visible = True
			btnERW7.Visible = True
			btn232C.Visible = True
			btnMotArrange.Visible = True
			chkDoOScheck.Visible = True
		ElseIf Environment.MachineName = "PD488" OrElse Environment.MachineName = "PD715" Then
			For i = 15 To 30
				txtCommand(i).BackColor = HScolor
				btnCommand(i).BackColor = HScolor
			Next
			CvcButton.Visible = True
			CvcButton.BackColor = HScolor
		End If

		' Command slots 27 to 30 are highlighted on every machine, overlapping the wider range
		' used for the two named machines.
		For i = 27 To 30
			txtCommand(i).BackColor = HScolor
			btnCommand(i).BackColor = HScolor
		Next

		' These controls all receive the same HScolor as the highlighted command slots.
		btnHSpairingMode.BackColor = HScolor
		lblHScommPort.BackColor = HScolor
		btnHSbtClear.BackColor = HScolor
		btnBTserialSave.BackColor = HScolor
		chkEMS87.BackColor = HScolor
		btnEME80.BackColor = HScolor
		btnEME80W.BackColor = HScolor
		btnEMS87B.BackColor = HScolor
		btnEMS87BNC.BackColor = HScolor
		btnEMS87W.BackColor = HScolor
		btnEMS87WNC.BackColor = HScolor
		btnEME83W.BackColor = HScolor
		btnEMS938W.BackColor = HScolor

		btnWritePsrFile0.BackColor = HScolor
		btnWritePsrFile1.BackColor = HScolor
		btnVerifyPsrFile0.BackColor = HScolor
		btnVerifyPsrFile1.BackColor = HScolor
		btnRestart.BackColor = HScolor
		txtPsrFile0.BackColor = HScolor
		txtPsrFile1.BackColor = HScolor
		btnBTserialSaveFile.BackColor = HScolor
		txtBTserialSaveFile.BackColor = HScolor
		txtBTserial.BackColor = HScolor
		btnOpenPsrFile0.BackColor = HScolor
		btnOpenPsrFile1.BackColor = HScolor
		btnReadHFname.BackColor = HScolor
		btnWriteHFname.BackColor = HScolor

		' The memo shows both saved-item heading strings, each under its own title line and
		' separated by a blank line.
		txtMemo.Text = "検査結果保存時の項目(2021/4/27現在)" & vbCrLf & strFactTestSaveItemHeading & vbCrLf & vbCrLf & "X100の検査結果保存時の項目(2023/2/2現在)" & vbCrLf & strFactTestSaveItemHeadingX100

		' When no bank radio is checked, the loop runs to completion and i ends one past the last
		' index, equal to Length, so bank 0 is checked as the default.
		For i = 0 To rdoCmdBank.Length - 1
			If rdoCmdBank(i).Checked = True Then Exit For
		Next
		If i = rdoCmdBank.Length Then rdoCmdBank(0).Checked = True
		' Cleared only after the default bank is set.
		intDisableCmdBankChange = 0

		LabelX100progress.Text = ""
		' The X100 check boxes are set first, and then btnCheckX100test_Click is called directly
		' with this method's sender and arguments so that it acts on those states.
		chkX100adjAndTest.Checked = True
		chkX100wfmSense.Checked = False
		btnCheckX100test_Click(sender, e)

		lblTestElapsedTime.Text = ""
		lblUpdateTime.Text = ""

		' btnHSbtClear was given HScolor above; this later assignment replaces it with yellow.
		btnReadHFnameDSP48.BackColor = System.Drawing.Color.Yellow
		btnHSbtClear.BackColor = System.Drawing.Color.Yellow

		'埋め込み済DSPバイナリファイル名取得(ver.1.01以降)
		Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
		' Finds the first resource whose name contains DigRxx followed by any three characters and
		' .bin. The Replace keeps only that nine-character part, so a resource named
		' X.DigRxxABC.bin gives DigRxxABC. If none matches, strEmbeddedDSP, binDSP and bootImage
		' are left as they were.
		Dim resourceNames() As String = asm.GetManifestResourceNames()
		For z = 0 To resourceNames.Length - 1
			If System.Text.RegularExpressions.Regex.IsMatch(resourceNames(z), "DigRxx...\.bin") Then
				strEmbeddedDSP = System.Text.RegularExpressions.Regex.Replace(resourceNames(z), "(^.*)(DigRxx...)(\.bin)", "$2")
				' The DSP image and its boot image are read from the embedded resources.
				Dim ms As New System.IO.MemoryStream : asm.GetManifestResourceStream(resourceNames(z)).CopyTo(ms) : binDSP = ms.ToArray()
				' The boot image is read from a fixed resource name only once a DSP image has been
				' found, and Exit For stops at the first match.
				ms = New System.IO.MemoryStream : asm.GetManifestResourceStream("RX113_Flash_win7.DspBoot.bin").CopyTo(ms) : bootImage = ms.ToArray()
				Exit For
			End If
		Next

		'ver.1.01する場合↓

		cpu.InitROM()

		' Runs after cpu.InitROM. arMOT entries are fed in order, and the loop stops at the first
		' one for which SetMotData returns 1, leaving the rest unread.
		For i = 0 To arMOT.Length - 1
			If cpu.SetMotData(arMOT(i)) = 1 Then Exit For
		Next

		' ExpandMotInformation works on the cpu state built just above, so it must follow the
		' SetMotData loop.
		ExpandMotInformation(cpu)

		' The title takes txtMOTver's text from its fifth character on. From the DSP name it takes
		' character 7, a dot, then characters 8 and 9, so an embedded name DigRxx123 is shown as
		' 1.23.
		Me.Text = "DJ-X100 Ver. 1.01 (CPU " & Mid(txtMOTver.Text, 5) & " と DSP " & Mid(strEmbeddedDSP, 7, 1) & "." & Mid(strEmbeddedDSP, 8, 2) & ")"

		'ver.1.01する場合↑

	End Sub

End Class
