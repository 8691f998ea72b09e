' Holds the shared public state for the print and plan settings and the DOCFA paths, and runs the
' update check. VerificaAggiornamenti first pings a public host and stops if the network is down.
' It then has OK_Geo download a web page to a local text file, keeps only the list items that open
' with "in data", strips their closing tags and tabs, and opens the result in Notepad.
Imports System.Net.NetworkInformation
Imports Microsoft.VisualBasic.Logging

Module Module1
    'SETTAGGI PER LA STAMPA del Catasto
    Public Rotazione As Long = 1
    Public ScalaPla As Single = 0.3
    Public NomeFile As String
    Public Comunt As String
    Public CartellaDocfa As String = "C:\DOCFA4"
    Public ProsigleComplete As String

    Public XX1 As Integer = 0
    Public YY1 As Single = 0
    Public OldMousX As Double
    Public OldMousY As Double

    Public Planimetria As Image
    Public NomePlanimetria As String
    Public XPLA As Double
    Public YPLA As Double

    Public PosizmouX As Single
    Public PosizmouY As Single


    Public CartellaSalvataggio As String
    Public NomeDocfa As String
    Public NomePratica As String

    'IndiceProvincia = Numero Provincia
    '20 LATINA
    '10 FROSINONE

    Public IndiceProvincia As Integer
    Public ProvinciaDocfa As String


    Public Sub VerificaAggiornamenti()
        Dim Lista As String
        Dim PercorsoLista As String
        Dim par
        Dim indice As Integer

        ' Only a PingException counts as being offline; the routine shows a message and returns
        ' before any download is tried.
        Try
            My.Computer.Network.Ping("www.google.it")
        Catch ex As PingException
            MsgBox("NON sei connesso alla rete!")
            Exit Sub
        End Try

        PercorsoLista = OK_Geo.CartellaOK_Geo & "\tempdocfa\aggiornamenti.txt"
        OK_Geo.FileRemoto = "https://www.agenziaentrate.gov.it/portale/web/guest/software-docfa-4005"
        ' DownLoadDiretto reads FileRemoto and FileLocale, so both must be set before the call.
        OK_Geo.FileLocale = PercorsoLista


        Call OK_Geo.DownLoadDiretto()

        ' Dir returns an empty string when the path does not exist, so a failed download ends the
        ' routine here.
        If Dir(PercorsoLista) = "" Then MsgBox("Il file " & PercorsoLista & vbCrLf & vbCrLf & " NON è stato trovato!") : Exit Sub

        Lista = My.Computer.FileSystem.ReadAllText(PercorsoLista)

        ' Each piece after the first starts just after one "<li>in data" marker; piece 0 is the
        ' page header before the first item.
        par = Split(Lista, "<li>in data")

        Lista = ""

        ' Drops piece 0, and the rest of the page after the last item. Kept pieces are joined with
        ' no separator.
        par(UBound(par)) = Split(par(UBound(par)), "</li>")(0) & "</li>"
        For indice = 1 To UBound(par)
            Lista = Lista & Trim(par(indice))
        Next

        ' The punctuated forms are removed before the bare "</li>", otherwise the trailing ";",
        ' "," or "." would stay behind; "abc;</li>" becomes "abc".
        Lista = Replace(Lista, ";</li>", "")
        Lista = Replace(Lista, ",</li>", "")
        Lista = Replace(Lista, ".</li>", "")
        Lista = Replace(Lista, "</li>", "")
        Lista = Replace(Lista, vbTab, "")

        ' Overwrites the downloaded page with the cleaned list; ASCII encoding turns any non-ASCII
        ' character into "?".
        My.Computer.FileSystem.WriteAllText(PercorsoLista, Lista, False, System.Text.Encoding.ASCII)

        Dim Sistema As String
        Sistema = Environment.GetFolderPath(Environment.SpecialFolder.System)

        ' Notepad is started from the Windows system folder, with the cleaned file as its
        ' argument.
        Process.Start(Sistema & "\NOTEPAD.EXE", PercorsoLista)

    End Sub

End Module
