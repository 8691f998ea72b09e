''' <summary>
''' Module2 fills DataGridView1 and Label1 through the form's default instance.
''' </summary>
Public Class Form6
    ''' <summary>
    ''' Lets the user pick another DOCFA work folder, keeps it in OK_GeoPlan.TXT and fills the grid
    ''' again.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        FolderBrowserDialog1.Description = "Seleziona la cartella di lavoro di DOCFA"
        If FolderBrowserDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        CartellaDocfa = FolderBrowserDialog1.SelectedPath
        My.Computer.FileSystem.WriteAllText(OK_Geo.CartellaOK_Geo & "\OK_GeoPlan.TXT", CartellaDocfa, False, System.Text.Encoding.ASCII)
        CaricaDocfa()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub
End Class
