' Keeps only the extract's type-7 lines that belong to the associated parcels, then rebuilds the
' whole extract from its sections. It also closes leftover Pregeo programs and starts the
' background module. LibrettoSplit and ParticelleAssociate must be set before SplitEstrattoSette
' runs, and PregeoSiNo = -1 stops both launching and closing.
Imports OK_GeoPlanimetrie.RoutineComuni

Partial Module Pregeo
    Public ParticelleAssociate As String
    Public SplitEstratto7
    Public LibrettoSplit As SplitLibretto
    Public PregeoSiNo As Integer

    Sub SplitEstrattoSette()
        Dim AppoggioCampo, NewStringa As String
        Dim conta As Long
        Dim len As Long
        Dim j As Object
        AppoggioCampo = "" : NewStringa = ""
        SplitEstratto7 = Split(LibrettoSplit.Estratto7, vbCrLf)
        ' Stopping one short of UBound means the last piece after the final vbCrLf is never
        ' examined.
        len = UBound(SplitEstratto7) - 1
        For conta = 0 To len
            If Not Mid(SplitEstratto7(conta), 1, 4) = "7|0|" Then
                j = Split(SplitEstratto7(conta), "|")
                ' The parcel is the fourth field from the end, with any "+" removed before
                ' matching a whole item of the comma-separated ParticelleAssociate.
                AppoggioCampo = j(UBound(j) - 3)
                AppoggioCampo = Replace(AppoggioCampo, "+", "")
                ' Wrapping both sides in commas forces a whole-item match: with "12,34", a field
                ' of "+34" becomes "34" and is kept, but "3" is not.
                If InStr("," & ParticelleAssociate & ",", "," & AppoggioCampo & ",") > 0 Then NewStringa = NewStringa & SplitEstratto7(conta) & vbCrLf
            Else
                ' "7|0|" lines are not parsed; they follow the parcel of the nearest earlier line.
                If InStr("," & ParticelleAssociate & ",", "," & AppoggioCampo & ",") > 0 Then NewStringa = NewStringa & SplitEstratto7(conta) & vbCrLf
            End If
        Next
        LibrettoSplit.Estratto7 = NewStringa
        ComponiEstratto()
    End Sub

    Sub ComponiEstratto()
        With LibrettoSplit
            ' The section order here fixes the layout of the rebuilt extract.
            .Estratto = .Estratto0 & .Estratto8 & .EstrattoPF8 & .Estratto7 & .EstrattoDITTA & .EstrattoPARTICELLA & .EstrattoPFCART & .EstrattoDISTANZA & .EstrattoDISTORSIONE & .EstrattoSCALAORIGINARIA & .EstrattoINQUADRAMENTO
        End With
    End Sub

    Public Sub LancioPregeo()

        If PregeoSiNo = -1 Then
            MsgBox("Pregeo non è installato correttamente nel PC!")
            Exit Sub
        End If
        ChiudiPregeoInEsecuzione()
        If Dir(Application.StartupPath & "\OK_BackGeo.exe") <> "" Then
            ' With Wait set to False, Shell returns without waiting for the module to finish.
            Shell(Application.StartupPath & "\OK_BackGeo.exe", AppWinStyle.MinimizedFocus, False)
        Else
            MsgBox("Il Modulo OK_BackGeo.EXE non è stato trovato!")
        End If

    End Sub

    Public Sub ChiudiPregeoInEsecuzione()
        'Chiudo eventuali programmi di Pregeo lasciati in esecuzione
        If PregeoSiNo = -1 Then
            Exit Sub
        Else
            ChiudiPregeo("pregeo")
            ChiudiPregeo("fire")
            ChiudiPregeo("elab")
            ChiudiPregeo("moduli")
            ChiudiPregeo("impianto")
            ChiudiPregeo("vismodpro")
        End If
    End Sub

End Module
