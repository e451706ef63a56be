''' <summary>
''' Dialog for viewing and editing the pointer settings held by PMPointer. Load fills the data path,
''' server address and port boxes from the pointer XML. Browsing for a folder saves the data path at
''' once, while the save button writes all three boxes and sets DialogResult to OK, or shows the
''' exception and leaves the dialog open. The reset button only refills the boxes with defaults, and
''' the port box accepts only digits and control keys when typed.
''' </summary>
Public Class frmProjectSpec
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim fbd As New FolderBrowserDialog

        If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            PMPointer.SaveDataPath(fbd.SelectedPath)
            TextBox1.Text = fbd.SelectedPath
        End If
    End Sub
    Private Sub frmProjectSpec_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBox1.Text = PMPointer.GetDataPath
        TextBox3.Text = PMPointer.GetServerAddress
        TextBox4.Text = PMPointer.GetServerPort
    End Sub
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            PMPointer.SaveDataPath(TextBox1.Text)
            PMPointer.SaveServerAddress(TextBox3.Text)
            PMPointer.SaveServerPort(TextBox4.Text)

            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        TextBox1.Text = PMPointer.GetDefaultDataPath
        TextBox3.Text = ""
        TextBox4.Text = PMPointer.GetDefaultDBPort
    End Sub

    Private Sub TextBox4_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox4.KeyPress
        If Char.IsDigit(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False Then
            e.Handled = True
        End If
    End Sub
End Class
