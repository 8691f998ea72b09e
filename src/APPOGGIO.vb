Imports System.Text
Imports System.Security.Cryptography
Imports System.Drawing.Imaging
Imports System.Net
Imports System.Reflection
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Drawing.Printing
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Threading
Imports System.Data.OleDb
Imports System.Runtime.InteropServices.Marshal

Partial Module Pregeo

    ''' <summary>
    ''' Declares only fields, all strings except the Integer EstrattoProssimoPunto, so the format of
    ''' each value depends entirely on whatever code assigns it.
    ''' </summary>
    Public Structure SplitLibretto

        Dim Libretto As String
        Dim SoloLibretto As String
        Dim NomeLibrettoDat As String
        Dim IndiceLibretto As String
        Dim NomeLibretto As String
        Dim LibrettoData As String
        Dim LibrettoProtocollo As String
        Dim LibrettoCFComune As String
        Dim LibrettoSoloCF As String
        Dim LibrettoSezione As String
        Dim LibrettoFoglio As String
        Dim LibrettoFoglioNumerico As String
        Dim LibrettoAllegato As String
        Dim LibrettoMappali As String
        Dim LibrettoQMedia As String
        Dim LibrettoEstMedia As String
        Dim LibrettoVersionePregeo As String
        Dim LibrettoPrecisioni As String
        Dim LibrettoTipologiaPregeo As String
        Dim LibrettoTipologiaGeoMappa As String
        Dim LibrettoStrumentazione As String
        Dim RigaZero As String
        Dim RigaNove As String
        Dim Riga12 As String
        Dim Riga45 As String
        Dim Riga8 As String
        Dim Relazione As String
        Dim Censuario As String
        Dim Riga7 As String
        Dim Riga7Split As String
        Dim PF As String
        Dim Proposta As String
        Dim Poligonali As String
        Dim Titolari As String

        Dim Estratto As String
        Dim EstrattoNome As String
        Dim EstrattoNomeCompleto As String
        Dim EstrattoNomePNG As String
        Dim EstrattoNomeEMP As String
        Dim EstrattoNomeSMP As String
        Dim EstrattoNomeZIP As String
        Dim Estratto0 As String
        Dim EstrattoComune As String
        Dim EstrattoMappali As String
        Dim EstrattoMappaliStralciati As String
        Dim EstrattoFoglio As String
        Dim EstrattoProvincia As String
        Dim Estratto8 As String
        Dim EstrattoPF8 As String
        Dim Estratto7 As String
        Dim EstrattoPFCART As String
        Dim EstrattoDITTA As String
        Dim EstrattoDISTANZA As String
        Dim EstrattoPARTICELLA As String
        Dim EstrattoDISTORSIONE As String
        Dim EstrattoSCALAORIGINARIA As String
        Dim EstrattoINQUADRAMENTO As String
        Dim EstrattoEstMedia As String
        Dim EstrattoProssimoPunto As Integer


        Dim Tecnico As String
        Dim TecnicoCognome As String
        Dim TecnicoNome As String
        Dim TecnicoQualifica As String
        Dim TecnicoProvincia As String
        Dim TecnicoSiglaProvincia As String
        Dim TecnicoCodiceFiscale As String
        Dim TecnicoNumeroIscrizione As String
        Dim TecnicoTelefono As String
        Dim TecnicoEmail As String
        Dim Provincia As String
        Dim ProvinciaSigla As String
        Dim PregeoSiglaProvDiComp As String
        Dim PregeoProtocollo As String

    End Structure

End Module

