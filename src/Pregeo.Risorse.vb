Imports System.IO
Partial Module Pregeo

    ''' <summary>
    ''' Loads startup settings into module-level state, then makes sure the folders and helper files
    ''' it depends on exist. The order is fixed. First the auto-update flag is read. Then pregeo.ini
    ''' is read or created and parsed by section, which sets the drive letters and LibrettoSplit
    ''' fields. Next come the lookup tables and comunt.dat. Last, folders are created and missing
    ''' helpers are downloaded. Folder creation and the default-province read use DrivePregeoProg,
    ''' so both need the INI parse to have run first.
    ''' </summary>
    Public Sub CaricaRisorsePregeo()
        Dim ParametriINI, AppoggioTexT As String
        Dim i, x As Integer
        Dim Appoggio, Appoggio1, Appoggio2 As Object

        ' Dir returns an empty string when the path does not exist. If the flag file is absent,
        ' AggAuto keeps whatever value it had before this call.
        If Dir(CartellaOK_Geo & "\risorse\cfg\NONCHIEDERMELO_PIU.TXT") <> "" Then
            AppoggioTexT = My.Computer.FileSystem.ReadAllText(CartellaOK_Geo & "\risorse\cfg\NONCHIEDERMELO_PIU.TXT")
            ' The comparison is exact. A file holding "1" followed by a newline, or " 1", sets
            ' AggAuto to 0.
            If AppoggioTexT = "1" Then : AggAuto = 1
            Else : AggAuto = 0
            End If
        End If

        ' This is the fallback used when no DskAPPLexe= line is found in the INI. It is lowercase
        ' here, while the empty-value fallbacks below use "C:".
        DrivePregeoProg = "c:"

        If File.Exists(PercorsoWindows & "\pregeo.ini") Then
            AppoggioTexT = My.Computer.FileSystem.ReadAllText(PercorsoWindows & "\pregeo.ini")
            PregeoINI = AppoggioTexT
            ' The count argument 1 makes only the first "[[" collapse to "[". Later doubled
            ' brackets stay, and the split on "[" below then yields an empty section for each of
            ' them.
            PregeoINI = Replace(PregeoINI, "[[", "[", 1)
            ' Only CRLF separates lines. A file with bare LF endings comes through as one long
            ' line, and that line is then kept or dropped as a whole by the filter below.
            Appoggio = Split(PregeoINI, vbCrLf)
            For i = 0 To UBound(Appoggio)
                ' The whole line is dropped if it contains ";" anywhere, not just a trailing
                ' comment part. For example, "nome=Rossi; Bianchi" disappears entirely. Blank
                ' lines are dropped too, and kept lines are trimmed.
                If InStr(Appoggio(i), ";") <= 0 And Trim(Appoggio(i)) <> "" Then
                    ParametriINI = ParametriINI & Trim(Appoggio(i)) & vbCrLf
                End If
            Next
            ' From here on, PregeoINI holds only the cleaned lines, each ending in CRLF. If every
            ' line was filtered out, ParametriINI was never assigned, and PregeoINI becomes
            ' Nothing/empty.
            PregeoINI = ParametriINI
        Else
            ' When pregeo.ini is missing, a minimal [DISCHI] section is built with all three drive
            ' keys set to C:. It is written as ASCII, overwriting rather than appending. This
            ' guarantees the file exists for the GetFileInfo call further down.
            PregeoINI = "[DISCHI]" & vbCrLf & "DskAPPLexe=" & "C" & ":" & vbCrLf & "DskAPPLada=" & "C" & ":" & vbCrLf & "DskAPPLtmp=" & "C" & ":" & vbCrLf
            My.Computer.FileSystem.WriteAllText(PercorsoWindows & "\pregeo.ini", PregeoINI, False, System.Text.Encoding.ASCII)
        End If

        ' After splitting on "[", each element holds a header name with its closing bracket plus
        ' every line up to the next "[". For example, "[DISCHI]\r\nDskAPPLexe=D:\r\n" becomes
        ' "DISCHI]\r\nDskAPPLexe=D:\r\n". Element 0 is whatever preceded the first "[". A "["
        ' inside a value starts a new element.
        Appoggio = Split(PregeoINI, "[")
        ' Members written with a leading dot inside this block are fields of LibrettoSplit. All
        ' other assignments go to module-level variables.
        With LibrettoSplit
            For x = 0 To UBound(Appoggio)
                ' This is the per-line split of the current section. The DATI REDATTORE, DATI
                ' TECNICO and DEFAULT loops below reuse it, so it must be computed before any of
                ' them run.
                Appoggio1 = Split(Appoggio(x), vbCrLf)
                ' Headers are matched with InStr, as a substring anywhere in the section text, not
                ' as an exact name. Any section whose text contains "DISCHI]" is treated as the
                ' drive section.
                If InStr(Appoggio(x), "DISCHI]") > 0 Then
                    ' The raw section text is stored, including the "DISCHI]" header and trailing
                    ' CRLFs.
                    Dischi = Appoggio(x)
                    For i = 0 To UBound(Appoggio1)
                        If InStr(Appoggio1(i), "DskAPPLexe=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "DskAPPLexe=")
                            ' Only the first two characters of the trimmed value are kept. For
                            ' example, "DskAPPLexe= D:\pregeo" gives Appoggio2(1) = " D:\pregeo",
                            ' which trims to "D:\pregeo", and Mid(...,1,2) gives "D:".
                            DrivePregeoProg = Mid(Trim(Appoggio2(1)), 1, 2)
                            ' An empty value after the "=" produces an empty drive. That case
                            ' falls back to "C:", so later path building never starts with a bare
                            ' backslash.
                            If Trim(DrivePregeoProg) = "" Then DrivePregeoProg = "C:"
                        End If
                        If InStr(Appoggio1(i), "DskAPPLada=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "DskAPPLada=")
                            ' The same two-character rule applies to the drive stored for
                            ' DskAPPLada=. The same rule holds for DskAPPLtmp= just below.
                            DrivePregeoADA = Mid(Trim(Appoggio2(1)), 1, 2)
                            If Trim(DrivePregeoADA) = "" Then DrivePregeoADA = "C:"
                        End If
                        If InStr(Appoggio1(i), "DskAPPLtmp=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "DskAPPLtmp=")
                            DrivePregeoTMP = Mid(Trim(Appoggio2(1)), 1, 2)
                            If Trim(DrivePregeoTMP) = "" Then DrivePregeoTMP = "C:"
                        End If
                        If InStr(Appoggio1(i), "FILE_DISTANZETAF=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "FILE_DISTANZETAF=")
                            ' Unlike the drive keys, this value is kept whole: not trimmed, not
                            ' shortened, and with no fallback when empty.
                            MisurateAssociate = Appoggio2(1)
                        End If
                    Next
                End If
                If InStr(Appoggio(x), "PROV_DI_COMP]") > 0 Then
                    ' The section must contain at least one "=". Otherwise Appoggio1(1) does not
                    ' exist and the indexing throws.
                    ProvDiComp = Appoggio(x)
                    Appoggio1 = Split(ProvDiComp, "=")
                    ' The value is the text after the first "=" up to the end of its line. For
                    ' example, "PROV_DI_COMP]\r\nsigla=RM\r\n" splits into
                    ' "PROV_DI_COMP]\r\nsigla" and "RM\r\n", and the first CRLF piece is "RM".
                    .PregeoSiglaProvDiComp = Split(Appoggio1(1), vbCrLf)(0)
                End If
                If InStr(Appoggio(x), "TIPO_CATASTO]") > 0 Then
                    ' Only the raw section text is stored for this section. None of its keys are
                    ' parsed here.
                    TipoCatasto = Appoggio(x)
                End If
                If InStr(Appoggio(x), "DATI REDATTORE]") > 0 Then
                    DatiRedattore = Appoggio(x)
                    For i = 0 To UBound(Appoggio1)
                        ' "cognome=" is tested first because "nome=" is also a substring of it.
                        ' The ElseIf stops a surname line from overwriting TecnicoNome.
                        If InStr(Appoggio1(i), "cognome=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "cognome=")
                            ' Values are taken verbatim after the key, with no trim. Only the
                            ' codc= value below is trimmed. When a key repeats, the last matching
                            ' line wins.
                            .TecnicoCognome = Appoggio2(1)
                        ElseIf InStr(Appoggio1(i), "nome=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "nome=")
                            .TecnicoNome = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "qualifica=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "qualifica=")
                            .TecnicoQualifica = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "provincia=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "provincia=")
                            .TecnicoProvincia = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "codc=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "codc=")
                            ' For a line such as "codc= ABC " this yields "ABC". Leading and
                            ' trailing spaces are removed only for this key.
                            .TecnicoCodiceFiscale = Trim(Appoggio2(1))
                        End If
                        If InStr(Appoggio1(i), "numero=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "numero=")
                            .TecnicoNumeroIscrizione = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "sigla prov.=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "sigla prov.=")
                            .TecnicoSiglaProvincia = Appoggio2(1)
                        End If
                    Next
                End If
                If InStr(Appoggio(x), "LAST_PROT]") > 0 Then

                    LastProt = Appoggio(x)
                    ' The section must contain "ultimoprot=". Without it, Appoggio2(1) does not
                    ' exist and the next line throws.
                    Appoggio2 = Split(LastProt, "ultimoprot=")
                    .NomeLibrettoDat = Appoggio2(1)
                    ' NomeLibrettoDat first holds everything after "ultimoprot=" up to the next
                    ' "[". This split cuts it back to the first line.
                    Appoggio2 = Split(.NomeLibrettoDat, vbCrLf)
                    .NomeLibrettoDat = Appoggio2(0)
                    ' The protocol is the name minus its first two characters. For example,
                    ' "AB12345" gives PregeoProtocollo = "12345". A name of two characters or
                    ' fewer gives an empty string.
                    .PregeoProtocollo = Mid(.NomeLibrettoDat, 3)
                End If
                If InStr(Appoggio(x), "DATI TECNICO]") > 0 Then
                    DatiTecnico = Appoggio(x)
                    For i = 0 To UBound(Appoggio1)
                        ' Every line containing "nome=" matches here, with no separate "cognome="
                        ' test as in the redattore block. When several lines match, the last one
                        ' decides Tecnico.
                        If InStr(Appoggio1(i), "nome=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "nome=")
                            .Tecnico = Appoggio2(1)
                        End If
                    Next
                End If
                If InStr(Appoggio(x), "DEFAULT]") > 0 Then
                    Defaultini = Appoggio(x)
                    For i = 0 To UBound(Appoggio1)
                        If InStr(Appoggio1(i), "GFSIZE=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "GFSIZE=")
                            ' The DEFAULT values are stored as the raw text after each key,
                            ' untrimmed. They are left as strings for callers to interpret.
                            Default_GFSIZE = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "LibrettoOn=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "LibrettoOn=")
                            Default_LibrettoOn = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "GraficaOn=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "GraficaOn=")
                            Default_GraficaOn = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "ElaborazioneOn=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "ElaborazioneOn=")
                            Default_ElaborazioneOn = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "PoligonaleOn=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "PoligonaleOn=")
                            Default_PoligonaleOn = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "SuperficiOn=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "SuperficiOn=")
                            Default_SuperficiOn = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "ModelloOn=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "ModelloOn=")
                            Default_ModelloOn = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "BckOn=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "BckOn=")
                            Default_BckOn = Appoggio2(1)
                        End If
                        If InStr(Appoggio1(i), "MessaggiOn=") > 0 Then
                            Appoggio2 = Split(Appoggio1(i), "MessaggiOn=")
                            Default_MessaggiOn = Appoggio2(1)
                        End If
                    Next
                End If
            Next
        End With

        ' This depends on DrivePregeoProg having been set by the INI parse above. It reads from
        ' the configured program drive, not necessarily C:.
        If Dir(DrivePregeoProg & "\pregeo\default") <> "" Then
            AppoggioTexT = My.Computer.FileSystem.ReadAllText(DrivePregeoProg & "\pregeo\default")
            ' The whole file content, trimmed, is taken as the province code. Embedded line breaks
            ' would survive the trim.
            LibrettoSplit.ProvinciaSigla = Trim(AppoggioTexT)

        End If


        ' Each row is "SIGLA,NAME" followed by CRLF. Because the last row also ends in CRLF,
        ' splitting this text produces a trailing empty element.
        Prosigle = "AG,AGRIGENTO" & vbCrLf &
"AL,ALESSANDRIA" & vbCrLf &
"AN,ANCONA" & vbCrLf &
"AO,AOSTA" & vbCrLf &
"AP,ASCOLI PICENO" & vbCrLf &
"AQ,L'AQUILA" & vbCrLf &
"AR,AREZZO" & vbCrLf &
"AT,ASTI" & vbCrLf &
"AV,AVELLINO" & vbCrLf &
"BA,BARI" & vbCrLf &
"BG,BERGAMO" & vbCrLf &
"BI,BIELLA" & vbCrLf &
"BL,BELLUNO" & vbCrLf &
"BN,BENEVENTO" & vbCrLf &
"BO,BOLOGNA" & vbCrLf &
"BR,BRINDISI" & vbCrLf &
"BS,BRESCIA" & vbCrLf &
"BZ,BOLZANO" & vbCrLf &
"CA,CAGLIARI" & vbCrLf &
"CB,CAMPOBASSO" & vbCrLf &
"CE,CASERTA" & vbCrLf &
"CH,CHIETI" & vbCrLf &
"CL,CALTANISSETTA" & vbCrLf &
"CN,CUNEO" & vbCrLf &
"CO,COMO" & vbCrLf &
"CR,CREMONA" & vbCrLf &
"CS,COSENZA" & vbCrLf &
"CT,CATANIA" & vbCrLf &
"CZ,CATANZARO" & vbCrLf &
"EN,ENNA" & vbCrLf &
"FE,FERRARA" & vbCrLf &
"FG,FOGGIA" & vbCrLf &
"FI,FIRENZE" & vbCrLf &
"FO,FORLI'" & vbCrLf &
"FR,FROSINONE" & vbCrLf &
"GE,GENOVA" & vbCrLf &
"GO,GORIZIA" & vbCrLf &
"GR,GROSSETO" & vbCrLf &
"IM,IMPERIA" & vbCrLf &
"IS,ISERNIA" & vbCrLf &
"KR,CROTONE" & vbCrLf &
"LC,LECCO" & vbCrLf &
"LE,LECCE" & vbCrLf &
"LI,LIVORNO" & vbCrLf &
"LO,LODI" & vbCrLf &
"LT,LATINA" & vbCrLf &
"LU,LUCCA" & vbCrLf &
"MC,MACERATA" & vbCrLf &
"ME,MESSINA" & vbCrLf &
"MI,MILANO" & vbCrLf &
"MN,MANTOVA" & vbCrLf &
"MO,MODENA" & vbCrLf &
"MS,MASSA CARRARA" & vbCrLf &
"MT,MATERA" & vbCrLf &
"NA,NAPOLI" & vbCrLf &
"NO,NOVARA" & vbCrLf &
"NU,NUORO" & vbCrLf &
"OR,ORISTANO" & vbCrLf &
"PA,PALERMO" & vbCrLf &
"PC,PIACENZA" & vbCrLf &
"PD,PADOVA" & vbCrLf &
"PE,PESCARA" & vbCrLf &
"PG,PERUGIA" & vbCrLf &
"PI,PISA" & vbCrLf &
"PN,PORDENONE" & vbCrLf &
"PO,PRATO" & vbCrLf &
"PR,PARMA" & vbCrLf &
"PS,PESARO E URBINO" & vbCrLf &
"PT,PISTOIA" & vbCrLf &
"PV,PAVIA" & vbCrLf &
"PZ,POTENZA" & vbCrLf &
"RA,RAVENNA" & vbCrLf &
"RC,REGGIO CALABRIA" & vbCrLf &
"RE,REGGIO NELL'EMILIA" & vbCrLf &
"RG,RAGUSA" & vbCrLf &
"RI,RIETI" & vbCrLf &
"RM,ROMA" & vbCrLf &
"RN,RIMINI" & vbCrLf &
"RO,ROVIGO" & vbCrLf &
"SA,SALERNO" & vbCrLf &
"SI,SIENA" & vbCrLf &
"SO,SONDRIO" & vbCrLf &
"SP,LA SPEZIA" & vbCrLf &
"SR,SIRACUSA" & vbCrLf &
"SS,SASSARI" & vbCrLf &
"SV,SAVONA" & vbCrLf &
"TA,TARANTO" & vbCrLf &
"TE,TERAMO" & vbCrLf &
"TN,TRENTO" & vbCrLf &
"TO,TORINO" & vbCrLf &
"TP,TRAPANI" & vbCrLf &
"TR,TERNI" & vbCrLf &
"TS,TRIESTE" & vbCrLf &
"TV,TREVISO" & vbCrLf &
"UD,UDINE" & vbCrLf &
"VA,VARESE" & vbCrLf &
"VB,VERBANIA" & vbCrLf &
"VC,VERCELLI" & vbCrLf &
"VE,VENEZIA" & vbCrLf &
"VI,VICENZA" & vbCrLf &
"VR,VERONA" & vbCrLf &
"VT,VITERBO" & vbCrLf &
"VV,VIBO VALENTIA" & vbCrLf

        ' Unlike Prosigle, this list repeats some sigle with different names, such as AL, AP, BA,
        ' CN, FG, MC, MI and VB. A lookup by sigla can therefore match more than one row.
        CollegiTXT = "AG,AGRIGENTO" & vbCrLf &
"AL,ALESSANDRIA" & vbCrLf &
"AL,CASALE MON.TO (AL)" & vbCrLf &
"AN,ANCONA" & vbCrLf &
"AO,AOSTA" & vbCrLf &
"AP,ASCOLI PICENO" & vbCrLf &
"AP,FERMO (AP)" & vbCrLf &
"AQ,L AQUILA" & vbCrLf &
"AR,AREZZO" & vbCrLf &
"AT,ASTI" & vbCrLf &
"AV,AVELLINO" & vbCrLf &
"BA,BARI" & vbCrLf &
"BA,B.A.T." & vbCrLf &
"BG,BERGAMO" & vbCrLf &
"BI,BIELLA" & vbCrLf &
"BL,BELLUNO" & vbCrLf &
"BN,BENEVENTO" & vbCrLf &
"BO,BOLOGNA" & vbCrLf &
"BR,BRINDISI" & vbCrLf &
"BS,BRESCIA" & vbCrLf &
"BZ,BOLZANO" & vbCrLf &
"CA,CAGLIARI" & vbCrLf &
"CB,CAMPOBASSO" & vbCrLf &
"CE,CASERTA" & vbCrLf &
"CH,CHIETI" & vbCrLf &
"CL,CALTANISSETTA" & vbCrLf &
"CN,CUNEO" & vbCrLf &
"CN,MONDOVI (CN)" & vbCrLf &
"CO,COMO" & vbCrLf &
"CR,CREMONA" & vbCrLf &
"CS,COSENZA" & vbCrLf &
"CT,CATANIA" & vbCrLf &
"CZ,CATANZARO" & vbCrLf &
"EN,ENNA" & vbCrLf &
"FE,FERRARA" & vbCrLf &
"FG,FOGGIA" & vbCrLf &
"FG,LUCERA (FG)" & vbCrLf &
"FI,FIRENZE" & vbCrLf &
"FO,FORLI" & vbCrLf &
"FR,FROSINONE" & vbCrLf &
"GE,GENOVA" & vbCrLf &
"GO,GORIZIA" & vbCrLf &
"GR,GROSSETO" & vbCrLf &
"IM,IMPERIA" & vbCrLf &
"IS,ISERNIA" & vbCrLf &
"KR,CROTONE" & vbCrLf &
"LC,LECCO" & vbCrLf &
"LE,LECCE" & vbCrLf &
"LI,LIVORNO" & vbCrLf &
"LO,LODI" & vbCrLf &
"LT,LATINA" & vbCrLf &
"LU,LUCCA" & vbCrLf &
"MC,MACERATA" & vbCrLf &
"MC,CAMERINO (MC)" & vbCrLf &
"ME,MESSINA" & vbCrLf &
"MI,MILANO" & vbCrLf &
"MI,MONZA" & vbCrLf &
"MN,MANTOVA" & vbCrLf &
"MO,MODENA" & vbCrLf &
"MS,MASSA CARRARA" & vbCrLf &
"MT,MATERA" & vbCrLf &
"NA,NAPOLI" & vbCrLf &
"NO,NOVARA" & vbCrLf &
"NU,NUORO" & vbCrLf &
"OR,ORISTANO" & vbCrLf &
"PA,PALERMO" & vbCrLf &
"PC,PIACENZA" & vbCrLf &
"PD,PADOVA" & vbCrLf &
"PE,PESCARA" & vbCrLf &
"PG,PERUGIA" & vbCrLf &
"PI,PISA" & vbCrLf &
"PN,PORDENONE" & vbCrLf &
"PO,PRATO" & vbCrLf &
"PR,PARMA" & vbCrLf &
"PS,PESARO E URBINO" & vbCrLf &
"PT,PISTOIA" & vbCrLf &
"PV,PAVIA" & vbCrLf &
"PZ,POTENZA" & vbCrLf &
"RA,RAVENNA" & vbCrLf &
"RC,REGGIO CALABRIA" & vbCrLf &
"RE,REGGIO NELL EMILIA" & vbCrLf &
"RG,RAGUSA" & vbCrLf &
"RI,RIETI" & vbCrLf &
"RM,ROMA" & vbCrLf &
"RN,RIMINI" & vbCrLf &
"RO,ROVIGO" & vbCrLf &
"SA,SALERNO" & vbCrLf &
"SI,SIENA" & vbCrLf &
"SO,SONDRIO" & vbCrLf &
"SP,LA SPEZIA" & vbCrLf &
"SR,SIRACUSA" & vbCrLf &
"SS,SASSARI" & vbCrLf &
"SV,SAVONA" & vbCrLf &
"TA,TARANTO" & vbCrLf &
"TE,TERAMO" & vbCrLf &
"TN,TRENTO" & vbCrLf &
"TO,TORINO" & vbCrLf &
"TP,TRAPANI" & vbCrLf &
"TR,TERNI" & vbCrLf &
"TS,TRIESTE" & vbCrLf &
"TV,TREVISO" & vbCrLf &
"UD,UDINE" & vbCrLf &
"VA,VARESE" & vbCrLf &
"VB,VERBANIA" & vbCrLf &
"VC,VERCELLI" & vbCrLf &
"VE,VENEZIA" & vbCrLf &
"VI,VICENZA" & vbCrLf &
"VR,VERONA" & vbCrLf &
"VT,VITERBO" & vbCrLf &
"VB,VERBANO-CUSIO-OSSOLA" & vbCrLf &
"VV,VIBO VALENTIA" & vbCrLf


        ' Collegi gets one element per row plus a final empty string, because the text ends in
        ' CRLF.
        Collegi = Split(CollegiTXT, vbCrLf)

        ' AppoggioTexT is reused as scratch text. This list has no trailing CRLF, so AlboSplit
        ' holds exactly seven entries with no empty element.
        AppoggioTexT = "AGROTECNICO" & vbCrLf &
"ARCHITETTO" & vbCrLf &
"DOTT. AGRONOMO O F." & vbCrLf &
"GEOMETRA" & vbCrLf &
"INGEGNERE" & vbCrLf &
"PERITO AGRARIO" & vbCrLf &
"PERITO EDILE"

        AlboSplit = Split(AppoggioTexT, vbCrLf)

        ' PregeoSiNo is set to 1 unconditionally. Nothing read above influences it.
        PregeoSiNo = 1

        ' The copy from the program drive's archive happens only when no local comunt.dat exists.
        ' An existing local copy is never overwritten by this step.
        If Dir(Application.StartupPath & "\comunt.dat") = "" Then
            If Dir(DrivePregeoProg & "\pregeo\arch\comunt.dat") <> "" Then
                FileCopy(DrivePregeoProg & "\pregeo\arch\comunt.dat", Application.StartupPath & "\comunt.dat")

            End If
        End If
        If Dir(Application.StartupPath & "\comunt.dat") <> "" Then
            Comuni = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\comunt.dat")

        Else : Comuni = ""
        End If
        ' An empty Comuni covers both a missing file and a file with no content. Either case
        ' triggers the download into the startup folder.
        If Comuni = "" Then
            ' DownLoadDiretto takes no arguments. The two module-level globals FileLocale and
            ' FileRemoto must be set before each call, and every download block below follows this
            ' pattern.
            FileLocale = Application.StartupPath & "\comunt.dat"
            FileRemoto = "https://downloads.example/rete/files/comunt.txt"
            DownLoadDiretto()
            ' The file is re-read only if it now exists. If the download left nothing, Comuni
            ' stays empty and startup continues anyway.
            If Dir(Application.StartupPath & "\comunt.dat") <> "" Then Comuni = My.Computer.FileSystem.ReadAllText(Application.StartupPath & "\comunt.dat")
        End If


        ' The first row is a header. Each later row pads a label with spaces to a fixed column and
        ' ends with a three-digit code. One row pads with ChrW(160) characters instead of ordinary
        ' spaces, so code that splits on plain spaces reads that row differently. PALMETO occurs
        ' twice with different codes.
        Qualita = "Originale Precedente ---" & vbCrLf &
"NULLA                000" & vbCrLf &
"ACCESSO              350" & vbCrLf &
"ACCESSORIO           351" & vbCrLf &
"ACQUE FONDIARIO" & ChrW(160) & ChrW(160) & ChrW(160) & ChrW(160) & ChrW(160) & ChrW(160) & "518" & vbCrLf &
"ACQUE ESENT          300" & vbCrLf &
"ACQUE PRIV           188" & vbCrLf &
"AER FORT  D          201" & vbCrLf &
"AEROPORTO D          200" & vbCrLf &
"AGRUM ARANC          050" & vbCrLf &
"AGRUM IRRIG          051" & vbCrLf &
"AGRUM ULIV           052" & vbCrLf &
"AGRUMETO             049" & vbCrLf &
"AIA                  352" & vbCrLf &
"ALPE                 053" & vbCrLf &
"ALPI                 136" & vbCrLf &
"ANDITO               353" & vbCrLf &
"ANDRONE              354" & vbCrLf &
"ANTICHITA            270" & vbCrLf &
"ARANCETO             054" & vbCrLf &
"ARATIVI              130" & vbCrLf &
"AREA                 355" & vbCrLf &
"AREA DEM PP          203" & vbCrLf &
"AREA FAB DM          271" & vbCrLf &
"AREA PROMIS          272" & vbCrLf &
"AREA RURALE          273" & vbCrLf &
"AREA URBANA          274" & vbCrLf &
"ASCENSORE            356" & vbCrLf &
"AUTORIMESSA          357" & vbCrLf &
"AUTOVIA SP           202" & vbCrLf &
"BALLATOIO            358" & vbCrLf &
"BANCHINA             204" & vbCrLf &
"BINDOLO              359" & vbCrLf &
"BOSCHI               138" & vbCrLf &
"BOSCO ALTO           099" & vbCrLf &
"BOSCO CEDUO          097" & vbCrLf &
"BOSCO MISTO          098" & vbCrLf &
"BOSCO RAP AC         107" & vbCrLf &
"BOTTINO              360" & vbCrLf &
"BUCATAIO             361" & vbCrLf &
"CANALE BON           250" & vbCrLf &
"CANALE IRR           251" & vbCrLf &
"CANALE PRIV          362" & vbCrLf &
"CANNETO              055" & vbCrLf &
"CANTINA              363" & vbCrLf &
"CAPANNA              364" & vbCrLf &
"CAPPELLA             365" & vbCrLf &
"CAPPERETO            056" & vbCrLf &
"CARBONILE            366" & vbCrLf &
"CARRUBETO            057" & vbCrLf &
"CASA                 515" & vbCrLf &
"CASA E CORTE         500" & vbCrLf &
"CASA STALLA          509" & vbCrLf &
"CASELLO              367" & vbCrLf &
"CASOTTO              368" & vbCrLf &
"CAST FRASS           060" & vbCrLf &
"CAST FRUTTO          059" & vbCrLf &
"CASTAGNETO           058" & vbCrLf &
"CAVA                 180" & vbCrLf &
"CAVALCAVIA           508" & vbCrLf &
"CHIESA               510" & vbCrLf &
"CHIUSA               061" & vbCrLf &
"CIMITERO             205" & vbCrLf &
"CISTERNA             369" & vbCrLf &
"CONCIMAIA            370" & vbCrLf &
"CONIGLIERA           371" & vbCrLf &
"CORRIDOIO            372" & vbCrLf &
"CORTE                373" & vbCrLf &
"CORTE URBAN          275" & vbCrLf &
"CORTILE              512" & vbCrLf &
"COSTR NO AB          276" & vbCrLf &
"DISPONIBILE          999" & vbCrLf &
"EDIFICABILE          511" & vbCrLf &
"EDIFICIO             516" & vbCrLf &
"ENTE ZERO            520" & vbCrLf &
"ENTE URBANO          282" & vbCrLf &
"EUCALIPTETO          062" & vbCrLf &
"FA DIV SUB           277" & vbCrLf &
"FABB DIRUTO          280" & vbCrLf &
"FABB E CORTE         501" & vbCrLf &
"FABB PROMIS          278" & vbCrLf &
"FABB RURALE          279" & vbCrLf &
"FABBRICATO           517" & vbCrLf &
"FERROVIA SP          206" & vbCrLf &
"FICHETO              063" & vbCrLf &
"FICO INDIA           064" & vbCrLf &
"FICO MANDOR          065" & vbCrLf &
"FONTANA              374" & vbCrLf &
"FONTANILE            375" & vbCrLf &
"FORNO                376" & vbCrLf &
"FORTIFICAZ           207" & vbCrLf &
"FOSSO                514" & vbCrLf &
"FR DIV SUB           281" & vbCrLf &
"FRANTOIO             377" & vbCrLf &
"FRASSINETO           066" & vbCrLf &
"FRUTT IRRIG          048" & vbCrLf &
"FRUTTETO             047" & vbCrLf &
"FU D ACCERT          283" & vbCrLf &
"FUNGHICOLTUR         127" & vbCrLf &
"GARAGE               378" & vbCrLf &
"GARITTA              379" & vbCrLf &
"GELSETO              067" & vbCrLf &
"GIARD COM            210" & vbCrLf &
"GIARD DEM            209" & vbCrLf &
"GIARD PROV           211" & vbCrLf &
"GIARD PUB            208" & vbCrLf &
"GIARDINI             028" & vbCrLf &
"GORA                 252" & vbCrLf &
"GROTTA               380" & vbCrLf &
"IMPRODUTT            505" & vbCrLf &
"INCOLT PROD          101" & vbCrLf &
"INCOLT STER          150" & vbCrLf &
"INCOLTO              504" & vbCrLf &
"INGRESSO             381" & vbCrLf &
"LAG PAL ST           137" & vbCrLf &
"LAG PAL STA          602" & vbCrLf &
"LAGO PESCA           181" & vbCrLf &
"LAGO PUBBL           151" & vbCrLf &
"LAGUNA               152" & vbCrLf &
"LATRINA              382" & vbCrLf &
"LAVANDERIA           383" & vbCrLf &
"LAVATOIO             384" & vbCrLf &
"LEGNAIA              385" & vbCrLf &
"LIMONETO             068" & vbCrLf &
"LOCALE DEP           386" & vbCrLf &
"LOGGIA               387" & vbCrLf &
"LUOGO DEP            388" & vbCrLf &
"MACERO               389" & vbCrLf &
"MAGAZZINO            513" & vbCrLf &
"MANDARINETO          072" & vbCrLf &
"MANDOR FICH          070" & vbCrLf &
"MANDOR FICO          071" & vbCrLf &
"MANDORLETO           069" & vbCrLf &
"MARCITA              014" & vbCrLf &
"MINIERA              182" & vbCrLf &
"MODELLO 26           993" & vbCrLf &
"MOLO                 212" & vbCrLf &
"MONTACARICHI         390" & vbCrLf &
"MURO                 391" & vbCrLf &
"NOCC VIGNET          075" & vbCrLf &
"NOCCIOL IRR          103" & vbCrLf &
"NOCCIOLETO           074" & vbCrLf &
"NOCETO               073" & vbCrLf &
"NORIA                392" & vbCrLf &
"ORATORIO             393" & vbCrLf &
"ORT VIV FLO          025" & vbCrLf &
"ORTI                 133" & vbCrLf &
"ORTO                 017" & vbCrLf &
"ORTO AR IRR          020" & vbCrLf &
"ORTO ARBOR           019" & vbCrLf &
"ORTO FIORI           023" & vbCrLf &
"ORTO FRUTT           021" & vbCrLf &
"ORTO IR FI           024" & vbCrLf &
"ORTO IRR AR          102" & vbCrLf &
"ORTO IRRIG           018" & vbCrLf &
"ORTO PEZ FOS         022" & vbCrLf &
"P V RIMEMBR          217" & vbCrLf &
"PALMETO              076" & vbCrLf &
"PALMETO              394" & vbCrLf &
"PALUD SPART          100" & vbCrLf &
"PARCO COMUN          215" & vbCrLf &
"PARCO DEMAN          214" & vbCrLf &
"PARCO PROV           216" & vbCrLf &
"PARCO PUBB           213" & vbCrLf &
"PASC CESPUG          093" & vbCrLf &
"PASCOLI              135" & vbCrLf &
"PASCOLO              091" & vbCrLf &
"PASCOLO ARB          092" & vbCrLf &
"PASCOLO BA           096" & vbCrLf &
"PASCOLO BC           094" & vbCrLf &
"PASCOLO BM           095" & vbCrLf &
"PASSAGGIO            395" & vbCrLf &
"PASSO                396" & vbCrLf &
"PERETO               105" & vbCrLf &
"PESCHETO             077" & vbCrLf &
"PIAZZA               397" & vbCrLf &
"PIAZZA PUBB          301" & vbCrLf &
"PIAZZALE             398" & vbCrLf &
"PIOPPETO             078" & vbCrLf &
"PISTACCH             079" & vbCrLf &
"POLLAIO              399" & vbCrLf &
"POMETO               080" & vbCrLf &
"POMPA                400" & vbCrLf &
"PONTE                507" & vbCrLf &
"PORCILE              401" & vbCrLf &
"PORTICO              402" & vbCrLf &
"PORTINERIA           403" & vbCrLf &
"PORTO                219" & vbCrLf &
"PORTONE              404" & vbCrLf &
"PORZ ACC FR          284" & vbCrLf &
"PORZ ACC FU          285" & vbCrLf &
"PORZ DI FA           286" & vbCrLf &
"PORZ DI FR           287" & vbCrLf &
"PORZ DI FU           290" & vbCrLf &
"PORZ RUR FP          288" & vbCrLf &
"POZZO                405" & vbCrLf &
"PRATI                132" & vbCrLf &
"PRATO                008" & vbCrLf &
"PRATO ARBOR          010" & vbCrLf &
"PRATO IR AR          011" & vbCrLf &
"PRATO IRRIG          009" & vbCrLf &
"PRATO MAR AR         013" & vbCrLf &
"PRATO MARC           012" & vbCrLf &
"PZA D ARMI           218" & vbCrLf &
"QUERC GHIAN          082" & vbCrLf &
"QUERCETO             081" & vbCrLf &
"REL ACC COM          451" & vbCrLf &
"REL ACQ ES           453" & vbCrLf &
"REL ENTE UR          450" & vbCrLf &
"REL F D SUB          452" & vbCrLf &
"RELIT STRAD          454" & vbCrLf &
"RESEDE               406" & vbCrLf &
"RIFUGIO ANT          407" & vbCrLf &
"RIMESSA              408" & vbCrLf &
"RIPOSTIGLIO          409" & vbCrLf &
"RISAIA               015" & vbCrLf &
"RISAIA STAB          016" & vbCrLf &
"ROSETO               083" & vbCrLf &
"SALCETO              085" & vbCrLf &
"SALICETO             084" & vbCrLf &
"SALINA               183" & vbCrLf &
"SCALA                410" & vbCrLf &
"SCOLO ACQUA          411" & vbCrLf &
"SECCATOIO            412" & vbCrLf &
"SEDIME               413" & vbCrLf &
"SEM ARB IRR          004" & vbCrLf &
"SEM ARB P F          007" & vbCrLf &
"SEM CAR IRR          104" & vbCrLf &
"SEM IRR ARB          005" & vbCrLf &
"SEM IRR PROT         106" & vbCrLf &
"SEM PEZ FOS          006" & vbCrLf &
"SEMIN ARBOR          003" & vbCrLf &
"SEMIN IRRIG          002" & vbCrLf &
"SEMINATIVI           131" & vbCrLf &
"SEMINATIVO           001" & vbCrLf &
"SENTIERO             506" & vbCrLf &
"SENTINA              414" & vbCrLf &
"SERRA                126" & vbCrLf &
"SOMM ARG 1           223" & vbCrLf &
"SOMM ARG 2           220" & vbCrLf &
"SOMM ARG 3           221" & vbCrLf &
"SOMM MANDOR          088" & vbCrLf &
"SOMMAC ARB           087" & vbCrLf &
"SOMMAC ULIV          089" & vbCrLf &
"SOMMACCHETO          086" & vbCrLf &
"SOP VAR TER          997" & vbCrLf &
"SOPPRESSO            998" & vbCrLf &
"SORGIVA              415" & vbCrLf &
"SOTTOPASSAG          417" & vbCrLf &
"SOTTOSCALA           416" & vbCrLf &
"SPAZIO               418" & vbCrLf &
"STAGN PESCA          184" & vbCrLf &
"STAGNO               153" & vbCrLf &
"STALLA               419" & vbCrLf &
"STRADA PRIV          420" & vbCrLf &
"STRADE PUBB          302" & vbCrLf &
"STRADE FONDI         519" & vbCrLf &
"SUGHERETO            090" & vbCrLf &
"TERR N FORM          455" & vbCrLf &
"TERRAZZO             421" & vbCrLf &
"TETTOIA              422" & vbCrLf &
"TINAIA               423" & vbCrLf &
"TONNARA              185" & vbCrLf &
"TORBIERA             186" & vbCrLf &
"TRANVIA SP           222" & vbCrLf &
"UL FICH MAN          039" & vbCrLf &
"UL MAN PIST          046" & vbCrLf &
"ULIV AGRUM           037" & vbCrLf &
"ULIV FICHET          038" & vbCrLf &
"ULIV FRASS           040" & vbCrLf &
"ULIV FRUTT           041" & vbCrLf &
"ULIV MANDOR          045" & vbCrLf &
"ULIV SOMMAC          042" & vbCrLf &
"ULIV SUGHER          044" & vbCrLf &
"ULIV VIGNET          043" & vbCrLf &
"ULIVETO              036" & vbCrLf &
"VALLE PESCA          187" & vbCrLf &
"VANO                 424" & vbCrLf &
"VASCA                425" & vbCrLf &
"VIG UVA TAV          032" & vbCrLf &
"VIGN FRUTT           033" & vbCrLf &
"VIGN MANDOR          035" & vbCrLf &
"VIGN ULIVET          034" & vbCrLf &
"VIGNETI              134" & vbCrLf &
"VIGNETO              029" & vbCrLf &
"VIGNETO ARB          030" & vbCrLf &
"VIGNETO IRR          031" & vbCrLf &
"VIV ORN FL           027" & vbCrLf &
"VIVAIO               026" & vbCrLf

        Dim ATT As FileInfo
        ' The file is guaranteed to exist at this point, because it was either read above or
        ' created in the else branch.
        ATT = My.Computer.FileSystem.GetFileInfo(PercorsoWindows & "\pregeo.ini")


        ' Only the read-only attribute is cleared, and only when it is set. This leaves pregeo.ini
        ' writable.
        If ATT.IsReadOnly Then ATT.IsReadOnly = False


        ' The stored path keeps its trailing backslash, so callers can append a file name
        ' directly.
        CartellaEstratti = DrivePregeoProg & "\pregeo\estratti\"
        ' Directory.CreateDirectory also creates any missing parent folders. It does nothing when
        ' the folder already exists, so these calls are repeatable on every start.
        Directory.CreateDirectory(CartellaEstratti)

        Directory.CreateDirectory(DrivePregeoProg & "\pregeo\arch\")
        Directory.CreateDirectory(DrivePregeoProg & "\pregeo\DATI\")
        Directory.CreateDirectory(DrivePregeoProg & "\fiducial\dati\")
        Directory.CreateDirectory(DrivePregeoProg & "\fiducial\Modulistica\")
        Directory.CreateDirectory(DrivePregeoProg & "\fiducial\MONOGRAFIE\")
        ' These archive folders sit under CartellaOK_Geo, not under DrivePregeoProg, so they do
        ' not move when the INI drive changes.
        Directory.CreateDirectory(CartellaOK_Geo & "\ARCHIVI\EstrattiPDF\")
        Directory.CreateDirectory(CartellaOK_Geo & "\ARCHIVI\LibrettiPDF\")
        Directory.CreateDirectory(CartellaOK_Geo & "\ARCHIVI\PlanimetriePDF\")
        Directory.CreateDirectory(CartellaOK_Geo & "\ARCHIVI\LibrettiElaborati\")
        Directory.CreateDirectory(CartellaOK_Geo & "\ARCHIVI\FUSIONI\")
        Directory.CreateDirectory(CartellaOK_Geo & "\ARCHIVI\ApprovazioniTXT\")
        Directory.CreateDirectory(CartellaOK_Geo & "\risorse\cfg\")
        Directory.CreateDirectory(CartellaOK_Geo & "\ASEDM\")

        ' Each helper below is fetched only when its local file is missing. A file that is already
        ' present is never replaced or refreshed here.
        If Dir(Application.StartupPath & "\OK_PDFtoPNG.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_PDFtoPNG.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_PDFtoPNG.exe"
            DownLoadDiretto()
        End If
        If Dir(Application.StartupPath & "\IOPre.exe") = "" Then
            FileLocale = Application.StartupPath & "\IOPre.exe"
            FileRemoto = "https://downloads.example/rete/files/IOPre.exe"
            DownLoadDiretto()
            ' The notice appears right after the download call, whether or not the file actually
            ' arrived. It is shown only on the run where IOPre.exe was missing.
            MsgBox("Potrebbe essere necessario configurare" & vbNewLine & vbNewLine & FileLocale & vbNewLine & vbNewLine & "Con i privilegi di Amministratore!")

        End If


        ' The Windows folder is resolved at run time rather than hard-coded, so the System32 path
        ' follows the machine's install location.
        AppoggioTexT = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
        FileLocale = AppoggioTexT & "\System32\MSFLXGRD.OCX"
        ' A missing OCX is downloaded straight into System32 under the .OCX name. Writing there
        ' normally requires administrator rights.
        If Dir(FileLocale) = "" Then
            FileRemoto = "https://downloads.example/rete/files/MSFLXGRD.TXT"
            DownLoadDiretto()
            ' The working directory is switched because regsvr32 is given only the bare file name.
            ' The next lines restore StartupPath afterwards.
            ChDir(AppoggioTexT & "\System32")
            ' Shell starts regsvr32 hidden and returns without waiting for it to finish.
            ' Registration may still be running when execution continues.
            Shell("regsvr32 MSFlxGrd.ocx", AppWinStyle.Hide)
            ChDir(Application.StartupPath)
        End If

        If Dir(Application.StartupPath & "\OK_GeoMappa1.DXF") = "" Then
            ' The local name decides the saved file type. The remote source has a different name
            ' and extension from the local DXF written here.
            FileLocale = Application.StartupPath & "\OK_GeoMappa1.DXF"
            FileRemoto = "https://downloads.example/rete/files/OK_GeoMappa1.TXT"
            DownLoadDiretto()
        End If
        If Dir(Application.StartupPath & "\OK_GeoMappa2.DXF") = "" Then
            FileLocale = Application.StartupPath & "\OK_GeoMappa2.DXF"
            FileRemoto = "https://downloads.example/rete/files/OK_GeoMappa2.TXT"
            DownLoadDiretto()
        End If
        If Dir(Application.StartupPath & "\OK_GeoMappa3.DXF") = "" Then
            FileLocale = Application.StartupPath & "\OK_GeoMappa3.DXF"
            FileRemoto = "https://downloads.example/rete/files/OK_GeoMappa3.TXT"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\mosaicatura2.DXF") = "" Then
            FileLocale = Application.StartupPath & "\mosaicatura2.DXF"
            FileRemoto = "https://downloads.example/rete/files/mosaicatura2.TXT"
            DownLoadDiretto()
        End If

        ' The drawing template follows the same pattern as the DXF files above: fetched once when
        ' absent, under its local DWT name.
        If Dir(Application.StartupPath & "\OK_GeoMappa.DWT") = "" Then
            FileLocale = Application.StartupPath & "\OK_GeoMappa.DWT"
            FileRemoto = "https://downloads.example/rete/files/OK_GeoMappa.TXT"
            DownLoadDiretto()
        End If

        ' From here on, each executable helper is checked and fetched one at a time. A failed
        ' download leaves that file missing and is retried on the next start.
        If Dir(Application.StartupPath & "\OK_ESTRATTI.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_ESTRATTI.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_ESTRATTI.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_GEOVISUALIZZA.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_GEOVISUALIZZA.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_GEOVISUALIZZA.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OUTDXF.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OUTDXF.EXE"
            FileRemoto = "https://downloads.example/rete/files/OUTDXF.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\CES.EXE") = "" Then
            FileLocale = Application.StartupPath & "\CES.EXE"
            FileRemoto = "https://downloads.example/rete/files/CES.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_ArchiviDocfa.exe") = "" Then
            FileLocale = Application.StartupPath & "\OK_ArchiviDocfa.exe"
            FileRemoto = "https://downloads.example/rete/files/OK_ArchiviDocfa.exe.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_AutoTipologie.exe") = "" Then
            FileLocale = Application.StartupPath & "\OK_AutoTipologie.exe"
            FileRemoto = "https://downloads.example/rete/files/OK_AutoTipologie.exe.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_BACKGEO.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_BACKGEO.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_BACKGEO.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_BackGeoConfigura.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_BackGeoConfigura.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_BackGeoConfigura.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_Calcoli.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_Calcoli.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_Calcoli.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_Configura.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_Configura.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_Configura.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_DocfaBackup.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_DocfaBackup.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_DocfaBackup.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_GeoETM.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_GeoETM.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_GeoETM.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_GeoLibretti.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_GeoLibretti.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_GeoLibretti.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_GeoPlanimetrie.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_GeoPlanimetrie.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_GeoPlanimetrie.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_MISURATE.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_MISURATE.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_MISURATE.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_MONOGRAFIE.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_MONOGRAFIE.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_MONOGRAFIE.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_OmniaGeo.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_OmniaGeo.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_OmniaGeo.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_PregeoBackup.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_PregeoBackup.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_PregeoBackup.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_SalvaIstantanea.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_SalvaIstantanea.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_SalvaIstantanea.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_TAFMIS.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_TAFMIS.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_TAFMIS.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\PuntiVicini.EXE") = "" Then
            FileLocale = Application.StartupPath & "\PuntiVicini.EXE"
            FileRemoto = "https://downloads.example/rete/files/PuntiVicini.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\OK_OGM.EXE") = "" Then
            FileLocale = Application.StartupPath & "\OK_OGM.EXE"
            FileRemoto = "https://downloads.example/rete/files/OK_OGM.EXE"
            DownLoadDiretto()
        End If

        If Dir(Application.StartupPath & "\PDFTOIMG.EXE") = "" Then
            FileLocale = Application.StartupPath & "\PDFTOIMG.EXE"
            FileRemoto = "https://downloads.example/rete/files/PDFTOIMG.EXE"
            DownLoadDiretto()
        End If
        ' This is the last helper check. After it, the method ends with no further verification
        ' that the downloads succeeded.
        If Dir(Application.StartupPath & "\FUSIONEDXF.EXE") = "" Then
            FileLocale = Application.StartupPath & "\FUSIONEDXF.EXE"
            FileRemoto = "https://downloads.example/rete/files/FUSIONEDXF.EXE"
            DownLoadDiretto()
        End If


    End Sub


End Module
