''' <summary>
''' Tests the routines that split and rebuild the booklet text in Pregeo.LibrettoSplit, filter an
''' extract by parcel, decode fixed-width records, convert PF names and compute polygon areas. The
''' routines read and write shared Pregeo fields rather than take arguments, so each test sets
''' inputs, calls, then reads the outputs. Righe builds multi-line inputs ending in CRLF, and Record
''' builds 251-character records with fields at fixed columns; both are reused by other test
''' classes.
''' </summary>
Public Class LibrettoTests
    <Fact>
    Public Sub EsplodiEComponiLibrettoMettonoIGruppiInOrdineEITagDopo()
        Pregeo.LibrettoSplit = New SplitLibretto()
        Dim Relazione As String = "6|" & New String("R"c, 72)
        Dim Censuario As String = "6|" & New String("C"c, 68)
        Pregeo.LibrettoSplit.Libretto = Righe("7|3|1|2|3|", "6|<TIT>ROSSI MARIO|", "8|PF01/0010/H501|", Censuario, "5|b|", "6|L2|x|",
            "6|prima del sette|", "7|2|4|5|", "4|a|", Relazione, "2|montaggio|", "3|poligonale|", "1|aggregazione|", "9|fine|",
            "6|<EMP>ESTR.EMP|", "6|<TEL>06123|", "6|<MAI>a@b.it|", "6|<FIS>RSSMRA|", "6|<ISC>1234|", "0|PG20|12345|",
            "6|<TIT>BIANCHI ANNA|", "6|ESTRATTO DI MAPPA|", "7|e|", "6|ESTRATTO PROPOSTA|", "7|p|")
        ' EsplodiLibretto takes the <EMP> line into EstrattoNome, adds each <TIT> line to Titolari
        ' in order of appearance, and moves the lines after "ESTRATTO DI MAPPA" and "ESTRATTO
        ' PROPOSTA" into Estratto and Proposta.
        EsplodiLibretto()
        With Pregeo.LibrettoSplit
            Assert.Equal("ESTR.EMP", .EstrattoNome)
            Assert.Equal(Righe("ROSSI MARIO", "BIANCHI ANNA"), .Titolari)
            Assert.Equal(Righe("6|ESTRATTO DI MAPPA|", "7|e|"), .Estratto)
            Assert.Equal(Righe("6|ESTRATTO PROPOSTA|", "7|p|"), .Proposta)
        End With
        ComponiLibretto()
        ' The rebuilt order is 0, 9, 3, the 6 line "L2", 2, 1, 5, 4, then the 7 records with the 6
        ' line between them, the long 6 line, 8 and the other long 6 line. The tag lines come last
        ' in order EMP, FIS, ISC, MAI, TEL, TIT, with the TIT lines in their original order and
        ' the extract sections left out.
        Assert.Equal(Righe("0|PG20|12345|", "9|fine|", "3|poligonale|", "6|L2|x|", "2|montaggio|", "1|aggregazione|", "5|b|", "4|a|",
            "7|3|1|2|3|", "6|prima del sette|", "7|2|4|5|", Relazione, "8|PF01/0010/H501|", Censuario, "6|<EMP>ESTR.EMP|",
            "6|<FIS>RSSMRA|", "6|<ISC>1234|", "6|<MAI>a@b.it|", "6|<TEL>06123|", "6|<TIT>ROSSI MARIO|", "6|<TIT>BIANCHI ANNA|"),
            Pregeo.LibrettoSplit.Libretto)
        Pregeo.LibrettoSplit.Libretto = Righe("0|PG20|2|", "3|seconda|", "9|fine|")
        EsplodiLibretto()
        ' Exploding a second booklet leaves only its own 3 line in Poligonali, so the fields are
        ' replaced, not appended.
        Assert.Equal(Righe("3|seconda|"), Pregeo.LibrettoSplit.Poligonali)
    End Sub

    <Fact>
    Public Sub SplitEstrattoSetteEGeneraStralcioTengonoLeParticelleScelte()
        NuovoAmbiente()
        Pregeo.LibrettoSplit = New SplitLibretto()
        Pregeo.ParticelleAssociate = "12"
        With Pregeo.LibrettoSplit
            ' With ParticelleAssociate "12", the records for 12 and 12+ are kept, together with
            ' the "7|0|" line that continues a kept record. Parcels 15 and 1 are dropped, so "1"
            ' is not matched merely because it is inside "12".
            .Estratto7 = Righe("7|3|1|2|3|NC|12|12|100|", "7|0|4|5|", "7|3|1|2|3|NC|15|15|200|", "7|0|6|", "7|2|1|2|NC|12+|12+|50|", "7|3|1|2|3|NC|1|1|300|")
            .Estratto0 = "E0|" : .Estratto8 = "E8|" : .EstrattoPF8 = "PF8|" : .EstrattoDITTA = "DI|" : .EstrattoPARTICELLA = "PA|"
            .EstrattoPFCART = "PC|" : .EstrattoDISTANZA = "DS|" : .EstrattoDISTORSIONE = "DT|" : .EstrattoSCALAORIGINARIA = "SO|" : .EstrattoINQUADRAMENTO = "IN|"
        End With
        SplitEstrattoSette()
        Dim Tenute As String = Righe("7|3|1|2|3|NC|12|12|100|", "7|0|4|5|", "7|2|1|2|NC|12+|12+|50|")
        Assert.Equal(Tenute, Pregeo.LibrettoSplit.Estratto7)
        ' Estratto is rebuilt by concatenating E0, E8, PF8, the kept 7 lines and then the
        ' remaining sections in the order shown.
        Assert.Equal("E0|E8|PF8|" & Tenute & "DI|PA|PC|DS|DT|SO|IN|", Pregeo.LibrettoSplit.Estratto)

        Pregeo.LibrettoSplit.Estratto = Righe("INVOCAZIONE", "CONVENZIONE", "8|12|a|", "6|DITTA|", "8|15|b|", "8|PF01/0010/H501|c|",
            "7|3|1|2|3|NC|15|15|200|", "7|0|6|", "7|3|1|2|3|NC|12|12|100|", "7|0|4|5|", "6|FINE|")
        Pregeo.MappaliDaStralciare = "12"
        GeneraStralcio()
        ' GeneraStralcio keeps the two heading lines, the 8 lines for parcel 12 and the PF line,
        ' and the 7 records for 12. It drops everything for 15 and moves the 6 lines after the 7
        ' records, writing the result to TEMP\Generastralcio.TXT.
        Assert.Equal(Righe("INVOCAZIONE", "CONVENZIONE", "8|12|a|", "8|PF01/0010/H501|c|", "7|3|1|2|3|NC|12|12|100|", "7|0|4|5|", "6|DITTA|", "6|FINE|"),
                     File.ReadAllText(OK_Geo.CartellaOK_Geo & "\TEMP\Generastralcio.TXT"))
    End Sub

    <Fact>
    Public Sub DecoTafEDecoMisLeggonoIRecordEUnPFSiTrovaNellaTaf()
        Dim Taf As String = Record(1, "H501A", 7, "1023", 16, "12", 19, "PP1", 40, "VAL", 102, "LIQUIDATO", 115, "EST1", 128, "N1",
                                   131, "9999", 137, "UF01", 143, "010203", 165, "NOTA", 237, "R1", 244, "UFE001")
        Pregeo.TempTaf = Taf
        DecoTaf()
        ' DecoTaf turns the record into one "8|" line of trimmed, "|"-separated fields; for
        ' example, the date 010203 at column 143 comes out as "01-02-03".
        Assert.Equal("8|PF12/A230/H501A|LIQUIDATO|EST1|PP1|VAL|N1|H501A,9990,UF01|01-02-03|NOTA|R1|UFE001|", Pregeo.TempTaf)
        Pregeo.TempMIS = Record(1, "H501A", 7, "1023", 16, "12", 19, "P1", 25, "45", 34, "3")
        DecoMIS()
        Assert.Equal("6|PF12/100/H501A|PF03/0450/P1|", Pregeo.TempMIS)

        Dim Cartella As String = NuovoAmbiente()
        PregeoTests.InstallaPregeo(Cartella)
        Dim Secondo As String = Record(1, "H501A", 7, "45", 16, "12", 131, "12")
        ' The file is named after the code in the PF name and holds two records separated by LF;
        ' the lookup must pick the second record, whose columns 7 and 16 carry 45 and 12.
        File.WriteAllText(Path.Combine(Cartella, "fiducial", "dati", "H501A.TAF"), Taf & vbLf & Secondo & vbLf)
        CaricaUnPFDaTaf("PF12/0450/H501A")
        Assert.StartsWith("8|PF12/0450/H501A|", Pregeo.TempTaf)
        Assert.Contains("|H501A,0120,|", Pregeo.TempTaf)
        Dim Visti = Rispondi("OK")
        CaricaUnPFDaTaf("PF12/0450/X999")
        ' An unknown code names the missing X999.TAF file in a message.
        Assert.Contains("X999.TAF", Visti(0))
        Assert.Contains("NON è stato trovato!", Visti(0))
    End Sub

    <Fact>
    Public Sub ComponiEScomponiPFPassanoDallaFormaALettereAiNumeri()
        Pregeo.PFNomePrima = "PF12/10234/H501"
        ComponiPF()
        ' A five-digit middle part is shortened: 10234 becomes A234. ScomponiPF restores it and
        ' uppercases its input, and a four-digit part such as 0450 passes unchanged both ways.
        Assert.Equal("PF12/A234/H501", Pregeo.PFNomeDopo)
        Pregeo.PFNomeDopo = "pf12/a234/h501"
        ScomponiPF()
        Assert.Equal("PF12/10234/H501", Pregeo.PFNomePrima)
        Pregeo.PFNomePrima = "PF12/0450/H501"
        ComponiPF()
        Assert.Equal("PF12/0450/H501", Pregeo.PFNomeDopo)
        ScomponiPF()
        Assert.Equal("PF12/0450/H501", Pregeo.PFNomePrima)
    End Sub

    <Fact>
    Public Sub JoinSetteChiudeLaRigaEOltreDieciCampiVaACapo()
        Pregeo.ListaGaussx = New List(Of Double) From {0, 2, 2, 1, 1, 0}
        Pregeo.ListaGaussy = New List(Of Double) From {0, 0, 1, 1, 2, 2}
        CalcoloAreaGauss()
        ' The L-shaped polygon (0,0),(2,0),(2,1),(1,1),(1,2),(0,2) has area 3: the cross products
        ' sum to 0+2+1+1+2+0 = 6, which halves to 3.
        Assert.Equal(3.0, Pregeo.AreaGauss)
        Dim Riga As String = "7|3|1|2|3|"
        JoinSette(Riga, "12")
        ' JoinSette appends "NC|", the parcel twice and the area from AreaGauss, then closes the
        ' line with CRLF.
        Assert.Equal("7|3|1|2|3|NC|12|12|3|" & vbCrLf, Riga)
        Riga = "7|12|1|2|3|4|5|6|7|8|9|10|11|12|"
        JoinSette(Riga, "12")
        ' After ten vertex fields the line is closed and continues as "7|0|" with the remaining
        ' vertices and "NC|"; the count 12 stays on the first line.
        Assert.Equal("7|12|1|2|3|4|5|6|7|8|9|10|NC|12|12|3|" & vbCrLf & "7|0|11|12|NC|" & vbCrLf, Riga)
        Pregeo.ListaGaussx.Clear() : Pregeo.ListaGaussy.Clear()
        Dim Visti = Rispondi("OK", "OK")
        CalcoloAreaGauss()
        Assert.Contains("Poligono Virtuale. Area 0", Visti(1))
        ' With no vertices two messages appear, the second reporting a virtual polygon of area 0,
        ' and AreaGauss becomes 0.
        Assert.Equal(0.0, Pregeo.AreaGauss)
    End Sub

    Public Shared Function Righe(ParamArray Testi As String()) As String
        ' Every line, the last one included, ends with CRLF, matching the text the routines
        ' produce so that comparisons can be exact.
        Return String.Join(vbCrLf, Testi) & vbCrLf
    End Function

    ''' <summary>A fixed-width record of 251 characters, with each text at its 1-based position.</summary>
    Private Shared Function Record(ParamArray Campi As Object()) As String
        Dim R As Char() = Space(251).ToCharArray()
        For I As Integer = 0 To Campi.Length - 1 Step 2
            CStr(Campi(I + 1)).CopyTo(0, R, CInt(Campi(I)) - 1, CStr(Campi(I + 1)).Length)
        Next
        Return New String(R)
    End Function
End Class
