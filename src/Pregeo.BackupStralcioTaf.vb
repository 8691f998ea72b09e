' Backs up Pregeo's archive and settings under a timestamped name, stores the backup settings in a
' three-line INI file, cuts a map extract down to chosen parcels, and turns fixed-width TAF and
' MIS records into pipe-separated records. SalvaArch2 first calls CaricaConfigurazioneBackGeo, so
' its folder and name prefix come from the INI that SalvaConfigurazioneBackGeo writes.
' GeneraStralcio reads LibrettoSplit.Estratto and MappaliDaStralciare and leaves its result in
' EstrattoDiMappaSMP and in a temp file. DecoTaf and DecoMIS read and then overwrite TempTaf and
' TempMIS, so each call needs a fresh raw record loaded first.
Imports System.IO

Partial Module Pregeo
    ''' <summary>
    ''' Set only by ProvinciaDaComune, which hands its result back through this field.
    ''' </summary>
    Public TempProvincia As String
    ''' <summary>
    ''' Holds a raw fixed-width TAF record before DecoTaf runs and the full pipe-separated 8 record
    ''' after it.
    ''' </summary>
    Public TempTaf As String
    ''' <summary>
    ''' Holds a raw fixed-width MIS record before DecoMIS runs and the 6 record after it.
    ''' </summary>
    Public TempMIS As String
    Public TempOtto As String
    Public TempOttoAlt As String
    Public Comuni As String
    Public PregeoPercorsoEXE As String
    Public PregeoPercorsoArch2 As String
    Public PregeoTestoDaPreporre As String
    ''' <summary>
    ''' Comma-separated parcel numbers that GeneraStralcio keeps.
    ''' </summary>
    Public MappaliDaStralciare As String


    Sub SalvaArch2()
        CaricaConfigurazioneBackGeo()
        Dim PartiData As Object
        Dim PercorsoArch2 As String
        ' salva arch2.db ini e taf.db
        Dim nomefile As String
        ' DateString comes as month-day-year, so the parts are reordered to year-month-day, which
        ' makes backup names sort by date.
        nomefile = DateString
        PartiData = Split(nomefile, "-")
        Dim Anno, Mese, Giorno As String
        Anno = PartiData(2)
        Mese = PartiData(0)
        Giorno = PartiData(1)
        nomefile = Anno & "-" & Mese & "-" & Giorno & "_" & Replace(TimeString, ":", "-") & PregeoTestoDaPreporre & "_ARCH2.DB"
        PercorsoArch2 = PregeoPercorsoArch2
        If My.Computer.FileSystem.DirectoryExists(PercorsoArch2) = False Then
            My.Computer.FileSystem.CreateDirectory(PercorsoArch2)
        End If
        ' A backup already taken in the same second is not overwritten; then none of the three
        ' files is copied again.
        If My.Computer.FileSystem.FileExists(PercorsoArch2 & "\" & nomefile) = False Then
            If My.Computer.FileSystem.FileExists(DrivePregeoProg & "\pregeo\arch\arch2.db") = True Then
                My.Computer.FileSystem.CopyFile(DrivePregeoProg & "\pregeo\arch\arch2.db", PercorsoArch2 & "\" & nomefile)
                ' The INI and TAF copies reuse the same timestamp and prefix and change only the
                ' suffix, so one backup's files share a name stem.
                nomefile = Replace(nomefile, "ARCH2.DB", "PREGEO.INI")
                My.Computer.FileSystem.CopyFile(PercorsoWindows & "\pregeo.ini", PercorsoArch2 & "\" & nomefile)
                If Dir(DrivePregeoProg & "\fiducial\dati\taf.DB") <> "" Then
                    nomefile = Replace(nomefile, "PREGEO.INI", "TAF.DB")
                    My.Computer.FileSystem.CopyFile(DrivePregeoProg & "\fiducial\dati\taf.DB", PercorsoArch2 & "\" & nomefile)
                End If
            End If
        End If
    End Sub
    Sub SalvaConfigurazioneBackGeo()
        Dim testline As System.IO.StreamWriter
        ' Overwrites the file rather than appending; the three lines must stay in the order
        ' CaricaConfigurazioneBackGeo reads them.
        testline = My.Computer.FileSystem.OpenTextFileWriter(CartellaOK_Geo & "\OK_Pregeo.INI", False)
        testline.WriteLine(PregeoPercorsoEXE)
        testline.WriteLine(PregeoPercorsoArch2)
        testline.WriteLine(PregeoTestoDaPreporre)
        testline.Close()
    End Sub
    Sub CaricaConfigurazioneBackGeo()
        ' These defaults stay in force only when the INI file is missing.
        PregeoPercorsoEXE = DrivePregeoProg & "\pregeo\exe"
        PregeoPercorsoArch2 = DrivePregeoProg & "\pregeo\arch\backgeo\"
        PregeoTestoDaPreporre = ""

        Dim testline As System.IO.StreamReader
        If My.Computer.FileSystem.FileExists(CartellaOK_Geo & "\OK_Pregeo.INI") = True Then
            testline = My.Computer.FileSystem.OpenTextFileReader(CartellaOK_Geo & "\OK_Pregeo.INI")
            ' With fewer than three lines in the file, StreamReader.ReadLine returns Nothing for
            ' the missing values.
            PregeoPercorsoEXE = testline.ReadLine
            PregeoPercorsoArch2 = testline.ReadLine
            PregeoTestoDaPreporre = testline.ReadLine
            testline.Close()
        End If

    End Sub

    Sub GeneraStralcio()
        Dim dat1 As String, k As Integer
        Dim dat, dat2 As Object
        Dim Intestazione, Righe7, Righe8, ParticelleNelloStralcio, TempStralc1, TempStralc2 As String
        Intestazione = ""
        Righe7 = ""
        Righe8 = ""
        dat = Split(LibrettoSplit.Estratto, vbCrLf)
        Dim InvocazWin As String
        InvocazWin = dat(0) & vbCrLf & dat(1) & vbCrLf
        For j As Integer = 2 To UBound(dat) ' salta invocazioni,convenz,opendata
            ' Val reads only the leading number, so "7|0|..." gives 7 and "8|PF..." gives 8; blank
            ' or other lines give something else and go to the header.
            Select Case Val(dat(j))
                Case 8
                    Righe8 = Righe8 & dat(j) & vbCrLf
                Case 7
                    Righe7 = Righe7 & dat(j) & vbCrLf
                Case Else
                    Intestazione = Intestazione & dat(j) & vbCrLf
            End Select
        Next j
        Intestazione &= vbCrLf

        ' The extra line break added above pairs with the last one, so this strips the trailing
        ' break along with any blank lines.
        Intestazione = Replace(Intestazione, vbCrLf & vbCrLf, "")
        dat2 = Split(MappaliDaStralciare, ",")
        ParticelleNelloStralcio = "|"
        For k = 0 To UBound(dat2)
            ' Each parcel p adds "|p|p|p+|p+|", so for "12" a lookup key such as "|12|12|" or
            ' "|12+|12+|" is found by InStr.
            ParticelleNelloStralcio = ParticelleNelloStralcio & dat2(k) & "|" & dat2(k) & "|" & dat2(k) & "+|" & dat2(k) & "+|"
        Next k
        TempStralc1 = ""
        dat = Split(Righe7, vbCrLf)
        TempStralc2 = dat(0)
        For j As Integer = 1 To UBound(dat)
            ' Lines starting "7|0|" continue the previous 7 record and are joined to it with "--",
            ' so a record and its continuations are kept or dropped together.
            If Left(dat(j), 4) = "7|0|" Then
                TempStralc2 = TempStralc2 & "--" & dat(j)
            Else
                TempStralc2 = TempStralc2 & vbCrLf & dat(j)
            End If

        Next j
        dat = Split(TempStralc2, vbCrLf)
        TempStralc1 = ""


        ' The last element is skipped because the text ends with a line break and the split leaves
        ' an empty item there.
        For j As Integer = 0 To UBound(dat) - 1
            If InStr(dat(j), "L|") <= 0 And InStr(dat(j), "T|") <= 0 And InStr(dat(j), "S|") <= 0 Then
                dat1 = dat(j)
                dat2 = Split(dat(j), "--")
                dat1 = dat2(0)
                dat2 = Split(dat1, "|")
                ' The key is built from the fourth- and third-to-last fields of the record's first
                ' line, so that line needs at least four fields.
                dat1 = "|" & dat2(UBound(dat2) - 3) & "|" & dat2(UBound(dat2) - 2) & "|"
                If InStr(ParticelleNelloStralcio, dat1) > 0 Then
                    TempStralc1 = TempStralc1 & dat(j) & vbCrLf
                End If
            Else
                ' Lines containing "L|", "T|" or "S|" are always kept without checking the parcel
                ' list.
                TempStralc1 = TempStralc1 & dat(j) & vbCrLf
            End If
        Next j

        Righe7 = Replace(TempStralc1, "--", vbCrLf)
        dat = Split(Righe8, vbCrLf)
        Righe8 = ""

        For j As Integer = 0 To UBound(dat) - 1
            ' Point records are kept only if their identifier (field 1) appears in the filtered 7
            ' records; "8|PF" lines and lines with L|, T| or S| always pass.
            If InStr(dat(j), "L|") <= 0 And InStr(dat(j), "T|") <= 0 And InStr(dat(j), "S|") <= 0 And Left(dat(j), 4) <> "8|PF" Then
                dat2 = Split(dat(j), "|")
                dat1 = "|" & dat2(1) & "|"
                If InStr(Righe7, dat1) > 0 Then
                    Righe8 = Righe8 & dat(j) & vbCrLf
                End If
            Else
                Righe8 = Righe8 & dat(j) & vbCrLf
            End If
        Next j

        EstrattoDiMappaSMP = InvocazWin & Righe8 & Righe7 & Intestazione
        ' Written as ASCII, so any non-ASCII character becomes "?" in the file.
        My.Computer.FileSystem.WriteAllText(CartellaOK_Geo & "\TEMP\Generastralcio.TXT", EstrattoDiMappaSMP, False, System.Text.Encoding.ASCII)

    End Sub
    Sub DecoTaf()
        Dim TempMappa0 As String
        Dim TempMappa, SezTaf, NumTaf, Suffisso, PrimoP, StatoDiLiquid, EstremiDiliquidazione As String
        Dim Perimetri, ValoreTAf, NoteTaf, TestoNoteTaf, UfeSezTaf, UfeSezSez, SuffissoSez, DataEstensione As String
        TempMappa0 = TempTaf
        ' Fields are read from fixed 1-based columns; Mid returns an empty string past the end of
        ' a short record, leaving those fields empty.
        TempMappa = Trim(Mid(TempMappa0, 1, 5))
        NumTaf = Trim(Mid(TempMappa0, 7, 4))
        If Val(NumTaf) > 999 Then
            ' Four-digit numbers turn their first two digits into a letter: "1012" gives 10+55=65,
            ' Chr(65)="A", so "A12".
            NumTaf = Chr(Val(Left(NumTaf, 2) + 55)) & Mid(NumTaf, 3, 2)
        Else
            NumTaf = Format(Val(NumTaf), "000")
        End If
        SezTaf = Trim(Mid(TempMappa0, 16, 2))
        SezTaf = Format(Val(SezTaf), "00")
        Suffisso = Trim(Mid(TempMappa0, 12, 1))
        If Suffisso = "" Then Suffisso = "0"
        PrimoP = Trim(Mid(TempMappa0, 19, 11))
        StatoDiLiquid = Trim(Mid(TempMappa0, 102, 12))
        EstremiDiliquidazione = Trim(Mid(TempMappa0, 115, 12))
        ValoreTAf = Trim(Mid(TempMappa0, 29, 65))
        NoteTaf = Trim(Mid(TempMappa0, 128, 2))
        DataEstensione = Trim(Mid(TempMappa0, 143, 6))
        ' The six characters become three dash-separated pairs, e.g. "aabbcc" becomes "aa-bb-cc".
        DataEstensione = Mid(DataEstensione, 1, 2) & "-" & Mid(DataEstensione, 3, 2) & "-" & Mid(DataEstensione, 5, 2)
        UfeSezTaf = Trim(Mid(TempMappa0, 244, 6))
        Dim R_N As String
        R_N = Trim(Mid(TempMappa0, 237, 2))
        Dim SezSezTaf As String
        SuffissoSez = Trim(Mid(TempMappa0, 136, 1))
        If SuffissoSez = "" Then SuffissoSez = "0"
        SezSezTaf = Trim(Mid(TempMappa0, 131, 4))
        ' "9999" is kept as "9990"; otherwise the number is padded to three digits and the suffix
        ' added, e.g. "12" with no suffix gives "0120".
        If SezSezTaf = "9999" Then
            SezSezTaf = "9990"
        Else
            SezSezTaf = Format(Val(SezSezTaf), "000") & SuffissoSez
        End If
        UfeSezSez = Trim(Mid(TempMappa0, 137, 4))
        Perimetri = TempMappa & "," & SezSezTaf & "," & UfeSezSez
        TestoNoteTaf = Trim(Mid(TempMappa0, 165, 65))
        ' All three outputs share the key "8|PF" + section/number+suffix/map, e.g. section "5",
        ' number "7", no suffix, map "123" give "8|PF05/0070/123".
        TempTaf = "8|PF" & SezTaf & "/" & NumTaf & Suffisso & "/" & TempMappa & "|" & StatoDiLiquid & "|" & EstremiDiliquidazione & "|" & PrimoP & "|" & ValoreTAf & "|" & NoteTaf & "|" & Perimetri & "|" & DataEstensione & "|" & TestoNoteTaf & "|" & R_N & "|" & UfeSezTaf & "|"
        TempOtto = "8|PF" & SezTaf & "/" & NumTaf & Suffisso & "/" & TempMappa & "|" & StatoDiLiquid & "|" & EstremiDiliquidazione & "|" & NoteTaf & "|" & ValoreTAf & "|"
        TempOttoAlt = "8|PF" & SezTaf & "/" & NumTaf & Suffisso & "/" & TempMappa & "|" & UfeSezTaf & "|" & R_N & "|" & TestoNoteTaf & "|"
    End Sub
    Sub DecoMIS()
        Dim TempMappa0 As String
        Dim TempMappa, SezTaf, NumTaf, Suffisso, PrimoP, NumMis, SezMis, SuffissoMis As String
        TempMappa0 = TempMIS
        TempMappa = Trim(Mid(TempMappa0, 1, 5))
        NumTaf = Trim(Mid(TempMappa0, 7, 4))
        If Val(NumTaf) > 999 Then
            ' Unlike DecoTaf, a four-digit number here keeps only its first two characters as
            ' written.
            NumTaf = Mid(NumTaf, 1, 2)
        Else
            NumTaf = Format(Val(NumTaf), "000")
        End If
        SezTaf = Trim(Mid(TempMappa0, 16, 2))
        SezTaf = Format(Val(SezTaf), "00")
        Suffisso = Trim(Mid(TempMappa0, 12, 1))
        If Suffisso = "" Then Suffisso = "0"
        PrimoP = Trim(Mid(TempMappa0, 19, 5))
        NumMis = Trim(Mid(TempMappa0, 25, 4))
        If Val(NumMis) > 999 Then
            NumMis = Mid(NumMis, 1, 2)
        Else
            NumMis = Format(Val(NumMis), "000")
        End If
        SezMis = Trim(Mid(TempMappa0, 34, 2))
        SezMis = Format(Val(SezMis), "00")
        SuffissoMis = Trim(Mid(TempMappa0, 30, 1))
        If SuffissoMis = "" Then SuffissoMis = "0"
        ' Gives one 6 record that pairs the TAF identifier with the MIS identifier, both in the
        ' same PF section/number+suffix/point form.
        TempMIS = "6|PF" & SezTaf & "/" & NumTaf & Suffisso & "/" & TempMappa & "|PF" & SezMis & "/" & NumMis & SuffissoMis & "/" & PrimoP & "|"
    End Sub
    Sub ProvinciaDaComune(ByVal TempComune As String, ByVal TempProvincia1 As String)
        ' When the list is empty, TempProvincia is left unchanged.
        If Comuni = "" Then ' comunt.dat non trovato
            MsgBox("Comunt.DAT non trovato. Installare Pregeo.")
            Exit Sub
        End If
        Dim Com As Object, i As Long
        Com = Split(Comuni, "@")
        ' Entries are split on "@"; the last item is skipped, and the first entry containing the
        ' municipality text wins, with the province in columns 26-27.
        For i = 0 To UBound(Com) - 1
            If InStr(Com(i), TempComune) > 0 Then
                TempProvincia1 = Mid(Com(i), 26, 2)
                Exit For
            End If
        Next i
        ' TempProvincia1 is ByVal, so the result reaches callers only here; with no match the
        ' value passed in is used as the fallback.
        TempProvincia = TempProvincia1
    End Sub
End Module
