Public Class AboutFm
    Private Sub AboutFm_Load(sender As System.Object,
                             e As System.EventArgs) _
                             Handles MyBase.Load
        ' The name and version, as the main window's title gives them.
        Label1.Text = Form1.Text
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
