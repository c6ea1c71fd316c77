''' <summary>
''' When Button1 is clicked, Form6 opens as a modal dialog owned by this form.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Form6.ShowDialog(Me)

    End Sub

End Class
