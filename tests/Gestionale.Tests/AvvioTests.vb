Imports Xunit
Imports Configurazioni

''' <summary>
''' Checks program start: texts and lists, trial state, the main menu, the update prompt and the
''' ConRisposta helper.
''' </summary>
Public Class AvvioTests

    <Fact>
    Public Sub PrimoAvvioCaricaTestiListeEProva()
        Dim cs As ConfigurazioniSoftware = Avvia()
        ' Index 1 of collGiorni is Monday's name. A first run has 30 trial days left.
        Assert.Equal("Lunedì", cs.collGiorni(1))
        Assert.Equal(12, cs.GlobalMesi.Count)
        Assert.Equal(ControlloTrialResult.TrialMode, cs.CurrentUser.Trial.Validita)
        Assert.Equal(30, cs.CurrentUser.Trial.GiorniUtilizzoResiduo)
        Dim Menu As Avvio.MenuPrincipale = Assert.IsType(Of Avvio.MenuPrincipale)(cs.frmAvvio)
        Menu.Show()
        Assert.True(Menu.mnuPrincipale.Items.Count > 0)
        Assert.Equal("HELP", Menu.mnuPrincipale.Items(Menu.mnuPrincipale.Items.Count - 1).Text)
        Menu.Close()
    End Sub

    <Fact>
    Public Sub ControlloAggiornamentiDopo180GiorniSenzaSito()
        Dim cs As ConfigurazioniSoftware = Avvia()
        ' Backdating the last update check by 200 days passes the 180-day limit, so the next start
        ' asks about updates.
        cs.CurrentOptions.DataTestAggiornamenti = Now.AddDays(-200)
        cs.CurrentOptions.Save()
        Threading.Thread.Sleep(1200)
        ' Inizializza runs inside ConRisposta, so its prompt is captured and answered No.
        Dim Testi = ConRisposta(DialogResult.No, Sub() cs = Avvio.Programma.Inizializza())
        Assert.StartsWith("Attenzione|" & cs.DescrizioniInLingua(179), Testi.Single)
        ' Con No la data del controllo è salvata: l'avvio dopo non chiede più.
        Threading.Thread.Sleep(1200)
        ' The second start shows no message, and the saved check date is today.
        Assert.Empty(ConRisposta(DialogResult.No, Sub() cs = Avvio.Programma.Inizializza()))
        Assert.Equal(Today, cs.CurrentOptions.DataTestAggiornamenti.Date)
    End Sub

    <Fact>
    Public Sub MessaggioChiusoDaConRisposta()
        Dim Testi = ConRisposta(DialogResult.Yes, Sub() Assert.Equal(DialogResult.Yes, MessageBox.Show("Prova?", "T", MessageBoxButtons.YesNo)))
        Assert.Equal("T|Prova?", Assert.Single(Testi))
    End Sub

End Class
