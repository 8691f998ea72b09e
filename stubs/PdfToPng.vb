' Stand-in for OK_pdftopng.exe: renders the first page of OK_pdftopng.PDF in My Documents to
' OK_pdftopng.PNG beside it, handing the work to Debian's pdftoppm (poppler-utils).
Module PdfToPng
    Sub Esegui()
        Dim Documenti As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        Dim Uscita As String = Path.Combine(Documenti, "OK_pdftopng")
        Dim Lavoro As Process = Process.Start("pdftoppm", "-png -f 1 -l 1 -singlefile """ & Uscita & ".PDF"" """ & Uscita & """")
        Lavoro.WaitForExit()
        If File.Exists(Uscita & ".png") Then File.Copy(Uscita & ".png", Uscita & ".PNG", True) : File.Delete(Uscita & ".png")
    End Sub
End Module
