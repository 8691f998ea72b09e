''' <summary>
''' Tests the routines that hand the booklet held in Pregeo.LibrettoSplit over to its target
''' program. They cover the files written into a booklet folder, the settings written to
''' /pregeo.ini, and the fallbacks used when a helper executable is missing. Prepara builds a fresh
''' environment with installed folders and a fixed LibrettoSplit. Senza temporarily renames a file
''' in the program's folder so the routine under test takes its branch for an absent executable.
''' Shared Pregeo fields such as PregeoSiNo and TipologiaAutomatizzata are set before each call
''' because the routines read them instead of taking arguments.
''' </summary>
Public Class ExportTests
    ''' <summary>
    ''' The two records are a 0 record and a closing 9 record; SUR.TXT below is expected to hold the
    ''' 0 line with its last field dropped, so "0|PG20|12345|a|b|c|d|" becomes
    ''' "0|PG20|12345|a|b|c|".
    ''' </summary>
    Private Shared ReadOnly Libretto As String = LibrettoTests.Righe("0|PG20|12345|a|b|c|d|", "9|fine|")

    ''' <summary>Moves a stand-in of the program's folder aside while the action runs.</summary>
    Public Shared Sub Senza(Nome As String, Azione As Action)
        Dim F As String = Path.Combine(Application.StartupPath, Nome)
        File.Move(F, F & ".via")
        Try
            Azione()
        Finally
            File.Move(F & ".via", F)
        End Try
    End Sub

    Private Shared Function Prepara() As String
        Dim Cartella As String = NuovoAmbiente()
        PregeoTests.InstallaPregeo(Cartella)
        ' PregeoSiNo = 1 marks the target program as installed, which the save routines require.
        Pregeo.PregeoSiNo = 1
        Pregeo.LibrettoSplit = New SplitLibretto With {.Libretto = Libretto, .SoloLibretto = Libretto, .EstrattoNome = "E2.EMP",
            .Titolari = "ROSSI MARIO" & vbCrLf, .PregeoSiglaProvDiComp = "RM", .TecnicoCognome = "ROSSI", .TecnicoNome = "MARIO"}
        Return Cartella
    End Function

    <Fact>
    Public Sub SalvaLibrettoInPregeoPassaPerIopreEChiedePrimaDiSostituire()
        Dim Cartella As String = Prepara()
        Dim Log As String = Path.Combine(Application.StartupPath, "OK_BackGeo.log")
        File.Delete(Log)
        Pregeo.TipologiaAutomatizzata = 1
        Pregeo.EstrattoDiMappaSMP = LibrettoTests.Righe("INVOCAZIONE", "8|PF01/0010/H501|", "8|12|a|", "7|3|1|2|3|NC|12|12|100|", "7|0|4|5|",
                                                        "7|2|1|2|NC|15+|15+|50|", "7|0|6|", "6|FINE|")
        ' Two answers are queued: "Yes" for the first dialog and "OK" for the second, whose text
        ' must name the booklet folder and index ("2012345 1").
        Dim Visti = Rispondi("Yes", "OK")
        SalvaLibrettoInPregeo()
        Assert.Equal("RM", File.ReadAllText(Path.Combine(Cartella, "pregeo", "default")))
        Assert.Contains("cognome=ROSSI" & vbCrLf, File.ReadAllText("/pregeo.ini"))
        Dim Booklet As String = Path.Combine(Cartella, "pregeo", "LIBRETTI", "2012345")
        Assert.Equal({Libretto, "1", "E2.EMP", "ROSSI MARIO" & vbCrLf, "0|PG20|12345|a|b|c|"},
                     {"LIBRETTO.DAT", "INDICE.TXT", "ESTRATTO.TXT", "POSSESSORI.TXT", "SUR.TXT"}.Select(Function(N) File.ReadAllText(Path.Combine(Booklet, N))).ToArray())
        ' PROPOSTA.TXT holds the extract as read, followed by an updated extract with only the
        ' lines for parcel 12, where the parcel field in the first 7 record becomes "AAA".
        Assert.Equal(LibrettoTests.Righe("6|ESTRATTO DI MAPPA|", "", "8|12|a|", "7|3|1|2|3|NC|12|12|100|", "7|0|4|5|", "7|2|1|2|NC|15+|15+|50|",
                     "7|0|6|", "6|FINE|", "6|ESTRATTO DI MAPPA AGGIORNATO|", "7|3|1|2|3|NC|AAA|12|100|", "7|0|4|5|"), File.ReadAllText(Path.Combine(Booklet, "PROPOSTA.TXT")))
        Assert.Contains("2012345 1", Visti(1))
        Attendi(Function() File.Exists(Log))
        Assert.True(File.Exists(Log))

        ' INDICE.TXT is changed to "7" so that the unchanged value after answering "No" proves the
        ' existing booklet was not overwritten.
        File.WriteAllText(Path.Combine(Booklet, "INDICE.TXT"), "7")
        Visti = Rispondi("No")
        SalvaLibrettoInPregeo()
        Assert.Contains("Libretto esistente in Pregeo! Sovrascrivere?", Visti(0))
        Assert.Equal("7", File.ReadAllText(Path.Combine(Booklet, "INDICE.TXT")))

        ' With the whole OK_Geo folder removed, ConfiguraIOPRE must recreate it and write the
        ' target folder, built from the drive "." set by InstallaPregeo.
        Directory.Delete(OK_Geo.CartellaOK_Geo, True)
        ConfiguraIOPRE()
        Assert.Equal(".\pregeo", File.ReadAllText(OK_Geo.CartellaOK_Geo & "\CARTELLA_PREGEO.TXT"))
    End Sub

    <Fact>
    Public Sub SenzaIopreSalvaIlDatOppureNienteConIlTipoTre()
        Prepara()
        ' Inside Senza, type 3 only records the bare name "2012345", while type 0 with the "Save"
        ' answer writes a .DAT file whose content is the booklet text.
        Senza("iopre.exe", Sub()
                               Pregeo.TipologiaAutomatizzata = 3
                               SalvaLibrettoInPregeo()
                               Assert.Equal("2012345", Pregeo.LibrettoSplit.NomeLibrettoDat)
                               Pregeo.TipologiaAutomatizzata = 0
                               Rispondi("Save")
                               SalvaLibrettoInPregeo()
                           End Sub)
        Assert.EndsWith("2012345.DAT", Pregeo.LibrettoSplit.NomeLibrettoDat)
        Assert.Equal(Libretto, File.ReadAllText(Pregeo.LibrettoSplit.NomeLibrettoDat))
        ' With Titolari empty, ASSOCIAINTESTATI shows only the message that there is nothing to
        ' associate.
        Pregeo.LibrettoSplit.Titolari = ""
        Dim Visti = Rispondi("OK")
        ASSOCIAINTESTATI()
        Assert.Contains("Nessun Titolare da associare!", Visti(0))
    End Sub

    <Fact>
    Public Sub LancioPregeoAvviaOkBackGeoODiceCosaManca()
        NuovoAmbiente()
        Dim Log As String = Path.Combine(Application.StartupPath, "OK_BackGeo.log")
        File.Delete(Log)
        Pregeo.PregeoSiNo = 1
        LancioPregeo()
        Attendi(Function() File.Exists(Log))
        Assert.True(File.Exists(Log))
        Dim Visti = Rispondi("OK", "OK")
        ' The first message covers the missing OK_BackGeo.exe; after PregeoSiNo is set to -1 the
        ' second message reports the faulty installation.
        Senza("OK_BackGeo.exe", AddressOf LancioPregeo)
        Pregeo.PregeoSiNo = -1
        LancioPregeo()
        Assert.Contains("Il Modulo OK_BackGeo.EXE non è stato trovato!", Visti(0))
        Assert.Contains("Pregeo non è installato correttamente nel PC!", Visti(1))
    End Sub
End Class
