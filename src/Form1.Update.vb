' Checks the unit's DSP and CPU versions over the serial link, decides which of the two needs
' rewriting, reflashes the CPU through the cpu object at a separate flash baud rate, and then
' starts the DSP write through a pass-through mode. Every early exit jumps to EndLabel, which
' restores the normal baud rate, closes the port and re-enables the form, so new exit paths should
' go there too. Two further handlers read an eight-byte block from the unit, XOR it with rows of a
' hex table picked by nibbles of the reply, show it in txtFC, and can send txtFC back.
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "グローバル変数宣言"

    Dim strEmbeddedDSP As String        'バイナリ内部のDSPバージョン

    Dim CpuAndDspStartTime As Date

    ''' <summary>
    ''' Read as rows of 16 hex characters, eight bytes per row, and picked by a row index from 0 to
    ''' 15, so the string must hold at least 256 hex characters.
    ''' </summary>
    Dim strDJX100eepromAccess1Xor As String     'BL11とBL14によるXOR結果
    Dim strDJX100eepromAccess2Xor As String     'BL11とBL13によるXOR結果
    Dim strWhitening As String
    ''' <summary>
    ''' Index equals the nibble value, so arBinString(&amp;HA) is "1010".
    ''' </summary>
    Dim arBinString() As String = {"0000", "0001", "0010", "0011", "0100", "0101", "0110", "0111", "1000", "1001", "1010", "1011", "1100", "1101", "1110", "1111"}

    ''' <summary>
    ''' Holds 1024 entries, indexed 0 to 1023.
    ''' </summary>
    Dim strEEPROM(1023) As String
    Dim strBK As String
    Dim strBK2 As String

    'チェックボックスコントロール配列の変数　宣言
    Dim chkBlock() As CheckBox

#End Region

#Region "ツールメニュー"

