''' <summary>
''' Dialog form whose Button2 simply closes it.
''' </summary>
Public Class Form2
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
