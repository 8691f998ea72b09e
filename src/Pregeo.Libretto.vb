' Splits a pipe-delimited, line-based text held in LibrettoSplit.Libretto into typed sections and
' rebuilds it. It also looks up records in TAF files, keeps an archive of technicians in
' TECNICI.txt and computes a polygon area. EsplodiLibretto fills the LibrettoSplit fields and
' ComponiLibretto concatenates them back in a fixed order, so edits made to the fields between the
' two calls end up in the text. CalcoloAreaGauss sets the shared AreaGauss from
' ListaGaussx/ListaGaussy, and JoinSette writes that value, so the area must be computed first.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Text
Imports System.Drawing
Imports System.Math

Partial Module Pregeo

	''' <summary>
	''' Set only by CalcoloAreaGauss. It is never negative and is read by JoinSette.
	''' </summary>
	Public AreaGauss As Double
	Public Comune As String
	Public ArchivioTecnici As String
	Structure DecoMappa1
		Dim XXX As Int32
		Dim X1 As Int32
		Dim X2 As Int32
		Dim X3 As Int32
		Dim X4 As Int32
		Dim X5 As Int32
		Dim X6 As Int32
		Dim YYY As Int32
		Dim Y1 As Int32
		Dim Y2 As Int32
		Dim Y3 As Int32
		Dim Y4 As Int32
		Dim Y5 As Int32
		Dim Y6 As Int32
		Dim ScalaMappa As Double
		Dim NuparX As Int32
		Dim NuparY As Int32
		Dim CorX1 As Int32
		Dim CorX2 As Int32
		Dim CorY1 As Int32
		Dim CorY2 As Int32
		Dim Immagine As Bitmap
		Dim ParametroEst As Int32
		Dim ParametroNord As Int32
		Dim ImmagineEst As Bitmap
		Dim ImmagineNord As Bitmap
		Dim ParolaEst As String
		Dim ParolaNord As String
		Dim IEST As Double
		Dim INORD As Double
		Dim ImmagineComune As Bitmap
		Dim ImmagineFOGLIO As Bitmap
		Dim ParolaComune As String
		Dim ParolaFoglio As String
		Dim ParolaData As String
		Dim ImmagineData As Bitmap
	End Structure
	Structure Imagen1
		Dim Immagine As Bitmap
		Dim ImmagineEst As Bitmap
		Dim ImmagineNord As Bitmap
	End Structure

	''' <summary>
	''' Parallel vertex lists: index j of both is one point. CalcoloAreaGauss appends the first
	''' point to close the ring, so each successful call grows both lists by one.
	''' </summary>
	Public ListaGaussx As List(Of Double)
	Public ListaGaussy As List(Of Double)
	''' <summary>
	''' Two passes. The first removes lines tagged "6|&lt;XXX&gt;" into their own fields. The second
	''' sorts the remaining lines by their leading record number. Only elements up to UBound-1 are
	''' visited, so a final line without a trailing CrLf is ignored.
	''' </summary>
	Public Sub EsplodiLibretto()
		Dim j As Int64
		Dim Misc, MiscB As Object
		Dim l, e As String
		With LibrettoSplit
			.RigaZero = ""
			.RigaNove = ""
			.Riga12 = ""
			.Riga45 = ""
			.Riga7 = ""
			.Relazione = ""
			.Censuario = ""
			.Proposta = ""
			.PF = ""
			.Titolari = ""
			.TecnicoEmail = ""
			.TecnicoTelefono = ""
			.TecnicoCodiceFiscale = ""
			.TecnicoNumeroIscrizione = ""
			.Estratto = ""
			.Poligonali = ""
			Misc = Split(.Libretto, vbCrLf)
			For j = 0 To UBound(Misc) - 1
				If InStr(Misc(j), "6|<EMP>") > 0 Then
					' Mid from position 8 drops the seven-character tag and Replace strips the
					' pipes, e.g. "6|<TEL>0123|" gives "0123".
					.EstrattoNome = Replace(Mid(Misc(j), 8), "|", "")
				Else
					If InStr(Misc(j), "6|<TEL>") > 0 Then
						.TecnicoTelefono = Replace(Mid(Misc(j), 8), "|", "")
					Else
						If InStr(Misc(j), "6|<MAI>") > 0 Then
							.TecnicoEmail = Replace(Mid(Misc(j), 8), "|", "")
						Else
							If InStr(Misc(j), "6|<FIS>") > 0 Then
								.TecnicoCodiceFiscale = Replace(Mid(Misc(j), 8), "|", "")
							Else
								If InStr(Misc(j), "6|<ISC>") > 0 Then
									.TecnicoNumeroIscrizione = Replace(Mid(Misc(j), 8), "|", "")
								Else
									If InStr(Misc(j), "6|<TIT>") > 0 Then
										.Titolari = .Titolari & Replace(Mid(Misc(j), 8), "|", "") & vbCrLf
									Else
										l = l & Misc(j) & vbCrLf
									End If
								End If
							End If
						End If
					End If
				End If
			Next
			' Split removes the marker, so it is put back. Text before the first marker is
			' classified below, the next two chunks become Estratto and Proposta, and any later
			' chunks are discarded.
			MiscB = Split(l, "6|ESTRATTO ")
			e = MiscB(0)
			If UBound(MiscB) > 0 Then .Estratto = "6|ESTRATTO " & MiscB(1)
			If UBound(MiscB) > 1 Then .Proposta = "6|ESTRATTO " & MiscB(2)
			Misc = Split(e, vbCrLf)
			For j = 0 To UBound(Misc) - 1
				' RigaZero and RigaNove are assigned, not appended, so only the last matching line
				' is kept.
				If Left(Misc(j), 2) = "0|" Then
					.RigaZero = Misc(j) & vbCrLf
				Else
					If Left(Misc(j), 2) = "9|" Then
						.RigaNove = Misc(j) & vbCrLf
					Else
						If Left(Misc(j), 2) = "3|" Then
							.Poligonali = .Poligonali & Misc(j) & vbCrLf
						Else
							' Val reads the leading digits, so "1|..." gives 1. The checks run in
							' order: "6|L2|" lines join Riga12 before the length tests on type 6
							' (74 for Relazione, 70 for Censuario) are reached.
							If Val(Misc(j)) = 1 Or Val(Misc(j)) = 2 Then ' N.1 MONTAGGI DI AGGREGAZIONE o COMUNI A PIU' DITTE 2 MONTAGGIO RESTANTI DITTE VOLUMETRICO
								.Riga12 = .Riga12 & Misc(j) & vbCrLf
							Else
								If Val(Misc(j)) = 6 And Mid(Misc(j), 1, 5) = "6|L2|" Then
									.Riga12 = .Riga12 & Misc(j) & vbCrLf
								Else
									If Val(Misc(j)) = 4 Or Val(Misc(j)) = 5 Then
										.Riga45 = .Riga45 & Misc(j) & vbCrLf
									Else
										If Val(Misc(j)) = 7 Then
											.Riga7 = .Riga7 & Misc(j) & vbCrLf
										Else
											If Val(Misc(j)) = 6 And Len(Misc(j)) = 74 Then
												.Relazione = .Relazione & Misc(j) & vbCrLf
											Else
												If Val(Misc(j)) = 6 And Len(Misc(j)) = 70 Then
													.Censuario = .Censuario & Misc(j) & vbCrLf
												Else
													' A type-6 line directly followed by a type-7 line
													' joins Riga7. Type-6 lines that match no rule are
													' dropped.
													If Val(Misc(j)) = 6 And Val(Misc(j + 1)) = 7 Then
														.Riga7 = .Riga7 & Misc(j) & vbCrLf
													Else
														If Val(Misc(j)) = 8 Then
															.PF = .PF & Misc(j) & vbCrLf
														End If
													End If
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					End If
				End If
			Next
		End With
	End Sub
	''' <summary>
	''' Tagged fields are written only when non-blank, each with a trailing pipe that
	''' EsplodiLibretto strips again. Each Titolari line becomes its own "6|&lt;TIT&gt;" record.
	''' </summary>
	Public Sub ComponiLibretto()
		Dim k As Int64
		Dim Misc As Object
		With LibrettoSplit
			.Libretto = .RigaZero & .RigaNove & .Poligonali & .Riga12 & .Riga45 & .Riga7 & .Relazione & .Riga8 & .PF & .Censuario
			If Trim(.EstrattoNome) <> "" Then .Libretto = .Libretto & "6|<EMP>" & .EstrattoNome & "|" & vbCrLf
			If Trim(.TecnicoCodiceFiscale) <> "" Then .Libretto = .Libretto & "6|<FIS>" & .TecnicoCodiceFiscale & "|" & vbCrLf
			If Trim(.TecnicoNumeroIscrizione) <> "" Then .Libretto = .Libretto & "6|<ISC>" & .TecnicoNumeroIscrizione & "|" & vbCrLf
			If Trim(.TecnicoEmail) <> "" Then .Libretto = .Libretto & "6|<MAI>" & .TecnicoEmail & "|" & vbCrLf
			If Trim(.TecnicoTelefono) <> "" Then .Libretto = .Libretto & "6|<TEL>" & .TecnicoTelefono & "|" & vbCrLf
			Misc = Split(.Titolari, vbCrLf)
			For k = 0 To UBound(Misc) - 1
				.Libretto = .Libretto & "6|<TIT>" & Misc(k) & "|" & vbCrLf
			Next
		End With
	End Sub


	''' <summary>
	''' The third "/"-separated part of NomePF names the TAF file, so a name with fewer than three
	''' parts raises an index error.
	''' </summary>
	Public Sub CaricaUnPFDaTaf(ByVal NomePF As String)
		Dim FileIn As String
		Dim FILETAF As List(Of String) = New List(Of String)()
		Dim parola As String
		Dim f As Object
		Dim k, j As Int64

		parola = NomePF
		f = Split(parola, "/")
		parola = f(2)

		FILETAF.Clear()
		If Dir$(DrivePregeoProg & "\fiducial\dati\" & parola & ".TAF") <> "" Then
			FileIn = My.Computer.FileSystem.ReadAllText(DrivePregeoProg & "\fiducial\dati\" & parola & ".TAF")
			k = Len(FileIn)
			' Records are 251 characters taken every 252, skipping one separator character between
			' records.
			For j = 1 To k Step 252
				FILETAF.Add(Mid$(FileIn, j, 251))
			Next

			For k = 0 To FILETAF.Count - 1
				TempTaf = FILETAF.Item(k)
				' DecoTaf runs before the match test, so the matching record is the last one
				' decoded. If nothing matches, the last record of the file stays decoded.
				Call DecoTaf()
				If InStr(TempTaf, NomePF) > 0 Then
					Exit For
				End If
			Next
		Else
			MsgBox("Il Comune : " & DrivePregeoProg & "\fiducial\dati\" & parola & ".TAF" & vbCrLf & "NON è stato trovato! " & vbCrLf & "Scaricare la TAF Relativa e Riprovare!")
		End If

	End Sub
	''' <summary>
	''' Upserts a pipe-separated line keyed by the technician name followed by "|" at the start of a
	''' line. Every matching line is replaced. The file is then rewritten whole in ASCII.
	''' </summary>
	Public Sub ArchiviaTecnico()
		Dim RigaTecnico As String = ""
		Dim Misc As Object
		Dim k As Int64
		Dim Trovato As Boolean = False
		Misc = ""

		With LibrettoSplit
			RigaTecnico = .Tecnico & "|" & .TecnicoQualifica & "|" & .TecnicoProvincia & "|" & .TecnicoCodiceFiscale & "|" & .TecnicoNumeroIscrizione & "|" & .TecnicoSiglaProvincia & "|" & .TecnicoEmail & "|" & .TecnicoTelefono & "|"

			If Dir$(CartellaOK_GeoRISORSE & "\TECNICI.txt") <> "" Then
				ArchivioTecnici = My.Computer.FileSystem.ReadAllText(CartellaOK_GeoRISORSE & "\TECNICI.txt")
				Misc = Split(ArchivioTecnici, vbCrLf)
			End If

			If ArchivioTecnici <> "" Then
				For k = 0 To UBound(Misc) - 1
					' A line is replaced when it starts with "name|".
					If InStr(Misc(k), .Tecnico & "|") = 1 Then
						Misc(k) = RigaTecnico
						ArchivioTecnici = Join(Misc, vbCrLf)
						Trovato = True
					End If
				Next
				' No line matched, so the technician is appended as a new line.
				If Not Trovato Then ArchivioTecnici = ArchivioTecnici & RigaTecnico & vbCrLf
			Else
				ArchivioTecnici = RigaTecnico & vbCrLf
			End If

		End With
		My.Computer.FileSystem.WriteAllText(CartellaOK_GeoRISORSE & "\TECNICI.txt", ArchivioTecnici, False, System.Text.Encoding.ASCII)
	End Sub
	''' <summary>
	''' When the second field is at most 10, a single NC group with the integer-rounded area is
	''' appended, e.g. 1234.6 becomes "1235". Otherwise the fields from index 2 are re-emitted, and
	''' after every tenth one an NC group is inserted and a new "7|0|" line begins. The last group
	''' closes with a bare "NC|".
	''' </summary>
	Public Sub JoinSette(ByRef Rigasette As String, ByRef NomeParticella As String)
		Dim Misc As Object
		Dim k As Int32
		Dim i As Int32
		Dim riga As String
		riga = Rigasette
		Misc = Split(riga, "|")

		If Val(Misc(1)) <= 10 Then
			Rigasette = riga & "NC|" & NomeParticella & "|" & NomeParticella & "|" & Format(AreaGauss, "######0") & "|" & vbCrLf
		Else
			riga = Misc(0) & "|" & Misc(1) & "|"
			For k = 2 To UBound(Misc) - 1
				riga = riga & Misc(k) & "|"
				i = i + 1
				If i = 10 Then
					i = 0
					riga = riga & "NC|" & NomeParticella & "|" & NomeParticella & "|" & Format(AreaGauss, "##########0") & "|" & vbCrLf & "7|0|"
				End If
			Next
			riga = riga & "NC|" & vbCrLf
			Rigasette = riga
		End If
	End Sub

	''' <summary>
	''' Trapezoid sum of (x2-x1)*(y1+y2)/2 over consecutive vertices. Abs makes the winding
	''' direction irrelevant. For the square (0,0),(1,0),(1,1),(0,1), only the edge from (1,1) to
	''' (0,1) contributes, -1*1 = -1, so the area is 1.
	''' </summary>
	Public Sub CalcoloAreaGauss()
		Dim j As Int32
		Dim x1, y1, x2, y2, Sy12, Dx21 As Double

		' With fewer than three points, the count and a message are shown and the area is set to 0
		' without touching the lists.
		If ListaGaussx.Count < 3 Then MsgBox(ListaGaussx.Count) : MsgBox("Poligono Virtuale. Area 0") : AreaGauss = 0 : Exit Sub
		ListaGaussx.Add(ListaGaussx.Item(0))
		ListaGaussy.Add(ListaGaussy.Item(0))

		AreaGauss = 0
		For j = 0 To ListaGaussx.Count - 2
			x1 = ListaGaussx.Item(j)
			y1 = ListaGaussy.Item(j)
			x2 = ListaGaussx.Item(j + 1)
			y2 = ListaGaussy.Item(j + 1)
			Dx21 = x2 - x1
			Sy12 = ((y2 + y1) / 2)
			AreaGauss = AreaGauss + Sy12 * Dx21
		Next
		AreaGauss = Abs(AreaGauss)
	End Sub
End Module
