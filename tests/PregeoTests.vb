Public Class PregeoTests
    Private Shared ReadOnly Server As String = Environment.GetEnvironmentVariable("SERVER_STUB")

    ''' <summary>A file of the stand-in server, for the host and the path given.</summary>
    Public Shared Sub SulServer(Percorso As String, Testo As String)
        Dim F As String = Path.Combine(Server, Percorso)
        Directory.CreateDirectory(Path.GetDirectoryName(F))
        File.WriteAllText(F, Testo)
    End Sub

    ''' <summary>Pregeo's own folders, as its installation leaves them, under the drive "C:".</summary>
    Public Shared Function InstallaPregeo(Cartella As String) As String
        Dim Pregeo As String = Path.Combine(Cartella, "C:", "pregeo")
        Directory.CreateDirectory(Path.Combine(Pregeo, "arch"))
        Directory.CreateDirectory(Path.Combine(Pregeo, "estratti"))
        Directory.CreateDirectory(Path.Combine(Cartella, "C:", "fiducial", "dati"))
        Return Pregeo
    End Function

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
        Assert.Equal("[DISCHI]" & vbCrLf & "DskAPPLexe=C:" & vbCrLf & "DskAPPLada=C:" & vbCrLf & "DskAPPLtmp=C:" & vbCrLf, File.ReadAllText("/pregeo.ini"))
        Assert.Equal("C:", Pregeo.DrivePregeoProg)
        Assert.Equal("@ROMA                    RM@", Pregeo.Comuni)
        Assert.Contains("RM,ROMA" & vbCrLf, OK_Geo.Prosigle)
        Assert.Equal("AL,CASALE MON.TO (AL)", OK_Geo.Collegi(2))
        Assert.Equal("GEOMETRA", OK_Geo.AlboSplit(3))
        Assert.StartsWith("Originale Precedente ---" & vbCrLf & "NULLA                000", OK_Geo.Qualita)
        Assert.Equal(1, Pregeo.PregeoSiNo)
        Assert.Equal("DXF1", File.ReadAllText(Path.Combine(Application.StartupPath, "OK_GeoMappa1.DXF")))
        Assert.False(File.Exists(Path.Combine(Application.StartupPath, "OK_GeoMappa2.DXF")))
    End Sub

    <Fact>
    Public Sub SalvaTecnicoEProvinciaSonoRilettiDaCaricaRisorsePregeo()
        Dim Cartella As String = NuovoAmbiente()
        Dim Arch As String = Path.Combine(InstallaPregeo(Cartella), "arch")
        File.WriteAllText(Path.Combine(Arch, "comunt.dat"), "@LATINA                  LT@")
        TogliDaApp("comunt.dat")
        File.WriteAllText("/pregeo.ini", "[DISCHI]" & vbCrLf & "DskAPPLexe=C:" & vbCrLf)
        CaricaRisorsePregeo()
        Environment.CurrentDirectory = Cartella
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
        SalvaProvinciaCompetenza()
        Pregeo.LibrettoSplit = New SplitLibretto()
        Pregeo.DrivePregeoADA = "" : Pregeo.MisurateAssociate = "" : Pregeo.Default_GFSIZE = "" : Pregeo.Default_MessaggiOn = ""
        CaricaRisorsePregeo()
        Environment.CurrentDirectory = Cartella
        Assert.Equal("@LATINA                  LT@", Pregeo.Comuni)
        Assert.Equal({"C:", "D:", "E:", "DIST.TXT", "12", "1"}, {Pregeo.DrivePregeoProg, Pregeo.DrivePregeoADA, Pregeo.DrivePregeoTMP, Pregeo.MisurateAssociate, Pregeo.Default_GFSIZE, Pregeo.Default_MessaggiOn})
        With Pregeo.LibrettoSplit
            Assert.Equal({"ROSSI", "MARIO", "GEOMETRA", "ROMA", "RM", "RSSMRA70A01H501X", "1234", "ROSSI MARIO"}, {.TecnicoCognome, .TecnicoNome, .TecnicoQualifica, .TecnicoProvincia, .TecnicoSiglaProvincia, .TecnicoCodiceFiscale, .TecnicoNumeroIscrizione, .Tecnico})
            Assert.Equal({"PG2012345", "2012345", "LT"}, {.NomeLibrettoDat, .PregeoProtocollo, .ProvinciaSigla})
            Assert.StartsWith("LT", .PregeoSiglaProvDiComp)
        End With
    End Sub

    <Fact>
    Public Sub ArchiviaTecnicoAggiungeUnNuovoESostituisceUnoNoto()
        NuovoAmbiente()
        SplitTecnico("rossi mario|GEOMETRA|ROMA|RSSMRA|1234|RM|r@x.it|06123")
        ArchiviaTecnico()
        SplitTecnico("BIANCHI ANNA|ARCHITETTO")
        ArchiviaTecnico()
        SplitTecnico("ROSSI MARIO|GEOMETRA|ROMA|RSSMRA|1234|RM|r@x.it|06999")
        ArchiviaTecnico()
        Assert.Equal("ROSSI MARIO|GEOMETRA|ROMA|RSSMRA|1234|RM|r@x.it|06999|" & vbCrLf & "BIANCHI ANNA|ARCHITETTO|||||||" & vbCrLf,
                     File.ReadAllText(OK_Geo.CartellaOK_GeoRISORSE & "\TECNICI.txt"))
    End Sub
End Class
