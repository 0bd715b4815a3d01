' Saves the form's settings when it closes and, if a device is open, releases it through the TMI
' calls. Settings and command banks are written as Shift-JIS text files: a header line written
' with WriteAllText, then key:value lines appended one at a time. Any error while writing is shown
' in a message box and goes no further.
Imports System.IO
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Partial Public Class Form1

    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbComm1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCom2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCom3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCommBT As System.Windows.Forms.ComboBox

#Region " Windows フォーム デザイナで生成されたコード "
    Public DeviceId As Integer ' as this is global, set it outside of sub, so that other can see it and use it 
    Public PcAddr As Integer
    Public SYSAddr As String
#End Region

    Private txtCommand() As TextBox
    Private btnCommand() As Button

#Region "SaveInifile"

    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SaveIniFile("dj-x100_updater.ini")
        ' Only on the one named machine, a second copy is saved whose yyyy_MMdd_HHmm_ss stamp
        ' gives each close, down to the second, its own backup file name.
        If System.Environment.MachineName = "PD351" Then
            SaveIniFile("d:\dpx1_ini_bk\dpx1_" + DateTime.Now.ToString("yyyy_MMdd_HHmm_ss") + ".ini")
        End If
        If DeviceId > 0 Then
            ' Runs only while a device is open (positive id); the reset to 0 keeps a later close
            ' from reusing the released handle.
            TMI_RemoteLocal(DeviceId)
            TMI_HandleClose(DeviceId)
            DeviceId = 0
        End If
    End Sub

    Private Sub SaveIniFile(ByVal strFileName As String)
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")


        Try
            ' WriteAllText replaces any earlier file, so repeated saves do not pile up lines; the
            ' appends that follow depend on this fresh start.
            File.WriteAllText(strFileName, "dj-x100_updater.ini" + ControlChars.NewLine, enc)

            File.AppendAllText(strFileName, "comm:" + cmbComm1.SelectedItem + ControlChars.NewLine, enc)


        Catch
            MsgBox(Err.Description)
        End Try

    End Sub

    Private Sub SaveCmdFile(ByVal bank As Integer)
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim cmdFile As String  ' COMMAND INI FILE 


        Try
            Dim i As Integer
            cmdFile = "cmd_bank_" & bank & ".ini"
            File.WriteAllText(cmdFile, cmdFile + ControlChars.NewLine, enc)

            ' Writes one line per entry in txtCommand, numbered from 0, so three boxes in bank 2
            ' give cmd0 to cmd2 in cmd_bank_2.ini.
            For i = 0 To ((txtCommand.Length) - 1)
                File.AppendAllText(cmdFile, "cmd" & i & ":" + txtCommand(i).Text + ControlChars.NewLine, enc)
            Next

        Catch
            MsgBox(Err.Description)
        End Try

    End Sub

#End Region

End Class