#Region "副IC更新（CPU更新）"

    Private Sub btnCPUandDSPupdate_Click(sender As Object, e As EventArgs) Handles btnCPUandDSPupdate.Click

        Dim sndResult As String
        Dim boFontErr As Boolean
        Dim variJisage As Integer
        Dim boCpuUpdate As Boolean
        Dim boDspUpdate As Boolean
        Dim z As Integer

        lblUpdateTime.Text = ""
        ' Start time used at the end to show the elapsed seconds.
        CpuAndDspStartTime = Date.Now
        boCpuUpdate = True
        boDspUpdate = True

        ' Paired with SetControl(True) after EndLabel, which every path through this handler
        ' reaches.
        SetControl(False)

        'DSPのバージョン確認
        sndResult = _serialIo.SioSendData("AL~DSPTHRUvr", 500)
        ' An empty reply is not treated as an error: boDspUpdate stays True, so the DSP is still
        ' rewritten later.
        If sndResult = "" Then
        ElseIf sndResult = "  SLEEP" Then
            MessageBox.Show("本体の電源が入っているか確認してください", "DJ-X100", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GoTo EndLabel
        ElseIf Mid(sndResult, 1, 2) <> "vr" Then
            MessageBox.Show("DSPのバージョンが確認できません", "DSP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GoTo EndLabel
        Else
            ' The unit's version text is the regex pattern and the embedded version is the input,
            ' so a match on all nine characters means the DSP is already current and is skipped.
            If Regex.IsMatch(strEmbeddedDSP, Mid(sndResult, 3, 9)) = True Then
                boDspUpdate = False
            Else
                If Regex.IsMatch(strEmbeddedDSP, Mid(sndResult, 3, 6)) = False Then
                    'DJ-X100/SKAと異なるDSPのためエラー
                    MessageBox.Show("DSPの種類が異なるので確認してください", "DSP", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    GoTo EndLabel
                End If
            End If
        End If

        'VERコマンドによるバージョンチェック
        sndResult = _serialIo.SioSendData("AL~VER", 200)
        ' With no VER reply the CPU is flashed without the font and model checks below.
        If sndResult = "" Then
            lblUpdateProgress.Text = "CPU書換開始"
        ElseIf sndResult = txtMOTver.Text Then
            boCpuUpdate = False
            GoTo vercheckok
        Else
            lblUpdateProgress.Text = "CPU書換開始"
            boFontErr = False
            txtFlash.Text = ""

            If txtMOTmodel.Text = "DJ-X100" Then
                If System.Environment.MachineName = "PD351" Then
                    variJisage = MOTfixAreaCompare(1)
                End If
                '但し、フォントROM無しの場合は、フォントROM書き込みはスキップ（フォントROM初期値は""(空)）
                If chkSkipFont.Checked = True Then
                    '内蔵されているフォントROMの中身を確認
                    sndResult = _serialIo.SioSendData("AL~ROMFFF80000R", 200)
                    ' If no byte differs, the loop ends with z at 64, one past its last value,
                    ' which the test below relies on.
                    For z = 0 To 63
                        If Val(cpu(&HF80000 + z)) <> Val("&H" & Mid(sndResult, (1 + (z * 2)), 2)) Then
                            Exit For
                        End If
                    Next
                    ' A mismatch clears the skip-font box so the font area is written this time;
                    ' boFontErr makes EndLabel tick the box again afterwards.
                    If z <> 64 Then
                        chkSkipFont.Checked = False
                        boFontErr = True
                    End If
                End If
                'フォントROM第2アレイも確認
                If chkSkipFont.Checked = True Then
                    '内蔵されているフォントROMの中身を確認
                    sndResult = _serialIo.SioSendData("AL~ROMFFFEFFF0R", 200)
                    ' Only runs when the first 64 bytes matched; a full match leaves z at 4.
                    For z = 0 To 3
                        If Val(cpu(&HFEFFF0 + z)) <> Val("&H" & Mid(sndResult, (1 + (z * 2)), 2)) Then
                            Exit For
                        End If
                    Next
                    If z <> 4 Then
                        chkSkipFont.Checked = False
                        boFontErr = True
                    End If
                End If
            End If

            'フォントROMのスキップ抜け対応終了
            If chkSkipModel.Checked = True Then
                '制御の選択
            Else
                'モデル名をチェック２
                If txtMOTmodel.Text = "" Then
                    MsgBox("MODEL NG")
                    GoTo EndLabel
                End If
                sndResult = _serialIo.SioSendData("AL~WHO", 200)
                '本体と違うものだったら終わり
                If sndResult = "DJ-X100" Then
                    ' Compares the WHO reply with up to eight bytes of the image name at &HFFFF00.
                    ' The name matches when every reply character equals its image byte and the
                    ' byte just after the reply is 0 or 255. Example: a seven-character reply with
                    ' image bytes 0 to 6 equal and byte 7 equal to 0 hits the first test at z = 7.
                    For z = 0 To 7
                        If (cpu(&HFFFF00 + z) = 0 OrElse _
                            cpu(&HFFFF00 + z) = 255) AndAlso _
                            Len(sndResult) = z Then

                            ' Exit For keeps z as it is, so it is set to 8 here to make the check
                            ' below pass.
                            z = 8

                            Exit For
                        End If
                        ' A reply that ends before the image name does, or a differing character,
                        ' stops the loop with z below 8 and fails the check.
                        If Mid(sndResult, z + 1, 1) = "" OrElse cpu(&HFFFF00 + z) <> Asc(Mid(sndResult, z + 1, 1)) Then
                            Exit For
                        End If
                    Next
                    If z <> 8 Then
                        MessageBox.Show("DJ-X100のファイルを選択してください", "CPU", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        GoTo EndLabel
                    End If
                Else
                    MessageBox.Show("DJ-X100を接続してください", "CPU", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    GoTo EndLabel
                End If
            End If
        End If

        '機種設定
        Wait(200)
        ' Up to ten attempts, with pauses growing from 500 ms to 1400 ms; the test after the loop
        ' reads the last reply.
        For z = 0 To 9
            sndResult = _serialIo.SioSendData("AL~DJ-X100", 200)
            If sndResult = "OK" Then
                Exit For
            End If
            Wait(500 + (z * 100))
        Next
        If sndResult <> "OK" Then
            MessageBox.Show("機種設定に失敗しました", "CPU", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GoTo EndLabel
        End If
        'F3FF00WA5 によるアラインメント調整値参照許可
        '本体でCPUリセットを行うと、この設定はリセットされてしまう
        Wait(500)
        For z = 0 To 9
            sndResult = _serialIo.SioSendData("AL~F3FF00WA5", 200)
            If sndResult = "OK" Then
                Exit For
            End If
            Wait(500 + (z * 100))
        Next
        If sndResult <> "OK" Then
            MessageBox.Show("アラインメント調整値参照許可に失敗しました", "CPU", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GoTo EndLabel
        End If
        Wait(500)

        ' The port is closed before the baud rate is switched to the flash rate.
        _serialIo.SioClose()

        '転送準備
        System.Threading.Thread.Sleep(100)
        _serialIo.BAUD_RATE = cmbBaudFlash.SelectedItem

        'ブロック設定を反映
        If rdoManual.Checked = True Then
            ' In manual mode the ten checkboxes choose the blocks to write; in auto mode
            ' TARGET_BLOCK is not changed here.
            For variJisage = 0 To 9
                cpu.TARGET_BLOCK(variJisage) = chkBlock(variJisage).Checked
            Next variJisage
        End If
        cpu.ROM_SIZE = 384
        '本体内部のフォントROMが書き込まれていない場合
        cpu.SKIP_FONT = chkSkipFont.Checked
        'OS書き込みするかどうかチェック
        If chkOS.Checked = True Or chkOSinOre.Checked = True Then
            'OS書込する
            cpu.INCLUDE_OS = True
        Else
            cpu.INCLUDE_OS = False
        End If
        ' Receives the auto/manual choice plus the log text box and progress bar it reports to;
        ' False aborts the whole update.
        If cpu.FlashMacro(rdoAuto.Checked, txtFlash, pbar) = False Then
            MessageBox.Show("CPUの書き換えに失敗しました", "CPU", MessageBoxButtons.OK, MessageBoxIcon.Error)
            GoTo EndLabel
        End If

        ' The pause only happens when a DSP write follows the CPU flash.
        If boDspUpdate = True Then
            lblUpdateProgress.Text = "再起動待ち"
            Wait(5000)
        End If

' Reached after a CPU flash and also directly when the CPU version already matched.
vercheckok:

        If boDspUpdate = True Then

            'ファームウェアダウンロードモードになっていなければいけないことに注意
            lblUpdateProgress.Text = "DSP書換開始"

            'DSPスルーモードがなくても確実に書き込ませる
            If _serialIo.SioSendData("AL~THRU0", 2000) <> "OK" Then
                'THRU送信エラー
                MessageBox.Show("DSPの書換モードに移行できませんでした", "DSP", MessageBoxButtons.OK, MessageBoxIcon.Error)
                GoTo EndLabel
            End If
            Wait(1000)
            ' The DSP handler is called directly with this handler's sender and arguments; its
            ' result is read back only through txtDSP's colour.
            btnDSPwrite_Click(sender, e)
            ' Lime marks a finished DSP write; after a failure (already shown) no success is reported.
            If txtDSP.BackColor <> Color.Lime Then GoTo EndLabel
        End If

        lblUpdateProgress.Text = ""
        ' "f0" rounds to whole seconds, so 83.6 s shows as "84秒".
        lblUpdateTime.Text = ((Date.Now - CpuAndDspStartTime).TotalSeconds).ToString("f0") & "秒"

        ' The four flag combinations each give their own message; both False means nothing was
        ' written.
        If boCpuUpdate = True AndAlso boDspUpdate = True Then
            MessageBox.Show("CPUを書き換えました" & vbCrLf & vbCrLf & "DSPも書き換えました", "DJ-X100", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf boCpuUpdate = True AndAlso boDspUpdate = False Then
            MessageBox.Show("CPUのみ書き換えました" & vbCrLf & vbCrLf & "DSPは既に指定バージョンになっているため書き換え不要です", "CPU", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf boCpuUpdate = False AndAlso boDspUpdate = True Then
            MessageBox.Show("DSPのみ書き換えました" & vbCrLf & vbCrLf & "CPUは既に指定バージョンになっているため書き換え不要です", "DSP", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf boCpuUpdate = False AndAlso boDspUpdate = False Then
            MessageBox.Show("CPUもDSPも既に指定バージョンになっているため書き換え不要です", "DJ-X100", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        '強制スルーの元へ戻す
        txtDSP.Visible = False

' Common exit: restores the normal baud rate from cmbBaud before closing, so later commands do not
' run at the flash rate.
EndLabel:
        lblUpdateProgress.Text = ""

        _serialIo.BAUD_RATE = cmbBaud.SelectedItem
        _serialIo.SioClose()

        pbar.Visible = False

        ' Puts back the skip-font tick that a font mismatch cleared, so the change only applies to
        ' this run.
        If boFontErr = True Then
            chkSkipFont.Checked = True
        End If

        SetControl(True)

    End Sub

#End Region

#End Region

    Private Sub btnDmy1_Click(sender As Object, e As EventArgs) Handles btnDmy1.Click

        Dim bybuf(15) As Byte
        Dim variJisage As Integer
        Dim variJisageStr As String
        Dim reg1 As Integer
        Dim reg2 As Integer

        SetControl(False)

        txtManualRes.Text = ""

        ' The lowercase command variant selects the second area.
        If chkEEPROMarea2.Checked = False Then
            strRx = _serialIo.SioSendData("AL~DJX100", 200)
        Else
            strRx = _serialIo.SioSendData("AL~DJx100", 200)       '擬似アクセス
        End If
        If strRx = "" Then
            MsgBox("ERR")
        ElseIf strRx = "NG" Then
            txtManualRes.Text = strRx
        Else
            txtManualRes.Text = strRx
            txtSMS.Text = txtSMS.Text & strRx & vbCrLf
            '取り込む
            variJisageStr = strRx
            variJisage = 0
            ' Turns the reply into bytes, two hex characters at a time.
            Do While variJisageStr <> ""
                'SKA以降　16進数2バイトづつ
                bybuf(variJisage) = "&H" & Mid(variJisageStr, 1, 2)
                variJisageStr = Mid(variJisageStr, 3)
                variJisage += 1
            Loop

            If chkEEPROMarea2.Checked = False Then
                ' Area 1 uses reply characters 8 and 9 as row indices; when they are equal reg2
                ' moves to the next row, wrapping 15 to 0, so two different rows are XORed.
                ' Example: "3" and "3" give rows 3 and 4.
                reg1 = "&H" & Mid(strRx, 8, 1)
                reg2 = "&H" & Mid(strRx, 9, 1)
                If reg1 = reg2 Then
                    reg2 += +1
                    If reg2 > 15 Then
                        reg2 = 0
                    End If
                End If
            Else
                ' Area 2 uses reply characters 7 and 10; when they are equal only one XOR is
                ' applied.
                reg1 = "&H" & Mid(strRx, 7, 1)
                reg2 = "&H" & Mid(strRx, 10, 1)
            End If
            'アクセス履歴エリア（EEPROM_ACCESS1_Xor）　領域：$20C0-$20F1
            'アクセス履歴エリア2（EEPROM_ACCESS2_Xor）　領域：$10A30-$10A3F
            variJisageStr = ""
            ' Only the first eight bytes are decoded. Byte i of row r starts at character
            ' i*2+1+16*r, so with r = 2 and i = 0 it starts at character 33.
            For variJisage = 0 To 7

                If chkEEPROMarea2.Checked = True Then

                    bybuf(variJisage) = bybuf(variJisage) Xor "&H" & Mid(strDJX100eepromAccess2Xor, (variJisage * 2) + 1 + (16 * reg1), 2)
                    If reg1 = reg2 Then
                    Else
                        bybuf(variJisage) = bybuf(variJisage) Xor "&H" & Mid(strDJX100eepromAccess2Xor, (variJisage * 2) + 1 + (16 * reg2), 2)
                    End If

                Else

                    bybuf(variJisage) = bybuf(variJisage) Xor "&H" & Mid(strDJX100eepromAccess1Xor, (variJisage * 2) + 1 + (16 * reg1), 2)
                    bybuf(variJisage) = bybuf(variJisage) Xor "&H" & Mid(strDJX100eepromAccess1Xor, (variJisage * 2) + 1 + (16 * reg2), 2)
                End If

                ' Pads values below &H10 to two digits, so txtFC always gets 16 hex characters.
                If bybuf(variJisage) < &H10 Then
                    variJisageStr += "0" & Hex(bybuf(variJisage))
                Else
                    variJisageStr += Hex(bybuf(variJisage))
                End If

            Next variJisage

            txtFC.Text = variJisageStr

        End If

        _serialIo.SioClose()
        SetControl(True)

    End Sub

    Private Sub btnDmy2_Click(sender As Object, e As EventArgs) Handles btnDmy2.Click

        Dim bybuf(15) As Byte
        Dim variJisage As Integer
        Dim variJisageStr As String
        Dim reg1 As Integer
        Dim reg2 As Integer

        SetControl(False)

        txtManualRes.Text = ""
        '中身書き込み
        If chkEEPROMarea2.Checked = False Then
            ' Appends the text of txtFC to the same command that reads the area, so a block shown
            ' by the read button can be edited and sent back; the text is not checked before
            ' sending.
            strRx = _serialIo.SioSendData("AL~DJX100" & txtFC.Text, 200)
        Else
            strRx = _serialIo.SioSendData("AL~DJx100" & txtFC.Text, 200)      '擬似アクセス
        End If
        If strRx = "" Then
            MsgBox("ERR")
        Else
            txtManualRes.Text = strRx
        End If

        _serialIo.SioClose()
        SetControl(True)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Designer components are freed only on explicit disposal; Finally makes sure the base
            ' form is disposed even if that throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets the handlers above attach with Handles clauses.
    ''' </summary>
    Friend WithEvents txtFlash As System.Windows.Forms.TextBox
    Friend WithEvents txtFlashX1 As System.Windows.Forms.TextBox
    Friend WithEvents cmbBaudFlash As System.Windows.Forms.ComboBox
    Friend WithEvents rdoManual As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAuto As System.Windows.Forms.RadioButton
    Friend WithEvents chkOS As System.Windows.Forms.CheckBox
    Friend WithEvents chkSkipFont As System.Windows.Forms.CheckBox
    Friend WithEvents chkSkipModel As System.Windows.Forms.CheckBox
    Friend WithEvents chkSkipModelX1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtSMS As System.Windows.Forms.TextBox
    Friend WithEvents lblUpdateTime As System.Windows.Forms.Label
    Friend WithEvents lblUpdateProgress As System.Windows.Forms.Label
    Friend WithEvents chkEEPROMarea2 As System.Windows.Forms.CheckBox
End Class
