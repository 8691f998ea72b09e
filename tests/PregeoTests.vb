''' <summary>
''' Tests how settings and resource files are loaded and saved. CaricaRisorsePregeo reads or creates
''' /pregeo.ini at the file-system root, takes comunt.dat from the installed arch folder or else
''' from the server, and fills fixed tables in OK_Geo. ArchiviaTecnico keeps the TECNICI.txt list.
''' PregeoArchiviTests adds the province lookup, the backup configuration and copies, and the
''' parsing of PDF text. SulServer, InstallaPregeo and CaricaRisorse are shared with other test
''' classes. Every CaricaRisorsePregeo call is followed by resetting Environment.CurrentDirectory to
''' the test's folder, because paths built on the drive "." resolve against it.
''' </summary>
Public Class PregeoTests
    ''' <summary>
    ''' With SERVER_STUB unset this is Nothing, and SulServer then fails in Path.Combine.
    ''' </summary>
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("SERVER_STUB")

    ''' <summary>A file of the stand-in server, for the host and the path given.</summary>
    Public Shared Sub SulServer(Percorso As String, Testo As String)
        ' Percorso starts with the host name, so the file lands in the server folder under that
        ' host and path.
        Dim F As String = Path.Combine(Server, Percorso)
        Directory.CreateDirectory(Path.GetDirectoryName(F))
        File.WriteAllText(F, Testo)
    End Sub

    ''' <summary>
    ''' Pregeo's own folders, as its installation leaves them. Its drive here is "." (the working
    ''' folder): Mono maps "\" in a path, but not a drive letter.
    ''' </summary>
    Public Shared Function InstallaPregeo(Cartella As String) As String
        Dim Pregeo As String = Path.Combine(Cartella, "pregeo")
        Directory.CreateDirectory(Path.Combine(Pregeo, "arch"))
        Directory.CreateDirectory(Path.Combine(Pregeo, "estratti"))
        Directory.CreateDirectory(Path.Combine(Cartella, "fiducial", "dati"))
        ' Setting the drive to "." makes the routines build paths such as ".\pregeo\exe", which
        ' resolve against the working folder.
        OK_GeoPlanimetrie.Pregeo.DrivePregeoProg = "."
        Return Pregeo
    End Function

    ''' <summary>CaricaRisorsePregeo on Pregeo's drive "." in the test's folder, comunt.dat from pregeo\arch or the server.</summary>
    Public Shared Sub CaricaRisorse(Cartella As String)
        ' comunt.dat is removed from the program folder so the load has to search again; the
        ' server copy (ROMA) is the fallback, so a test that writes LATINA into arch shows arch is
        ' read first.
        TogliDaApp("comunt.dat")
        SulServer("downloads.example/rete/files/comunt.txt", "@ROMA                    RM@")
        File.WriteAllText("/pregeo.ini", "[DISCHI]" & vbCrLf & "DskAPPLexe=." & vbCrLf)
        CaricaRisorsePregeo()
        Environment.CurrentDirectory = Cartella
    End Sub

    Private Shared Sub TogliDaApp(ParamArray Nomi As String())
        For Each N As String In Nomi
            File.Delete(Path.Combine(Application.StartupPath, N))
        Next
    End Sub

    <Fact>
    Public Sub CaricaRisorsePregeoSenzaIniScriveQuelloDiBaseEScaricaComunt()
        Dim Cartella As String = NuovoAmbiente()
        File.Delete("/pregeo.ini")
        TogliDaApp("comunt.dat", "OK_GeoMappa1.DXF")
        SulServer("downloads.example/rete/files/comunt.txt", "@ROMA                    RM@")
        SulServer("downloads.example/rete/files/OK_GeoMappa1.TXT", "DXF1")
        CaricaRisorsePregeo()
        Environment.CurrentDirectory = Cartella
        ' Without an ini file, the three drive keys are written with "C:", and DrivePregeoProg
        ' takes that value.
        Assert.Equal("[DISCHI]" & vbCrLf & "DskAPPLexe=C:" & vbCrLf & "DskAPPLada=C:" & vbCrLf & "DskAPPLtmp=C:" & vbCrLf, File.ReadAllText("/pregeo.ini"))
        Assert.Equal("C:", Pregeo.DrivePregeoProg)
        Assert.Equal("@ROMA                    RM@", Pregeo.Comuni)
        Assert.Contains("RM,ROMA" & vbCrLf, OK_Geo.Prosigle)
        Assert.Equal("AL,CASALE MON.TO (AL)", OK_Geo.Collegi(2))
        Assert.Equal("GEOMETRA", OK_Geo.AlboSplit(3))
        Assert.StartsWith("Originale Precedente ---" & vbCrLf & "NULLA                000", OK_Geo.Qualita)
        Assert.Equal(1, Pregeo.PregeoSiNo)
        ' OK_GeoMappa1.TXT on the server is saved as OK_GeoMappa1.DXF, while OK_GeoMappa2 is
        ' absent from the server and so never appears.
        Assert.Equal("DXF1", File.ReadAllText(Path.Combine(Application.StartupPath, "OK_GeoMappa1.DXF")))
        Assert.False(File.Exists(Path.Combine(Application.StartupPath, "OK_GeoMappa2.DXF")))
        TogliDaApp("comunt.dat")
        File.Delete(Path.Combine(Server, "downloads.example/rete/files/comunt.txt"))
        ' With comunt neither local nor on the server, Comuni ends empty instead of the call
        ' failing.
        CaricaRisorsePregeo()
        Environment.CurrentDirectory = Cartella
        Assert.Equal("", Pregeo.Comuni)
    End Sub

    <Fact>
    Public Sub SalvaTecnicoEProvinciaSonoRilettiDaCaricaRisorsePregeo()
        Dim Cartella As String = NuovoAmbiente()
        Dim Arch As String = Path.Combine(InstallaPregeo(Cartella), "arch")
        File.WriteAllText(Path.Combine(Arch, "comunt.dat"), "@LATINA                  LT@")
        CaricaRisorse(Cartella)
        Pregeo.DrivePregeoADA = "D:"
        Pregeo.DrivePregeoTMP = "E:"
        Pregeo.MisurateAssociate = "DIST.TXT"
        Pregeo.TipoCatasto = "TIPO_CATASTO]" & vbCrLf & "tipo=T" & vbCrLf
        Pregeo.Default_GFSIZE = "12"
        Pregeo.Default_MessaggiOn = "1"
        With Pregeo.LibrettoSplit
            .TecnicoCognome = "ROSSI" : .TecnicoNome = "MARIO" : .TecnicoQualifica = "GEOMETRA" : .TecnicoProvincia = "ROMA"
            .TecnicoSiglaProvincia = "RM" : .TecnicoCodiceFiscale = "RSSMRA70A01H501X" : .TecnicoNumeroIscrizione = "1234"
            .NomeLibrettoDat = "PG2012345" : .PregeoSiglaProvDiComp = "LT"
        End With
        ' The whole ini is rewritten, with the [PROV_DI_COMP] section placed directly before [DATI
        ' TECNICO].
        SalvaProvinciaCompetenza()
        Assert.Contains(vbCrLf & "[PROV_DI_COMP]" & vbCrLf & "Provincia=LT" & vbCrLf & "[DATI TECNICO]", File.ReadAllText("/pregeo.ini"))
        Pregeo.LibrettoSplit = New SplitLibretto()
        ' These fields are cleared so that the values after the reload can only have come from the
        ' ini file.
        Pregeo.DrivePregeoADA = "" : Pregeo.MisurateAssociate = "" : Pregeo.Default_GFSIZE = "" : Pregeo.Default_MessaggiOn = ""
        CaricaRisorsePregeo()
        Environment.CurrentDirectory = Cartella
        Assert.Equal("@LATINA                  LT@", Pregeo.Comuni)
        Assert.Equal({".", "D:", "E:", "DIST.TXT", "12", "1"}, {Pregeo.DrivePregeoProg, Pregeo.DrivePregeoADA, Pregeo.DrivePregeoTMP, Pregeo.MisurateAssociate, Pregeo.Default_GFSIZE, Pregeo.Default_MessaggiOn})
        With Pregeo.LibrettoSplit
            ' Tecnico is built from the surname, a space and the first name.
            Assert.Equal({"ROSSI", "MARIO", "GEOMETRA", "ROMA", "RM", "RSSMRA70A01H501X", "1234", "ROSSI MARIO"}, {.TecnicoCognome, .TecnicoNome, .TecnicoQualifica, .TecnicoProvincia, .TecnicoSiglaProvincia, .TecnicoCodiceFiscale, .TecnicoNumeroIscrizione, .Tecnico})
            ' "PG2012345" gives the protocol "2012345" without its first two characters, and
            ' ProvinciaSigla follows the province of competence "LT".
            Assert.Equal({"PG2012345", "2012345", "LT"}, {.NomeLibrettoDat, .PregeoProtocollo, .ProvinciaSigla})
            Assert.Equal("LT", .PregeoSiglaProvDiComp)
        End With
    End Sub

    <Fact>
    Public Sub ArchiviaTecnicoAggiungeUnNuovoESostituisceUnoNoto()
        CaricaRisorse(NuovoAmbiente())
        SplitTecnico("rossi mario|GEOMETRA|ROMA|RSSMRA|1234|RM|r@x.it|06123")
        ' Each call appends a new technician or replaces one with the same name regardless of
        ' case. The lower-case entry is replaced by the upper-case one with the new phone, and a
        ' shorter name that differs is added as a new line. Missing fields are padded so every
        ' line has eight "|"-terminated fields.
        ArchiviaTecnico()
        SplitTecnico("BIANCHI ANNA|ARCHITETTO")
        ArchiviaTecnico()
        SplitTecnico("ROSSI MARIO|GEOMETRA|ROMA|RSSMRA|1234|RM|r@x.it|06999")
        ArchiviaTecnico()
        SplitTecnico("ANNA|PERITO")
        ArchiviaTecnico()
        Assert.Equal("ROSSI MARIO|GEOMETRA|ROMA|RSSMRA|1234|RM|r@x.it|06999|" & vbCrLf & "BIANCHI ANNA|ARCHITETTO|||||||" & vbCrLf & "ANNA|PERITO|||||||" & vbCrLf,
                     File.ReadAllText(OK_Geo.CartellaOK_GeoRISORSE & "\TECNICI.txt"))
    End Sub
