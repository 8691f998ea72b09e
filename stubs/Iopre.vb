' Stand-in for Pregeo's import helper IOPRE.exe. It finds the OK_GEO folder from
' CARTELLADOCUMENTI.TXT in the `temp` folder and Pregeo's folder from OK_GEO\CARTELLA_PREGEO.TXT,
' and keeps each booklet as a folder of files under Pregeo's folder, LIBRETTI\<name>.
Module Iopre
    Sub Esegui(Argomenti As String())
        Dim OkGeo As String = Cartella(File.ReadAllText(Path.Combine(Environ("temp"), "CARTELLADOCUMENTI.TXT")))
        Dim Temp As String = Path.Combine(OkGeo, "TEMP")
        Dim Libretti As String = Path.Combine(Cartella(File.ReadAllText(Path.Combine(OkGeo, "CARTELLA_PREGEO.TXT"))), "LIBRETTI")
        Directory.CreateDirectory(Libretti)
        Dim Libretto As String = If(Argomenti.Length > 1, Path.Combine(Libretti, Argomenti(1)), "")
        Select Case UCase(Argomenti(0))
            Case "ELENCO_LIBRETTI"
                ' A line a booklet: Right(field 1, 2) & field 2 is its name, field 5 its index.
                Dim Elenco As String = ""
                For Each D As String In Directory.GetDirectories(Libretti)
                    Dim Nome As String = Path.GetFileName(D)
                    Elenco &= "L|PG" & Left(Nome, 2) & "|" & Mid(Nome, 3) & "|" & Leggi(D, "ESTRATTO.TXT") & "||" & Leggi(D, "INDICE.TXT") & "|" & vbCrLf
                Next
                File.WriteAllText(Path.Combine(Temp, "ELENCO_LIBRETTI.TXT"), Elenco)
            Case "NUOVO_LIBRETTO"
                Dim Indice As Integer = 0
                For Each D As String In Directory.GetDirectories(Libretti)
                    Indice = Math.Max(Indice, CInt(Val(Leggi(D, "INDICE.TXT"))))
                Next
                Directory.CreateDirectory(Libretto)
                File.WriteAllText(Path.Combine(Libretto, "INDICE.TXT"), CStr(Indice + 1))
                File.Copy(Path.Combine(Temp, "IMPORTA_LIBRETTO.TXT"), Path.Combine(Libretto, "LIBRETTO.DAT"))
                File.WriteAllText(Path.Combine(Libretto, "ESTRATTO.TXT"), Leggi(Temp, "ASSOCIA_ESTRATTO.TXT"))
            Case "ELIMINA_LIBRETTO"
                If Directory.Exists(Libretto) Then Directory.Delete(Libretto, True)
            Case "ASSOCIA_ESTRATTO_TM"
                File.Copy(Path.Combine(Temp, "importa_proposta.TXT"), Path.Combine(Libretto, "PROPOSTA.TXT"), True)
                File.Copy(Path.Combine(Temp, "importa_sur.TXT"), Path.Combine(Libretto, "SUR.TXT"), True)
            Case "ASSOCIA_POSSESSORI"
                ' First line the booklet's index, then the owners.
                Dim Righe As String() = Split(File.ReadAllText(Path.Combine(Temp, "ASSOCIA_INTESTATI.TXT")), vbCrLf, 2)
                For Each D As String In Directory.GetDirectories(Libretti)
                    If Leggi(D, "INDICE.TXT") = Trim(Righe(0)) Then File.WriteAllText(Path.Combine(D, "POSSESSORI.TXT"), If(Righe.Length > 1, Righe(1), ""))
                Next
        End Select
    End Sub

    ''' <summary>A folder written with "\" by the program, as a path of this system.</summary>
    Private Function Cartella(Testo As String) As String
        Return Trim(Testo).Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    Private Function Leggi(D As String, Nome As String) As String
        Dim F As String = Path.Combine(D, Nome)
        Return If(File.Exists(F), File.ReadAllText(F), "")
    End Function
End Module
