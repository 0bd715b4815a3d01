Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared serial port object; btnTest_Click closes it once after a single test or a full
    ''' channel sweep.
    ''' </summary>
    Public _serialIo As New serial_io
    Dim arBaud() As String = {"4800", "9600", "19200", "38400", "57600", "115200"}
    ''' <summary>
    ''' Thirty entries in 12.5 kHz steps, so the index is the channel number minus one: index 0 is
    ''' CH01 at 421.8125 and index 29 is CH30 at 422.1750.
    ''' </summary>
    Dim arFreqRegistered() As String = {
        "CH01 : 421.8125", "CH02 : 421.8250", "CH03 : 421.8375", "CH04 : 421.8500", "CH05 : 421.8625", _
        "CH06 : 421.8750", "CH07 : 421.8875", "CH08 : 421.9000", "CH09 : 421.9125", "CH10 : 421.9250", _
        "CH11 : 421.9375", "CH12 : 421.9500", "CH13 : 421.9625", "CH14 : 421.9750", "CH15 : 421.9875", _
        "CH16 : 422.0000", "CH17 : 422.0125", "CH18 : 422.0250", "CH19 : 422.0375", "CH20 : 422.0500", _
        "CH21 : 422.0625", "CH22 : 422.0750", "CH23 : 422.0875", "CH24 : 422.1000", "CH25 : 422.1125", _
        "CH26 : 422.1250", "CH27 : 422.1375", "CH28 : 422.1500", "CH29 : 422.1625", "CH30 : 422.1750"
    }
    ''' <summary>
    ''' Same layout and 12.5 kHz spacing as arFreqRegistered, starting at 440.0000, so CH30 is
    ''' 440.3625.
    ''' </summary>
    Dim arFreqLicensed() As String = {
        "CH01 : 440.0000", "CH02 : 440.0125", "CH03 : 440.0250", "CH04 : 440.0375", "CH05 : 440.0500", _
        "CH06 : 440.0625", "CH07 : 440.0750", "CH08 : 440.0875", "CH09 : 440.1000", "CH10 : 440.1125", _
        "CH11 : 440.1250", "CH12 : 440.1375", "CH13 : 440.1500", "CH14 : 440.1625", "CH15 : 440.1750", _
        "CH16 : 440.1875", "CH17 : 440.2000", "CH18 : 440.2125", "CH19 : 440.2250", "CH20 : 440.2375", _
        "CH21 : 440.2500", "CH22 : 440.2625", "CH23 : 440.2750", "CH24 : 440.2875", "CH25 : 440.3000", _
        "CH26 : 440.3125", "CH27 : 440.3250", "CH28 : 440.3375", "CH29 : 440.3500", "CH30 : 440.3625"
    }
    ''' <summary>
    ''' Same layout again from 154.0000, so index 9 is CH10 at 154.1125.
    ''' </summary>
    Dim arFreq154M() As String = {
        "CH01 : 154.0000", "CH02 : 154.0125", "CH03 : 154.0250", "CH04 : 154.0375", "CH05 : 154.0500", _
        "CH06 : 154.0625", "CH07 : 154.0750", "CH08 : 154.0875", "CH09 : 154.1000", "CH10 : 154.1125", _
        "CH11 : 154.1250", "CH12 : 154.1375", "CH13 : 154.1500", "CH14 : 154.1625", "CH15 : 154.1750", _
        "CH16 : 154.1875", "CH17 : 154.2000", "CH18 : 154.2125", "CH19 : 154.2250", "CH20 : 154.2375", _
        "CH21 : 154.2500", "CH22 : 154.2625", "CH23 : 154.2750", "CH24 : 154.2875", "CH25 : 154.3000", _
        "CH26 : 154.3125", "CH27 : 154.3250", "CH28 : 154.3375", "CH29 : 154.3500", "CH30 : 154.3625"
    }

    Friend WithEvents txtRes As System.Windows.Forms.TextBox
    Friend WithEvents txtRes2 As System.Windows.Forms.TextBox
    Friend WithEvents txtRetryCount As System.Windows.Forms.TextBox
    Friend WithEvents cmbCHtest As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCHadj As System.Windows.Forms.ComboBox
    Friend WithEvents txtTestTemp As System.Windows.Forms.TextBox
    Friend WithEvents chkAllCh As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' With chkAllCh checked, runs btnTest_Click_sub on indexes 0 to 29 in turn, so cmbCHtest must
    ''' hold at least 30 items or setting SelectedIndex throws. Unchecked, it runs once on the
    ''' current selection.
    ''' </summary>
    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        If chkAllCh.Checked Then
            ' Cleared only on the all-channel path, so one sweep's thirty lines are not mixed with
            ' an earlier sweep's.
            txtRes.Text = ""
            Dim z As Integer
            For z = 0 To 29
                cmbCHtest.SelectedIndex = z
                Sleep(100)

                btnTest_Click_sub(sender, e)
                ' Reads the temperature the test just left in txtTestTemp, giving one
                ' tab-separated line per channel.
                txtRes.Text = txtRes.Text & cmbCHtest.SelectedItem & vbTab & txtTestTemp.Text & vbCrLf
            Next
        Else
            ' The single-channel path appends nothing to txtRes.
            btnTest_Click_sub(sender, e)
        End If
        ' Closes the port once, after either path, not after each channel.
        _serialIo.SioClose()
    End Sub

End Class