End Class

''' <summary>
''' Tests the province lookup in Comuni, the backup configuration and copies made by SalvaArch2, and
''' the splitting of PDF text into booklet parts.
''' </summary>
Public Class PregeoArchiviTests
    <Fact>
    Public Sub ProvinciaDaComuneTrovaLaSiglaOTieneQuellaDelChiamante()
        ' Entries are separated by "@", each a padded name followed by its province code.
        Pregeo.Comuni = "ROMA                     RM@LATINA                   LT@"
        ProvinciaDaComune("LATINA", "XX")
        Assert.Equal("LT", Pregeo.TempProvincia)
        ProvinciaDaComune("MILANO", "XX")
        ' A name that is not found leaves the caller's value "XX"; an empty Comuni instead shows a
        ' message telling the user to install.
        Assert.Equal("XX", Pregeo.TempProvincia)
        Pregeo.Comuni = ""
        Dim Visti = Rispondi("OK")
        ProvinciaDaComune("ROMA", "XX")
        Assert.Contains("Comunt.DAT non trovato. Installare Pregeo.", Visti(0))
    End Sub

    <Fact>
    Public Sub ConfigurazioneBackGeoESalvaArch2()
        Dim Cartella As String = NuovoAmbiente()
        Dim Pregeo As String = PregeoTests.InstallaPregeo(Cartella)
        CaricaConfigurazioneBackGeo()
        ' The defaults are built from the drive "." set by InstallaPregeo.
        Assert.Equal({".\pregeo\exe", ".\pregeo\arch\backgeo\", ""}, {PregeoPercorsoEXE, PregeoPercorsoArch2, PregeoTestoDaPreporre})
        Dim Backup As String = Path.Combine(Cartella, "backup")
        PregeoPercorsoEXE = "C:\pregeo\exe2" : PregeoPercorsoArch2 = Backup : PregeoTestoDaPreporre = "_PRE"
        SalvaConfigurazioneBackGeo()
        PregeoPercorsoEXE = "" : PregeoPercorsoArch2 = "" : PregeoTestoDaPreporre = ""
        CaricaConfigurazioneBackGeo()
        ' The values saved by SalvaConfigurazioneBackGeo are read back unchanged after clearing.
        Assert.Equal({"C:\pregeo\exe2", Backup, "_PRE"}, {PregeoPercorsoEXE, PregeoPercorsoArch2, PregeoTestoDaPreporre})

        File.WriteAllText(Path.Combine(Pregeo, "arch", "arch2.db"), "ARCH2")
        File.WriteAllText("/pregeo.ini", "INI")
        File.WriteAllText(Path.Combine(Cartella, "fiducial", "dati", "taf.DB"), "TAF")
        SalvaArch2()
        Dim Copie As String() = Directory.GetFiles(Backup)
        ' All three copies share the same timestamp and prefix, so the sort orders them by
        ' upper-case name: ARCH2.DB, PREGEO.INI, TAF.DB.
        Array.Sort(Copie)
        Assert.Equal(3, Copie.Length)
        Dim Nome As String = Path.GetFileName(Copie(0))
        ' The name is the date and time, the text "_PRE", then "_" and the source name in upper
        ' case.
        Assert.Matches("^\d{4}-\d{2}-\d{2}_\d{2}-\d{2}-\d{2}_PRE_ARCH2\.DB$", Nome)
        Assert.Equal({"ARCH2", "INI", "TAF"}, {File.ReadAllText(Copie(0)), File.ReadAllText(Copie(1)), File.ReadAllText(Copie(2))})
        Assert.Equal(Path.Combine(Backup, Nome.Replace("ARCH2.DB", "PREGEO.INI")), Copie(1))
        Assert.Equal(Path.Combine(Backup, Nome.Replace("ARCH2.DB", "TAF.DB")), Copie(2))
    End Sub

    <Fact>
    Public Sub PdfPubblicoEdEstrattoDalSuoCodice()
        ' [TAGn] sections carry the parts. 1000 and 1001 give the booklet, 2000 and 2001 give the
        ' proposal, and the first and third values of 3000 give the tax code and extract code.
        ' Section 4000 gives the owners without their "9|" prefix, and "<nr>" marks a line break.
        PDF_Modulistica = "testa[TAG1000]|0|PG20|12345|<nr>9|fine\|[/TAG1000][TAG1001]|3|pol|[/TAG1001][TAG2000]|6|ESTRATTO DI MAPPA|<nr>7|x|[/TAG2000]" &
            "[TAG2001]|8|y|[/TAG2001][TAG3000]|RSSMRA|X|COD123|Z[/TAG3000][TAG4000]|9|ROSSI|<nr>9|BIANCHI\|[/TAG4000][TAG5000]|A|B[/TAG5000]"
        EsplodiPDFPubblicoPregeo()
        Assert.Equal(LibrettoTests.Righe("0|PG20|12345|", "9|fine|", "3|pol|"), PDF_TempLibretto)
        Assert.Equal(LibrettoTests.Righe("6|ESTRATTO DI MAPPA|", "7|x|", "8|y|"), PDF_Proposta)
        Assert.Equal({"RSSMRA", "COD123", "ROSSI" & vbCrLf & "BIANCHI", "RSSMRA" & vbCrLf & "X" & vbCrLf & "COD123" & vbCrLf & "ZA" & vbCrLf & "B"},
                     {PDF_CodiceFiscale, PDF_CodiceEstratto, PDF_Possessori, PDF_Varie})

        PregeoTests.CaricaRisorse(NuovoAmbiente())
        File.WriteAllText(CartellaEstratti & "E1.EMP", "|ALTRO|")
        File.WriteAllText(CartellaEstratti & "E2.EMP", "7|x|COD123|y|")
        ' The extract is the .EMP file in CartellaEstratti whose text contains PDF_CodiceEstratto;
        ' when no file matches, EstrattoNome is set to "".
        TrovaEstrattoDaCodiceEstratto()
        Assert.Equal("E2.EMP", OK_GeoPlanimetrie.Pregeo.LibrettoSplit.EstrattoNome)
        PDF_CodiceEstratto = "NESSUNO"
        TrovaEstrattoDaCodiceEstratto()
        Assert.Equal("", OK_GeoPlanimetrie.Pregeo.LibrettoSplit.EstrattoNome)
    End Sub
End Class
