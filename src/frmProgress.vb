''' <summary>
''' Animated wait form shown during a refresh: each timer tick adds a dot to the caption, restarting
''' it periodically, and advances the progress bar by 5.
''' </summary>
Public Class frmProgress
    Dim i As Integer = 0
    Private Sub frmProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        If i = 5 Then
            lblcaption.Text = "Fetching data from server"
            Windows.Forms.Application.DoEvents()
            i = 0
        Else
            lblcaption.Text += " ."
        End If
        i += 1
        ' From 100 the bar drops back to 5, so it keeps cycling rather than finishing.
        If ProgressBar1.Value = 100 Then
            ProgressBar1.Value = 5
        Else
            ProgressBar1.Value += 5
        End If
    End Sub
End Class
