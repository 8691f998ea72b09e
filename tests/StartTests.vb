''' <summary>
''' Checks that CaricaDocfa fills the Form6 grid from NCUSTO.DAT with one row of five values per
''' record: code, municipality, cadastral code, date and description. Record builds a fixed-width
''' record in the layout the loader reads, and FormTests reuses it.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub LaListaDocfaHaUnaRigaPerRecordConCinqueValori()
        Dim Cartella As String = NuovoAmbiente()
        Dim Docfa As String = Path.Combine(Cartella, "docfa")
        Directory.CreateDirectory(Docfa)
        ' The text before the first "@" is a heading and yields no row.
        File.WriteAllText(Path.Combine(Docfa, "NCUSTO.DAT"), "intestazione@" & Record("A00123", "ROMA", "PRATICA UNO", "25031998", "H501") & "@" & Record("B00456", "LATINA", "PRATICA DUE", "01122020", "E472"))
        File.WriteAllText(OK_Geo.CartellaOK_Geo & "/OK_GeoPlan.TXT", Docfa)
        CaricaCartellaDefaultDocfa()
        CaricaDocfa()
        Dim Griglia As DataGridView = Global.OK_GeoPlanimetrie.My.MyProject.Forms.Form6.DataGridView1
        Assert.Equal(2, Griglia.Rows.Count)
        ' The date 25031998, written day-month-year, is shown as 19980325.
        Assert.Equal({"A00123", "ROMA", "H501", "19980325", "PRATICA UNO"}, Valori(Griglia.Rows(0)))
        Assert.Equal({"B00456", "LATINA", "E472", "20201201", "PRATICA DUE"}, Valori(Griglia.Rows(1)))
    End Sub

    Public Shared Function Record(Codice As String, Comune As String, Descrizione As String, Data As String, Catastale As String) As String
        ' The layout is a space, the code in 6 columns, the municipality in 30, 11 spaces, the
        ' description in 50, 20 spaces, the date and the cadastral code. PadRight does not cut
        ' longer values, so a longer value would shift every later field.
        Return " " & Codice.PadRight(6) & Comune.PadRight(30) & Space(11) & Descrizione.PadRight(50) & Space(20) & Data & Catastale
    End Function

    Private Shared Function Valori(Riga As DataGridViewRow) As String()
        Dim V As New List(Of String)
        For Each C As DataGridViewCell In Riga.Cells
            V.Add(CStr(C.Value))
        Next
        Return V.ToArray()
    End Function
End Class
