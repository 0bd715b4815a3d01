' Arranges the factory adjustment and test panels of the form for the model chosen by the rdoModel
' radio buttons. The single method first calls SetAllFactoryControlTrue, then hides the check
' boxes, text boxes and labels the chosen model does not use, relabels a few check boxes, and
' finally sets Left and Top for each control. Rows come from two shared arrays of Top values
' spaced 22 pixels apart. The adjustment column counts its rows, so conditional rows push later
' ones down, while the test columns use fixed row indices. Check boxes sit on the row value, text
' boxes 2 pixels above it and labels 2 pixels below it.
Imports System.Math
Imports System.IO.Ports
Imports System.Drawing.Printing

Imports Keysight.Visa
Imports System.Threading.Timer
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Row Top values from 20 to 460 in 22-pixel steps, indexed by row. Its 21 entries limit the
    ''' adjustment column to 21 rows. DPX1, DPX2 and STJRT already use all 21, so adding another row
    ''' for them would throw IndexOutOfRangeException. The left test column uses indices 0 to 14.
    ''' </summary>
    Dim arNarrowPosition() As Integer = {20, 42, 64, 86, 108, 130, 152, 174, 196, 218, 240, 262, 284, 306, 328, 350, 372, 394, 416, 438, 460}
    ''' <summary>
    ''' Holds the same first 13 values as arNarrowPosition, so row n of the right test column lines
    ''' up with row n of the left column. Index 12 (Top 284) is the last row.
    ''' </summary>
    Dim arTestPosition() As Integer = {20, 42, 64, 86, 108, 130, 152, 174, 196, 218, 240, 262, 284}

    ''' <summary>
    ''' Reads the Checked state of the rdoModel radio buttons at the time of the call, so the layout
    ''' matches only the model checked then. The order is reset, hide, relabel, then position. For
    ''' STJR and GSCR it stops after hiding, so no positioning runs for those two models.
    ''' </summary>
    Private Sub PutControlS70()
        ' The Visible = False lines below run after this call, so for each model they override
        ' whatever this call set.
        SetAllFactoryControlTrue() '工場調整
        ' STJR and GSCR share one branch that only hides controls and moves txtTestCurrent
        ' sideways. Every other control keeps the position it had before this call.
        If rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True Then
            chkAdjFreq2.Visible = False
            chkAdjPowH.Visible = False
            chkAdjPowM.Visible = False
            chkAdjPowL.Visible = False
            chkAdjDev2.Visible = False
            chkAdjDev.Visible = False
            chkAdjSens.Visible = False
            chkAdjAGCstart.Visible = False
            chkAdjAGCstop.Visible = False

            chkAdjCS.Visible = False
            chkAdjCSopp.Visible = False
            chkAdjVox.Visible = False
            chkAdjBERbt.Visible = False
            chkTestFskErrorBT.Visible = False

            lblPlus3BT.Visible = False
            lblPlus1BT.Visible = False
            lblMinus1BT.Visible = False
            lblMinus3BT.Visible = False
            txtTestFskErrorBT.Visible = False
            txtPlus3BT.Visible = False
            txtPlus1BT.Visible = False
            txtMinus1BT.Visible = False
            txtMinus3BT.Visible = False
            chkTestDevBT.Visible = False
            txtTestDevBT.Visible = False
            chkAdjDevBT.Visible = False
            txtAdjDevBT.Visible = False


            txtAdjFreq2.Visible = False
            txtAdjPowH.Visible = False
            txtAdjPowM.Visible = False
            txtAdjPowL.Visible = False
            txtAdjDev2.Visible = False
            txtAdjDev.Visible = False
            txtAdjSens.Visible = False
            txtAdjAGCstart.Visible = False
            txtAdjAGCstop.Visible = False

            txtAdjCS.Visible = False
            txtAdjCSopp.Visible = False
            txtAdjVox.Visible = False
            txtAdjBERbt.Visible = False
            chkTestTemp.Visible = False

            chkTestPowH.Visible = False
            chkTestPowM.Visible = False
            chkTestPowL.Visible = False
            chkTestDev2.Visible = False
            chkTestDev.Visible = False
            chkTestCS.Visible = False
            chkTestAgc.Visible = False
            chkTest1KHZ.Visible = False
            chkTestBERbt.Visible = False
            chkTestBER26V.Visible = False         ' 2017/11/22
            txtTestTemp.Visible = False
            txtTestPowH.Visible = False
            txtTestPowM.Visible = False
            txtTestPowL.Visible = False
            txtTestDev2.Visible = False
            txtTestDev.Visible = False
            txtTestCS.Visible = False
            txtTestAgc.Visible = False
            txtTest1KHZ.Visible = False
            txtTestBERbt.Visible = False
            txtTestBER26V.Visible = False ' 2017/11/22

            chkTestObw.Visible = False
            chkTestAcprH.Visible = False
            chkTestAcprM.Visible = False
            chkTestAcprL.Visible = False
            chkTestHarmH.Visible = False
            chkTestHarmM.Visible = False
            chkTestHarmL.Visible = False
            chkTestFskError.Visible = False
            lblPlus3.Visible = False
            lblPlus1.Visible = False
            lblMinus1.Visible = False
            lblMinus3.Visible = False

            chkTestFreq2.Visible = False
            txtTestObw.Visible = False
            txtTestAcprH.Visible = False
            txtTestAcprM.Visible = False
            txtTestAcprL.Visible = False
            txtTestHarmH.Visible = False
            txtTestHarmM.Visible = False
            txtTestHarmL.Visible = False
            txtTestFskError.Visible = False
            txtPlus3.Visible = False
            txtPlus1.Visible = False
            txtMinus1.Visible = False
            txtMinus3.Visible = False

            txtTestFreq2.Visible = False

            ' Gives the current text box the same x (85) that the other branch sets. Its Top is
            ' left unchanged here.
            txtTestCurrent.Left = 85 + 0
            btnTestCS.Visible = False

            btnTestHowling.Visible = False
        Else
            ' DPX1 and DPX2 hide the same groups with one difference: DPX1 also hides the BERbt
            ' adjust and test pairs. DPX2 keeps them and later moves the test pair into the Smt2
            ' row.
            If rdoModelDPX1.Checked = True Then
                chkAdjSmt1.Visible = False
                chkAdjSmt3.Visible = False
                chkAdjSmt21.Visible = False
                chkAdjSmt212.Visible = False
                txtAdjSmt1.Visible = False
                txtAdjSmt3.Visible = False
                txtAdjSmt21.Visible = False
                txtAdjSmt212.Visible = False
                chkTestSmt.Visible = False
                chkTestSmt2.Visible = False
                txtTestSmt.Visible = False
                txtTestSmt2.Visible = False

                chkAdjAGCstart.Visible = False
                txtAdjAGCstart.Visible = False
                chkAdjAGCstop.Visible = False
                txtAdjAGCstop.Visible = False

                chkAdjBERbt.Visible = False
                txtAdjBERbt.Visible = False
                chkTestBERbt.Visible = False
                txtTestBERbt.Visible = False

                chkTestFskErrorBT.Visible = False
                lblPlus3BT.Visible = False
                lblPlus1BT.Visible = False
                lblMinus1BT.Visible = False
                lblMinus3BT.Visible = False
                txtTestFskErrorBT.Visible = False
                txtPlus3BT.Visible = False
                txtPlus1BT.Visible = False
                txtMinus1BT.Visible = False
                txtMinus3BT.Visible = False

                chkTestDevBT.Visible = False
                txtTestDevBT.Visible = False
                chkAdjDevBT.Visible = False
                txtAdjDevBT.Visible = False

            ElseIf rdoModelDPX2.Checked = True Then
                ' Matches the DPX1 list except for the BERbt pairs, which stay visible for DPX2.
                chkAdjSmt1.Visible = False
                chkAdjSmt3.Visible = False
                chkAdjSmt21.Visible = False
                chkAdjSmt212.Visible = False
                txtAdjSmt1.Visible = False
                txtAdjSmt3.Visible = False
                txtAdjSmt21.Visible = False
                txtAdjSmt212.Visible = False
                chkTestSmt.Visible = False
                chkTestSmt2.Visible = False
                txtTestSmt.Visible = False
                txtTestSmt2.Visible = False

                chkAdjAGCstart.Visible = False
                txtAdjAGCstart.Visible = False
                chkAdjAGCstop.Visible = False
                txtAdjAGCstop.Visible = False

                chkTestFskErrorBT.Visible = False
                lblPlus3BT.Visible = False
                lblPlus1BT.Visible = False
                lblMinus1BT.Visible = False
                lblMinus3BT.Visible = False
                txtTestFskErrorBT.Visible = False
                txtPlus3BT.Visible = False
                txtPlus1BT.Visible = False
                txtMinus1BT.Visible = False
                txtMinus3BT.Visible = False

                chkTestDevBT.Visible = False
                txtTestDevBT.Visible = False
                chkAdjDevBT.Visible = False
                txtAdjDevBT.Visible = False

            Else
                ' Every model other than DPX1 and DPX2 loses the Vox pair. This matches the later
                ' layout, which reserves a Vox row only for the two DPX models.
                chkAdjVox.Visible = False
                txtAdjVox.Visible = False

                ' S71 hides nothing more, so it keeps the 1KHZ, BERbt, BT FSK-error and DevBT
                ' controls visible.
                If rdoModelS71.Checked = True Then
                Else
                    ' STJRT keeps the BT FSK-error and deviation groups, which are relabeled CSR
                    ' below. It drops the 1KHZ test and the howling button.
                    If rdoModelSTJRT.Checked = True Then
                        chkTest1KHZ.Visible = False
                        txtTest1KHZ.Visible = False
                        btnTestHowling.Visible = False

                    ElseIf rdoModelGSCRT.Checked = True Then
                        ' GSCRT hides everything STJRT hides, plus both BT groups.
                        chkTest1KHZ.Visible = False
                        txtTest1KHZ.Visible = False
                        btnTestHowling.Visible = False

                        chkTestFskErrorBT.Visible = False
                        lblPlus3BT.Visible = False
                        lblPlus1BT.Visible = False
                        lblMinus1BT.Visible = False
                        lblMinus3BT.Visible = False
                        txtTestFskErrorBT.Visible = False
                        txtPlus3BT.Visible = False
                        txtPlus1BT.Visible = False
                        txtMinus1BT.Visible = False
                        txtMinus3BT.Visible = False

                        chkTestDevBT.Visible = False
                        txtTestDevBT.Visible = False
                        chkAdjDevBT.Visible = False
                        txtAdjDevBT.Visible = False
                    Else
                        ' Reached by any other model in this branch, such as BU70D. It hides the
                        ' BT groups but keeps 1KHZ and the howling button.
                        chkTestFskErrorBT.Visible = False
                        lblPlus3BT.Visible = False
                        lblPlus1BT.Visible = False
                        lblMinus1BT.Visible = False
                        lblMinus3BT.Visible = False
                        txtTestFskErrorBT.Visible = False
                        txtPlus3BT.Visible = False
                        txtPlus1BT.Visible = False
                        txtMinus1BT.Visible = False
                        txtMinus3BT.Visible = False
                        chkTestDevBT.Visible = False
                        txtTestDevBT.Visible = False

                        chkAdjDevBT.Visible = False
                        txtAdjDevBT.Visible = False

                    End If
                    ' Runs for every model in this branch except S71, so among the non-DPX models
                    ' only S71 keeps the BERbt pairs.
                    chkAdjBERbt.Visible = False
                    txtAdjBERbt.Visible = False
                    chkTestBERbt.Visible = False
                    txtTestBERbt.Visible = False
                End If

            End If

            ' The same five-model list also gates the extra first row in both adjustment passes
            ' below. All three lists must stay identical, or check boxes and text boxes land on
            ' different rows.
            If rdoModelDPX1.Checked = True _
                Or rdoModelDPX2.Checked = True _
                Or rdoModelBU70D.Checked = True _
                Or rdoModelSTJRT.Checked = True _
                Or rdoModelGSCRT.Checked = True Then

                chkAdjFreq2.Text = "Freq RX"
                chkTestFreq2.Text = "Freq RX"
            Else
                chkAdjFreq2.Visible = False
                txtAdjFreq2.Visible = False
                chkTestFreq2.Visible = False
                txtTestFreq2.Visible = False
            End If
            ' The Text is set whether or not the control is visible. For models that hide these
            ' controls, the new label is simply never seen.
            If rdoModelSTJRT.Checked = True Then
                chkAdjDevBT.Text = "DEV CSR"
                chkTestDevBT.Text = "DEV CSR"

                chkTestFskErrorBT.Text = "FSKErr CSR"

            Else
                chkAdjDevBT.Text = "DEV BT"
                chkTestDevBT.Text = "DEV BT"

                chkTestFskErrorBT.Text = "FSKErr BT"
            End If

            ' Hidden for every model that reaches this branch. The same holds for the Sens and
            ' Dev2 pairs below.
            chkTestBER26V.Visible = False ' 2017/11/22
            txtTestBER26V.Visible = False ' 2017/11/22

            chkAdjSens.Visible = False
            txtAdjSens.Visible = False
            chkAdjDev2.Visible = False
            txtAdjDev2.Visible = False

            chkTestDev2.Visible = False
            txtTestDev2.Visible = False

            ' Adjustment check-box pass: each control takes the next row and the counter only
            ' moves forward. A control's row therefore depends on how many conditional rows come
            ' before it. For S71 (no Freq2, no Vox), Freq gets row 0 (Top 20), BERbt row 18 (Top
            ' 416) and DevBT row 19 (Top 438).
            Dim intNarrowCount As Integer = 0
            If rdoModelDPX1.Checked = True _
                Or rdoModelDPX2.Checked = True _
                Or rdoModelBU70D.Checked = True _
                Or rdoModelSTJRT.Checked = True _
                Or rdoModelGSCRT.Checked = True Then

                ' Check boxes use x = 13. Their text boxes go at x = 95 in the second pass.
                chkAdjFreq2.Left = 13
                chkAdjFreq2.Top = arNarrowPosition(intNarrowCount)
                intNarrowCount += 1
            End If

            chkAdjFreq.Left = 13
            chkAdjFreq.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjPowH.Left = 13
            chkAdjPowH.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjPowM.Left = 13
            chkAdjPowM.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjPowL.Left = 13
            chkAdjPowL.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1


            chkAdjDev.Left = 13
            chkAdjDev.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            ' The AGC rows are taken even for DPX1 and DPX2, where these controls are hidden. A
            ' hidden control therefore leaves an empty row instead of closing up the list.
            chkAdjAGCstart.Left = 13
            chkAdjAGCstart.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjAGCstop.Left = 13
            chkAdjAGCstop.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjSql1.Left = 13
            chkAdjSql1.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjSql9.Left = 13
            chkAdjSql9.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjCS.Left = 13
            chkAdjCS.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjCSopp.Left = 13
            chkAdjCSopp.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            ' The four Smt rows are likewise reserved for the DPX models that hide them.
            chkAdjSmt1.Left = 13
            chkAdjSmt1.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjSmt3.Left = 13
            chkAdjSmt3.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjSmt21.Left = 13
            chkAdjSmt21.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjSmt212.Left = 13
            chkAdjSmt212.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjBatt1.Left = 13
            chkAdjBatt1.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjBatt2.Left = 13
            chkAdjBatt2.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            chkAdjBER.Left = 13
            chkAdjBER.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1

            ' A Vox row exists only for the two models that keep Vox visible.
            If rdoModelDPX1.Checked = True _
                Or rdoModelDPX2.Checked = True Then

                chkAdjVox.Left = 13
                chkAdjVox.Top = arNarrowPosition(intNarrowCount)
                intNarrowCount += 1
            End If

            ' Unconditional row. Tracing DPX1 gives Freq2 0, Freq 1 … BER 18, Vox 19 and BERbt 20
            ' (Top 460), which is the last entry of the array.
            chkAdjBERbt.Left = 13
            chkAdjBERbt.Top = arNarrowPosition(intNarrowCount)
            intNarrowCount += 1


            ' S71 and STJRT get a DevBT row. For STJRT the trace gives Freq2 0 … BER 18, BERbt 19
            ' and DevBT 20 (Top 460), even though its BERbt pair is hidden.
            If rdoModelS71.Checked = True _
                Or rdoModelSTJRT.Checked = True Then

                chkAdjDevBT.Left = 13
                chkAdjDevBT.Top = arNarrowPosition(intNarrowCount)
                intNarrowCount += 1
            End If

            ' Text-box pass: the counter restarts and the conditions and order repeat the
            ' check-box pass exactly, so each box lands on its check box's row. The -2 lifts the
            ' box 2 pixels; with Freq2 present, txtAdjFreq2 gets Top 18 against 20 for its check
            ' box.
            intNarrowCount = 0
            If rdoModelDPX1.Checked = True _
                Or rdoModelDPX2.Checked = True _
                Or rdoModelBU70D.Checked = True _
                Or rdoModelSTJRT.Checked = True _
                Or rdoModelGSCRT.Checked = True Then

                txtAdjFreq2.Left = 95
                txtAdjFreq2.Top = arNarrowPosition(intNarrowCount) - 2
                intNarrowCount += 1
            End If

            txtAdjFreq.Left = 95
            txtAdjFreq.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjPowH.Left = 95
            txtAdjPowH.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjPowM.Left = 95
            txtAdjPowM.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjPowL.Left = 95
            txtAdjPowL.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjDev.Left = 95
            txtAdjDev.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjAGCstart.Left = 95
            txtAdjAGCstart.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjAGCstop.Left = 95
            txtAdjAGCstop.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjSql1.Left = 95
            txtAdjSql1.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjSql9.Left = 95
            txtAdjSql9.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjCS.Left = 95
            txtAdjCS.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjCSopp.Left = 95
            txtAdjCSopp.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjSmt1.Left = 95
            txtAdjSmt1.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjSmt3.Left = 95
            txtAdjSmt3.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjSmt21.Left = 95
            txtAdjSmt21.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjSmt212.Left = 95
            txtAdjSmt212.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjBatt1.Left = 95
            txtAdjBatt1.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjBatt2.Left = 95
            txtAdjBatt2.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            txtAdjBER.Left = 95
            txtAdjBER.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1
            ' Must mirror the Vox condition of the check-box pass.
            If rdoModelDPX1.Checked = True _
                Or rdoModelDPX2.Checked = True Then
                txtAdjVox.Left = 95
                txtAdjVox.Top = arNarrowPosition(intNarrowCount) - 2
                intNarrowCount += 1
            End If

            txtAdjBERbt.Left = 95
            txtAdjBERbt.Top = arNarrowPosition(intNarrowCount) - 2
            intNarrowCount += 1

            ' Mirrors the DevBT condition of the check-box pass. The counter is not read after
            ' this.
            If rdoModelS71.Checked = True _
                Or rdoModelSTJRT.Checked = True Then
                txtAdjDevBT.Left = 95
                txtAdjDevBT.Top = arNarrowPosition(intNarrowCount) - 2
                intNarrowCount += 1
            End If

            ' Left test column: fixed indices 0 to 14 into arNarrowPosition rather than a counter.
            ' Hidden tests, such as Smt for the DPX models, keep their rows and leave gaps. For
            ' example, chkTestSmt sits at row 7 (Top 174).
            chkTestTemp.Left = 13
            chkTestTemp.Top = arNarrowPosition(0)

            chkTestFreq.Left = 13
            chkTestFreq.Top = arNarrowPosition(1)

            chkTestPowH.Left = 13
            chkTestPowH.Top = arNarrowPosition(2)

            chkTestPowM.Left = 13
            chkTestPowM.Top = arNarrowPosition(3)

            chkTestPowL.Left = 13
            chkTestPowL.Top = arNarrowPosition(4)

            chkTestDev.Left = 13
            chkTestDev.Top = arNarrowPosition(5)

            chkTestSql.Left = 13
            chkTestSql.Top = arNarrowPosition(6)

            chkTestSmt.Left = 13
            chkTestSmt.Top = arNarrowPosition(7)

            chkTestSmt2.Left = 13
            chkTestSmt2.Top = arNarrowPosition(8)

            chkTestCS.Left = 13
            chkTestCS.Top = arNarrowPosition(9)

            chkTestBER.Left = 13
            chkTestBER.Top = arNarrowPosition(10)

            chkTestAgc.Left = 13
            chkTestAgc.Top = arNarrowPosition(11)

            chkTest1KHZ.Left = 13
            chkTest1KHZ.Top = arNarrowPosition(12)

            chkTestBatt.Left = 13
            chkTestBatt.Top = arNarrowPosition(13)

            chkTestCurrent.Left = 13
            chkTestCurrent.Top = arNarrowPosition(14)

            ' DPX2 hides the Smt tests, so BERbt takes the Smt2 row (Top 196) in the left column.
            ' Other models put it in the right column at x = 192 on the Current row (Top 328).
            If rdoModelDPX2.Checked = True Then
                chkTestBERbt.Left = 13
                chkTestBERbt.Top = chkTestSmt2.Top
            Else
                chkTestBERbt.Left = 192
                chkTestBERbt.Top = chkTestCurrent.Top
            End If
            ' S71 keeps both BERbt and DevBT visible, so DevBT moves up to the Batt row (Top 306)
            ' to avoid sharing Top 328 with BERbt. STJRT, the other model that shows DevBT, hides
            ' BERbt, so the Current row is free.
            If rdoModelS71.Checked = True Then
                chkTestDevBT.Left = 192
                chkTestDevBT.Top = chkTestBatt.Top
            Else
                chkTestDevBT.Left = 192
                chkTestDevBT.Top = chkTestCurrent.Top
            End If
            If rdoModelSTJRT.Checked = True _
                Or rdoModelGSCRT.Checked Then
                chkTestFreq2.Left = 192
                chkTestFreq2.Top = chkTestBatt.Top
            End If

            txtTestTemp.Left = 79
            txtTestTemp.Top = arNarrowPosition(0) - 2

            txtTestFreq.Left = 79
            txtTestFreq.Top = arNarrowPosition(1) - 2

            txtTestPowH.Left = 79
            txtTestPowH.Top = arNarrowPosition(2) - 2

            txtTestPowM.Left = 79
            txtTestPowM.Top = arNarrowPosition(3) - 2

            txtTestPowL.Left = 79
            txtTestPowL.Top = arNarrowPosition(4) - 2

            txtTestDev.Left = 79
            txtTestDev.Top = arNarrowPosition(5) - 2

            txtTestSql.Left = 79
            txtTestSql.Top = arNarrowPosition(6) - 2

            txtTestSmt.Left = 79
            txtTestSmt.Top = arNarrowPosition(7) - 2
            txtTestSmt2.Left = 79
            txtTestSmt2.Top = arNarrowPosition(8) - 2

            txtTestCS.Left = 79
            txtTestCS.Top = arNarrowPosition(9) - 2

            txtTestBER.Left = 79
            txtTestBER.Top = arNarrowPosition(10) - 2

            txtTestAgc.Left = 79
            txtTestAgc.Top = arNarrowPosition(11) - 2

            txtTest1KHZ.Left = 79
            txtTest1KHZ.Top = arNarrowPosition(12) - 2

            txtTestBatt.Left = 79
            txtTestBatt.Top = arNarrowPosition(13) - 2

            ' The current text box sits 6 pixels further right than the other left-column boxes
            ' (85 instead of 79).
            txtTestCurrent.Left = 85
            txtTestCurrent.Top = arNarrowPosition(14) - 2

            ' Mirrors the check-box choice: under DPX2 the box sits in the left column (x = 85,
            ' Top 194). Otherwise it goes in the right column at x = 275 (Top 326).
            If rdoModelDPX2.Checked = True Then
                txtTestBERbt.Left = 85
                txtTestBERbt.Top = txtTestSmt2.Top
            Else
                txtTestBERbt.Left = 275
                txtTestBERbt.Top = txtTestCurrent.Top
            End If
            If rdoModelS71.Checked = True Then
                txtTestDevBT.Left = 275
                txtTestDevBT.Top = txtTestBatt.Top
            Else
                txtTestDevBT.Left = 275
                txtTestDevBT.Top = txtTestCurrent.Top
            End If

            ' Right test column: check boxes at x = 192 and text boxes at x = 275, on rows 0 to 7
            ' of arTestPosition. Those values equal the left column's, so for example AcprH shares
            ' Top 42 with Freq.
            chkTestObw.Left = 192
            chkTestObw.Top = arTestPosition(0)

            chkTestAcprH.Left = 192
            chkTestAcprH.Top = arTestPosition(1)

            chkTestAcprM.Left = 192
            chkTestAcprM.Top = arTestPosition(2)

            chkTestAcprL.Left = 192
            chkTestAcprL.Top = arTestPosition(3)

            chkTestHarmH.Left = 192
            chkTestHarmH.Top = arTestPosition(4)

            chkTestHarmM.Left = 192
            chkTestHarmM.Top = arTestPosition(5)

            chkTestHarmL.Left = 192
            chkTestHarmL.Top = arTestPosition(6)

            chkTestFskError.Left = 192
            chkTestFskError.Top = arTestPosition(7)

            ' The four labels sit at x = 250, 25 pixels left of txtPlus3…txtMinus3, on rows 8 to
            ' 11 under the FSK-error row. For example, lblPlus3 gets Top 198 and txtPlus3 gets Top
            ' 194.
            lblPlus3.Left = 250
            lblPlus3.Top = arTestPosition(8) + 2

            lblPlus1.Left = 250
            lblPlus1.Top = arTestPosition(9) + 2

            lblMinus1.Left = 250
            lblMinus1.Top = arTestPosition(10) + 2

            lblMinus3.Left = 250
            lblMinus3.Top = arTestPosition(11) + 2


            chkTestFreq2.Left = 192
            ' Final Top for Freq2: STJRT and GSCRT use the Batt row (306), which is past the last
            ' arTestPosition row. Every other model uses row 12 (Top 284).
            chkTestFreq2.Top = If(rdoModelSTJRT.Checked Or rdoModelGSCRT.Checked, chkTestBatt.Top, arTestPosition(12))


            ' The BT FSK-error group forms a third column. Its check box (x = 420) shares row 7
            ' with chkTestFskError. Its labels start one row lower than the non-BT labels (rows 9
            ' to 12) because its summary box takes row 8.
            chkTestFskErrorBT.Left = 192 + 228
            chkTestFskErrorBT.Top = arTestPosition(7)

            lblPlus3BT.Left = 193 + 192
            lblPlus3BT.Top = arTestPosition(9) + 2

            lblPlus1BT.Left = 193 + 192
            lblPlus1BT.Top = arTestPosition(10) + 2

            lblMinus1BT.Left = 193 + 192
            lblMinus1BT.Top = arTestPosition(11) + 2

            lblMinus3BT.Left = 193 + 192
            lblMinus3BT.Top = arTestPosition(12) + 2


            txtTestObw.Left = 275
            txtTestObw.Top = arTestPosition(0) - 2

            txtTestAcprH.Left = 275
            txtTestAcprH.Top = arTestPosition(1) - 2

            txtTestAcprM.Left = 275
            txtTestAcprM.Top = arTestPosition(2) - 2

            txtTestAcprL.Left = 275
            txtTestAcprL.Top = arTestPosition(3) - 2

            txtTestHarmH.Left = 275
            txtTestHarmH.Top = arTestPosition(4) - 2
            txtTestHarmM.Left = 275
            txtTestHarmM.Top = arTestPosition(5) - 2
            txtTestHarmL.Left = 275
            txtTestHarmL.Top = arTestPosition(6) - 2
            txtTestFskError.Left = 275
            txtTestFskError.Top = arTestPosition(7) - 2

            txtPlus3.Left = 275
            txtPlus3.Top = arTestPosition(8) - 2

            txtPlus1.Left = 275
            txtPlus1.Top = arTestPosition(9) - 2

            txtMinus1.Left = 275
            txtMinus1.Top = arTestPosition(10) - 2

            txtMinus3.Left = 275
            txtMinus3.Top = arTestPosition(11) - 2


            If rdoModelSTJRT.Checked = True _
                Or rdoModelGSCRT.Checked Then
                txtTestFreq2.Left = 275
                txtTestFreq2.Top = txtTestBatt.Top
            Else
                txtTestFreq2.Left = 275
                txtTestFreq2.Top = arTestPosition(12) - 2
            End If


            ' The summary box goes at x = 410 on row 8 (Top 194), under its check box. The four
            ' value boxes below it also use x = 410, with labels 25 pixels to the left at 385,
            ' matching the 250/275 spacing of the non-BT group.
            txtTestFskErrorBT.Left = 192 + 218
            txtTestFskErrorBT.Top = arTestPosition(8) - 2

            txtPlus3BT.Left = 193 + 217
            txtPlus3BT.Top = arTestPosition(9) - 2

            txtPlus1BT.Left = 193 + 217
            txtPlus1BT.Top = arTestPosition(10) - 2

            txtMinus1BT.Left = 193 + 217
            txtMinus1BT.Top = arTestPosition(11) - 2

            txtMinus3BT.Left = 193 + 217
            ' Row 12 (Top 282) is shared with txtTestFreq2 for models other than STJRT and GSCRT.
            ' The two boxes stay apart because this one is at x = 410 and that one at 275.
            txtMinus3BT.Top = arTestPosition(12) - 2

        End If
    End Sub

End Class
