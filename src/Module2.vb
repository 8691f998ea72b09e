' Loads the DOCFA folder and its municipality list. CaricaCartellaDefaultDocfa deletes the
' temporary plan images, takes CartellaDocfa from OK_GeoPlan.TXT or the default, and asks for a
' folder when NCUSTO.DAT is not in it. CaricaDocfa then reads NCUSTO.DAT from CartellaDocfa,
' splits it into records on "@", and fills Form6's grid from fixed character positions. Both
' routines save a newly chosen folder back to OK_GeoPlan.TXT, and both end the application when no
' folder is chosen.
Imports System.IO

Module Module2
    Sub CaricaDocfa()
        Dim DatiCuste As String

        If File.Exists(CartellaDocfa & "\NCUSTO.DAT") Then
            DatiCuste = My.Computer.FileSystem.ReadAllText(CartellaDocfa & "\NCUSTO.DAT")
        Else
            MsgBox("IL file NCUSTO.DAT NON è STATO TROVATO!")
            Form6.FolderBrowserDialog1.Description = "Seleziona la cartella di Installazione di DOCFA"
            Form6.FolderBrowserDialog1.ShowDialog()
            ' An empty SelectedPath, such as from a dialog closed with no folder selected, leads
            ' to the End below.
            CartellaDocfa = Form6.FolderBrowserDialog1.SelectedPath
            If CartellaDocfa <> "" Then
                My.Computer.FileSystem.WriteAllText(OK_Geo.CartellaOK_Geo & "\OK_GeoPlan.TXT", CartellaDocfa, False, System.Text.Encoding.ASCII)
                ' If the chosen folder also lacks the file, the check after the loop ends the
                ' application.
                If File.Exists(CartellaDocfa & "\NCUSTO.DAT") Then DatiCuste = My.Computer.FileSystem.ReadAllText(CartellaDocfa & "\NCUSTO.DAT")
            Else
                MsgBox("IL file NCUSTO.DAT NON è STATO TROVATO!")
                End
            End If
        End If

        ' Clearing the grid first means reloads replace the rows instead of appending, and row
        ' Riga - 1 is always the row just added.
        Form6.DataGridView1.RowCount = 0

        Dim Comuni
        Comuni = Strings.Split(DatiCuste, "@")

        Dim Riga As Long
        Dim Datina As String

        ' Starts at 1 because the text before the first "@" is not a record.
        For Riga = 1 To UBound(Comuni)

            ' Mid is 1-based: characters 2-7 go to the first column and 8-37 to the second.
            Form6.DataGridView1.Rows.Add(Trim(Mid$(Comuni(Riga), 2, 6)))
            Form6.DataGridView1.Rows(Riga - 1).Cells(1).Value = Trim(Mid$(Comuni(Riga), 8, 30))
            Form6.DataGridView1.Rows(Riga - 1).Cells(2).Value = Trim(Mid$(Comuni(Riga), 127, 4))
            Datina = Trim(Mid$(Comuni(Riga), 119, 8))
            ' Reorders the eight characters from ddmmyyyy to yyyymmdd, so "12345678" becomes
            ' "56783412".
            Datina = Mid$(Datina, 5, 4) & Mid$(Datina, 3, 2) & Mid$(Datina, 1, 2)
            Form6.DataGridView1.Rows(Riga - 1).Cells(3).Value = Datina
            ' Characters 49-98 fill the last column.
            Form6.DataGridView1.Rows(Riga - 1).Cells(4).Value = Trim(Mid$(Comuni(Riga), 49, 50))

        Next

        If File.Exists(CartellaDocfa & "\NCUSTO.DAT") = False Then
            MsgBox("Il file " & CartellaDocfa & " \NCUSTO.DAT non è stato trovato!" & vbCrLf _
                               & "Questa App sarà terminata!")
            End
        End If

        Form6.Label1.Text = CartellaDocfa

    End Sub
    ''' <summary>
    ''' Clears the old plan images, then takes the DOCFA folder from OK_GeoPlan.TXT. If NCUSTO.DAT
    ''' is not there, it asks for a folder.
    ''' </summary>
    Sub CaricaCartellaDefaultDocfa()

        ' Dir returns an empty string for a missing file, so Kill is only called on files that
        ' exist.
        If Dir(OK_Geo.CartellaOK_Geo & "\TEMP\plani.emp") <> "" Then Kill(OK_Geo.CartellaOK_Geo & "\TEMP\plani.emp")
        If Dir(OK_Geo.CartellaOK_Geo & "\TEMP\plani.png") <> "" Then Kill(OK_Geo.CartellaOK_Geo & "\TEMP\plani.png")


        CartellaDocfa = "C:\Docfa4"

        If File.Exists(OK_Geo.CartellaOK_Geo & "\OK_GeoPlan.TXT") = True Then
            ' The whole content of OK_GeoPlan.TXT is taken as the folder path and replaces the
            ' default.
            CartellaDocfa = My.Computer.FileSystem.ReadAllText(OK_Geo.CartellaOK_Geo & "\OK_GeoPlan.TXT")
        End If

        If Dir(CartellaDocfa & "\NCUSTO.DAT") = "" Then
            Form6.FolderBrowserDialog1.Description = "Seleziona la cartella di Installazione di DOCFA"
            Form6.FolderBrowserDialog1.ShowDialog()
            CartellaDocfa = Form6.FolderBrowserDialog1.SelectedPath
            ' A chosen folder is saved so the next start finds it without asking.
            If CartellaDocfa <> "" Then
                My.Computer.FileSystem.WriteAllText(OK_Geo.CartellaOK_Geo & "\OK_GeoPlan.TXT", CartellaDocfa, False, System.Text.Encoding.ASCII)
            Else
                MsgBox("IL file NCUSTO.DAT NON è STATO TROVATO!" & vbCrLf & "Verificare installazione di Docfa!")
                End
            End If
        End If


    End Sub
End Module
