Imports Xunit
Imports Configurazioni
Imports Gestionale.Tests.ModuliGuida

''' <summary>La scheda amministratori come la apre il menu (barra completa).</summary>
Public Class AmministratoriTests

    ''' <summary>
    ''' Opens the form the way the menu does, with the full toolbar and the search-on-open flag set.
    ''' </summary>
    Private Shared Function Apri(ByVal cs As ConfigurazioniSoftware) As Amministratori.Scheda
        Apri = New Amministratori.Scheda With {.ConfigurazioniSoftware = cs, .ShowCompleteTaskbar = True, .RicercaDaMenu = True}
        Apri.Show()
        ' DoEvents processes the queued messages, so the opening search has already run when Apri
        ' returns and the test can touch the fields.
        Application.DoEvents() ' la ricerca d'apertura parte a form mostrata
    End Function

    <Fact>
    Public Sub AmministratoreConAllegatoSalvatoERiletto()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim f As Amministratori.Scheda = Apri(cs)
        Campo(Of Control)(f, "txtRagioneSociale").Text = "Studio Verdi"
        Campo(Of Control)(f, "txtPartitaIva").Text = "01234567890"
        Dim Intestazione As String = Nothing
        ' ConFinestra drives the attachments window that the ALLEGATI command opens. The handler
        ' reads its header, adds one row to its grid table and confirms with OK.
        ConFinestra(Of Scanner.Allegati)(Sub(a)
                                                     Intestazione = a.txtDescrizione.Text
                                                     Campo(Of DataTable)(a, "dtAllegatiGrid").Rows.Add("Contratto", "contratto.pdf")
                                                     Campo(Of Button)(a, "btnOK").PerformClick()
                                                 End Sub, Sub() Toolbar(f, "ALLEGATI"))
        ' The header must already carry the company name typed before any save, so the attachments
        ' window reads the unsaved field.
        Assert.Equal("Studio Verdi", Intestazione)
        Toolbar(f, "SALVA")
        ' Un secondo amministratore con la stessa ragione sociale: avviso, e No non salva.
        Toolbar(f, "NUOVO")
        Campo(Of Control)(f, "txtRagioneSociale").Text = "Studio Verdi"
        ' A second record with the same company name raises the warning with description 273.
        ' Answering No must block the save, which the single archived row checks further down.
        Assert.Contains(cs.DescrizioniInLingua(273), Messaggi(DialogResult.No, Sub() Toolbar(f, "SALVA")).Single)
        f.Close()

        ' A separate archive object reloads the table, so the count and the fields reflect what
        ' was actually written and not what the form holds.
        Dim Archivio As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        Archivio.LoadTable()
        Assert.Equal(1, Archivio.dtArchivio.Rows.Count)
        Dim Riga As DataRow = Archivio.GetAmministratoreRow(1)
        Assert.Equal("Studio Verdi 01234567890", Riga("RagioneSociale").ToString & " " & Riga("PartitaIVA").ToString)
        ' Attachments come back as a list of AllegatoClass, and each one is flattened to
        ' "description filename" for the comparison.
        Assert.Equal({"Contratto contratto.pdf"}, CType(Riga("Allegati"), List(Of AllegatoClass)).Select(Function(x) x.Descrizione & " " & x.FileName))
    End Sub

    <Fact>
    Public Sub UltimoDopoElimina()
        Dim f As Amministratori.Scheda = Apri(Avvia())
        ' Two records are created, so that once the last one is deleted ULTIMO still has a record
        ' to move to.
        For Each Nome As String In {"Studio Verdi", "Studio Neri"}
            Toolbar(f, "NUOVO")
            Campo(Of Control)(f, "txtRagioneSociale").Text = Nome
            Toolbar(f, "SALVA")
        Next
        ' Un allegato lasciato sull'ultimo, poi eliminato: la scheda vuota non lo tiene per il prossimo.
        ConFinestra(Of Scanner.Allegati)(Sub(a)
                                             Campo(Of DataTable)(a, "dtAllegatiGrid").Rows.Add("Contratto", "contratto.pdf")
                                             Campo(Of Button)(a, "btnOK").PerformClick()
                                         End Sub, Sub() Toolbar(f, "ALLEGATI"))
        ' Yes confirms the delete prompt for the record just saved, which carries the attachment.
        Messaggi(DialogResult.Yes, Sub() Toolbar(f, "ELIMINA"))
        ' AllegatiList is a private field of the form. It must be empty after the delete, or the
        ' attachment would pass to the next record shown.
        Assert.Empty(Campo(Of List(Of AllegatoClass))(f, "AllegatiList"))
        ' Lo stesso per un nuovo amministratore abbandonato.
        ConFinestra(Of Scanner.Allegati)(Sub(a)
                                             Campo(Of DataTable)(a, "dtAllegatiGrid").Rows.Add("Contratto", "contratto.pdf")
                                             Campo(Of Button)(a, "btnOK").PerformClick()
                                         End Sub, Sub() Toolbar(f, "ALLEGATI"))
        Toolbar(f, "ABBANDONA")
        Assert.Empty(Campo(Of List(Of AllegatoClass))(f, "AllegatiList"))
        ' The second record was deleted, so ULTIMO must land on the first one created.
        Toolbar(f, "ULTIMO")
        Assert.Equal("Studio Verdi", Campo(Of Control)(f, "txtRagioneSociale").Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub ClienteScollegatoAlSalvataggio()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        Archivio.LoadTable()
        ' The row (1, name) is written straight into the table. The two customers saved below
        ' point to it through AmministratoreID 1.
        Archivio.dtArchivio.Rows.Add(1, "Studio Neri")
        Archivio.SaveTable()
        Dim Anagrafica As New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}
        For Each Nome As String In {"Condominio A", "Condominio B"}
            Anagrafica.Save(New ClienteClass With {.RagioneSociale = Nome, .AmministratoreID = 1})
        Next

        ' Dal menu si apre la ricerca; scelto lo studio, la griglia mostra i suoi clienti.
        Dim f As Amministratori.Scheda = Nothing
        ' Opening from the menu shows the administrator search first, so Apri runs inside
        ' ConFinestra. OK picks the only row, and f is set once Apri returns.
        ConFinestra(Of Ricerca.Amministratori)(Sub(r) Campo(Of Button)(r, "btnOK").PerformClick(), Sub() f = Apri(cs))
        Dim Griglia As MyDataGrid = Campo(Of MyDataGrid)(f, "gridClienti")
        Assert.Equal(2, Griglia.RowCount)
        ' Clicking the delete column on row 0 asks for confirmation. Yes unlinks that customer,
        ' and after SALVA the grid holds one row.
        Messaggi(DialogResult.Yes, Sub() ClicCella(Griglia, Campo(Of Object)(f, "gridClienti_colDeleteRow"), 0))
        Toolbar(f, "SALVA")
        Assert.Equal(1, Griglia.RowCount)
        ' Una modifica lasciata per la ricerca, poi annullata: la scheda si chiude senza chiedere di nuovo.
        Messaggi(DialogResult.No, Sub() ClicCella(Griglia, Campo(Of Object)(f, "gridClienti_colDeleteRow"), 0))
        ' TROVA must show exactly one search window. Cancelling it disposes the form without
        ' another prompt, even with the second unlink left unconfirmed.
        Assert.Single(ConFinestra(Of Ricerca.Amministratori)(Sub(r) Campo(Of Button)(r, "btnAnnulla").PerformClick(), Sub() Toolbar(f, "TROVA")))
        Assert.True(f.IsDisposed)
        ' Loads the customers linked to administrator 1. Only the customer that was not unlinked
        ' should remain.
        Dim Collegati = New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Load("RagioneSociale", False, False, False, 1, False)
        Assert.Equal({"Condominio B"}, Collegati.Select(Function(c) c.RagioneSociale))
    End Sub

End Class
