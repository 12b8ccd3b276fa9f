Imports Xunit

' I test cambiano la cartella corrente e LOCALAPPDATA: uno alla volta.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Un'installazione nuova per ogni test: cartella del programma con Lingue.xml, dati e
''' LOCALAPPDATA vuoti, avviata con Programma.Inizializza come fa il programma.
''' </summary>
Public Module TestAmbiente

    Private MessaggiIgnorati As Boolean

    ''' <summary>
    ''' Mono può consegnare a un test successivo un messaggio per una finestra di un test precedente
    ''' già chiusa (ObjectDisposedException): quello si ignora, ogni altra eccezione passa.
    ''' </summary>
    Friend Sub EccezioneFinestra(sender As Object, e As Threading.ThreadExceptionEventArgs)
        If TypeOf e.Exception IsNot ObjectDisposedException Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.Exception).Throw()
    End Sub

    Public Function NuovaCartella() As String
        If Not MessaggiIgnorati Then AddHandler Application.ThreadException, AddressOf EccezioneFinestra : MessaggiIgnorati = True
        Dim Cartella As String = IO.Path.Combine(IO.Path.GetTempPath(), "gestionale-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Cartella)
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lingue.xml"), IO.Path.Combine(Cartella, "Lingue.xml"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", IO.Path.Combine(Cartella, "localappdata"))
        IO.Directory.SetCurrentDirectory(Cartella)
        Return Cartella
    End Function

    Public Function Avvia() As Configurazioni.ConfigurazioniSoftware
        NuovaCartella()
        Return Avvio.Programma.Inizializza()
    End Function

    ''' <summary>
    ''' Esegue Azione rispondendo Risposta a ogni finestra modale che si apre (MessageBox e
    ''' dialoghi); ritorna i testi delle finestre chiuse.
    ''' </summary>
    Public Function ConRisposta(ByVal Risposta As DialogResult, ByVal Azione As Action) As List(Of String)
        Return ConFinestre(Azione, Nothing, False, Risposta)
    End Function

    ''' <summary>
    ''' Esegue Azione; ogni finestra modale che intanto si apre passa, una volta, a Guida (se c'è):
    ''' se Guida ritorna True la guida il test, altrimenti se ne registra il testo e le si risponde
    ''' con la risposta successiva di Risposte (l'ultima vale anche per le seguenti). Il testo è
    ''' "titolo|messaggio" (per un dialogo, i testi dei suoi controlli); con SoloMessaggio il solo
    ''' messaggio (per un dialogo, il titolo).
    ''' </summary>
    Public Function ConFinestre(ByVal Azione As Action, ByVal Guida As Func(Of Form, Boolean), ByVal SoloMessaggio As Boolean, ParamArray Risposte() As DialogResult) As List(Of String)
        Dim Testi As New List(Of String)
        Dim Viste As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Using Timer As New Timer With {.Interval = 100}
            AddHandler Timer.Tick, Sub()
                                       For Each Finestra As Form In Application.OpenForms.Cast(Of Form).ToList
                                           If Not Finestra.Modal OrElse Not Finestra.Visible OrElse Not Viste.Add(Finestra) Then Continue For
                                           If Guida IsNot Nothing AndAlso Guida(Finestra) Then Continue For
                                           ' Il testo di un MessageBox di Mono sta nel campo msgbox_text.
                                           Dim Campo = Finestra.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           Dim Messaggio As String = If(Campo Is Nothing, Nothing, CStr(Campo.GetValue(Finestra)))
                                           If SoloMessaggio Then
                                               Testi.Add(If(Messaggio, Finestra.Text))
                                           Else
                                               Testi.Add(Finestra.Text & "|" & If(Messaggio, String.Join("|", Finestra.Controls.Cast(Of Control).Select(Function(c) c.Text))))
                                           End If
                                           Finestra.DialogResult = Risposte(Math.Min(Testi.Count, Risposte.Length) - 1)
                                       Next
                                   End Sub
            Timer.Start()
            Azione()
        End Using
        Return Testi
    End Function

    ''' <summary>
    ''' Un modello di pagamento salvato in archivio: 30% a 30 gg data fattura, 70% a 60 gg fine
    ''' mese + 10. Ritorna il suo ID.
    ''' </summary>
    Public Function ModelloPagamento(ByVal cs As Configurazioni.ConfigurazioniSoftware) As Integer
        Dim t As New Configurazioni.PagamentoConfiguraClass With {.Descrizione = "30/60", .PagamentoTipo = "MP05"}
        t.Dettaglio.Add(New Configurazioni.PagamentoConfiguraDettaglioClass With {.Percentuale = 30, .Giorni = 30})
        t.Dettaglio.Add(New Configurazioni.PagamentoConfiguraDettaglioClass With {.Percentuale = 70, .Giorni = 60, .Tipo = Configurazioni.TipoScadenzaConfigura.DataFatturaFineMese, .GiorniAggiuntivi = 10})
        Dim Archivio As New Configurazioni.PagamentiConfigura With {.ConfigurazioniSoftware = cs}
        Archivio.Load()
        Archivio.Save(t)
        Return t.ID
    End Function

End Module
