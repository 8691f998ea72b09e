<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Sets the program's globals as its start sets them, in a new working folder, and answers the
''' dialogs that a job raises.
''' </summary>
Module Ambiente
    Public Function NuovoAmbiente() As String
        Dim Cartella As String = Path.Combine(Path.GetTempPath(), "okgeo_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Cartella)
        Environment.CurrentDirectory = Cartella
        Dim OkGeo As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.MyDocuments, "OK_GEO")
        If Directory.Exists(OkGeo) Then Directory.Delete(OkGeo, True)
        ImpostaCartelle()
        Return Cartella
    End Function

    ''' <summary>
    ''' Answers the next dialogs that open, in order, by clicking the button whose text holds each
    ''' answer. Returns the texts of the dialogs it answered.
    ''' </summary>
    Public Function Rispondi(ParamArray Risposte As String()) As List(Of String)
        Dim Visti As New List(Of String)
        Dim Coda As New Queue(Of String)(Risposte)
        Dim T As New Timer With {.Interval = 150}
        AddHandler T.Tick, Sub()
                               For Each F As Form In Application.OpenForms
                                   If Not F.Modal OrElse Coda.Count = 0 Then Continue For
                                   Dim B As Button = Bottone(F, Coda.Peek())
                                   If B Is Nothing Then Continue For
                                   Visti.Add(Testi(F) & Campi(F))
                                   Coda.Dequeue()
                                   B.PerformClick()
                                   Exit For
                               Next
                               If Coda.Count = 0 Then T.Stop()
                           End Sub
        T.Start()
        Return Visti
    End Function

    Public Sub Clicca(F As Form, Testo As String)
        Bottone(F, Testo).PerformClick()
    End Sub

    Public Sub Attendi(Condizione As Func(Of Boolean))
        Dim Fine As Date = Now.AddSeconds(20)
        Do Until Condizione() OrElse Now > Fine
            Threading.Thread.Sleep(100)
        Loop
    End Sub

    Private Function Bottone(C As Control, Testo As String) As Button
        For Each Figlio As Control In C.Controls
            If TypeOf Figlio Is Button AndAlso Figlio.Text.Replace("&", "") = Testo Then Return Figlio
            Dim B As Button = Bottone(Figlio, Testo)
            If B IsNot Nothing Then Return B
        Next
        Return Nothing
    End Function

    ''' <summary>The texts that a dialog draws itself, such as Mono's message box, are in its fields.</summary>
    Private Function Campi(F As Form) As String
        Dim T As String = ""
        For Each Campo As Reflection.FieldInfo In F.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If Campo.FieldType Is GetType(String) Then T &= "|" & CStr(Campo.GetValue(F))
        Next
        Return T
    End Function

    Private Function Testi(C As Control) As String
        Dim T As String = C.Text
        For Each Figlio As Control In C.Controls
            T &= "|" & Testi(Figlio)
        Next
        Return T
    End Function
End Module
