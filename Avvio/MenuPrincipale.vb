Imports Configurazioni

''' <summary>
''' Menu principale (ConfigurazioniSoftware.frmAvvio): una voce per ogni modulo, che apre la sua
''' form d'ingresso con ConfigurazioniSoftware.
''' </summary>
Public Class MenuPrincipale
    Inherits MyForm

    ''' <summary>
    ''' Must be set before the form loads, because the Load handler reads it for captions, licence
    ''' flags and every module form it opens.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Public ReadOnly mnuPrincipale As New MyMenu

    ''' <summary>
    ''' Items appear in the menu in the order of the calls. The caption comes from
    ''' IndiceDescrizione, and the click runs the given action each time.
    ''' </summary>
    Private Sub Aggiungi(ByVal IndiceDescrizione As Integer, ByVal Apri As Action)
        Dim Voce As New MyMenuItem With {.IndiceDescrizione = IndiceDescrizione}
        AddHandler Voce.Click, Sub() Apri()
        mnuPrincipale.Items.Add(Voce)
    End Sub

    ''' <summary>
    ''' Apre una form modale del modulo dopo averle passato ConfigurazioniSoftware.
    ''' </summary>
    Private Sub Apri(ByVal Modulo As Form)
        ' The property is set late-bound by name, so each module form passed here needs a public
        ' settable ConfigurazioniSoftware property. Without one, the call fails at run time rather
        ' than at compile time.
        CallByName(Modulo, "ConfigurazioniSoftware", CallType.Set, ConfigurazioniSoftware)
        Modulo.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here once
        ' the dialog returns.
        Modulo.Dispose()
    End Sub

    Private Sub MenuPrincipale_Load(sender As Object, e As EventArgs) Handles Me.Load
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me)
            Text = .Constants.Application.NomeSoftware & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With
        ' The lambda builds the form at click time, so the licence and trial state is read on each
        ' click. For example, a disabled trial with no licence hides employees.
        Aggiungi(171, Sub() Apri(New Clienti.Gestione With {.RicercaDaMenu = True, .VisualizzaPagamenti = True, .VisualizzaDipendenti = ConfigurazioniSoftware.CurrentUser.IsLicensedDipendenti OrElse ConfigurazioniSoftware.CurrentUser.TrialDipendenti.Validita <> ControlloTrialResult.Disabled}))
        Aggiungi(1517, Sub() Apri(New Amministratori.Scheda With {.ShowCompleteTaskbar = True, .RicercaDaMenu = True}))
        Aggiungi(1060, Sub() Apri(New Fatturazione.Menu With {.VisualizzaPagamenti = True}))
        Aggiungi(807, Sub() Apri(New Pagamenti.Menu))
        Aggiungi(1309, Sub() Apri(New Fornitori.Menu))
        Aggiungi(1100, Sub() Apri(New Materiali.Menu With {.VisualizzaDipendenti = ConfigurazioniSoftware.CurrentUser.IsLicensedDipendenti OrElse ConfigurazioniSoftware.CurrentUser.TrialDipendenti.Validita <> ControlloTrialResult.Disabled}))
        Aggiungi(851, Sub() Apri(New Preventivi.Gestione With {.RicercaDaMenu = True}))
        Aggiungi(833, Sub() Apri(New Appunti.Gestione))
        Aggiungi(1248, Sub() Apri(New CodiciIva.Archivio))
        ' The employee archive is reloaded on every click, so the search gets the table as it is
        ' at that moment.
        Aggiungi(892, Sub()
                          Dim Archivio As New Configurazioni.Dipendenti With {.ConfigurazioniSoftware = ConfigurazioniSoftware}
                          Archivio.Load()
                          Apri(New Ricerca.Dipendenti With {.dtDipendenti = Archivio.dtArchivio})
                      End Sub)
        Aggiungi(48, Sub() Apri(New Opzioni.Parametri))
        Aggiungi(732, Sub() Apri(New Utilita.Utilita With {.VisualizzaPagamenti = True}))
        Aggiungi(155, Sub() Apri(New About.About))
        Aggiungi(ConfigurazioniSoftware.Constants.StandardDescriptions.Help, Sub() ConfigurazioniSoftware.Help_Avvia())
        mnuPrincipale.Dock = DockStyle.Top
        mnuPrincipale.LayoutStyle = ToolStripLayoutStyle.Flow
        Controls.Add(mnuPrincipale)
        ' Runs after the menu is added to Controls, so the menu is among the controls of the form
        ' it receives.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me)
        ' For example, a 1920×1080 screen gives a 1152×216 window.
        Width = CInt(My.Computer.Screen.Bounds.Width * 0.6)
        Height = CInt(My.Computer.Screen.Bounds.Height * 0.2)
        CenterToScreen()
        ' Dopo l'avvio, una segnalazione per ogni appunto da segnalare fino a oggi (anche dell'anno prima).
        Dim GestioneAppunti As New Configurazioni.Appunti With {.ConfigurazioniSoftware = ConfigurazioniSoftware}
        ' In March, this covers every month of last year plus January to March. Only entries dated
        ' today or earlier are kept, and each one opens its own modal form in turn while the form
        ' is still loading.
        For Each Appunto As AppuntoClass In GestioneAppunti.Load(1, 12, Now.Year - 1, False).Concat(GestioneAppunti.Load(1, Now.Month, Now.Year, False)).Where(Function(a) a.DataSegnalazione <= Now.Date)
            Apri(New Appunti.Segnalazione With {.AppuntoVisualizzato = Appunto})
        Next
    End Sub

    Private Sub MenuPrincipale_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then ConfigurazioniSoftware.Help_Avvia()
    End Sub

End Class
