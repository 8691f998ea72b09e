' Parses a tagged text block into module-level strings, finds the extract file that holds a given
' code, and drives the external IOPRE.exe to link owners to a libretto. EsplodiPDFPubblicoPregeo
' must run first, because it fills PDF_CodiceEstratto, which TrovaEstrattoDaCodiceEstratto
' searches for. ASSOCIAINTESTATI passes data to and from IOPRE.exe through text files in the TEMP
' folder. It launches IOPRE.exe twice and waits each time, so each output file exists before it is
' read. The steps share state through the module fields and LibrettoSplit.
Partial Module Pregeo
    Public PDF_CodiceFiscale As String
    Public PDF_TempLibretto As String
    Public PDF_Possessori As String
    Public PDF_Proposta As String
    Public PDF_Modulistica As String
    Public Sub EsplodiPDFPubblicoPregeo()

        ' Element 0 is the text before the first "[TAG" and both loops skip it; each later element
        ' is cut at "[/TAG", so only the tag body remains.
        Dim ElencoTag As Object = Split(PDF_Modulistica, "[TAG")
        Dim I As Long
        Dim Array As Object
        For I = 1 To UBound(ElencoTag)
            Array = Split(ElencoTag(I), "[/TAG")
            ElencoTag(I) = Array(0)
        Next
        For I = 1 To UBound(ElencoTag)
            ' Val reads the leading digits, so a body "1000]|a<nr>b" selects 1000; a body with no
            ' leading number gives 0 and matches no case.
            Select Case Val(ElencoTag(I))
                ' Tags ending in 000 start a value and tags ending in 001 append to it; "<nr>"
                ' becomes CRLF, so "1000]|a<nr>b" gives "a", CRLF, "b", CRLF.
                Case 1000
                    Array = Split(ElencoTag(I), "<nr>")
                    Array(0) = Replace(Array(0), "1000]|", "")
                    PDF_TempLibretto = Join(Array, vbCrLf) & vbCrLf
                Case 1001

                    Array = Split(ElencoTag(I), "<nr>")
                    Array(0) = Replace(Array(0), "1001]|", "")
                    PDF_TempLibretto = PDF_TempLibretto & Join(Array, vbCrLf) & vbCrLf
                Case 2000
                    Array = Split(ElencoTag(I), "<nr>")
                    Array(0) = Replace(Array(0), "2000]|", "")
                    PDF_Proposta = Join(Array, vbCrLf) & vbCrLf
                Case 2001
                    Array = Split(ElencoTag(I), "<nr>")
                    Array(0) = Replace(Array(0), "2001]|", "")
                    PDF_Proposta = PDF_Proposta & Join(Array, vbCrLf) & vbCrLf
                Case 3000
                    ' Fields are pipe-separated and at least three are needed; field 2 is the
                    ' extract code searched for later.
                    Array = Split(Replace(ElencoTag(I), "3000]|", ""), "|")
                    PDF_CodiceFiscale = Array(0)
                    PDF_CodiceEstratto = Array(2)
                    PDF_Varie = Join(Array, vbCrLf)
                Case 4000
                    Dim Array4 As String
                    Array4 = Replace(ElencoTag(I), "4000]|", "")
                    Array = Split(Array4, "<nr>")
                    Dim A As Long
                    For A = 0 To UBound(Array)
                        ' Only the first "9|" in each row is removed, then every remaining pipe,
                        ' so "9|AB|CD" becomes "ABCD".
                        Array4 = Replace(Array(A), "9|", "", 1, 1)
                        Array4 = Replace(Array4, "|", "")
                        Array(A) = Array4
                    Next
                    PDF_Possessori = Join(Array, vbCrLf)
                    PDF_Possessori = Replace(PDF_Possessori, "\", "")

                Case 5000
                    Array = Split(Replace(ElencoTag(I), "5000]|", ""), "|")
                    PDF_Varie = PDF_Varie & Join(Array, vbCrLf)
            End Select
        Next
        ' Backslashes are stripped after all tags are read, so appended parts are cleaned too.
        PDF_TempLibretto = Replace(PDF_TempLibretto, "\", "")
        PDF_Proposta = Replace(PDF_Proposta, "\", "")
    End Sub
    Public PDF_CodiceEstratto As String
    Public PDF_Varie As String
    ''' <summary>
    ''' Sets LibrettoSplit.EstrattoNome to the file name of the first .EMP file whose text holds the
    ''' code between pipes; the name stays empty if no file matches.
    ''' </summary>
    Public Sub TrovaEstrattoDaCodiceEstratto()

        Dim X1
        Dim Elenco As String = ""
        Dim Estratto As String
        LibrettoSplit.EstrattoNome = ""
        For Each foundFile As String In My.Computer.FileSystem.GetFiles(DrivePregeoProg & "\pregeo\estratti")
            ' UCase makes the ".EMP" test case-insensitive, and the text can match anywhere in the
            ' path.
            If InStr(UCase(foundFile), ".EMP") > 0 Then
                Elenco = Elenco & foundFile & vbCrLf
            End If
        Next
        X1 = Split(Elenco, vbCrLf)
        Dim I As Long
        ' The list ends with CRLF, so the last split element is empty and the loop stops before
        ' it.
        For I = 0 To UBound(X1) - 1
            Estratto = My.Computer.FileSystem.ReadAllText(X1(I))
            If InStr(Estratto, "|" & PDF_CodiceEstratto & "|") > 0 Then
                Elenco = X1(I)
                Dim X2 As Object = Split(Replace(Elenco, "/", "\"), "\")
                LibrettoSplit.EstrattoNome = X2(UBound(X2))
                Exit For
            End If
        Next
    End Sub
    Public Sub ASSOCIAINTESTATI()

        If LibrettoSplit.Titolari = "" Then
            MsgBox("Nessun Titolare da associare!")
            Exit Sub
        Else
            Dim x, x1
            Dim NomeLibretto, TestoFile As String

            Dim RUN_IOPRE As Process = Nothing
            Dim StartInfo As New ProcessStartInfo

            ' With UseShellExecute, the "runas" verb asks for elevation; WaitForExit blocks until
            ' IOPRE has written ELENCO_LIBRETTI.TXT.
            StartInfo.FileName = Application.StartupPath & "\IOPRE.exe"
            StartInfo.Verb = "runas"

            StartInfo.Arguments = "ELENCO_LIBRETTI"


            StartInfo.WindowStyle = ProcessWindowStyle.Normal
            StartInfo.UseShellExecute = True

            RUN_IOPRE = Process.Start(StartInfo)
            RUN_IOPRE.WaitForExit()
            RUN_IOPRE.Dispose()


            TestoFile = My.Computer.FileSystem.ReadAllText(CartellaOK_Geo & "\TEMP\ELENCO_LIBRETTI.TXT")
            x = Split(TestoFile, vbCrLf)
            With LibrettoSplit
                For I As Integer = 0 To UBound(x) - 1
                    x1 = Split(x(I), "|")
                    ' The name joins characters 3 and 4 of field 1 with field 2; a later matching
                    ' row overwrites the index from an earlier one.
                    NomeLibretto = Mid(x1(1), 3, 2) & x1(2)
                    If NomeLibretto = .NomeLibrettoDat Then
                        .IndiceLibretto = x1(5)
                        MsgBox(.NomeLibrettoDat & " " & .IndiceLibretto)

                    End If
                Next
                ' The index line followed by the owners forms the input that the second IOPRE run
                ' reads.
                TestoFile = .IndiceLibretto & vbCrLf & .Titolari
            End With
            My.Computer.FileSystem.WriteAllText(CartellaOK_Geo & "\TEMP\ASSOCIA_INTESTATI.TXT", TestoFile, False, System.Text.Encoding.ASCII)


            StartInfo = New ProcessStartInfo
            StartInfo.FileName = Application.StartupPath & "\IOPRE.exe"
            StartInfo.Verb = "runas"

            StartInfo.Arguments = "ASSOCIA_POSSESSORI"


            StartInfo.WindowStyle = ProcessWindowStyle.Normal
            StartInfo.UseShellExecute = True

            RUN_IOPRE = Process.Start(StartInfo)
            RUN_IOPRE.WaitForExit()
            RUN_IOPRE.Dispose()


        End If


    End Sub




End Module
