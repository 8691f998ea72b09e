' Saves a survey booklet (libretto) held in LibrettoSplit into an external Pregeo installation, or
' into a DAT file when IOPRE.exe is absent. SalvaLibrettoInPregeo drives the flow:
' SalvaProvinciaCompetenza builds the province section and then calls SalvaTecnicoInPregeoINI to
' rewrite pregeo.ini, and ConfiguraIOPRE sets AppPath before any TEMP file is written. Hand-off
' files in AppPath\TEMP are written first, then IOPRE.exe is run once per command and waited on,
' so each step sees the previous one's result. ComponiPF and ScomponiPF convert a parcel name's
' second "/" part between its numeric and letter-prefixed forms.
Partial Module Pregeo
    ''' <summary>
    ''' Module-level state shared by every routine here; the section strings (Dischi, Defaultini,
    ''' DatiRedattore, DatiTecnico, LastProt, ProvDiComp, TipoCatasto) are kept between calls and
    ''' reassembled into PregeoINI.
    ''' </summary>
    Public AppPath, MisurateAssociate, PFNomePrima, PFNomeDopo, EstrattoDiMappaSMP, ElencoLibretti, PregeoINI, DrivePregeoProg, DrivePregeoADA, DrivePregeoTMP, Dischi, ProvDiComp, TipoCatasto, DatiRedattore, DatiTecnico, LastProt, Defaultini As String
    Public TipologiaAutomatizzata As Integer
    Public Default_GFSIZE, Default_LibrettoOn, Default_GraficaOn, Default_ElaborazioneOn, Default_PoligonaleOn, Default_SuperficiOn As String
    ''' <summary>
    ''' These have no As clause, so they are Object; they are only concatenated into the DEFAULT
    ''' section.
    ''' </summary>
    Public Default_ModelloOn, Default_BckOn, Default_MessaggiOn
    Public PercorsoWindows As String


    Public Sub SalvaTecnicoInPregeoINI()
        With LibrettoSplit
            Dischi = "DISCHI]" & vbNewLine
            ' The FILE_DISTANZETAF key is only written when a file name is set, so an empty value
            ' drops the key instead of writing it blank.
            If MisurateAssociate <> "" Then
                Dischi += "FILE_DISTANZETAF=" & MisurateAssociate & vbNewLine
            End If
            Dischi += "DskAPPLexe=" & DrivePregeoProg & vbNewLine & "DskAPPLada=" & DrivePregeoADA & vbNewLine & "DskAPPLtmp=" & DrivePregeoTMP & vbNewLine

            Defaultini = "DEFAULT]" & vbNewLine & "GFSIZE=" & Default_GFSIZE & vbNewLine & "LibrettoOn=" & Default_LibrettoOn & vbNewLine & "GraficaOn=" & Default_GraficaOn & vbNewLine & "ElaborazioneOn=" & Default_ElaborazioneOn & vbNewLine & "PoligonaleOn=" & Default_PoligonaleOn & vbNewLine & "SuperficiOn=" & Default_SuperficiOn & vbNewLine & "ModelloOn=" & Default_ModelloOn & vbNewLine & "BckOn=" & Default_BckOn & vbNewLine & "MessaggiOn=" & Default_MessaggiOn & vbNewLine

            DatiRedattore = "DATI REDATTORE]" & vbNewLine & "cognome=" & .TecnicoCognome & vbNewLine & "nome=" & .TecnicoNome & vbNewLine & "qualifica=" & .TecnicoQualifica & vbNewLine & "provincia=" & .TecnicoProvincia & vbNewLine & "sigla prov.=" & .TecnicoSiglaProvincia & vbNewLine & "codc=" & .TecnicoCodiceFiscale & vbNewLine & "numero=" & .TecnicoNumeroIscrizione & vbNewLine

            ' This overwrites Tecnico with "cognome nome", replacing the value SplitTecnico may
            ' have set.
            .Tecnico = .TecnicoCognome & " " & .TecnicoNome
            DatiTecnico = "DATI TECNICO]" & vbNewLine & "nome=" & .Tecnico & vbNewLine

            ' The name recorded is whatever NomeLibrettoDat holds when this runs.
            LastProt = "LAST_PROT]" & vbNewLine & "ultimoprot=" & .NomeLibrettoDat & vbNewLine
        End With

        ' TipoCatasto and ProvDiComp are inserted as they are, so they must already be in "NAME]"
        ' plus newline form; ProvDiComp comes from SalvaProvinciaCompetenza. The file is
        ' overwritten, not appended to, and with ASCII encoding any non-ASCII character is written
        ' as "?".
        PregeoINI = "[" & Dischi & "[" & TipoCatasto & "[" & DatiRedattore & "[" & LastProt & "[" & Defaultini & "[" & ProvDiComp & "[" & DatiTecnico
        My.Computer.FileSystem.WriteAllText(PercorsoWindows & "\pregeo.ini", PregeoINI, False, System.Text.Encoding.ASCII)
    End Sub
    Public Sub SalvaProvinciaCompetenza()
        ProvDiComp = "PROV_DI_COMP]" & vbNewLine & "Provincia=" & LibrettoSplit.PregeoSiglaProvDiComp & vbNewLine
        My.Computer.FileSystem.WriteAllText(DrivePregeoProg & "\pregeo\default", LibrettoSplit.PregeoSiglaProvDiComp, False, System.Text.Encoding.ASCII)
        SalvaTecnicoInPregeoINI()
    End Sub
    Public Sub SplitTecnico(StringaTecnico As String)
        Dim TECN As Object
        ' The seven extra "|" make the split return at least eight elements, so indices 0 to 7
        ' always exist. For example, "ROSSI MARIO|GEOMETRA" gives Tecnico "ROSSI MARIO",
        ' TecnicoQualifica "GEOMETRA" and empty strings for the rest.
        TECN = Split(StringaTecnico & "|||||||", "|")
        With LibrettoSplit
            .Tecnico = UCase(TECN(0))
            .TecnicoQualifica = TECN(1)
            .TecnicoProvincia = TECN(2)
            .TecnicoCodiceFiscale = TECN(3)
            .TecnicoNumeroIscrizione = TECN(4)
            .TecnicoSiglaProvincia = TECN(5)
            .TecnicoEmail = TECN(6)
            .TecnicoTelefono = TECN(7)
        End With
    End Sub
    Public Sub SalvaLibrettoInPregeo()
        Dim LIBRETTI As Object
        Dim TMP As String
        Dim TMP2 As String
        Dim Z As Long
        Dim Info As Object
        Dim ESTRATTO_DI_MAPPA As String


        With LibrettoSplit
            SalvaProvinciaCompetenza()
            ' ConfiguraIOPRE must run first, because the writes below build their paths from the
            ' AppPath it sets.
            ConfiguraIOPRE()

            My.Computer.FileSystem.WriteAllText(AppPath & "\TEMP\IMPORTA_LIBRETTO.TXT", .SoloLibretto, False, System.Text.Encoding.ASCII)
            If LibrettoSplit.EstrattoNome <> "" Then
                My.Computer.FileSystem.WriteAllText(AppPath & "\TEMP\ASSOCIA_ESTRATTO.TXT", .EstrattoNome, False, System.Text.Encoding.ASCII)
            End If
            ' The proposal file is emptied here and is only filled by the TipologiaAutomatizzata =
            ' 1 branch below.
            My.Computer.FileSystem.WriteAllText(AppPath & "\TEMP\importa_proposta.TXT", "", False, System.Text.Encoding.ASCII)

            LIBRETTI = Split(.Libretto, vbNewLine)
            TMP = LIBRETTI(0)
            LIBRETTI = Split(TMP, "|")
            ' The key is the last two characters of field 1 of the booklet's first line plus field
            ' 2. For "X|AB12|345|..." it is "12345". The same rule is applied to each entry in the
            ' list below.
            .NomeLibrettoDat = Microsoft.VisualBasic.Right(LIBRETTI(1), 2) & LIBRETTI(2)




            If System.IO.File.Exists(Application.StartupPath + "\iopre.exe") = True Then
                Dim RUN_IOPRE As Process = Nothing
                Dim StartInfo As New ProcessStartInfo
                StartInfo.FileName = Application.StartupPath + "\IOPRE.exe"
                StartInfo.Verb = "runas" 'run as administrator
                StartInfo.Arguments = "ELENCO_LIBRETTI"
                StartInfo.WindowStyle = ProcessWindowStyle.Normal
                StartInfo.UseShellExecute = True
                RUN_IOPRE = Process.Start(StartInfo)
                ' Each IOPRE command runs elevated through the shell and is waited on. This keeps
                ' the list, delete, create and associate steps in order.
                RUN_IOPRE.WaitForExit()
                ElencoLibretti = ""
                If System.IO.File.Exists(AppPath & "\TEMP\ELENCO_LIBRETTI.TXT") Then
                    ElencoLibretti = My.Computer.FileSystem.ReadAllText(AppPath & "\TEMP\ELENCO_LIBRETTI.TXT")
                End If
                LIBRETTI = Split(ElencoLibretti, vbNewLine)

                ' The last element is skipped because it is the empty text after the final
                ' newline. Each listed line needs at least three "|" fields.
                For Z = 0 To UBound(LIBRETTI) - 1
                    Info = Split(LIBRETTI(Z), "|")
                    If Microsoft.VisualBasic.Right(Info(1), 2) & Info(2) = .NomeLibrettoDat Then
                        Dim MS As DialogResult
                        MS = MessageBox.Show("Libretto esistente in Pregeo! Sovrascrivere?", "Libretto esistente", System.Windows.Forms.MessageBoxButtons.YesNo)
                        ' Answering No leaves without deleting anything in Pregeo. The loop does
                        ' not stop at a match, so a key listed twice asks twice.
                        If MS <> DialogResult.Yes Then Exit Sub
                    End If
                Next

                StartInfo = New ProcessStartInfo
                StartInfo.FileName = Application.StartupPath + "\IOPRE.exe"
                StartInfo.Verb = "runas" 'run as administrator
                ' An existing booklet with the same key is deleted before NUOVO_LIBRETTO recreates
                ' it from IMPORTA_LIBRETTO.TXT.
                StartInfo.Arguments = "ELIMINA_LIBRETTO " & .NomeLibrettoDat
                StartInfo.WindowStyle = ProcessWindowStyle.Normal
                StartInfo.UseShellExecute = True
                RUN_IOPRE = Process.Start(StartInfo)
                RUN_IOPRE.WaitForExit()

                StartInfo = New ProcessStartInfo
                StartInfo.FileName = Application.StartupPath + "\IOPRE.exe"
                StartInfo.Verb = "runas" 'run as administrator
                StartInfo.Arguments = "NUOVO_LIBRETTO " & .NomeLibrettoDat
                StartInfo.WindowStyle = ProcessWindowStyle.Normal
                StartInfo.UseShellExecute = True
                RUN_IOPRE = Process.Start(StartInfo)
                RUN_IOPRE.WaitForExit()

                If LibrettoSplit.Titolari <> "" Then
                    If MsgBox("Vuoi associare i Titolari in Pregeo?", vbYesNo) = MsgBoxResult.Yes Then
                        ASSOCIAINTESTATI()
                    End If
                End If

                If TipologiaAutomatizzata = 1 Then
                    LIBRETTI = Split(.Libretto, vbNewLine)
                    LIBRETTI = Split(LIBRETTI(0), "|")
                    ' The first six fields of the booklet's first line, each followed by "|",
                    ' become the content of importa_sur.TXT. The line must have at least six
                    ' fields.
                    TMP2 = LIBRETTI(0) & "|" & LIBRETTI(1) & "|" & LIBRETTI(2) & "|" & LIBRETTI(3) & "|" & LIBRETTI(4) & "|" & LIBRETTI(5) & "|"
                    ESTRATTO_DI_MAPPA = EstrattoDiMappaSMP
                    LIBRETTI = Split(ESTRATTO_DI_MAPPA, vbNewLine)
                    LIBRETTI(0) = "6|ESTRATTO DI MAPPA|"
                    For Z = 0 To UBound(LIBRETTI) - 1
                        ' Lines starting with "8|PF" are emptied rather than removed, so they stay
                        ' as blank lines in the joined text.
                        If Mid(LIBRETTI(Z), 1, 4) = "8|PF" Then LIBRETTI(Z) = ""
                    Next
                    ESTRATTO_DI_MAPPA = Join(LIBRETTI, vbNewLine)

                    TMP = ""
                    For Z = 0 To UBound(LIBRETTI) - 1
                        ' Val reads the leading number, so "7|..." gives 7 and only type-7 lines
                        ' are collected.
                        If Val(LIBRETTI(Z)) = 7 Then
                            TMP = TMP & LIBRETTI(Z) & vbNewLine
                        End If
                    Next
                    LIBRETTI = Split(TMP, vbNewLine)
                    For Z = 0 To UBound(LIBRETTI) - 1
                        If InStr(LIBRETTI(Z), "+") > 0 Then LIBRETTI(Z) = ""
                    Next
                    For Z = 1 To UBound(LIBRETTI) - 1
                        ' The scan runs forward, so blanks spread: once a "7|0|" line is emptied,
                        ' a "7|0|" line right after it is emptied too.
                        If (LIBRETTI(Z - 1) = "") And (Mid(LIBRETTI(Z), 1, 4) = "7|0|") Then LIBRETTI(Z) = ""
                    Next

                    TMP = ""
                    For Z = 0 To UBound(LIBRETTI) - 1
                        If Trim(LIBRETTI(Z)) <> "" Then
                            TMP = TMP & LIBRETTI(Z) & vbNewLine
                        End If
                    Next
                    LIBRETTI = Split(TMP, vbNewLine)
                    For Z = 0 To UBound(LIBRETTI) - 1
                        If Mid(LIBRETTI(Z), 1, 4) <> "7|0|" Then
                            Info = Split(LIBRETTI(Z), "|")
                            ' The fourth field from the end becomes "AAA". For example,
                            ' "7|1|X|Y|Z|W" becomes "7|1|AAA|Y|Z|W". Each such line needs at least
                            ' four fields.
                            Info(UBound(Info) - 3) = "AAA"
                            LIBRETTI(Z) = Join(Info, "|")
                        End If
                    Next

                    TMP = Join(LIBRETTI, vbNewLine)
                    ' The cleaned type-7 lines are appended as a second section after the edited
                    ' original extract.
                    ESTRATTO_DI_MAPPA = ESTRATTO_DI_MAPPA & "6|ESTRATTO DI MAPPA AGGIORNATO|" & vbNewLine & TMP
                    My.Computer.FileSystem.WriteAllText(AppPath & "\TEMP\importa_proposta.TXT", ESTRATTO_DI_MAPPA, False, System.Text.Encoding.ASCII)
                    My.Computer.FileSystem.WriteAllText(AppPath & "\TEMP\importa_sur.TXT", TMP2, False, System.Text.Encoding.ASCII)

                    StartInfo = New ProcessStartInfo
                    StartInfo.FileName = Application.StartupPath + "\IOPRE.exe"
                    StartInfo.Verb = "runas" 'run as administrator
                    StartInfo.Arguments = "ASSOCIA_ESTRATTO_TM " & .NomeLibrettoDat
                    StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    StartInfo.UseShellExecute = True
                    RUN_IOPRE = Process.Start(StartInfo)
                    RUN_IOPRE.WaitForExit()
                End If


                LancioPregeo()
            Else
                ' With no IOPRE.exe, mode 3 ends without saving anything. Any other mode offers a
                ' DAT file save instead.
                If TipologiaAutomatizzata = 3 Then
                    Exit Sub
                End If
                Dim Finestra As New SaveFileDialog

                Finestra.FileName = .NomeLibrettoDat
                Finestra.Title = "Salvataggio Libretto"
                Finestra.Filter = "Libretto DAT (*.DAT)|*.DAT"
                Finestra.FilterIndex = 1
                Finestra.RestoreDirectory = False

                If Finestra.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' NomeLibrettoDat is replaced by the full chosen path, and the booklet text is
                    ' written there.
                    LibrettoSplit.NomeLibrettoDat = Finestra.FileName
                    My.Computer.FileSystem.WriteAllText(.NomeLibrettoDat, .Libretto, False, System.Text.Encoding.ASCII)
                End If

            End If
        End With
    End Sub

    Public Sub ConfiguraIOPRE()
        Dim Temp As String
        Temp = Environ("temp")
        AppPath = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\OK_GEO"
        ' Dir returns "" when the folder is missing, and only then is TEMP created.
        If Dir(AppPath & "\TEMP", vbDirectory) = "" Then MkDir(AppPath & "\TEMP")
        ' These two files pass the documents folder and the Pregeo folder as plain text.
        My.Computer.FileSystem.WriteAllText(Temp & "\CARTELLADOCUMENTI.TXT", AppPath, False, System.Text.Encoding.ASCII)
        My.Computer.FileSystem.WriteAllText(AppPath & "\CARTELLA_PREGEO.TXT", DrivePregeoProg & "\pregeo", False, System.Text.Encoding.ASCII)

    End Sub
    Public Sub ComponiPF()
        Dim PF_arr As Object
        Dim PF_num As String
        Dim PF_let As String
        PF_arr = Split(PFNomePrima, "/")
        ' The check drops the last character, so only parts of five or more characters can change.
        ' "10234" checks 1023, then gives Chr(55 + 10) = "A" plus "234", which is "A234". "1234"
        ' checks 123 and stays unchanged.
        PF_num = Left(PF_arr(1), Len(PF_arr(1)) - 1)
        If Val(PF_num) >= 1000 Then
            PF_let = Microsoft.VisualBasic.Right(PF_arr(1), 3)
            PF_num = Microsoft.VisualBasic.Left(PF_arr(1), 2)
            PF_arr(1) = Chr(55 + Val(PF_num)) & PF_let
        End If
        ' PFNomePrima must contain at least one "/", or PF_arr(1) does not exist.
        PFNomeDopo = Join(PF_arr, "/")
    End Sub
    Public Sub ScomponiPF()
        Dim PF_arr As Object
        Dim PF_num As String
        Dim PF_let As String

        PFNomeDopo = UCase(PFNomeDopo)
        PF_arr = Split(PFNomeDopo, "/")
        ' Val is 0 when the part starts with a letter. "A234" gives (65 - 55) * 1000 + 234 = 10234.
        If Val(PF_arr(1)) = 0 Then
            ' Only the last three characters are used as the number, so "A1234" also gives 10234.
            PF_num = Microsoft.VisualBasic.Right(PF_arr(1), 3)
            PF_let = Left(PF_arr(1), 1)
            ' Asc(letter) - 55 is the inverse of the Chr(55 + n) in ComponiPF.
            PF_arr(1) = Format(((Asc(PF_let) - 55) * 1000) + Val(PF_num), "######")
            PF_arr(1) = Trim(PF_arr(1))
        End If
        PFNomePrima = Join(PF_arr, "/")
    End Sub


End Module
