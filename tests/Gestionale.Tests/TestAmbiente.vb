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
        Dim Testi As New List(Of String)
        Dim Aperte As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Using Timer As New Timer With {.Interval = 100}
            AddHandler Timer.Tick, Sub()
                                       For Each Finestra As Form In Application.OpenForms.Cast(Of Form).ToList
                                           If Finestra.Modal AndAlso Not Aperte.Contains(Finestra) Then
                                               ' Il testo di un MessageBox di Mono sta nel campo msgbox_text.
                                               Dim Messaggio = Finestra.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                               Testi.Add(Finestra.Text & "|" & If(Messaggio IsNot Nothing, Messaggio.GetValue(Finestra), String.Join("|", Finestra.Controls.Cast(Of Control).Select(Function(c) c.Text))))
                                               Finestra.DialogResult = Risposta
                                           End If
                                       Next
                                   End Sub
            Timer.Start()
            Azione()
        End Using
        Return Testi
    End Function

End Module
