Imports Xunit
Imports Configurazioni
Imports Gestionale.Tests.ModuliGuida

''' <summary>L'archivio dei codici IVA come lo apre il menu.</summary>
Public Class CodiciIvaTests

    Private Shared Sub Scrivi(ByVal f As CodiciIva.Archivio, ByVal Descrizione As String, ByVal Sigla As String)
        Campo(Of Control)(f, "txtDescrizione").Text = Descrizione
        Campo(Of Control)(f, "txtSigla").Text = Sigla
        Campo(Of Control)(f, "txtDescrizioneStampa").Text = "IVA " & Sigla & "%"
    End Sub

    Private Shared Function Riletti(ByVal cs As ConfigurazioniSoftware) As List(Of CodiceIvaClass)
        Return New Configurazioni.CodiciIva With {.ConfigurazioniSoftware = cs}.Load()
    End Function

    <Fact>
    Public Sub CodiciSalvatiModificatiERiletti()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim f As New CodiciIva.Archivio With {.ConfigurazioniSoftware = cs}
        f.Show()
        Application.DoEvents() ' la ricerca d'apertura, con l'archivio vuoto, non si apre
        Scrivi(f, "Ordinaria", "22")
        Toolbar(f, "SALVA")
        ' Salvato di nuovo: è lo stesso codice, non una descrizione doppia.
        Assert.Empty(Messaggi(DialogResult.OK, Sub() Toolbar(f, "SALVA")))
        Toolbar(f, "NUOVO")
        Scrivi(f, "Ridotta", "10")
        Toolbar(f, "SALVA")
        Toolbar(f, "PRIMO")
        Campo(Of Control)(f, "txtSigla").Text = "4"
        Toolbar(f, "SALVA")
        f.Close()

        ' Load ordina per descrizione: PRIMO è "Ordinaria", modificata senza duplicarla.
        Dim Codici = Riletti(cs)
        Assert.Equal({"Ordinaria", "Ridotta"}, Codici.Select(Function(c) c.Descrizione))
        Assert.Equal({1, 2}, Codici.Select(Function(c) c.Codice))
        Assert.Equal({"4", "10"}, Codici.Select(Function(c) c.Sigla))
    End Sub

    <Fact>
    Public Sub ApreLaRicercaCodiceUnoProtettoDescrizioneDoppia()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New Configurazioni.CodiciIva With {.ConfigurazioniSoftware = cs}
        Archivio.LoadTable()
        Archivio.Save(New CodiceIvaClass With {.Descrizione = "Ordinaria", .HasAliquotaStandard = True})
        Archivio.Save(New CodiceIvaClass With {.Descrizione = "Super ridotta", .HasAliquotaStandard = True})
        ' Si apre sulla ricerca: scelto il codice 1 lo mostra, il codice 1 non si elimina.
        Dim f As New CodiciIva.Archivio With {.ConfigurazioniSoftware = cs}
        ConFinestra(Of Ricerca.CodiciIva)(Sub(r) Campo(Of Button)(r, "btnOK").PerformClick(), Sub()
                                                                                          f.Show()
                                                                                          Application.DoEvents() ' la ricerca parte a form mostrata
                                                                                      End Sub)
        Assert.Equal("1", Campo(Of Control)(f, "txtCodice").Text)
        Assert.Contains(cs.DescrizioniInLingua(263), Messaggi(DialogResult.OK, Sub() Toolbar(f, "ELIMINA")).Single)
        Toolbar(f, "ULTIMO")
        Messaggi(DialogResult.Yes, Sub() Toolbar(f, "ELIMINA"))
        Toolbar(f, "NUOVO")
        Scrivi(f, "Ordinaria", "22")
        Assert.Contains(cs.DescrizioniInLingua(190), Messaggi(DialogResult.OK, Sub() Toolbar(f, "SALVA")).Single)
        ' Lasciata la modifica per la ricerca, annullarla chiude l'archivio senza chiedere di nuovo.
        Campo(Of RadioButton)(f, "optIvaPersonalizzata").Checked = True
        Assert.Single(ConFinestra(Of Ricerca.CodiciIva)(Sub(r) Campo(Of Button)(r, "btnAnnulla").PerformClick(), Sub() Toolbar(f, "TROVA")))
        Assert.True(f.IsDisposed)
        Assert.Equal({"Ordinaria"}, Riletti(cs).Select(Function(c) c.Descrizione))

        ' Aperto come dal menu e annullata la ricerca, l'archivio si chiude da solo e ShowDialog ritorna.
        Dim g As New CodiciIva.Archivio With {.ConfigurazioniSoftware = cs}
        Assert.Empty(ConFinestra(Of Ricerca.CodiciIva)(Sub(r) Campo(Of Button)(r, "btnAnnulla").PerformClick(), Sub() g.ShowDialog()))
        Assert.True(g.IsDisposed)
    End Sub

End Class
