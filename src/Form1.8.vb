Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public _serialIo As serial_io

    Friend WithEvents txtRes As System.Windows.Forms.TextBox
    Friend WithEvents cmbCHtest As System.Windows.Forms.ComboBox
    Friend WithEvents txtTestTemp As System.Windows.Forms.TextBox
    Friend WithEvents chkAllCh As System.Windows.Forms.CheckBox

    Private Sub btnTest_Cliick(sender As Object, e As EventArgs)
        If chkAllCh.Checked Then
            txtRes.Text = ""
            Dim z As Integer
            For z = 0 To 29
                cmbCHtest.SelectedIndex = z
                Sleep(100)

                btnTest_Click_sub(sender, e)
                ' Reads the temperature the test just left in txtTestTemp, giving one
                ' tab-separated line per channel.
                txtRes.Text = txtRes.Text & cmbCHtest.SelectedItem & vbTab & txtTestTemp.Text & vbCr
            Next
        Else
            btnTest_Click_sub(sender, e)
        End If
        ' Closes the port once, after either path, not after each channel.
        _serialIo.SioClose()
    End Sub

End Class
