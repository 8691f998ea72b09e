''' <summary>
''' Drives the forms through Clicca using the visible caption of a button and checks the files,
''' grids and window states that result. Pagina is a page file under the SERVER_STUB folder that
''' VerificaAggiornamenti reads. CartellaDocfa builds a folder holding an NCUSTO.DAT with one
''' record, for the folder-reading routines. Form6 is used through its default My.Forms instance, so
''' its grid and dialog are the ones that CaricaDocfa and CaricaCartellaDefaultDocfa also reach.
''' </summary>
Public Class FormTests
    ''' <summary>
    ''' Requires SERVER_STUB to be set; with Nothing, Path.Combine throws while the class is being
    ''' initialized.
    ''' </summary>
    Private Shared ReadOnly Pagina As String = Path.Combine(Environment.GetEnvironmentVariable("SERVER_STUB"), "www.agenziaentrate.gov.it", "portale", "web", "guest", "software-docfa-4005")

    <Fact>
    Public Sub AggiorniTieneLeVociInternePoiApreNotepad()
        NuovoAmbiente()
        Directory.CreateDirectory(Path.GetDirectoryName(Pagina))
        ' There are four list items: one is indented with a tab, and they end with ";", ",", "."
        ' or nothing, so the trimming of each form is covered.
        File.WriteAllText(Pagina, "<ul>" & vbLf & "<li>in data 1 prima;</li>" & vbLf & vbTab & "<li>in data 2 novità,</li>" & vbLf & "<li>in data 3 terza.</li>" & vbLf & "<li>in data 4 ultima</li></ul>")
        Dim Log As String = "/NOTEPAD.log"
        If File.Exists(Log) Then File.Delete(Log)
        Dim F As Form1 = New Form1()
        F.Show()
        Clicca(F, "Ok Geo Aggiorni..")
        Dim Lista As String = OK_Geo.CartellaOK_Geo & "\tempdocfa\aggiornamenti.txt"
        ' Each item loses its "in data " prefix and its closing punctuation, and the items are
        ' joined with LF; the accented letter is expected as "?", matching an encoding that lacks
        ' it.
        Assert.Equal("1 prima" & vbLf & "2 novit?" & vbLf & "3 terza" & vbLf & "4 ultima", File.ReadAllText(Lista))
        Attendi(Function() File.Exists(Log))
        ' The editor's log ends with the list's file name, showing that the list was opened with
        ' that file.
        Assert.EndsWith("aggiornamenti.txt" & vbLf, File.ReadAllText(Log))
        F.Close()

        File.WriteAllText(Pagina, "<ul><li>in data 1 sola</li></ul>")
        VerificaAggiornamenti()
        Assert.Equal("1 sola", File.ReadAllText(Lista))
        File.Delete(Pagina)
        Dim Visti = Rispondi("OK")
        ' Once the page is deleted, VerificaAggiornamenti reports it as not found instead of
        ' writing a list.
        VerificaAggiornamenti()
        Assert.Contains("NON è stato trovato!", Visti(0))
    End Sub

    <Fact>
    Public Sub LeggiCartellaWorkDocfaLeggeUnAltraCartellaELaSalva()
        Dim Altra As String = CartellaDocfa(NuovoAmbiente(), "altra", "C00789", "LATINA")
        ' This is the default instance, so setting SelectedPath fixes the folder that the form's
        ' dialog returns when the button asks for one.
        Dim F As Form6 = Global.OK_GeoPlanimetrie.My.MyProject.Forms.Form6
        F.FolderBrowserDialog1.SelectedPath = Altra
        F.Show()
        Dim Visti = Rispondi("OK")
        Clicca(F, "Leggi Cartella workDOCFA")
        ' The chosen folder is saved in OK_GeoPlan.TXT, and the grid gets one row per record in
        ' its NCUSTO.DAT.
        Assert.Equal(Altra, File.ReadAllText(OK_Geo.CartellaOK_Geo & "\OK_GeoPlan.TXT"))
        Assert.Equal(1, F.DataGridView1.Rows.Count)
        Assert.Equal("C00789", F.DataGridView1.Rows(0).Cells(0).Value)
        Assert.Equal(Altra, F.Label1.Text)
        Clicca(F, "Confermare i Comuni visualizzati in elenco...")
        Assert.False(F.Visible)
    End Sub

    <Fact>
    Public Sub SenzaNcustoChiedeLaCartellaELaSalva()
        Dim Cartella As String = NuovoAmbiente()
        Dim Giusta As String = CartellaDocfa(Cartella, "giusta", "D00001", "ROMA")
        ' The saved folder "vuota" does not exist, which forces CaricaCartellaDefaultDocfa to ask
        ' for a folder and to save the one the dialog returns.
        File.WriteAllText(OK_Geo.CartellaOK_Geo & "\OK_GeoPlan.TXT", Path.Combine(Cartella, "vuota"))
        Global.OK_GeoPlanimetrie.My.MyProject.Forms.Form6.FolderBrowserDialog1.SelectedPath = Giusta
        Rispondi("OK")
        CaricaCartellaDefaultDocfa()
        Assert.Equal(Giusta, Module1.CartellaDocfa)
        Assert.Equal(Giusta, File.ReadAllText(OK_Geo.CartellaOK_Geo & "\OK_GeoPlan.TXT"))
        Module1.CartellaDocfa = Path.Combine(Cartella, "vuota")
        Rispondi("OK", "OK")
        ' CaricaDocfa, pointed at the empty folder and given two "OK" answers, still ends with the
        ' record of the chosen folder in the grid.
        CaricaDocfa()
        Assert.Equal("D00001", Global.OK_GeoPlanimetrie.My.MyProject.Forms.Form6.DataGridView1.Rows(0).Cells(0).Value)
    End Sub

    <Fact>
    Public Sub IPulsantiDiUscitaChiudonoLeFinestre()
        Dim F1 As New Form1()
        F1.Show()
        Clicca(F1, "Esci")
        Assert.True(F1.IsDisposed)
        F1 = New Form1()
        F1.Show()
        Clicca(F1, "Ok Geo Vai a Docfa..")
        Assert.True(F1.IsDisposed)
        Dim F2 As New Form2()
        F2.Show()
        Assert.Contains("Esci Uscita", F2.Label1.Text)
        Clicca(F2, "Esci Uscita")
        Assert.True(F2.IsDisposed)
    End Sub

    Private Shared Function CartellaDocfa(Base As String, Nome As String, Codice As String, Comune As String) As String
        Dim C As String = Path.Combine(Base, Nome)
        Directory.CreateDirectory(C)
        ' The leading "@" precedes the single record, as NCUSTO.DAT separates its records with
        ' "@".
        File.WriteAllText(Path.Combine(C, "NCUSTO.DAT"), "@" & StartTests.Record(Codice, Comune, "PRATICA", "01012020", "H501"))
        Return C
    End Function
End Class
