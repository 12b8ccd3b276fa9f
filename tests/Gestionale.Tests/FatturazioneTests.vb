Imports System.IO
Imports System.Reflection
Imports Xunit
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid
Imports Gestionale.Tests.ModuliGuida

''' <summary>
''' Fatturazione: il menu e le form come le apre il programma, guidate dai loro
''' controlli; quanto scrivono in Dati\ e in Pdf\ è riletto, anche dopo un riavvio.
''' </summary>
Public Class FatturazioneTests

    ''' <summary>
    ''' These flags reach both protected and private instance members, which Clic, Premi and the
    ''' reflection calls in the tests need.
    ''' </summary>
    Private Const Tutti As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    ''' <summary>
    ''' The shared document date for most tests; offsets from it give later documents in the same
    ''' month.
    ''' </summary>
    Private Shared ReadOnly Marzo As New Date(2024, 3, 10)

    Private Shared Function C(Of T)(ByVal o As Object, ByVal Nome As String) As T
        Return Campo(Of T)(o, Nome)
    End Function

    Private Shared Function Testo(ByVal o As Object, ByVal Nome As String) As String
        Return C(Of Control)(o, Nome).Text
    End Function

    Private Shared Function Controlli(ByVal Padre As Control) As IEnumerable(Of Control)
        ' Walks the tree depth first, giving every descendant before its parent, so a form's
        ' buttons are found however deeply nested.
        Return Padre.Controls.Cast(Of Control).SelectMany(Function(x) Controlli(x)).Concat({Padre})
    End Function

    Private Shared Sub Pulsante(ByVal f As Form, ByVal Scritta As String)
        ' The first button whose caption matches exactly is clicked; First throws if no button has
        ' that text.
        Controlli(f).OfType(Of Button).First(Function(b) b.Text = Scritta).PerformClick()
    End Sub

    ' Il clic dell'utente, anche su un pulsante di una scheda non in vista.
    Private Shared Sub Clic(ByVal f As Form, ByVal Nome As String)
        ' OnClick is protected, so it is called through reflection; this raises Click on the named
        ' control without going through the button's own click path.
        GetType(Control).GetMethod("OnClick", Tutti).Invoke(C(Of Control)(f, Nome), {EventArgs.Empty})
    End Sub

    ' Pulsante della barra come il clic dell'utente (tlbStandard_ButtonClick).
    Private Shared Sub Premi(ByVal f As Form, ByVal Tag As String)
        Dim Barra As ToolBar = C(Of ToolBar)(f, "tlbStandard")
        ' OnButtonClick is protected; it is invoked with the toolbar button whose Tag text
        ' matches, so the form's ButtonClick handler runs. First throws if no Tag matches.
        GetType(ToolBar).GetMethod("OnButtonClick", Tutti).Invoke(Barra, {New ToolBarButtonClickEventArgs(Barra.Buttons.Cast(Of ToolBarButton).First(Function(b) CStr(b.Tag) = Tag))})
    End Sub

    Private Shared Function TestoPdf(ByVal FilePdf As String) As String
        ' Runs pdftotext with -layout and "-" as the output, so the text arrives on standard
        ' output; the program must be on the PATH. Backslashes in the path become forward slashes.
        Using p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & FilePdf.Replace("\", "/") & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function

    Private Shared Function Riavvia() As ConfigurazioniSoftware
        ' Waits just over a second before starting again.
        Threading.Thread.Sleep(1100)
        ' A new ConfigurazioniSoftware from Inizializza, so the asserts that follow read what was
        ' saved, not state kept in memory.
        Return Avvio.Programma.Inizializza()
    End Function

    ' Archivi di partenza: IVA 1 standard con ritenuta e IVA 2 al 10%, il cliente 1 e il
    ' pagamento 1 (metà a 30 e metà a 60 giorni); IVA 22% e ritenuta 4% in sottrazione.
    Private Shared Function Prepara() As ConfigurazioniSoftware
        Dim cs = Avvia()
        With cs.CurrentOptions
            ' Save writes the options before the archives below are filled.
            .AliquotaIVA = 22 : .Ritenuta = 4 : .RitenutaFunzione = "-" : .DecimaliArrotondamentoIVA = 2 : .Save()
        End With
        Dim Iva As New Configurazioni.CodiciIva With {.ConfigurazioniSoftware = cs}
        Iva.LoadTable()
        ' Saved first, this becomes IVA code 1: standard rate (22) with ritenuta. The next one,
        ' code 2, is at 10% without ritenuta.
        Iva.Save(New CodiceIvaClass With {.Descrizione = "IVA ordinaria", .Sigla = "22", .DescrizioneStampa = "IVA <<K1>>%", .HasAliquotaStandard = True, .HasRitenuta = True})
        Iva.Save(New CodiceIvaClass With {.Descrizione = "IVA ridotta", .Sigla = "10", .DescrizioneStampa = "IVA <<K1>>%", .AliquotaIva = 10})
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(New ClienteClass With {.RagioneSociale = "Rossi Impianti Srl", .Indirizzo = "Via Roma 1", .CAP = "10100", .Citta = "Torino", .Provincia = "TO", .PartitaIVA = "01234567890"})
        ' This becomes payment 1: two 50% instalments at 30 and 60 days. A payment added later in
        ' a test becomes 2.
        Dim Pagamento As New PagamentoConfiguraClass With {.Descrizione = "Bonifico 30-60", .PagamentoTipo = "BONIFICO"}
        Pagamento.Dettaglio.Add(New PagamentoConfiguraDettaglioClass With {.Percentuale = 50, .Giorni = 30})
        Pagamento.Dettaglio.Add(New PagamentoConfiguraDettaglioClass With {.Percentuale = 50, .Giorni = 60})
        With New Configurazioni.PagamentiConfigura With {.ConfigurazioniSoftware = cs}
            .LoadTable()
            .Save(Pagamento)
        End With
        Return cs
    End Function

    ' La scheda come la apre il menu (fatture: con i pagamenti; DDT: IsDdt).
    Private Shared Function Apri(ByVal cs As ConfigurazioniSoftware, Optional ByVal Ddt As Boolean = False) As Fatturazione.GestioneManuale
        ' Fatture show the payments panel and DDTs do not; the DDT test checks that panelPagamenti
        ' stays empty.
        Dim g As New Fatturazione.GestioneManuale With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = Not Ddt, .IsDdt = Ddt}
        g.Show()
        Return g
    End Function

    ' Una cella della griglia dei materiali come la scrive l'utente; il record della riga nuova
    ' entra nella tabella alla prima cella, come nella griglia vera.
    Private Shared Sub Cella(ByVal g As Form, ByVal Colonna As String, ByVal Riga As Integer, ByVal Valore As String)
        Dim Griglia = C(Of MyDataGrid)(g, "gridMateriali")
        ' The column is found through the form's C1DataColumn field gridMateriali_col plus the
        ' name, so columns can be moved without changing the tests.
        Griglia.CurrentCell = Griglia.Rows(Riga).Cells(Griglia.Columns.IndexOf(C(Of C1DataColumn)(g, "gridMateriali_col" & Colonna)))
        ' Each value goes through the editing control and is committed with UpdateData before the
        ' next cell is set.
        Griglia.BeginEdit(True) : Griglia.EditingControl.Text = Valore : Griglia.EndEdit() : Griglia.UpdateData()
    End Sub

    ' Data, codice cliente digitato (poi si esce dal campo) e righe "descrizione|codice IVA|prezzo|quantità".
    Private Shared Sub Compila(ByVal g As Form, ByVal Data As Date, ByVal Cliente As String, ByVal ParamArray Righe() As String)
        ' The date is set first because the numbering depends on the year, and the 2025 invoice
        ' restarts at 1.
        C(Of DateTimePicker)(g, "txtData").Value = Data
        Dim Codice = C(Of Control)(g, "txtCodiceCliente")
        ' The code is typed with the focus on the field, then the focus moves to txtCorpo. Leaving
        ' the field is what loads the customer, or shows the unknown-customer message.
        Codice.Focus() : Codice.Text = Cliente
        C(Of Control)(g, "txtCorpo").Focus()
        For r = 0 To Righe.Length - 1
            ' Each row needs exactly four parts separated by "|"; the index r is also the grid row
            ' that is filled.
            Dim v = Righe(r).Split("|"c)
            Cella(g, "Descrizione", r, v(0))
            Cella(g, "CodiceIva", r, v(1))
            Cella(g, "ImportoUnitario", r, v(2))
            Cella(g, "Quantita", r, v(3))
        Next
    End Sub

    ' Chiusa dall'utente: alla domanda sulle modifiche non salvate risponde Sì.
    Private Shared Sub Chiudi(ByVal f As Form)
        ' Yes answers the question about unsaved changes that closing may ask.
        Messaggi(DialogResult.Yes, Sub() f.Close())
    End Sub

    Private Shared Function Salva(ByVal g As Form) As List(Of String)
        ' Clicks SALVA, answers Yes to each message, and returns the list of message texts; the
        ' tests read the number of the saved document from it.
        Return Messaggi(DialogResult.Yes, Sub() Toolbar(g, "SALVA"))
    End Function

    Private Shared Function Documenti(ByVal cs As ConfigurazioniSoftware) As List(Of DocumentoClass)
        ' Loads all documents dated in 2024, fatture and DDTs alike, as the DDT test shows.
        Return New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}.Load(New Date(2024, 1, 1), New Date(2024, 12, 31))
    End Function

    <Fact>
    Public Sub MenuPrincipaleApreFatturazioneELeSueForm()
        Dim cs = Prepara()
        Dim Principale = DirectCast(cs.frmAvvio, Avvio.MenuPrincipale)
        Principale.Show()
        Dim Aperte As New List(Of String)
        ' Each option in the Fatturazione menu is selected and confirmed in turn. Every other form
        ' that opens is recorded by type, with IsDdt and VisualizzaPagamenti for GestioneManuale,
        ' then closed. Annulla finally closes the menu.
        ConFinestra(Of Form)(Sub(f)
                                 If TypeOf f Is Fatturazione.Menu Then
                                     For Each Voce In {"optFattureManuali", "optDdtGestioneManuale", "optFattureRistampa", "optFattureRicercaAvanzata"}
                                         C(Of RadioButton)(f, Voce).Checked = True
                                         Pulsante(f, "OK")
                                     Next
                                     Pulsante(f, "Annulla")
                                 Else
                                     Dim g = TryCast(f, Fatturazione.GestioneManuale)
                                     Aperte.Add(f.GetType.Name & If(g IsNot Nothing, " " & g.IsDdt & " " & g.VisualizzaPagamenti, ""))
                                     f.Close()
                                 End If
                             End Sub, Sub() Principale.mnuPrincipale.Items.Cast(Of ToolStripItem).First(Function(v) v.Text = "Fatturazione").PerformClick())
        ' Fatture open GestioneManuale with payments and without IsDdt; DDTs open it the other way
        ' round.
        Assert.Equal({"GestioneManuale False True", "GestioneManuale True False", "Ristampa", "RicercaAvanzata"}, Aperte)
        Principale.Close()
    End Sub

    <Fact>
    Public Sub FatturaDueAliquoteRitenutaScadenzePdfPoiRicercheDopoRiavvio()
        Dim cs = Prepara()
        ' Il cliente 2 ha la ritenuta e il pagamento 1 in anagrafica.
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(New ClienteClass With {.RagioneSociale = "Condominio Le Rose", .Citta = "Asti", .HasRitenuta = True, .PagamentoConfigurazione = 1})
        Dim g = Apri(cs)
        Compila(g, Marzo, "2", "Manutenzione impianto|1|1000|1", "Ricambi|2|50|2")
        ' Typing code 2 fills the name and ticks chkRitenuta from the customer's record.
        Assert.Equal({"Condominio Le Rose", "True"}, {Testo(g, "txtRagioneSociale"), C(Of CheckBox)(g, "chkRitenuta").Checked.ToString})
        C(Of Button)(g, "btnPagamentiGenera").PerformClick()
        ' The save message is split on line feeds; its first line is text 169 followed by the new
        ' number.
        Assert.Equal(cs.DescrizioniInLingua(169) & " 1", Salva(g).Single.Split(ChrW(10))(0))
        Assert.Equal("1", Testo(g, "txtNumero"))

        Dim d = Documenti(cs).Single
        ' Worked example: 1000 at 22% gives 220, and 2 × 50 = 100 at 10% gives 10. Imponibile is
        ' 1100 and IVA 230. The 4% ritenuta applies only to the code-1 line (40) and is
        ' subtracted: 1100 + 230 − 40 = 1290.
        Assert.Equal({1100.0, 230, 40, 1290}, {d.Imponibile, d.ImportoIVA, d.Ritenuta, d.TotaleFattura})
        Assert.Equal({"22 1000 220 40", "10 100 10 0"}, d.Importi.Select(Function(i) String.Join(" ", i.AliquotaIVA, i.Imponibile, i.ImportoIVA, i.ImportoRitenuta)))
        Dim Rate = New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.LoadForFattura(d.Data, d.ID, d.PagamentiRiferimenti)
        ' Each 50% instalment is 645 of 1290, due 30 and 60 days after the invoice date.
        Assert.Equal({"2024-04-09 645", "2024-05-09 645"}, Rate.Select(Function(p) p.DataScadenza.ToString("yyyy-MM-dd") & " " & p.Importo))

        ' PDF del documento, con le cifre salvate.
        Assert.Contains(cs.PercorsoFilesPdf & "2024-1.pdf", Messaggi(DialogResult.OK, Sub() Premi(g, "PDF")).Single)
        Dim Pdf = TestoPdf(cs.PercorsoFilesPdf & "2024-1.pdf")
        For Each Atteso In {"Condominio Le Rose", "Manutenzione impianto", "1,000.00", "220.00", "110.00", "40.00", "645.00", "1,290.00"}
            Assert.Contains(Atteso, Pdf)
        Next
        ' Clonata, la copia prende il numero successivo.
        Toolbar(g, "CLONA")
        ' The clone's date is set back to the same month before saving; the copy gets number 2,
        ' the next in the year.
        C(Of DateTimePicker)(g, "txtData").Value = Marzo
        Salva(g)
        Assert.Equal("2", Testo(g, "txtNumero"))
        Chiudi(g)

        ' Dopo un riavvio: ParametriRicerca (mese e anno, poi Ricerca.Fatture) riapre la fattura 1.
        cs = Riavvia()
        g = Apri(cs)
        ' One handler serves both dialogs TROVA opens: first the month and year, then the result
        ' list, where OK takes the selected row.
        ConFinestra(Of Form)(Sub(f)
                                 If TypeOf f Is Fatturazione.ParametriRicerca Then
                                     C(Of ComboBox)(f, "cmbMese").SelectedValue = 3
                                     C(Of Control)(f, "txtAnno").Text = "2024"
                                     Pulsante(f, "OK")
                                 ElseIf TypeOf f Is Ricerca.Fatture Then
                                     Pulsante(f, "OK")
                                 End If
                             End Sub, Sub() Toolbar(g, "TROVA"))
        ' After the restart, the reopened invoice 1 still shows the saved customer and the 1290
        ' total.
        Assert.Equal({"1", "Condominio Le Rose", "1,290.00"}, {Testo(g, "txtNumero"), Testo(g, "txtRagioneSociale"), Testo(g, "txtTotaleFattura")})
        Chiudi(g)

        ' RicercaAvanzata: le due fatture di marzo, con i totali; la riga si apre nella scheda (GestioneManuale).
        Dim r As New Fatturazione.RicercaAvanzata With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True}
        r.Show()
        C(Of DateTimePicker)(r, "panelLimiti_txtDataDa").Value = New Date(2024, 3, 1)
        C(Of DateTimePicker)(r, "panelLimiti_txtDataA").Value = New Date(2024, 3, 31)
        C(Of Button)(r, "btnVisualizza").PerformClick()
        Dim Griglia = C(Of MyDataGrid)(r, "gridFatture")
        Assert.Equal(2, Griglia.RowCount)
        ' Both March invoices, the original and its clone, total 1290.
        Assert.Equal({1290.0, 1290}, Enumerable.Range(0, 2).Select(Function(i) CDbl(C(Of C1DataColumn)(r, "gridFatture_colTotale").CellValue(i))))
        ' Sotto le righe, il piede del gruppo con la somma (Aggregate Sum).
        Assert.Equal("2,580.00", Griglia.Rows(2).Cells(Griglia.Columns.IndexOf(C(Of C1DataColumn)(r, "gridFatture_colTotale"))).FormattedValue)
        Dim Numero As String = Nothing
        ConFinestra(Of Fatturazione.GestioneManuale)(Sub(s)
                                                         Numero = Testo(s, "txtNumero")
                                                         ' Senza la barra completa F4 non apre un documento nuovo.
                                                         s.GetType.GetMethod("OnKeyDown", Tutti).Invoke(s, {New KeyEventArgs(Keys.F4)})
                                                         Numero &= Testo(s, "txtNumero")
                                                         s.Close()
                                                     End Sub, Sub() ClicCella(Griglia, C(Of Object)(r, "gridFatture_colOpen"), 0))
        Assert.Equal("11", Numero)

        ' RicercaAvanzata_Opzioni: le opzioni della ricerca, salvate.
        ConFinestra(Of Fatturazione.RicercaAvanzata_Opzioni)(Sub(o)
                                                                 C(Of CheckBox)(o, "chkRiferimentoVisualizza").Checked = True
                                                                 Pulsante(o, "OK")
                                                             End Sub, Sub() Premi(r, "OPZIONI"))
        r.Close()
        ' The ticked option is read back after a restart, so it must have been saved when OK was
        ' clicked.
        Assert.True(Riavvia().CurrentOptions.RicercaAvanzata_RiferimentoShow)
    End Sub

    <Fact>
    Public Sub ClienteSconosciutoDaIlMessaggioDellaScheda()
        Dim cs = Prepara()
        Dim g = Apri(cs)
        Dim Testi As List(Of String) = Nothing
        ' No customer has code 7, so leaving the field shows exactly one message, text 130, and
        ' the code field is cleared.
        Testi = Messaggi(DialogResult.OK, Sub() Compila(g, Marzo, "7"))
        Assert.Equal({cs.DescrizioniInLingua(130)}, Testi)
        Assert.Equal("", Testo(g, "txtCodiceCliente"))
        Chiudi(g)
    End Sub

    <Fact>
    Public Sub NavigaAbbandonaElimina()
        Dim cs = Prepara()
        Dim g = Apri(cs)
        Compila(g, Marzo, "1", "Manutenzione|1|100|1")
        Salva(g)
        Toolbar(g, "NUOVO")
        Compila(g, Marzo.AddDays(1), "1", "Verifica|1|200|1")
        Salva(g)
        Dim Numeri As New List(Of String)
        For Each Comando In {"PRIMO", "SUCCESSIVO", "PRECEDENTE", "ULTIMO"}
            Toolbar(g, Comando)
            Numeri.Add(Testo(g, "txtNumero") & " " & Testo(g, "txtTotaleFattura"))
        Next
        ' Totals are 100 × 1.22 = 122 and 200 × 1.22 = 244; customer 1 has no ritenuta. The
        ' navigation commands move between the two saved invoices.
        Assert.Equal({"1 122.00", "2 244.00", "1 122.00", "2 244.00"}, Numeri)
        C(Of Control)(g, "txtRagioneSociale").Text = "Cambiato"
        Toolbar(g, "ABBANDONA")
        ' ABBANDONA drops the unsaved edit and reloads the stored customer name.
        Assert.Equal("Rossi Impianti Srl", Testo(g, "txtRagioneSociale"))
        ' L'ultima fattura si può eliminare; poi la scheda riparte su un documento nuovo.
        Messaggi(DialogResult.Yes, Sub() Toolbar(g, "ELIMINA"))
        Assert.Equal("", Testo(g, "txtNumero"))
        ' Only invoice 2, the last one, is deleted; invoice 1 stays in the archive.
        Assert.Equal({1}, Documenti(cs).Select(Function(x) x.Numero))
        Chiudi(g)
    End Sub

    <Fact>
    Public Sub TrovaDopoIlSalvataggio()
        Dim g = Apri(Prepara())
        Compila(g, Marzo, "1", "Manutenzione|1|100|1")
        Salva(g)
        Toolbar(g, "NUOVO")
        Compila(g, Marzo, "1", "Verifica|1|200|1")
        Salva(g)
        ' La ricerca dalla stessa scheda: il mese proposto, poi la prima fattura (Ricerca.Fatture).
        ConFinestra(Of Form)(Sub(f)
                                 ' The first row of the result grid is selected and clicked before
                                 ' OK. The parameters dialog that comes first only gets OK, which
                                 ' keeps the proposed month.
                                 If TypeOf f Is Ricerca.Fatture Then C(Of MyDataGrid)(f, "gridRicerca").Row = 0 : Clic(f, "gridRicerca")
                                 Pulsante(f, "OK")
                             End Sub, Sub() Toolbar(g, "TROVA"))
        ' Invoice 1 (100 + 22% = 122) is the one reopened, even though invoice 2 was the last one
        ' saved.
        Assert.Equal("1 122.00", Testo(g, "txtNumero") & " " & Testo(g, "txtTotaleFattura"))
        Chiudi(g)
    End Sub

    <Fact>
    Public Sub RegoleNumerazioneBolloProFormaNotaDiCredito()
        Dim cs = Prepara()
        ' A bollo of 2 is added when the total is over 77.47.
        cs.CurrentOptions.ImpostaBollo = 2 : cs.CurrentOptions.ImpostaBolloOltre = 77.47 : cs.CurrentOptions.ImpostaBolloDicitura = "Bollo assolto"
        Dim g = Apri(cs)
        ' Pro-forma: numerazione sua; bollo sopra la soglia.
        C(Of CheckBox)(g, "chkIsProForma").Checked = True
        Compila(g, Marzo, "1", "Manutenzione|1|100|1")
        Salva(g)
        ' The pro-forma has its own numbering, so it is 1. Its total 122 is over 77.47, so the
        ' bollo makes it 124.
        Assert.Equal({"1", "124.00"}, {Testo(g, "txtNumero"), Testo(g, "txtTotaleFattura")})
        ' Diventa la fattura 1, collegata alla pro-forma.
        C(Of Button)(g, "btnProForma_to_Fattura").PerformClick()
        C(Of DateTimePicker)(g, "txtData").Value = Marzo.AddDays(1)
        Salva(g)
        ' Nota di credito: numerata con le fatture, una sola rata col totale in negativo.
        Toolbar(g, "NUOVO")
        C(Of CheckBox)(g, "chkNotaAccredito").Checked = True
        ' The nota di credito is numbered with the fatture and becomes 2. Its total 50 × 1.22 = 61
        ' is under the threshold, so no bollo is added.
        Compila(g, Marzo.AddDays(2), "1", "Storno|1|50|1")
        C(Of Button)(g, "btnPagamentiGenera").PerformClick()
        Salva(g)
        ' Fattura dell'anno dopo: la numerazione riparte.
        Toolbar(g, "NUOVO")
        ' A date in a new year restarts the numbering at 1. The total 10 × 1.22 = 12.2 gets no
        ' bollo.
        Compila(g, New Date(2025, 1, 15), "1", "Canone|1|10|1")
        Salva(g)
        Chiudi(g)

        Dim Tutti = Documenti(cs).Concat(New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}.Load(New Date(2025, 1, 1), New Date(2025, 1, 31))).ToList
        ' Each entry reads kind, number, total and bollo, in the order the documents were loaded.
        Assert.Equal({"PF 1 124 2", "F 1 124 2", "NC 2 61 0", "F 1 12.2 0"}, Tutti.Select(Function(x) String.Join(" ", If(x.IsProForma, "PF", If(x.IsNotaAccredito, "NC", "F")), x.Numero, x.TotaleFattura, x.ImpostaBollo)))
        Assert.Equal(Tutti(0).ID, Tutti(1).DocumentoRiferimenti.Single.DocumentoRiferimentoID)
        Assert.Equal(Tutti(1).ID, Tutti(0).DocumentoRiferimenti.Single.DocumentoRiferimentoID)
        Dim Nota = Tutti(2)
        ' The nota di credito has a single instalment holding its whole total, negative.
        Assert.Equal({-61.0}, New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.LoadForFattura(Nota.Data, Nota.ID, Nota.PagamentiRiferimenti).Select(Function(p) p.Importo))
    End Sub

    <Fact>
    Public Sub DdtSenzaPagamentiNumerazioneEPdf()
        Dim cs = Prepara()
        Dim f = Apri(cs)
        Compila(f, Marzo, "1", "Manutenzione|1|100|1")
        Salva(f)
        Chiudi(f)
        Dim g = Apri(cs, Ddt:=True)
        ' A DDT opened this way has no controls in the payments panel.
        Assert.Empty(C(Of Control)(g, "panelPagamenti").Controls)
        Compila(g, Marzo, "1", "Consegna cavi|1|30|3")
        Salva(g)
        Assert.Equal("1", Testo(g, "txtNumero"))
        ' The DDT gets number 1 even though invoice 1 exists, so DDTs have their own numbering.
        Assert.Equal({"False 1", "True 1"}, Documenti(cs).Select(Function(x) x.IsDdt & " " & x.Numero))
        Messaggi(DialogResult.OK, Sub() Premi(g, "PDF"))
        ' DDT PDFs carry the DDT_ prefix before year-number.
        Assert.Contains("Consegna cavi", TestoPdf(cs.PercorsoFilesPdf & "DDT_2024-1.pdf"))
        Chiudi(g)
    End Sub

    <Fact>
    Public Sub RistampaPdfRaggruppataOppureInUnFile()
        Dim cs = Prepara()
        ' Customers 2 to 4. The last two names share their first 30 characters.
        For Each Nome In {"Bianchi Srl", "Condominio Residenziale Le Palme Nord", "Condominio Residenziale Le Palme Sud"}
            Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(New ClienteClass With {.RagioneSociale = Nome, .Citta = "Asti"})
        Next
        Dim g = Apri(cs)
        For Codice = 1 To 4
            If Codice > 1 Then Toolbar(g, "NUOVO")
            ' Invoice n goes to customer n, for n × 100, on consecutive days of March.
            Compila(g, Marzo.AddDays(Codice - 1), Codice.ToString, "Manutenzione|1|" & Codice * 100 & "|1")
            Salva(g)
        Next
        Chiudi(g)

        Dim r As New Fatturazione.Ristampa With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True}
        r.Show()
        C(Of DateTimePicker)(r, "txtDataDa").Value = New Date(2024, 3, 1)
        C(Of DateTimePicker)(r, "txtDataA").Value = New Date(2024, 3, 31)
        ' Il raggruppamento scelto in ParametriStampaPdf: un file per gruppo nella cartella scelta.
        Dim PdfPer = Sub(Raggruppamento As Integer)
                         ConFinestra(Of Fatturazione.ParametriStampaPdf)(Sub(p)
                                                                             C(Of ComboBox)(p, "cmbRaggruppamento").SelectedValue = Raggruppamento
                                                                             Pulsante(p, "OK")
                                                                         End Sub, Sub() Premi(r, "PDF"), DialogResult.OK)
                     End Sub
        ' Per codice cliente: un file per cliente.
        PdfPer(2)
        Assert.Contains("Rossi Impianti Srl", TestoPdf(cs.PercorsoFilesPdf & "1.pdf"))
        Assert.Contains("Bianchi Srl", TestoPdf(cs.PercorsoFilesPdf & "2.pdf"))
        ' Per ragione sociale, due nomi uguali nei primi 30 caratteri: ognuno il suo file.
        PdfPer(1)
        Assert.Contains("Le Palme Nord", TestoPdf(cs.PercorsoFilesPdf & "Condominio Residenziale Le Pal.pdf"))
        Assert.Contains("Le Palme Sud", TestoPdf(cs.PercorsoFilesPdf & "Condominio Residenziale Le Pal_4.pdf"))
        ' Chiusa senza OK: un solo file nella cartella proposta.
        ConFinestra(Of Fatturazione.ParametriStampaPdf)(Sub(p) p.Close(), Sub() Premi(r, "PDF"), DialogResult.OK)
        Dim Unico = TestoPdf(cs.PercorsoFilesPdf & "2024_3.pdf")
        Assert.Contains("Rossi Impianti Srl", Unico)
        Assert.Contains("Bianchi Srl", Unico)
        r.Close()
    End Sub

    <Fact>
    Public Sub OpzioniRegimeBolloLogoPoiSchedaEPdf()
        Dim cs = Prepara()
        ' A new GUID in the name keeps the logo file from clashing with earlier runs.
        Dim Logo = Path.Combine(Path.GetTempPath(), "logo-" & Guid.NewGuid.ToString("N") & ".png")
        Using b As New Bitmap(20, 10)
            b.Save(Logo, Imaging.ImageFormat.Png)
        End Using
        Dim o As New Fatturazione.Opzioni With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True}
        o.Show()
        ' Choosing the minimi regime asks a question, answered Yes; the answer zeroes the IVA rate
        ' and the ritenuta.
        Messaggi(DialogResult.Yes, Sub() C(Of ComboBox)(o, "cmbRegimeFiscale").SelectedValue = Configurazioni.Opzioni.RegimeFiscaleEnum.Minimi)
        Assert.Equal({"0", "0"}, {Testo(o, "txtAliquotaIVA"), Testo(o, "txtRitenuta")})
        C(Of Control)(o, "txtRegimeFiscaleTesto").Text = "Operazione in regime dei minimi"
        C(Of CheckBox)(o, "chkImpostaBolloApplica").Checked = True
        C(Of Control)(o, "txtImpostaBolloImporto").Text = "2"
        C(Of Control)(o, "txtImpostaBolloOltre").Text = "77.47"
        ConFinestra(Of Form)(Sub(d)
                                 ' The form that appears is the file dialog's window. Its private
                                 ' owner field gives the FileDialog, whose name box and open
                                 ' button are reached through reflection to pick the logo.
                                 Dim Dialogo As Object = d.GetType.GetField("owner", Tutti).GetValue(d)
                                 CType(GetType(FileDialog).GetField("fileNameComboBox", Tutti).GetValue(Dialogo), ComboBox).Text = Logo
                                 CType(GetType(FileDialog).GetField("openSaveButton", Tutti).GetValue(Dialogo), Button).PerformClick()
                             End Sub, Sub() Clic(o, "btnLogoFattura"))
        C(Of Control)(o, "txtPiedeFatturaPdf").Text = "Copia inviata in PDF"
        Pulsante(o, "OK")
        ' Picking the logo copies it into PercorsoFilesLoghi under its own file name.
        Assert.True(File.Exists(cs.PercorsoFilesLoghi & Path.GetFileName(Logo)), "logo")

        cs = Riavvia()
        With cs.CurrentOptions
            ' After the restart: regime 1, bollo 2 over 77.47, and the logo path inside the logos
            ' folder.
            Assert.Equal({"1 2 77.47", cs.PercorsoFilesLoghi & Path.GetFileName(Logo)}, {.RegimeFiscale & " " & .ImpostaBollo & " " & .ImpostaBolloOltre, .LogoFattura})
        End With
        ' Il piede del PDF scritto nella sua scheda si ritrova riaprendo le opzioni.
        Dim o2 As New Fatturazione.Opzioni With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True}
        o2.Show()
        Assert.Equal("Copia inviata in PDF", Testo(o2, "txtPiedeFatturaPdf"))
        o2.Close()
        ' La scheda legge il regime: dicitura del regime e, nella scheda "Altri dati", il bollo.
        Dim g = Apri(cs)
        Assert.Equal("Operazione in regime dei minimi", Testo(g, "txtIvaDicitura"))
        Dim Altro = C(Of TabPage)(g, "TabItemAltro")
        ' The bollo field reports Visible only when its tab page is the one selected, so the page
        ' is selected before the assert.
        DirectCast(Altro.Parent, TabControl).SelectedTab = Altro
        Assert.True(C(Of Control)(g, "txtImpostaBollo").Visible, "bollo")
        ' Il logo scelto entra nel PDF della fattura.
        Compila(g, Marzo, "1", "Manutenzione|1|100|1")
        Salva(g)
        Messaggi(DialogResult.OK, Sub() Premi(g, "PDF"))
        ' "/Subtype/Image" in the raw PDF bytes shows that an image was embedded.
        Assert.Contains("/Subtype/Image", File.ReadAllText(cs.PercorsoFilesPdf & "2024-1.pdf"))
        Assert.Contains("Copia inviata in PDF", TestoPdf(cs.PercorsoFilesPdf & "2024-1.pdf"))
        Chiudi(g)
    End Sub

    ' Opzioni dalla scheda: il piede fattura si vede tutto nella sua scheda e va nel PDF.
    <Fact>
    Public Sub OpzioniDallaSchedaPiedeFatturaNelPdf()
        Dim cs = Prepara()
        Dim g = Apri(cs)
        Dim Visto As Rectangle, Campo As Rectangle
        ConFinestra(Of Fatturazione.Opzioni)(Sub(o)
                                                 Dim Schede = C(Of TabControl)(o, "tabDocumenti"), Piede = C(Of Control)(o, "txtPiedeFattura")
                                                 ' Both rectangles are taken in screen coordinates,
                                                 ' so the field can be checked against the visible
                                                 ' area of the tab control.
                                                 Visto = Schede.RectangleToScreen(Schede.DisplayRectangle) : Campo = Piede.RectangleToScreen(Piede.ClientRectangle)
                                                 Piede.Text = "Bonifico su IBAN IT60X0542811101000000123456"
                                                 Pulsante(o, "OK")
                                             End Sub, Sub() Premi(g, "OPZIONI"))
        ' The field must lie fully inside the tab's display area and be more than 20 pixels tall;
        ' the message gives both rectangles if it fails.
        Assert.True(Visto.Contains(Campo) AndAlso Campo.Height > 20, Visto.ToString & Campo.ToString)
        Compila(g, Marzo, "1", "Manutenzione|1|100|1")
        Salva(g)
        Messaggi(DialogResult.OK, Sub() Premi(g, "PDF"))
        Assert.Contains("IT60X0542811101000000123456", TestoPdf(cs.PercorsoFilesPdf & "2024-1.pdf"))
        Chiudi(g)
    End Sub

    <Fact>
    Public Sub RateCheSommanoIlTotaleSalvateSenzaAvviso()
        Dim cs = Prepara()
        Dim Pagamento As New PagamentoConfiguraClass With {.Descrizione = "10-20-70", .PagamentoTipo = "BONIFICO"}
        For Each Quota In {10, 20, 70}
            Pagamento.Dettaglio.Add(New PagamentoConfiguraDettaglioClass With {.Percentuale = Quota, .Giorni = Quota})
        Next
        With New Configurazioni.PagamentiConfigura With {.ConfigurazioniSoftware = cs}
            .LoadTable()
            .Save(Pagamento)
        End With
        Dim g = Apri(cs)
        ' Totale 1,22: le rate 0,122 + 0,244 + 0,854 lo danno a meno dell'errore di arrotondamento.
        Compila(g, Marzo, "1", "Prova|1|1|1")
        ' Payment 2 is the 10-20-70 one, since Prepara already saved payment 1.
        C(Of ComboBox)(g, "cmbPagamentoConfigura").SelectedValue = 2
        C(Of Button)(g, "btnPagamentiGenera").PerformClick()
        ' Exactly one message, the save message for number 1, so the small rounding gap in the
        ' instalments raises no warning.
        Assert.Equal({cs.DescrizioniInLingua(169) & " 1"}, Salva(g).Select(Function(t) t.Split(ChrW(10))(0)))
        Chiudi(g)
    End Sub

End Class
