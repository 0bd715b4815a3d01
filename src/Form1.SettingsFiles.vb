' Reads and checks the text files the form relies on, and sets up its factory controls.
' LoadSettingsFromIni passes a fixed file name to LoadIniFile. LoadIniFile reads that file as
' Shift-JIS and handles it line by line, matching each "key:value" pair by regular expression and
' writing the value into the form's controls and control arrays. CheckCsvFile compares a
' comma-separated file against strSer and strAdr, shows a message and returns a numeric code for
' the first conflict. LoadPsrFile turns "&hhhh = value" lines into command strings in the shared
' strPSW array and returns how many it stored.
Imports System.IO
Imports System.IO.Ports
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub LoadSettingsFromIni()

        ' The name has no directory, so it is resolved against the process's current working
        ' directory. The Boolean result is discarded, so a missing or unreadable file leaves the
        ' controls as they were.
        LoadIniFile("dj-x100_updater.ini")

    End Sub

    Private Function LoadIniFile(strFileName As String) As Boolean

        Dim strAr() As String
        Dim strArrayCmd As String()
        Dim strArrayX100 As String
        Dim lngI As Integer
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim chk As Integer
        ' The function stays False unless every line is processed. When an exception stops the
        ' loop, settings from the lines before the failing one remain applied.
        LoadIniFile = False

        Try

            strArrayCmd = System.IO.File.ReadAllLines(strFileName, enc)

            For lngI = 0 To strArrayCmd.Length - 1

                ' A limit of 2 splits only at the first colon, so values that contain colons stay
                ' whole. A line with a recognized key but no colon has no strAr(1), so it throws
                ' and ends the whole load.
                strAr = Split(strArrayCmd(lngI), ":", 2)

                ' Matches "cmd" plus one or two digits. For example, "cmd07:ATZ" gives Val("07") =
                ' 7 and sets txtCommand(7). An index past the array's bounds throws and ends the
                ' load.
                If (Regex.IsMatch(strAr(0), "^cmd[0-9]{1,2}$")) Then

                    chk = Val(Regex.Replace(strAr(0), "cmd", ""))
                    txtCommand(chk).Text = strAr(1)

                ElseIf (Regex.IsMatch(strAr(0), "^cmd_bank$")) Then
                    ' The value text is used directly as the index into the radio-button array,
                    ' through implicit conversion to Integer.
                    rdoCmdBank(strAr(1)).Checked = True

                ElseIf (Regex.IsMatch(strAr(0), "^comm$")) Then
                    cmbComm1.SelectedItem = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^comm2$")) Then
                    cmbCom2.SelectedItem = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^comm3$")) Then
                    cmbCom3.SelectedItem = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^commBT$")) Then
                    cmbCommBT.SelectedItem = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^baud$")) Then
                    cmbBaud.SelectedItem = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^baud2$")) Then
                    cmbBaud2.SelectedItem = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^baud3$")) Then
                    cmbBaud3.SelectedItem = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^baudFlash$")) Then
                    cmbBaudFlash.SelectedItem = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^mot113history$")) Then
                    ' History keys append instead of replace. Each matching line adds one item in
                    ' file order, and repeated values are added again.
                    cmbMOT113.Items.Add(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^dspHistory$")) Then
                    cmbDSP.Items.Add(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^mot_compare$")) Then
                    txtMOTforCompare.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^motX1$")) Then
                    txtMOTx1.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^echo$")) Then
                    ' CBool accepts "True"/"False" or numeric text. Any other text throws and
                    ' stops the remaining lines from loading.
                    chkEcho.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^nocr$")) Then
                    chkNoCr.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^crlf$")) Then
                    chkCrLf.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^tailOnly$")) Then
                    chkTailOnly.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^skipFont$")) Then
                    chkSkipFont.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^lastTab$")) Then
                    ' An index outside the existing tabs throws, and that ends the load.
                    TabControl1.SelectedIndex = CInt(strAr(1))

                ElseIf (Regex.IsMatch(strAr(0), "^file1$")) Then
                    txtFile1.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^file2$")) Then
                    txtFile2.Text = strAr(1)

                ElseIf (Regex.IsMatch(strAr(0), "^passBorder$")) Then
                    txtPassBorder.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^Japanese$")) Then
                    ' The string is assigned to a Boolean property through implicit conversion, so
                    ' the accepted text is the same as for the CBool lines.
                    chkJapanese.Checked = strAr(1)

                ElseIf (Regex.IsMatch(strAr(0), "^psrFile0$")) Then
                    txtPsrFile0.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^psrFile1$")) Then
                    txtPsrFile1.Text = strAr(1)

                ElseIf (Regex.IsMatch(strAr(0), "^iostr$")) Then
                    ExpandIOstr(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^autoSave$")) Then
                    chkAutoSave.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^autoSaveX100$")) Then
                    chkAutoSaveX100.Checked = CBool(strAr(1))

                ElseIf (Regex.IsMatch(strAr(0), "^senseMeasureStart[0-9][0-9]$")) Then

                    ' The two digits address a two-dimensional array as tens and units.
                    ' "senseMeasureStart12" gives 12, so 12 \ 10 = 1 and 12 Mod 10 = 2, which
                    ' selects txtSenseMeasureStart(1, 2).
                    chk = Val(Regex.Replace(strAr(0), "senseMeasureStart", ""))
                    txtSenseMeasureStart(chk \ 10, chk Mod 10).Text = strAr(1)

                ElseIf (Regex.IsMatch(strAr(0), "^senseMeasureStop[0-9][0-9]$")) Then

                    chk = Val(Regex.Replace(strAr(0), "senseMeasureStop", ""))
                    txtSenseMeasureStop(chk \ 10, chk Mod 10).Text = strAr(1)

                ElseIf (Regex.IsMatch(strAr(0), "^senseMeasureStep[0-9][0-9]$")) Then

                    chk = Val(Regex.Replace(strAr(0), "senseMeasureStep", ""))
                    txtSenseMeasureStep(chk \ 10, chk Mod 10).Text = strAr(1)

                ElseIf (Regex.IsMatch(strAr(0), "^senseMeasureCheck[0-9][0-9][0-9]$")) Then

                    ' Three digits split as one plus two. "senseMeasureCheck305" gives the first
                    ' index Val("3") = 3 and the second index Val("05") = 5.
                    strArrayX100 = Regex.Replace(strAr(0), "senseMeasureCheck", "")
                    chkSenseMeasure(Val(Mid(strArrayX100, 1, 1)), Val(Mid(strArrayX100, 2, 2))).Checked = CBool(strAr(1))

                ElseIf (Regex.IsMatch(strAr(0), "^senseMeasureCheckW0$")) Then

                    chkSenseW0.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^senseMeasureCheckW1$")) Then

                    chkSenseW1.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^senseMeasureCheckW2$")) Then

                    chkSenseW2.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^senseMeasureCheckW3$")) Then

                    chkSenseW3.Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^senseMeasureCheckW4$")) Then

                    chkSenseW4.Checked = CBool(strAr(1))

                ElseIf (Regex.IsMatch(strAr(0), "^sgOutputLvQPSK$")) Then

                    txtSGlvQPSK.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^sgOutputLvFSK$")) Then

                    txtSGlvFSK.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^sgOutputLvDMR$")) Then

                    txtSGlvDMR.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^sgOutputLvDSTAR$")) Then

                    txtSGlvDSTAR.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^sgOutputLvC4FM$")) Then

                    txtSGlvC4FM.Text = strAr(1)

                ElseIf (Regex.IsMatch(strAr(0), "^vcoVol$")) Then

                    txtVCOvol.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^amVol$")) Then

                    txtAMvol.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^radioVol$")) Then

                    txtRadioVol.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^sinadMin$")) Then

                    txtSINADmin.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^sinadMax$")) Then

                    txtSINADmax.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^snMin$")) Then

                    txtSNmin.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^snMax$")) Then

                    txtSNmax.Text = strAr(1)
                ElseIf (Regex.IsMatch(strAr(0), "^senseRetry$")) Then

                    txtSenseRetry.Text = strAr(1)

                ElseIf (Regex.IsMatch(strAr(0), "^adjSqlCheck[0-9][0-9][0-9]$")) Then
                    strArrayX100 = Regex.Replace(strAr(0), "adjSqlCheck", "")
                    ' Here each of the three digits is its own index. "adjSqlCheck120" selects
                    ' chkAdjX100sql(1, 2, 0).
                    chkAdjX100sql(Val(Mid(strArrayX100, 1, 1)), Val(Mid(strArrayX100, 2, 1)), Val(Mid(strArrayX100, 3, 1))).Checked = CBool(strAr(1))
                ElseIf (Regex.IsMatch(strAr(0), "^adjSmtCheck[0-9][0-9][0-9]$")) Then
                    strArrayX100 = Regex.Replace(strAr(0), "adjSmtCheck", "")
                    chkAdjX100smt(Val(Mid(strArrayX100, 1, 1)), Val(Mid(strArrayX100, 2, 1)), Val(Mid(strArrayX100, 3, 1))).Checked = CBool(strAr(1))
                End If

            Next

            ' This is reached only when every line has been read without an exception.
            LoadIniFile = True

        Catch e As Exception
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 when no row conflicts. 1 means the first line does not match strBTfileHeading or
    ''' the strSer value repeats. 2 means the strAdr value repeats, and 3 means both repeat. 4 means
    ''' an unrecognized row or a read failure, and 5 means a row with fewer than five fields. Every
    ''' nonzero result shows a message box first.
    ''' </summary>
    Private Function CheckCsvFile(strFileName As String, strSer As String, strAdr As String) As Integer

        Dim strAr() As String
        Dim lngI As Integer
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")

        ' An empty file never enters the loop, so it returns 0.
        CheckCsvFile = 0

        Try

            Dim strArray As String() = System.IO.File.ReadAllLines(strFileName, enc)
            For lngI = 0 To strArray.Length - 1
                If (lngI = 0) Then
                    ' The first line must equal strBTfileHeading exactly. Any difference,
                    ' including spacing, returns 1.
                    If (strArray(lngI) <> strBTfileHeading) Then
                        MessageBox.Show("保存失敗(文件確認)" & (lngI + 1) & "行", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        CheckCsvFile = 1
                        Exit Function
                    End If
                Else
                    ' The limit of 5 keeps any commas after the fourth one inside the fifth field.
                    ' So only rows with fewer than five fields fail the length check.
                    strAr = Split(strArray(lngI), ",", 5)
                    If (strAr.Length <> 5) Then
                        MessageBox.Show("保存失敗(文件要素数確認)" & (lngI + 1) & "行目", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        CheckCsvFile = 5
                        Exit Function
                    ElseIf (strAr(0) = "") Then
                    ElseIf (Mid(strAr(0), 1, 9) = "DRARALIN-" OrElse Mid(strAr(0), 1, 3) = "AL-") Then
                        ' The check that both match comes first, so a row that repeats both values
                        ' reports 3 and not 1 or 2. Checking stops at the first conflicting row.
                        If (strAr(2) = strSer AndAlso strAr(3) = strAdr) Then
                            MessageBox.Show("保存失敗(住所 & 序列号 重複)" & (lngI + 1) & "行目", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            CheckCsvFile = 3
                            Exit Function
                        ElseIf (strAr(2) = strSer) Then
                            MessageBox.Show("保存失敗(序列号重複)" & (lngI + 1) & "行目", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            CheckCsvFile = 1
                            Exit Function
                        ElseIf (strAr(3) = strAdr) Then
                            MessageBox.Show("保存失敗(住所重複)" & (lngI + 1) & "行目", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            CheckCsvFile = 2
                            Exit Function
                        End If
                    Else
                        ' A row with a non-empty first field that starts with neither prefix
                        ' counts as a bad file and returns 4.
                        MessageBox.Show("保存失敗(文件確認)" & (lngI + 1) & "行目", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        CheckCsvFile = 4
                        Exit Function
                    End If
                End If
            Next

        Catch
            ' Read failures, such as a missing or locked file, also map to 4. The system error
            ' text is shown.
            CheckCsvFile = 4
            MessageBox.Show(Err.Description, PrmStrError)
        End Try

    End Function

    ''' <summary>
    ''' Returns the number of entries written to strPSW from index 0 upward. When an exception
    ''' occurs, it returns the count stored before the failure, and those entries stay in place.
    ''' </summary>
    Private Function LoadPsrFile(strFileName As String) As Integer

        Dim strAr() As String
        Dim lngI As Integer
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim strNum As String
        Dim lngNum As Integer
        Dim strParse As String
        Dim lngCount As Integer

        Try

            Dim strArray As String() = System.IO.File.ReadAllLines(strFileName, enc)

            ' Clears slots 0 to 100 first, so entries left from an earlier, longer file don't
            ' remain after the new ones.
            For lngI = 0 To 100
                strPSW(lngI) = ""
            Next

            lngCount = 0
            For lngI = 0 To strArray.Length - 1
                ' A line qualifies only if it has '&', exactly four hex digits, and then " = ".
                ' Other lines are skipped and not counted.
                If (Regex.IsMatch(strArray(lngI), "^&[0-9A-Fa-f]{4} = .*$") = False) Then
                    ' Not psr line
                    Continue For
                End If

                strAr = Split(strArray(lngI), " = ", 2)

                ' strAr(0) is "&hhhh". Dropping the '&' leaves the four hex digits, which are
                ' parsed with the "&H" prefix.
                strNum = Mid(strAr(0), 2)

                ' Eliminate 1 byte table offset
                lngNum = Val("&H" & strNum)
                ' Two address ranges of 50 values each map onto one index range. The first maps to
                ' 0–49 and the second to 50–99. For example, &028C becomes 0x28C − 0x28A = 2, and
                ' &2259 becomes 1 + 50 = 51. Addresses outside both ranges are skipped and not
                ' counted.
                If (lngNum >= &H28A) AndAlso (lngNum <= &H2BB) Then
                    lngNum = lngNum - &H28A
                ElseIf (lngNum >= &H2258) AndAlso (lngNum <= &H2289) Then
                    lngNum = lngNum - &H2258 + 50
                Else
                    Continue For
                End If

                ' Pads to two hex digits. So index 2 becomes "02" and 51 becomes "33".
                If (lngNum < 16) Then
                    strNum = "0" & Hex(lngNum)
                Else
                    strNum = Hex(lngNum)
                End If

                ' Removes every space in the value, so "12 34" becomes "1234".
                strAr(1) = Regex.Replace(strAr(1), " ", "")

                strParse = "AL~PSW" & strNum & "," & strAr(1)
                ' Uppercases the whole string, including hex letters in the value. "&028C = 0a 1b"
                ' is stored as "AL~PSW02,0A1B".
                strParse = strParse.ToUpper
                strPSW(lngCount) = strParse

                lngCount = lngCount + 1

            Next

        Catch
            MessageBox.Show(Err.Description, PrmStrError)
        End Try

        LoadPsrFile = lngCount

    End Function

    ''' <summary>
    ''' Makes every adjustment and test control on the factory layout visible. The battery and
    ''' current controls stay visible only when chkTexio is checked.
    ''' </summary>
    Private Sub SetAllFactoryControlTrue()

        chkAdjFreq2.Visible = True
        chkAdjFreq.Visible = True
        chkAdjPowH.Visible = True
        chkAdjPowM.Visible = True
        chkAdjPowL.Visible = True
        chkAdjDev2.Visible = True
        chkAdjDev.Visible = True
        chkAdjSens.Visible = True
        chkAdjAGCstart.Visible = True
        chkAdjAGCstop.Visible = True
        chkAdjSql1.Visible = True
        chkAdjSql9.Visible = True
        chkAdjCS.Visible = True
        chkAdjCSopp.Visible = True
        chkAdjSmt1.Visible = True
        chkAdjSmt3.Visible = True
        chkAdjSmt21.Visible = True
        chkAdjSmt212.Visible = True
        chkAdjBatt1.Visible = True
        chkAdjBatt2.Visible = True
        chkAdjBER.Visible = True
        chkAdjVox.Visible = True
        chkAdjBERbt.Visible = True

        txtAdjFreq2.Visible = True
        txtAdjFreq.Visible = True
        txtAdjPowH.Visible = True
        txtAdjPowM.Visible = True
        txtAdjPowL.Visible = True
        txtAdjDev2.Visible = True
        txtAdjDev.Visible = True
        txtAdjSens.Visible = True
        txtAdjAGCstart.Visible = True
        txtAdjAGCstop.Visible = True
        txtAdjSql1.Visible = True
        txtAdjSql9.Visible = True
        txtAdjCS.Visible = True
        txtAdjCSopp.Visible = True
        txtAdjSmt1.Visible = True
        txtAdjSmt3.Visible = True
        txtAdjSmt21.Visible = True
        txtAdjSmt212.Visible = True
        txtAdjBatt1.Visible = True
        txtAdjBatt2.Visible = True
        txtAdjBER.Visible = True
        txtAdjVox.Visible = True
        txtAdjBERbt.Visible = True

        chkTestTemp.Visible = True
        chkTestFreq.Visible = True
        chkTestPowH.Visible = True
        chkTestPowM.Visible = True
        chkTestPowL.Visible = True
        chkTestDev2.Visible = True
        chkTestDev.Visible = True
        chkTestSql.Visible = True
        chkTestSmt.Visible = True
        chkTestSmt2.Visible = True
        chkTestCS.Visible = True
        chkTestBER.Visible = True
        chkTestAgc.Visible = True
        chkTest1KHZ.Visible = True
        chkTestBatt.Visible = True
        chkTestCurrent.Visible = True
        chkTestBERbt.Visible = True
        chkTestBER26V.Visible = True
        txtTestTemp.Visible = True
        txtTestFreq.Visible = True
        txtTestPowH.Visible = True
        txtTestPowM.Visible = True
        txtTestPowL.Visible = True
        txtTestDev2.Visible = True
        txtTestDev.Visible = True
        txtTestSql.Visible = True
        txtTestSmt.Visible = True
        txtTestSmt2.Visible = True
        txtTestCS.Visible = True
        txtTestBER.Visible = True
        txtTestAgc.Visible = True
        txtTest1KHZ.Visible = True
        txtTestBatt.Visible = True
        txtTestCurrent.Visible = True
        txtTestBERbt.Visible = True
        txtTestBER26V.Visible = True

        chkTestObw.Visible = True
        chkTestAcprH.Visible = True
        chkTestAcprM.Visible = True
        chkTestAcprL.Visible = True
        chkTestHarmH.Visible = True
        chkTestHarmM.Visible = True
        chkTestHarmL.Visible = True
        chkTestFskError.Visible = True

        lblPlus3.Visible = True
        lblPlus1.Visible = True
        lblMinus1.Visible = True
        lblMinus3.Visible = True
        chkTestFreq2.Visible = True

        txtTestObw.Visible = True
        txtTestAcprH.Visible = True
        txtTestAcprM.Visible = True
        txtTestAcprL.Visible = True
        txtTestHarmH.Visible = True
        txtTestHarmM.Visible = True
        txtTestHarmL.Visible = True
        txtTestFskError.Visible = True
        txtPlus3.Visible = True
        txtPlus1.Visible = True
        txtMinus1.Visible = True
        txtMinus3.Visible = True

        txtTestFreq2.Visible = True

        btnTestCS.Visible = True
        btnTestHowling.Visible = True

        ' This has to come after the loop of Visible = True settings above. If it came first,
        ' those settings would show the battery and current controls again whether or not chkTexio
        ' is checked.
        If (chkTexio.Checked = False) Then
            chkAdjBatt2.Visible = False
            txtAdjBatt2.Visible = False

            chkTestBatt.Visible = False
            txtTestBatt.Visible = False
            chkTestCurrent.Visible = False
            txtTestCurrent.Visible = False
        End If

        ' These controls come after the chkTexio check and are always shown. Any control that
        ' should depend on chkTexio must be hidden after this point, not before it.
        chkTestFskErrorBT.Visible = True
        lblPlus3BT.Visible = True
        lblPlus1BT.Visible = True
        lblMinus1BT.Visible = True
        lblMinus3BT.Visible = True
        txtTestFskErrorBT.Visible = True
        txtPlus3BT.Visible = True
        txtPlus1BT.Visible = True
        txtMinus1BT.Visible = True
        txtMinus3BT.Visible = True

        chkTestDevBT.Visible = True
        txtTestDevBT.Visible = True

        chkAdjDevBT.Visible = True
        txtAdjDevBT.Visible = True
    End Sub

End Class