''' <summary>
''' Its routines pass data through shared module-level fields (Modulo, NomeGuida, FileRemoto,
''' FileLocale, ModuloDaAttivare), so each caller must set the relevant field before calling the
''' routine.
''' </summary>
Module RoutineComuni

    ''' <summary>
    ''' Bare executable file name, used unchanged both as the name on the server and as the name in
    ''' the startup folder.
    ''' </summary>
    Public Modulo As String
    Public NomeGuida As String
    ''' <summary>
    ''' Declared as a String, but Login assigns -1 or 1 and other code tests it with Logato &gt; 0
    ''' through implicit numeric conversion; before Login runs it is Nothing, which converts to 0,
    ''' so the tests fail.
    ''' </summary>
    Public Logato As String
    ''' <summary>
    ''' -1 means no network interface is available and 1 means one is; only VerificaConnessione sets
    ''' it.
    ''' </summary>
    Public Connessione As Integer

    ''' <summary>
    ''' Downloads a fresh copy only when Logato is positive and the marker file holds "1". It then
    ''' launches the startup-folder copy in every case, so without a download the copy already there
    ''' is what runs.
    ''' </summary>
    Public Sub ScaricaModulo()
        Dim NonChiederloPiu As String
        NonChiederloPiu = ""
        If Logato > 0 Then
            If Dir(CartellaOK_Geo & "\risorse\cfg\NONCHIEDERMELO_PIU.TXT", FileAttribute.Normal) <> "" Then
                NonChiederloPiu = My.Computer.FileSystem.ReadAllText(CartellaOK_Geo & "\risorse\cfg\NONCHIEDERMELO_PIU.TXT")
            End If

            ' Shell returns without waiting, so this hidden cache-clearing command may still be
            ' running when the download begins.
            Shell("RunDll32.exe InetCpl.cpl,ClearMyTracksByProcess 260", AppWinStyle.Hide)
            FileRemoto = "https://www.software.example/rete/moduli/" & Modulo
            FileLocale = CartellaOK_Geo & "\TEMP\" & Modulo
            ' ReadAllText returns the raw content, so the marker file must contain exactly "1"
            ' with no trailing newline or spaces.
            If NonChiederloPiu = "1" Then
                ' The old temporary copy is removed first, so the existence check after
                ' DownLoadDiretto reflects only this download.
                If Dir(FileLocale, FileAttribute.Normal) <> "" Then Kill(FileLocale)
                DownLoadDiretto()
                If Dir(FileLocale, FileAttribute.Normal) = "" Then
                    MsgBox("Il file " & FileLocale & vbCrLf & vbCrLf & " NON è stato trovato!")
                    ' On failure FileLocale is pointed back at the startup copy, and the shared
                    ' field keeps that value for later users.
                    FileLocale = Application.StartupPath & "\" & Modulo
                Else
                    ' The fresh download is placed where the launch below looks for it.
                    FileCopy(FileLocale, Application.StartupPath & "\" & Modulo)
                End If
            End If
        End If
        ' Process.Start throws if the executable is absent from the startup folder.
        Process.Start(Application.StartupPath & "\" & Modulo)
    End Sub

    ''' <summary>
    ''' Follows the same login check, marker test and download steps as ScaricaModulo but never
    ''' launches the executable.
    ''' </summary>
    Public Sub ScaricaSoloModulo()
        Dim NonChiederloPiu As String
        NonChiederloPiu = ""
        If Logato > 0 Then

            If Dir(CartellaOK_Geo & "\risorse\cfg\NONCHIEDERMELO_PIU.TXT", FileAttribute.Normal) <> "" Then
                NonChiederloPiu = My.Computer.FileSystem.ReadAllText(CartellaOK_Geo & "\risorse\cfg\NONCHIEDERMELO_PIU.TXT")
            End If

            Shell("RunDll32.exe InetCpl.cpl,ClearMyTracksByProcess 260", AppWinStyle.Hide)
            FileRemoto = "https://www.software.example/rete/moduli/" & Modulo
            FileLocale = CartellaOK_Geo & "\TEMP\" & Modulo
            If NonChiederloPiu = "1" Then
                If Dir(FileLocale, FileAttribute.Normal) <> "" Then Kill(FileLocale)
                DownLoadDiretto()

                If Dir(FileLocale, FileAttribute.Normal) = "" Then
                    MsgBox("Il file " & FileLocale & vbCrLf & vbCrLf & " NON è stato trovato!")
                    FileLocale = Application.StartupPath & "\" & Modulo
                Else
                    FileCopy(FileLocale, Application.StartupPath & "\" & Modulo)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Downloads the guide regardless of Logato or the marker file, replacing any local copy.
    ''' </summary>
    Public Sub ScaricaGuida()
        FileRemoto = "https://www.software.example/rete/moduli/" & NomeGuida
        FileLocale = CartellaOK_Geo & "\risorse\guide\" & NomeGuida
        If Dir(FileLocale, FileAttribute.Normal) <> "" Then
            ' Once reached, On Error Resume Next stays active for the rest of the routine, so
            ' later download or launch errors are skipped silently. When no old guide exists it is
            ' never enabled.
            On Error Resume Next
            Kill(FileLocale)
        End If

        DownLoadDiretto()
        If Dir(FileLocale, FileAttribute.Normal) <> "" Then
            Process.Start(FileLocale)
        Else
            MsgBox("Guida " & vbCrLf & vbCrLf & NomeGuida & vbCrLf & vbCrLf & "NON presente!")
        End If

    End Sub

    ''' <summary>
    ''' Expects ModuloDaAttivare to be set. It stops running instances of that program, then hands
    ''' off to ScaricaModulo to refresh the program and start it.
    ''' </summary>
    Public Sub AttivaModulo()

        ' End terminates the whole application immediately whenever that executable is present in
        ' the startup folder, so none of the steps below run.
        If Dir(Application.StartupPath & "\DP2000.EXE", FileAttribute.Normal) <> "" Then End
        ' Uppercases the name and strips the folder and extension, for example "c:\x\tool.exe"
        ' becomes "TOOL".
        ModuloDaAttivare = Path.GetFileNameWithoutExtension(UCase(ModuloDaAttivare))
        ' Processes are killed first, so the loop below only sees instances that survived. Each
        ' one costs a one-second wait.
        ChiudiPregeo(ModuloDaAttivare)
        For Each p As Process In Process.GetProcessesByName(ModuloDaAttivare)
            Threading.Thread.Sleep(1000)
            ' The comparison is exact and case-sensitive against the uppercased name, so a window
            ' titled any other way is left open.
            If p.MainWindowTitle = ModuloDaAttivare Then
                p.CloseMainWindow()
            End If

        Next
        ' The ".EXE" suffix is added back because Modulo must be a full file name for the download
        ' and launch paths.
        Modulo = ModuloDaAttivare & ".EXE"
        ScaricaModulo()
    End Sub

    ''' <summary>
    ''' Forcibly kills every process with the given name. On Error Resume Next ignores failures such
    ''' as a process that has already exited or one that cannot be accessed.
    ''' </summary>
    Sub ChiudiPregeo(NomeProcesso As String)
        On Error Resume Next
        For Each p As Process In Process.GetProcessesByName(NomeProcesso)
            p.Kill()
        Next p
    End Sub

    ''' <summary>
    ''' The displayed version "5.00" is fixed text, and only the compile line comes from the file's
    ''' version resource.
    ''' </summary>
    Public Sub MostraVersione()
        Dim TestoVersione As String
        ' ProductName is used as the file name exactly as it stands, so GetVersionInfo throws
        ' unless a file with exactly that name exists in the startup folder.
        Dim FileName = Application.StartupPath & "\" & Application.ProductName

        Dim fv = FileVersionInfo.GetVersionInfo(FileName)
        Dim versionCompile = fv.FileVersion
        TestoVersione = "Titolo : " & vbTab & vbTab & My.Application.Info.Title & " V. " & "5.00" & vbCrLf & _
"Descrizione : " & vbTab & My.Application.Info.Description & vbCrLf & _
            "Società : " & vbTab & vbTab & My.Application.Info.CompanyName & vbCrLf & _
            "Nome del File : " & vbTab & My.Application.Info.ProductName & vbCrLf & _
            My.Application.Info.Copyright & vbCrLf & _
                  "Marchio : " & vbTab & My.Application.Info.Trademark & vbCrLf & _
                  "Compilato il : " & vbTab & versionCompile

        MsgBox(TestoVersione)
    End Sub

    Public Sub TornaAGeomappa()
        ModuloDaAttivare = "OK_GeoMappa.EXE"
        AttivaModulo()
    End Sub

    ''' <summary>
    ''' Reflects only whether some network interface is up, not whether the download server can be
    ''' reached.
    ''' </summary>
    Public Sub VerificaConnessione()
        Connessione = -1
        If My.Computer.Network.IsAvailable Then
            Connessione = 1
        Else

        End If

    End Sub


    ''' <summary>
    ''' The extension comes from the last dot of the whole path, and the name runs from after the
    ''' last backslash up to its first dot. Example: "C:\d.v2\a.tar.gz" gives Estensione "gz" and
    ''' NomeDelFile "a". Without any dot, Estensione is the whole input.
    ''' </summary>
    Public Sub EsplodiNomeFile(ByRef NomeIntero As String, ByRef Estensione As String, ByRef NomeDelFile As String)
        Dim TempSplit
        TempSplit = Split(NomeIntero, ".")
        Estensione = TempSplit(UBound(TempSplit))
        TempSplit = Split(Mid(NomeIntero, InStrRev(NomeIntero, "\") + 1), ".")
        NomeDelFile = TempSplit(0)
    End Sub

    ''' <summary>
    ''' Builds the target name by replacing the text after the last dot, so "C:\m\map.pdf" becomes
    ''' "C:\m\map.PNG". The PDF goes through fixed names in Documents, an external converter, then
    ''' MakeTrasparent, and the result is copied to the target.
    ''' </summary>
    Public Sub EStraiPNGDAPDF(ByRef NomeFilePDF As String)
        Dim ProcessoPdfToPng As Process
        Dim NomeFilePNG = ""
        Dim TempSplit
        TempSplit = Split(NomeFilePDF, ".")
        TempSplit(UBound(TempSplit)) = "PNG"
        NomeFilePNG = Join(TempSplit, ".")
        ' The handler also catches errors raised inside MakeTrasparent, so a missing converter
        ' output does not stop the routine and is reported by the check further down.
        On Error Resume Next
        If System.IO.File.Exists(NomeFilePNG) Then
            Dim rs As DialogResult
            rs = MessageBox.Show(NomeFilePNG & " Esistente!" & vbCrLf & _
                                 " Vuoi continuare e Sovrascrivere?", "File Estratto Esistente", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
            If rs = DialogResult.Yes Then
                System.IO.File.Delete(NomeFilePNG)
            Else
                Exit Sub
            End If

        End If

        System.IO.File.Copy(NomeFilePDF, My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_pdftopng.PDF", True)
        ' Outputs from earlier runs are deleted so the final existence check only succeeds for
        ' this run; File.Delete does not throw when the file is absent.
        System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_pdftopng.PNG")
        System.IO.File.Delete(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_pdftopng1.PNG")
        ' No arguments are passed, so the fixed Documents file names are the only link between
        ' this routine and the converter.
        ProcessoPdfToPng = System.Diagnostics.Process.Start(Application.StartupPath & "\OK_pdftopng.exe")
        ' Waiting for the converter ensures the PNG is complete before it is read.
        ProcessoPdfToPng.WaitForExit()

        ' The shared download fields are reused here as the input and output paths of
        ' MakeTrasparent, overwriting any earlier values.
        FileRemoto = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_pdftopng.PNG"
        FileLocale = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_pdftopng1.PNG"

        MakeTrasparent()
        If Not System.IO.File.Exists(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_pdftopng1.PNG") Then
            MsgBox("Il file " & My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_pdftopng1.PNG" & vbCrLf & "Non è stato trovato!")
        Else
            System.IO.File.Copy(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_pdftopng1.PNG", NomeFilePNG, True)
        End If

    End Sub

    ''' <summary>
    ''' Reads the image at FileRemoto, reduces it to a 1-bit indexed copy, and saves that copy to
    ''' FileLocale.
    ''' </summary>
    Sub MakeTrasparent()
        Dim originalImage As Bitmap = New Bitmap(FileRemoto.Replace("\"c, Path.DirectorySeparatorChar))
        Dim rect As Rectangle = New Rectangle(0, 0, originalImage.Width, originalImage.Height)
        If Dir(FileLocale, FileAttribute.Normal) <> "" Then Kill(FileLocale)
        Dim clonedBitmap As Bitmap = originalImage.Clone(rect, Imaging.PixelFormat.Format1bppIndexed)
        ' The clone is independent of the source, so the source bitmap and its file lock are
        ' released before saving.
        originalImage.Dispose()
        clonedBitmap.Save(FileLocale.Replace("\"c, Path.DirectorySeparatorChar))
        clonedBitmap.Dispose()
    End Sub

    ''' <summary>
    ''' The clipboard is cleared first so the only image on it comes from the Alt+Print Screen
    ''' keystroke sent next.
    ''' </summary>
    Sub ScattaUnaFoto()
        Clipboard.Clear()
        SendKeys.Send("%{PRTSC}")
        ' The helper program is started without waiting. Without it, the capture simply remains on
        ' the clipboard.
        If Dir(Application.StartupPath & "\OK_SalvaIstantanea.EXE", FileAttribute.Normal) <> "" Then
            Process.Start(Application.StartupPath & "\OK_SalvaIstantanea.EXE")
        Else

            MsgBox("Immagine copiata negli Appunti.")
        End If


    End Sub

    ''' <summary>
    ''' Performs the same 1-bit conversion as MakeTrasparent, but takes its source from the
    ''' clipboard. Clipboard.GetImage returns Nothing when no image is present, and the Bitmap
    ''' constructor then throws.
    ''' </summary>
    Sub Trasparenzia(ByVal Trasparente As String)
        ' then make the new image from the clipboard
        Dim originalImage As Bitmap = New Bitmap(Clipboard.GetImage)
        Dim rect As Rectangle = New Rectangle(0, 0, originalImage.Width, originalImage.Height)
        Dim clonedBitmap As Bitmap = originalImage.Clone(rect, Imaging.PixelFormat.Format1bppIndexed)
        originalImage.Dispose()
        clonedBitmap.Save(Trasparente)
        clonedBitmap.Dispose()

    End Sub

    ''' <summary>
    ''' Does nothing when Mappe.txt is absent.
    ''' </summary>
    Public Sub AzzeraFusione()

        If Dir(CartellaOK_Geo & "\risorse\Mappe.txt", FileAttribute.Normal) <> "" Then
            Kill(CartellaOK_Geo & "\risorse\Mappe.txt")
        End If
    End Sub

End Module

''' <summary>
''' Login identifies the machine by its disk hardware IDs and checks each one, encrypted, against a
''' list read either from the server or from a per-day cache file.
''' </summary>
Module TEMPOSCADUTO

    Public Versione As String

    Public Sub TempoScadutoOld()
        Versione = "5.00"
        Login()
    End Sub

    ''' <summary>
    ''' Logato is set to -1 at the start and becomes 1 only when an encrypted disk ID is found in
    ''' the list.
    ''' </summary>
    Public Sub Login()

        Dim strComputer As String
        Dim colDiskDrives, colLogicalDisks As Object
        Dim colPartitions As Object
        Dim objWMIService As Object
        Dim objDiskDrive As Object
        Dim objPartition As Object
        Dim objLogicalDisk As Object
        Dim ChiaveUnica As String = ""
        Dim txtQuery As String
        Dim TestoDaLeggere As String
        Logato = -1
        Dim Chiave As String
        Chiave = ""
        strComputer = "."
        objWMIService = GetObject("winmgmts:{impersonationLevel=Impersonate}!//" & strComputer)
        colDiskDrives = objWMIService.ExecQuery _
    ("SELECT Caption, DeviceID, PNPDeviceID FROM Win32_DiskDrive")
        ' Walks from each physical drive to its partitions and then to their logical disks. It
        ' adds one line per logical disk, for example "C:" & "\" & "IDE\X" giving "C:\IDE\X", each
        ' line ending with CRLF.
        For Each objDiskDrive In colDiskDrives
            txtQuery = "ASSOCIATORS OF {Win32_DiskDrive.DeviceID='" _
            & objDiskDrive.DeviceID & "'} WHERE AssocClass = " _
            & "Win32_DiskDriveToDiskPartition"
            colPartitions = objWMIService.ExecQuery(txtQuery)

            For Each objPartition In colPartitions
                colLogicalDisks = objWMIService.ExecQuery("ASSOCIATORS OF " _
                    & "{Win32_DiskPartition.DeviceID='" _
                    & objPartition.DeviceID & "'} WHERE AssocClass = " _
                    & "Win32_LogicalDiskToPartition")

                For Each objLogicalDisk In colLogicalDisks
                    ChiaveUnica = ChiaveUnica & objLogicalDisk.DeviceID & "\" & objDiskDrive.PNPDeviceID & vbCrLf
                Next
            Next
        Next

        ' A missing network only triggers a warning, and the check continues with whatever text it
        ' can get.
        VerificaConnessione()
        If Connessione = -1 Then
            MsgBox("NON sei connesso alla rete!" & vbCrLf & "Alcune parti di OK_GeoMappa potrebbero non essere accessibili!")
        End If
        ' Today's date, in the current culture's format, with slashes replaced so the encrypted
        ' result can serve as a file name. This creates a separate cache file for each day.
        Chiave = Today
        Chiave = Replace(Chiave, "/", "_")
        DaCriptare = Chiave
        Criptare()
        Chiave = Criptato
        System.IO.Directory.CreateDirectory(CartellaOK_Geo & "\risorse\login")

        FileRemoto = "https://www.software.example/ok_geomappa/login.txt"
        FileLocale = CartellaOK_Geo & "\risorse\login\" & Chiave & ".txt"

        If Dir(FileLocale, FileAttribute.Normal) = "" Then
            ' On the first run of a day, the cache files from previous days are removed.
            If Dir(CartellaOK_Geo & "\risorse\login\*.*", FileAttribute.Normal) <> "" Then Kill(CartellaOK_Geo & "\risorse\login\*.*")

            Dim url As String = "https://software.example/ok_geomappa/login.txt"
            Dim textBuscado As String

            ' The list is read into memory rather than saved, so the cache file is only written
            ' after a successful match.
            Using client As New WebClient()
                Try
                    Dim stream As Stream = client.OpenRead(url)
                    Dim reader As New StreamReader(stream)

                    textBuscado = reader.ReadToEnd()
                Catch ex As Exception
                    MessageBox.Show(String.Format("Errore durante il download del file di testo: {0}", ex.Message))
                End Try
            End Using

            TestoDaLeggere = textBuscado


        Else
            ' The cache contains just the encrypted key that matched on an earlier run the same
            ' day, so the loop below matches against that key alone.
            TestoDaLeggere = My.Computer.FileSystem.ReadAllText(FileLocale)
        End If

        Dim txtSerialeAppoggio
        Dim Aa As Long
        txtSerialeAppoggio = Split(ChiaveUnica, vbCrLf)
        ' The trailing CRLF leaves an empty last element, and stopping at UBound - 1 skips it.
        For Aa = 0 To UBound(txtSerialeAppoggio) - 1
            ' Dropping the first three characters removes the drive prefix, so "C:\IDE\X" becomes
            ' "IDE\X". Every logical disk on the same physical drive therefore yields the same
            ' key.
            DaCriptare = Mid(txtSerialeAppoggio(Aa), 4)
            Criptare()
            ' InStr performs a substring match, so the encrypted key may appear anywhere in the
            ' text.
            If InStr(TestoDaLeggere, Criptato) > 0 Then
                Logato = 1
                ' Overwrites the cache with only the matching key, in ASCII. When nothing matches,
                ' no cache is written and the next Login downloads the list again.
                My.Computer.FileSystem.WriteAllText(FileLocale, Criptato, False, System.Text.Encoding.ASCII)

                Exit For
            End If


        Next

    End Sub

End Module
