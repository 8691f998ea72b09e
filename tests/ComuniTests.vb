''' <summary>
''' Tests the shared routines of RoutineComuni and nearby modules through their side effects. The
''' side effects checked are files written under OK_Geo.CartellaOK_Geo, helper executables started
''' from Application.StartupPath (each detected by the log file it leaves), and the texts of dialogs
''' returned by Rispondi. Each test begins with NuovoAmbiente and uses PregeoTests.SulServer to
''' place any server file before the routine reads it. Module fields such as RoutineComuni.Logato,
''' Modulo and NomeGuida are set immediately before the call that reads them, so the order of
''' assignments and calls inside a test matters.
''' </summary>
Public Class ComuniTests
    <Fact>
    Public Sub TornaAGeomappaAvviaIlModuloSenzaScaricarloSenzaLicenza()
        NuovoAmbiente()
        ' The module is published on the server first, so that the final assertion shows
        ' ScaricaSoloModulo skipped the download by choice and not because the file was
        ' unavailable.
        PregeoTests.SulServer("www.software.example/rete/moduli/OK_GEOMAPPA.EXE", "MODULO")
        Dim Log As String = Path.Combine(Application.StartupPath, "OK_GEOMAPPA.log")
        File.Delete(Log)
        RoutineComuni.Logato = "-1"
        TornaAGeomappa()
        ' The helper runs on its own; Attendi waits on the condition, and the Assert after it
        ' repeats the check so that a wait that gives up still fails the test.
        Attendi(Function() File.Exists(Log))
        Assert.True(File.Exists(Log))
        RoutineComuni.Modulo = "OK_GEOMAPPA.EXE"
        ScaricaSoloModulo()
        Assert.False(File.Exists(OK_Geo.CartellaOK_Geo & "\TEMP\OK_GEOMAPPA.EXE"))
    End Sub

    <Fact>
    Public Sub ScaricaGuidaScaricaLaGuidaODiceCheNonCe()
        NuovoAmbiente()
        PregeoTests.SulServer("www.software.example/rete/moduli/guida.pdf", "GUIDA")
        RoutineComuni.NomeGuida = "guida.pdf"
        ' Mono opens no document with Process.Start: the guide arrives, the opening fails.
        Record.Exception(Sub() ScaricaGuida())
        ' The server content "GUIDA" arriving under risorse\guide proves the download finished
        ' before the exception ignored above.
        Assert.Equal("GUIDA", File.ReadAllText(OK_Geo.CartellaOK_Geo & "\risorse\guide\guida.pdf"))
        RoutineComuni.NomeGuida = "manca.pdf"
        ' A name absent from the server makes ScaricaGuida show one message, answered "OK", that
        ' names the missing file.
        Dim Visti = Rispondi("OK")
        ScaricaGuida()
        Assert.Contains("manca.pdf", Visti(0))
        Assert.Contains("NON presente!", Visti(0))
    End Sub

    <Fact>
    Public Sub EstraiPngDaPdfMetteIlPngAccantoAlPdf()
        Dim Pdf As String = Path.Combine(NuovoAmbiente(), "mappa.pdf")
        ' This is a minimal PDF with a catalog, a pages tree and one page whose MediaBox is 100
        ' wide and 50 high, so a correctly rendered PNG must be wider than tall (100 > 50).
        File.WriteAllText(Pdf, "%PDF-1.1" & vbLf & "1 0 obj<</Type/Catalog/Pages 2 0 R>>endobj" & vbLf & "2 0 obj<</Type/Pages/Kids[3 0 R]/Count 1>>endobj" & vbLf &
                          "3 0 obj<</Type/Page/Parent 2 0 R/MediaBox[0 0 100 50]>>endobj" & vbLf & "trailer<</Root 1 0 R>>" & vbLf & "%%EOF")
        EStraiPNGDAPDF(Pdf)
        ' The PNG is expected beside the PDF with only its extension changed; Using releases the
        ' bitmap so the file is not left open.
        Using Immagine As New Drawing.Bitmap(Path.ChangeExtension(Pdf, "PNG"))
            Assert.True(Immagine.Width > Immagine.Height)
        End Using
        Dim Rotto As String = Path.Combine(Path.GetDirectoryName(Pdf), "rotto.pdf")
        File.WriteAllText(Rotto, "non un PDF")
        Dim Visti = Rispondi("OK")
        ' Input that is not a PDF makes EStraiPNGDAPDF report "Non è stato trovato!" and leave no
        ' PNG behind.
        EStraiPNGDAPDF(Rotto)
        Assert.Contains("Non è stato trovato!", Visti(0))
        Assert.False(File.Exists(Path.ChangeExtension(Rotto, "PNG")))
    End Sub

    <Fact>
    Public Sub ScattaUnaFotoAvviaSalvaIstantaneaODiceCheEnegliAppunti()
        NuovoAmbiente()
        Dim Log As String = Path.Combine(Application.StartupPath, "OK_SalvaIstantanea.log")
        File.Delete(Log)
        ScattaUnaFoto()
        Attendi(Function() File.Exists(Log))
        Assert.True(File.Exists(Log))
        Dim Visti = Rispondi("OK")
        ' Senza renames the executable only for this call, so ScattaUnaFoto takes its branch for a
        ' missing helper and reports the image copied to the clipboard.
        ExportTests.Senza("OK_SalvaIstantanea.EXE", AddressOf ScattaUnaFoto)
        Assert.Contains("Immagine copiata negli Appunti.", Visti(0))
    End Sub

    <Fact>
    Public Sub MostraVersioneLeggeIlFileDelProgramma()
        ' Run as the program runs it: with no test runner as the entry assembly.
        Dim Dominio As AppDomain = AppDomain.CreateDomain("versione", Nothing, New AppDomainSetup With {.ApplicationBase = Application.StartupPath})
        Try
            ' DoCallBack runs Versione inside the new domain, and the message text comes back
            ' through the domain's data slot "testo", because a String can cross the domain
            ' boundary.
            Dominio.DoCallBack(AddressOf Versione)
            ' The expected text lists the program's assembly attributes, with tabs aligning the
            ' labels and CRLF between lines.
            Assert.Contains("Titolo : " & vbTab & vbTab & "OK_GeoPlanimetrie V. 5.00" & vbCrLf & "Descrizione : " & vbTab & "Planimetrie DOCFA e routine Pregeo" & vbCrLf &
                "Società : " & vbTab & vbTab & "OK_Geo" & vbCrLf & "Nome del File : " & vbTab & "OK_GeoPlanimetrie.exe" & vbCrLf & "Copyright © OK_Geo" & vbCrLf &
                "Marchio : " & vbTab & "OK_Geo" & vbCrLf & "Compilato il : " & vbTab & "5.00", CStr(Dominio.GetData("testo")))
        Finally
            ' Unloading in Finally frees the domain even when the assertion fails.
            AppDomain.Unload(Dominio)
        End Try
    End Sub

    ''' <summary>
    ''' Runs in the other domain: it answers the version dialog and stores the first message text
    ''' under "testo" for the caller to read back.
    ''' </summary>
    Private Shared Sub Versione()
        Dim Visti = Rispondi("OK")
        MostraVersione()
        AppDomain.CurrentDomain.SetData("testo", Visti(0))
    End Sub

    <Fact>
    Public Sub NomeFileFusioneEConnessione()
        Dim Estensione As String = "", Nome As String = ""
        ' A full path is split into the extension without its dot and the name without its
        ' extension: "C:\A\B\nome.ext" gives "ext" and "nome".
        EsplodiNomeFile("C:\A\B\nome.ext", Estensione, Nome)
        Assert.Equal({"ext", "nome"}, {Estensione, Nome})
        NuovoAmbiente()
        Directory.CreateDirectory(OK_Geo.CartellaOK_Geo & "/risorse")
        File.WriteAllText(OK_Geo.CartellaOK_Geo & "/risorse/Mappe.txt", "x")
        AzzeraFusione()
        Assert.False(File.Exists(OK_Geo.CartellaOK_Geo & "/risorse/Mappe.txt"))
        VerificaConnessione()
        ' The expected value comes from this machine's interfaces (1 when any non-loopback
        ' interface is up, otherwise -1), so the assertion holds both on and off a network.
        Dim Rete As Boolean = Array.Exists(Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces(),
            Function(N) N.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up AndAlso N.NetworkInterfaceType <> Net.NetworkInformation.NetworkInterfaceType.Loopback)
        Assert.Equal(If(Rete, 1, -1), RoutineComuni.Connessione)
    End Sub

    <Fact>
    Public Sub IlControlloDellaLicenzaNonConcedeMai()
        NuovoAmbiente()
        PregeoTests.SulServer("software.example/ok_geomappa/login.txt", "TUTTI")
        ' Any exception from TempoScadutoOld is ignored; the assertions only check that it still
        ' sets Versione to "5.00" and leaves Logato at "-1" even though login.txt is present.
        Record.Exception(Sub() TempoScadutoOld())
        Assert.Equal("5.00", TEMPOSCADUTO.Versione)
        Assert.Equal("-1", RoutineComuni.Logato)
    End Sub
End Class
