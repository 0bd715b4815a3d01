' Arranges the factory adjust and test controls for one model layout and gives the form a
' file-open path. PutControlM60 calls SetAllFactoryControlTrue, hides the rows this layout does
' not use, and then stacks check boxes and value boxes into columns. It reads slot heights from
' arNarrowPosition using one running counter per column, and reads fixed heights from
' arTestPosition. Whether rdoModelDC15 is checked decides if the extra Freq2 and Dev2 rows exist.
' SelectOpenFile returns a chosen path or an empty string, and btnOpenMOT_Click passes a chosen
' .mot path to Open113.
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' The Visible = False settings below come after the call to SetAllFactoryControlTrue, so they
    ''' are the values left in place when this method returns. Moving that call below them would
    ''' undo the hiding.
    ''' </summary>
    Private Sub PutControlM60()
        SetAllFactoryControlTrue()
        'AMP
        chkAdjVox.Visible = False : txtAdjVox.Visible = False : chkAdjCSopp.Visible = False : txtAdjCSopp.Visible = False
        chkAdjAGCstart.Visible = False : txtAdjAGCstart.Visible = False : chkAdjAGCstop.Visible = False : txtAdjAGCstop.Visible = False
        chkAdjBatt1.Visible = False : txtAdjBatt1.Visible = False : chkAdjBatt2.Visible = False : txtAdjBatt2.Visible = False
        chkTestAgc.Visible = False : txtTestAgc.Visible = False
        chkAdjBERbt.Visible = False : txtAdjBERbt.Visible = False : chkTestBERbt.Visible = False : txtTestBERbt.Visible = False

        ' The FSK error BT group is hidden control by control: its check box, its four level
        ' labels and its five value boxes.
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
        chkTestDevBT.Visible = False : txtTestDevBT.Visible = False : chkAdjDevBT.Visible = False : txtAdjDevBT.Visible = False
        chkTestBatt.Visible = False : txtTestBatt.Visible = False
        chkTestCurrent.Visible = False : txtTestCurrent.Visible = False


        ''V/UHF
        If rdoModelDC15.Checked Then
            chkAdjFreq2.Text = "Freq 21.25"
            chkTestFreq2.Text = "Freq 21.25"
        Else
            chkAdjFreq2.Visible = False : txtAdjFreq2.Visible = False : chkAdjDev2.Visible = False : txtAdjDev2.Visible = False
            chkTestFreq2.Visible = False : txtTestFreq2.Visible = False : chkTestDev2.Visible = False : txtTestDev2.Visible = False
        End If


        ' cnt1 is the next free index into arNarrowPosition, so each placed row takes the next
        ' slot. A row skipped by the DC15 test shifts every later row up and leaves no gap. With
        ' DC15, chkAdjFreq2 takes slot 0 and chkAdjFreq takes slot 1; without DC15, chkAdjFreq
        ' takes slot 0.
        Dim cnt1 As Integer = 0

        '// verif sheet position
        If rdoModelDC15.Checked Then chkAdjFreq2.Left = 13 : chkAdjFreq2.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjFreq.Left = 13 : chkAdjFreq.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjPowH.Left = 13 : chkAdjPowH.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjPowM.Left = 13 : chkAdjPowM.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjPowL.Left = 13 : chkAdjPowL.Top = arNarrowPosition(cnt1) : cnt1 += 1
        If rdoModelDC15.Checked Then chkAdjDev2.Left = 13 : chkAdjDev2.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjDev.Left = 13 : chkAdjDev.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjSens.Left = 13 : chkAdjSens.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjSql1.Left = 13 : chkAdjSql1.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjSql9.Left = 13 : chkAdjSql9.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjCS.Left = 13 : chkAdjCS.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjSmt1.Left = 13 : chkAdjSmt1.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjSmt3.Left = 13 : chkAdjSmt3.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjSmt21.Left = 13 : chkAdjSmt21.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkAdjSmt212.Left = 13 : chkAdjSmt212.Top = arNarrowPosition(cnt1) : cnt1 += 1 'V49 Add AF 2.12kHz FILTER
        ' The adjust column uses 14 slots, or 16 with DC15, so arNarrowPosition must hold at least
        ' 16 entries to avoid an IndexOutOfRangeException.
        chkAdjBER.Left = 13 : chkAdjBER.Top = arNarrowPosition(cnt1) : cnt1 += 1


        ' The value boxes replay the check-box slot sequence from 0. Their order and DC15
        ' conditions must match the check boxes exactly, or a box lines up beside the wrong label.
        ' The -2 raises each box 2 pixels relative to its check box.
        cnt1 = 0
        If rdoModelDC15.Checked Then txtAdjFreq2.Left = 95 : txtAdjFreq2.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjFreq.Left = 95 : txtAdjFreq.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjPowH.Left = 95 : txtAdjPowH.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjPowM.Left = 95 : txtAdjPowM.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjPowL.Left = 95 : txtAdjPowL.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        If rdoModelDC15.Checked Then txtAdjDev2.Left = 95 : txtAdjDev2.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjDev.Left = 95 : txtAdjDev.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjSens.Left = 95 : txtAdjSens.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjSql1.Left = 95 : txtAdjSql1.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjSql9.Left = 95 : txtAdjSql9.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjCS.Left = 95 : txtAdjCS.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjSmt1.Left = 95 : txtAdjSmt1.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjSmt3.Left = 95 : txtAdjSmt3.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjSmt21.Left = 95 : txtAdjSmt21.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtAdjSmt212.Left = 95 : txtAdjSmt212.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1 'V49 Add AF 2.12kHz FILTER
        txtAdjBER.Left = 95 : txtAdjBER.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1


        ' The test column restarts at slot 0. chkTestTemp always takes slot 0, so a DC15 Freq2 row
        ' lands in slot 1.
        cnt1 = 0
        chkTestTemp.Left = 13 : chkTestTemp.Top = arNarrowPosition(cnt1) : cnt1 += 1
        If rdoModelDC15.Checked Then chkTestFreq2.Left = 13 : chkTestFreq2.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestFreq.Left = 13 : chkTestFreq.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestPowH.Left = 13 : chkTestPowH.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestPowM.Left = 13 : chkTestPowM.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestPowL.Left = 13 : chkTestPowL.Top = arNarrowPosition(cnt1) : cnt1 += 1
        If rdoModelDC15.Checked Then chkTestDev2.Left = 13 : chkTestDev2.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestDev.Left = 13 : chkTestDev.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestSql.Left = 13 : chkTestSql.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestSmt.Left = 13 : chkTestSmt.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestSmt2.Left = 13 : chkTestSmt2.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestCS.Left = 13 : chkTestCS.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestBER.Left = 13 : chkTestBER.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTest1KHZ.Left = 13 : chkTest1KHZ.Top = arNarrowPosition(cnt1) : cnt1 += 1
        ' Batt and Current are hidden above but still take the last two slots. Because they come
        ' last, they leave no gap among the visible rows. The test column uses 14 slots, or 16
        ' with Freq2 and Dev2.
        chkTestBatt.Left = 13 : chkTestBatt.Top = arNarrowPosition(cnt1) : cnt1 += 1
        chkTestCurrent.Left = 13 : chkTestCurrent.Top = arNarrowPosition(cnt1) : cnt1 += 1

        ' Test value boxes sit at Left 79 instead of the adjust column's 95, with the same slot
        ' replay and -2 offset as above.
        cnt1 = 0
        txtTestTemp.Left = 79 : txtTestTemp.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        If rdoModelDC15.Checked Then txtTestFreq2.Left = 79 : txtTestFreq2.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestFreq.Left = 79 : txtTestFreq.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestPowH.Left = 79 : txtTestPowH.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestPowM.Left = 79 : txtTestPowM.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestPowL.Left = 79 : txtTestPowL.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        If rdoModelDC15.Checked Then txtTestDev2.Left = 79 : txtTestDev2.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestDev.Left = 79 : txtTestDev.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestSql.Left = 79 : txtTestSql.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestSmt.Left = 79 : txtTestSmt.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestSmt2.Left = 79 : txtTestSmt2.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestCS.Left = 79 : txtTestCS.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestBER.Left = 79 : txtTestBER.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTest1KHZ.Left = 79 : txtTest1KHZ.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestBatt.Left = 79 : txtTestBatt.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1
        txtTestCurrent.Left = 79 : txtTestCurrent.Top = arNarrowPosition(cnt1) - 2 : cnt1 += 1

        ' This second test column uses fixed indices 0 to 6 of arTestPosition rather than a
        ' counter, so none of its rows depend on the model choice. arTestPosition needs at least 7
        ' entries.
        chkTestObw.Left = 192 : chkTestObw.Top = arTestPosition(0)
        chkTestAcprH.Left = 192 : chkTestAcprH.Top = arTestPosition(1)
        chkTestAcprM.Left = 192 : chkTestAcprM.Top = arTestPosition(2)
        chkTestAcprL.Left = 192 : chkTestAcprL.Top = arTestPosition(3)
        chkTestHarmH.Left = 192 : chkTestHarmH.Top = arTestPosition(4)
        chkTestHarmM.Left = 192 : chkTestHarmM.Top = arTestPosition(5)
        chkTestHarmL.Left = 192 : chkTestHarmL.Top = arTestPosition(6)

        ' Value boxes for the fixed column sit at Left 275 and keep the same 2-pixel lift.
        txtTestObw.Left = 275 : txtTestObw.Top = arTestPosition(0) - 2
        txtTestAcprH.Left = 275 : txtTestAcprH.Top = arTestPosition(1) - 2
        txtTestAcprM.Left = 275 : txtTestAcprM.Top = arTestPosition(2) - 2
        txtTestAcprL.Left = 275 : txtTestAcprL.Top = arTestPosition(3) - 2
        txtTestHarmH.Left = 275 : txtTestHarmH.Top = arTestPosition(4) - 2
        txtTestHarmM.Left = 275 : txtTestHarmM.Top = arTestPosition(5) - 2
        txtTestHarmL.Left = 275 : txtTestHarmL.Top = arTestPosition(6) - 2

    End Sub

    ''' <summary>
    ''' Setting Enabled on the form itself enables or disables all of its child controls together.
    ''' </summary>
    Private Sub SetControl(ByVal val As Boolean)
        Me.Enabled = val
    End Sub
    ''' <summary>
    ''' Returns the selected path, or an empty string when the dialog is not closed with OK. Callers
    ''' treat the empty string as "nothing chosen".
    ''' </summary>
    Private Function SelectOpenFile(filter As String) As String
        'フォームの作成
        Dim [of] As New OpenFileDialog()
        Dim rtn As String = ""
        ' An empty filter would leave the file-type list with nothing to choose, so it falls back
        ' to all files.
        If filter = "" Then
            filter = "All Files(*.*)|*.*"
        End If

        '[ファイルの種類]に表示される選択肢を指定する
        '「すべてのファイル(*.*)|*.*|テキストファイル(*.txt;...」
        'のように指定する
        [of].Filter = filter
        '[ファイルの種類]ではじめに選択されるものを指定
        [of].FilterIndex = 0

        'ダイアログを表示する際に前回選択したディレクトリを記憶し、
        'ダイアログを表示する際に選択されている状態にする
        [of].RestoreDirectory = True

        'ユーザーが、存在しないファイルを入力/選択した時に警告メッセージを表示するか確認
        [of].CheckFileExists = False
        'ユーザーが、存在しないパスを入力/選択時に警告メッセージを表示するか確認
        [of].CheckPathExists = True

        'ダイアログ表示
        If [of].ShowDialog() = DialogResult.OK Then
            ' FileName is read while the dialog is still alive, before Dispose below releases it.
            rtn = [of].FileName
        End If
        [of].Dispose()

        Return rtn
    End Function

    ''' <summary>
    ''' Offers .mot files first, with all files as the second choice. Open113 runs only for a
    ''' non-empty path, so cancelling the dialog does nothing.
    ''' </summary>
    Private Sub btnOpenMOT_Click(sender As Object, e As EventArgs)
        Dim mot_file_path As String = SelectOpenFile("mot(*.mot)|*.mot|All Files(*.*)|*.*")

        If mot_file_path <> "" Then
            Open113(mot_file_path)
        End If
    End Sub
End Class
