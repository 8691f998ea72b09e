' Stand-ins of stubs/: one program copied under each name that the code starts. Its own file name
' chooses the part that runs: Stubs.exe is the download server, IOPRE.exe Pregeo's import helper,
' OK_pdftopng.exe the PDF renderer; under any other name (OK_BackGeo.exe, OK_GEOMAPPA.EXE,
' OK_SalvaIstantanea.EXE, NOTEPAD.EXE, regsvr32) it only records that it was started.
Module Avvio
    Sub Main(Argomenti As String())
        ' Mono puts the working folder before a path that starts with "\" (the root, on Windows).
        Dim Io As String = Reflection.Assembly.GetEntryAssembly().Location
        If Io.Contains("/\") Then Io = Io.Substring(Io.IndexOf("/\") + 1)
        Io = Io.Replace("\"c, "/"c)
        Select Case UCase(Path.GetFileNameWithoutExtension(Io))
            Case "STUBS"
                ServerDownload.Servi(Argomenti(0), Argomenti(1))
            Case "IOPRE"
                Iopre.Esegui(Argomenti)
            Case "OK_PDFTOPNG"
                PdfToPng.Esegui()
            Case Else
                ' A line in a log beside the program: when, from which folder, with what.
                File.AppendAllText(Path.ChangeExtension(Io, ".log"), Now.ToString("s") & "|" & Environment.CurrentDirectory & "|" & String.Join(" ", Argomenti) & vbLf)
        End Select
    End Sub
End Module
