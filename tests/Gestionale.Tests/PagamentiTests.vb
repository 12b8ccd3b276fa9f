Imports System.IO
Imports System.Reflection
Imports Xunit
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid
Imports Gestionale.Tests.ModuliGuida

''' <summary>
''' Each test drives the payment forms through their private controls, then rereads the stored files
''' or a restarted configuration to check what was saved.
''' </summary>
Public Class PagamentiTests

    ''' <summary>
    ''' Finds the button by Tag and raises the protected OnButtonClick through reflection, as a real
    ''' click would. First throws if no button carries that Tag.
    ''' </summary>
    Private Shared Sub Premi(ByVal Barra As ToolBar, ByVal Tag As String)
        Dim b As ToolBarButton = Barra.Buttons.Cast(Of ToolBarButton).First(Function(x) CStr(x.Tag) = Tag)
        GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Barra, {New ToolBarButtonClickEventArgs(b)})
    End Sub

    ''' <summary>
    ''' Moves the current cell to the target, enters edit mode with all text selected and replaces
    ''' it. EndEdit commits the text, so the grid's own parsing and change handling run on the new
    ''' value.
    ''' </summary>
    Private Shared Sub Scrivi(ByVal g As MyDataGrid, ByVal Colonna As C1DataColumn, ByVal Riga As Integer, ByVal Testo As String)
        g.CurrentCell = g.Rows(Riga).Cells(g.Columns.IndexOf(Colonna))
        g.BeginEdit(True) : g.EditingControl.Text = Testo : g.EndEdit()
    End Sub

    ''' <summary>
    ''' Campo casts with CType, so every form passed here must hold its btnOK in a field of type
    ''' MyButton.
    ''' </summary>
    Private Shared Sub OK(ByVal f As Form)
        Campo(Of MyButton)(f, "btnOK").PerformClick()
    End Sub

    ' Archivio fornitori vuoto: la tabella la crea l'anagrafica fornitori al primo salvataggio.
    Private Shared Function ArchivioFornitori(ByVal cs As ConfigurazioniSoftware) As Configurazioni.Fornitori
        Dim a As New Configurazioni.Fornitori With {.ConfigurazioniSoftware = cs}
        ' Names are split on single spaces. Codice and PagamentoConfigurazione become Integer,
        ' IvaAliquota becomes Double, IvaPers and Ritenuta become Boolean, and every other column
        ' is String.
        For Each n As String In "Codice RagioneSociale PartitaIva CodiceFiscale Indirizzo Cap Citta Provincia Telefono Fax Riferimento Mail IvaPers IvaAliquota Ritenuta Note PagamentoConfigurazione PagamentoDescrizione".Split(" "c)
            a.dtArchivio.Columns.Add(n, If(n = "Codice" OrElse n = "PagamentoConfigurazione", GetType(Integer), If(n = "IvaAliquota", GetType(Double), If(n = "IvaPers" OrElse n = "Ritenuta", GetType(Boolean), GetType(String)))))
        Next
        Return a
    End Function

    ' Cliente e fattura di 1000 del 10/03/2024 con le rate dal modello, come le genera la fatturazione.
    Private Shared Function Fattura(ByVal cs As ConfigurazioniSoftware, ByVal IDModello As Integer) As DocumentoClass
        Dim Cliente As New ClienteClass With {.RagioneSociale = "Condominio Verdi"}
        ' Cliente.Codice is read on the next lines, so this Save must already have set it.
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(Cliente)
        Dim f As New Fatture With {.ConfigurazioniSoftware = cs}
        Dim d As New DocumentoClass With {.Data = New Date(2024, 3, 10), .ClienteCodice = Cliente.Codice, .ClienteRagioneSociale = Cliente.RagioneSociale, .TotaleFattura = 1000, .PagamentoConfigurazione = IDModello}
        ' The number is the first free one and the ID the first free one for March 2024. Both are
        ' taken before the rates, which need the ID.
        d.Numero = CInt(f.TrovaPrimoNumero(2024, 3)) : d.ID = f.GetFreeID(2024, 3)
        ' The model splits the 1000 into dated rates. With ModelloPagamento(cs) the later
        ' assertions expect 300 due 2024-04-09 and 700 due 2024-06-10.
        Dim Rate As List(Of PagamentoClass) = New PagamentiConfigura With {.ConfigurazioniSoftware = cs}.GetScadenzeConfigura(IDModello, d.Data, d.TotaleFattura)
        For Each r As PagamentoClass In Rate
            r.DataFattura = d.Data : r.DocumentoID = d.ID
            ' The references are "year-month" without zero padding, for example "2024-4". Two
            ' rates in the same month add the same reference twice.
            d.PagamentiRiferimenti.Add(r.DataScadenza.Year & "-" & r.DataScadenza.Month)
        Next
        ' The rates are saved before the invoice, and the invoice keeps only the month references
        ' that point to them.
        Call New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.Save(Rate)
        f.Save(New List(Of DocumentoClass) From {d})
        Return d
    End Function

    ' Gestione pagamenti clienti aperta come dal menu, sul 2024, con i pagati.
    Private Shared Function ApriGestione(ByVal cs As ConfigurazioniSoftware) As Pagamenti.Gestione
        Dim g As New Pagamenti.Gestione With {.ConfigurazioniSoftware = cs}
        g.Show()
        ' The range is January to December 2024 with paid rates included. It must be set before
        ' btnVisualizza, which loads the grid from these filters.
        Campo(Of MyComboBox)(g, "panelLimiti_cmbMeseDal").SelectedValue = 1
        Campo(Of MyComboBox)(g, "panelLimiti_cmbAnnoDa").Text = "2024"
        Campo(Of MyComboBox)(g, "panelLimiti_cmbMeseAl").SelectedValue = 12
        Campo(Of MyComboBox)(g, "panelLimiti_cmbAnnoA").Text = "2024"
        Campo(Of MyCheckBox)(g, "panelLimiti_chkPagati").Checked = True
        Campo(Of MyButton)(g, "btnVisualizza").PerformClick()
        Return g
    End Function

    ''' <summary>
    ''' Dates become yyyy-MM-dd and everything else is formatted with the invariant culture, so
    ''' 300.0 gives "300" and True gives "True" whatever the machine's locale.
    ''' </summary>
    Private Shared Function Testo(ByVal v As Object) As String
        Return If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
    End Function

    ' Righe visibili della griglia, colonne per DataField.
    Private Shared Function Righe(ByVal g As MyDataGrid, ByVal ParamArray Campi() As String) As String()
        ' For each row r, each DataField is matched to the first column that has it, and the cell
        ' values are joined with spaces. For example, "Data","Importo" gives "2024-04-09 300".
        ' First throws if no column has the field.
        Return Enumerable.Range(0, g.RowCount).Select(Function(r) String.Join(" ", Campi.Select(Function(n) Testo(g.Columns.Cast(Of C1DataColumn).First(Function(x) x.DataField = n).CellValue(r))))).ToArray
    End Function

    Private Shared Function Riavvia() As ConfigurazioniSoftware
        ' Waits just over a second, then Inizializza builds a new ConfigurazioniSoftware, so every
        ' later read goes through freshly loaded settings and files.
        Threading.Thread.Sleep(1100)
        Return Avvio.Programma.Inizializza()
    End Function

    <Fact>
    Public Sub MenuPagamentiDalMenuPrincipale()
        Dim cs = Avvia()
        Dim Menu As Avvio.MenuPrincipale = DirectCast(cs.frmAvvio, Avvio.MenuPrincipale)
        Menu.Show()
        ' The menu item is found by its localized text, so this depends on language description
        ' 807.
        Dim Voce As ToolStripItem = Menu.mnuPrincipale.Items.Cast(Of ToolStripItem).First(Function(x) x.Text = cs.DescrizioniInLingua(807))
        Dim Aperte As New List(Of String)
        ' Of Form matches every modal window. The order in Aperte shows which dialogs were opened:
        ' OK on Menu with its default choice opens Gestione, then optFornitori and OK opens
        ' GestioneFornitori.
        ConFinestra(Of Form)(Sub(f)
                                 Aperte.Add(f.GetType.Name)
                                 If TypeOf f Is Pagamenti.Menu Then
                                     OK(f)
                                     Campo(Of MyRadioButton)(f, "optFornitori").Checked = True
                                     OK(f)
                                 End If
                                 ' Closing each handled form ends its modal loop, so the control
                                 ' returns to the menu form.
                                 f.Close()
                             End Sub, Sub() Voce.PerformClick())
        Assert.Equal({"Menu", "Gestione", "GestioneFornitori"}, Aperte)
        Menu.Close()
    End Sub

    <Fact>
    Public Sub RateClientiPagateModificateEliminateSalvateERilette()
        Dim cs = Avvia()
        Dim d = Fattura(cs, ModelloPagamento(cs))
        Dim g = ApriGestione(cs)
        Dim Grid = Campo(Of MyDataGrid)(g, "gridPagamenti")
        ' Rate dal modello: 30% a 30 gg dalla fattura, 70% a fine maggio + 10; residuo = rate non pagate.
        Assert.Equal({"2024-04-09 300 False 1000", "2024-06-10 700 False 1000"}, Righe(Grid, "Data", "Importo", "Pagato", "Residuo"))
        ' Clicking Pagato on row 0 marks it paid with today's date, and residuo drops to 1000 -
        ' 300 = 700.
        ClicCella(Grid, Campo(Of C1DataColumn)(g, "gridPagamenti_colPagato"), 0)
        Assert.Equal({"True " & Testo(Today) & " 700"}, {Righe(Grid, "Pagato", "DataPagamento", "Residuo")(0)})
        ' Row 0 is already paid, so changing row 1 from 700 to 650 leaves 650 as the only unpaid
        ' amount.
        Scrivi(Grid, Campo(Of C1DataColumn)(g, "gridPagamenti_colImporto"), 1, "650")
        Assert.Equal("650 650", Righe(Grid, "Importo", "Residuo")(1))
        Toolbar(g, "SALVA")
        Assert.Equal({"2024-04-09 300 True 650", "2024-06-10 650 False 650"}, Righe(Grid, "Data", "Importo", "Pagato", "Residuo"))
        ' Rates are stored per year folder and per due month. The June rate is written to
        ' "GestionePagamenti 06.xml", with the month zero-padded.
        Assert.Contains("<Importo>650</Importo>", File.ReadAllText(Path.Combine("Dati", "2024", "GestionePagamenti 06.xml")))

        ' Eliminazione: la riga è segnata, sparisce e al salvataggio esce dal file del mese.
        ConRisposta(DialogResult.Yes, Sub() ClicCella(Grid, Campo(Of C1DataColumn)(g, "gridPagamenti_colDeleteRow"), 1))
        ' After the confirmation, the deleted row is no longer shown, even before saving.
        Assert.Equal(1, Grid.RowCount)
        Toolbar(g, "SALVA")
        ' Once saved, the June file no longer holds any amount.
        Assert.DoesNotContain("<Importo>", File.ReadAllText(Path.Combine("Dati", "2024", "GestionePagamenti 06.xml")))

        ' Filtri: pro-forma (nessuna), poi il cliente, raggruppato per cliente.
        Campo(Of MyComboBox)(g, "panelLimiti_cmbTipoDocumento").SelectedValue = "PROFORMA"
        ' The only invoice has type FATTURA, so the PROFORMA filter shows no rows.
        Campo(Of MyButton)(g, "btnVisualizza").PerformClick()
        Assert.Equal(0, Grid.RowCount)
        Campo(Of MyComboBox)(g, "panelLimiti_cmbTipoDocumento").SelectedValue = "FATTURA"
        Campo(Of MyComboBox)(g, "panelLimiti_cmbClienteSeleziona").SelectedValue = d.ClienteCodice
        Campo(Of MyButton)(g, "btnVisualizza").PerformClick()
        ' The deleted June rate is gone, so only the paid 300 rate of the selected client remains.
        Assert.Equal({"Condominio Verdi 300"}, Righe(Grid, "Cliente", "Importo"))
        Assert.Equal({"Cliente"}, Grid.GroupedColumns.Select(Function(x) x.DataField))
        g.Close()

        ' Dopo un riavvio: rate e filtri scelti (salvati nelle opzioni) tornano.
        Dim cs2 = Riavvia()
        ' The filters chosen in the form were written to the options, so a restarted configuration
        ' reads them back.
        Assert.Equal({"FATTURA", "True"}, {cs2.CurrentOptions.GestionePagamentiClienti_TipoDocumento, cs2.CurrentOptions.GestionePagamentiClienti_ShowPagati.ToString})
        Dim g2 = ApriGestione(cs2)
        ' After the restart, residuo is 0 because the only remaining rate is paid.
        Assert.Equal({"2024-04-09 300 True 0"}, Righe(Campo(Of MyDataGrid)(g2, "gridPagamenti"), "Data", "Importo", "Pagato", "Residuo"))
        ' EXCEL apre l'esportazione della griglia.
        Dim Esportata As Object = Nothing
        ' The handler records the grid handed to ExportGrid and does not close the dialog. Other
        ' messages are answered Cancel.
        ConFinestra(Of Excel.ExportGrid)(Sub(x) Esportata = x.GridToExport, Sub() Premi(Campo(Of MyToolBar)(g2, "tlbStandard"), "EXCEL"), DialogResult.Cancel)
        ' The export must receive this very grid instance, not a copy.
        Assert.Same(Campo(Of MyDataGrid)(g2, "gridPagamenti"), Esportata)
        g2.Close()
    End Sub

    <Fact>
    Public Sub AccontiDellaFatturaSalvatiNelCliente()
        Dim cs = Avvia()
        ' The option is set before Gestione opens, so the form is built with the client payment
        ' situation enabled.
        cs.CurrentOptions.ClientiVisualizzaSituazionePagamenti = True
        Dim d = Fattura(cs, ModelloPagamento(cs))
        Dim g = ApriGestione(cs)
        Dim Grid = Campo(Of MyDataGrid)(g, "gridPagamenti")
        ' Clicking the invoice button on row 0 opens GestioneSuFattura modally. The handler writes
        ' an advance of 200 dated 1 March and confirms with OK.
        ConFinestra(Of Pagamenti.GestioneSuFattura)(Sub(f)
                                                        Dim a = Campo(Of MyDataGrid)(f, "gridAcconti")
                                                        ' Dates are written with ToShortDateString so the
                                                        ' grid parses them in the current culture.
                                                        Scrivi(a, Campo(Of C1DataColumn)(f, "gridAcconti_colData"), 0, New Date(2024, 3, 1).ToShortDateString)
                                                        Scrivi(a, Campo(Of C1DataColumn)(f, "gridAcconti_colImportoVersato"), 0, "200")
                                                        OK(f)
                                                    End Sub, Sub() ClicCella(Grid, Campo(Of C1DataColumn)(g, "gridPagamenti_colFatturaApri"), 0))
        Toolbar(g, "SALVA")
        g.Close()
        ' The advance is read from a restarted configuration, so it must have been stored with the
        ' client, not only held in memory.
        Dim Acconti = New Configurazioni.Clienti With {.ConfigurazioniSoftware = Riavvia()}.GetCliente_ByCodice(d.ClienteCodice).Acconti
        Assert.Equal({"2024-03-01 200"}, Acconti.Select(Function(a) Testo(a.Data) & " " & Testo(a.Importo)))
    End Sub

    <Fact>
    Public Sub RateDiUnaFatturaTotaleControllatoSuOK()
        Dim cs = Avvia()
        Dim d = Fattura(cs, ModelloPagamento(cs))
        Dim Doc = New Fatture With {.ConfigurazioniSoftware = cs}.GetByID(d.Data, d.ID)
        ' Come la apre Gestione pagamenti (pulsante della riga).
        Dim f As New Pagamenti.GestioneSuFattura With {.ConfigurazioniSoftware = cs, .Documento = Doc,
            .DocumentoPagamenti = New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.LoadForFattura(Doc.Data, Doc.ID, Doc.PagamentiRiferimenti)}
        f.Show()
        Dim g = Campo(Of MyDataGrid)(f, "gridPagamenti")
        ClicCella(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colPagato"), 0)
        ' Row 2 is the row after the two rates. Filling it adds a third rate of 50 due 15 July.
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colData"), 2, New Date(2024, 7, 15).ToShortDateString)
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colImporto"), 2, "50")
        ' There are three rates plus one more grid row. DocumentoPagamenti ends up with three
        ' entries.
        Assert.Equal(4, g.RowCount)
        ' 1050 contro 1000: il messaggio chiede se continuare, No lascia la finestra aperta.
        Assert.Single(ConRisposta(DialogResult.No, Sub() Campo(Of MyButton)(f, "btnOK").PerformClick()))
        ' 300 + 700 + 50 = 1050 is more than the 1000 total. After answering No, bSeleziona stays
        ' False.
        Assert.False(f.bSeleziona)
        ConRisposta(DialogResult.Yes, Sub() ClicCella(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colDeleteRow"), 2))
        ' The deleted rate no longer counts, so the total is back to 1000 and OK closes without a
        ' message.
        Assert.Empty(ConRisposta(DialogResult.No, Sub() Campo(Of MyButton)(f, "btnOK").PerformClick()))
        Assert.True(f.bSeleziona)
        ' Da pagare: solo le rate non pagate e non eliminate.
        Assert.Equal(700, f.Documento.ResiduoAPagare)
        ' The deleted rate is still in the list with Elimina True, not removed.
        Assert.Equal({"2024-04-09 300 True False", "2024-06-10 700 False False", "2024-07-15 50 False True"},
                     f.DocumentoPagamenti.Select(Function(p) String.Join(" ", Testo(p.DataScadenza), Testo(p.Importo), p.Pagato, p.Elimina)))
        ' Clicking Pagato also sets the payment date to today.
        Assert.Equal(Today, f.DocumentoPagamenti(0).DataPagamento)
    End Sub

    <Fact>
    Public Sub OpzioniRiferimentoSalvate()
        Dim cs = Avvia()
        Dim g = ApriGestione(cs)
        ' OPZIONI opens Pagamenti.Opzioni modally. The checkbox is set there and confirmed with
        ' OK.
        ConFinestra(Of Pagamenti.Opzioni)(Sub(f)
                                              Campo(Of CheckBox)(f, "chkRiferimentoVisualizza").Checked = True
                                              OK(f)
                                          End Sub, Sub() Premi(Campo(Of MyToolBar)(g, "tlbStandard"), "OPZIONI"))
        g.Close()
        ' The option is checked after a restart, so it must have been saved.
        Assert.True(Riavvia().CurrentOptions.GestionePagamentiClienti_RiferimentoShow)
    End Sub

    <Fact>
    Public Sub RateFornitoriDaFatturaScelteSalvateERilette()
        Dim cs = Avvia()
        Dim Forn As New FornitoreClass With {.RagioneSociale = "Idraulica Bianchi"}
        ' The hand-built table lets Save work on an empty supplier archive. Save also sets
        ' Forn.Codice, which is used below.
        ArchivioFornitori(cs).Save(Forn)
        Dim ff As New FattureFornitori With {.ConfigurazioniSoftware = cs}
        ff.OpenDataBase(Forn.Codice)
        ff.Save(New List(Of FatturaFornitoreClass) From {New FatturaFornitoreClass With {.IDFornitore = Forn.Codice, .ID = ff.FindFreeCode(Forn.Codice), .DataFattura = New Date(2024, 3, 5), .NumeroFattura = "A-17", .TotaleFattura = 500}})
        Dim g As New Pagamenti.GestioneFornitori With {.ConfigurazioniSoftware = cs}
        g.Show()
        ' The same filters are reused after the restart. The field names are passed with and
        ' without "_", which both resolve through Campo.
        Dim Visualizza = Sub()
                             Campo(Of MyComboBox)(g, "panelLimiti_cmbMeseDal").SelectedValue = 1
                             Campo(Of MyNumericBox)(g, "panelLimiti_txtAnnoDa").Text = "2024"
                             Campo(Of MyComboBox)(g, "panelLimiti_cmbMeseAl").SelectedValue = 12
                             Campo(Of MyNumericBox)(g, "panelLimiti_txtAnnoA").Text = "2024"
                             Campo(Of MyButton)(g, "_btnVisualizza").PerformClick()
                         End Sub
        Visualizza()
        ' Adds a new empty payment row, row 0, for the search cell and the edits below.
        Campo(Of MyButton)(g, "_btnPagamentoNew").PerformClick()
        Dim Grid = Campo(Of MyDataGrid)(g, "_gridPagamenti")
        ' Fattura scelta con la ricerca: fornitore (ParametriRicercaFornitore), poi la fattura nella lista (Ricerca.FattureFornitore).
        ConFinestra(Of Form)(Sub(f)
                                 ' Every modal window gets OK. Only ParametriRicercaFornitore
                                 ' needs the supplier chosen first. The invoice list that follows
                                 ' is confirmed on its current row, the only invoice.
                                 If TypeOf f Is Pagamenti.ParametriRicercaFornitore Then Campo(Of MyComboBox)(f, "cmbFornitore").SelectedValue = Forn.Codice
                                 OK(f)
                             End Sub, Sub() ClicCella(Grid, Campo(Of C1DataColumn)(g, "gridPagamenti_colFatturaSearch"), 0))
        Scrivi(Grid, Campo(Of C1DataColumn)(g, "gridPagamenti_colData"), 0, New Date(2024, 4, 30).ToShortDateString)
        Scrivi(Grid, Campo(Of C1DataColumn)(g, "gridPagamenti_colImporto"), 0, "500")
        Toolbar(g, "SALVA")
        ' Invoice number and supplier name come from the chosen invoice. The rate stays unpaid
        ' until the Pagato click below.
        Assert.Equal({"A-17 Idraulica Bianchi 2024-04-30 500 False"}, Righe(Grid, "NumeroFattura", "Fornitore", "Data", "Importo", "Pagato"))
        ' A due date of 30 April puts the supplier rate in the month-04 file of the 2024 folder.
        Assert.True(File.Exists(Path.Combine("Dati", "2024", "GestionePagamenti_Fornitori 04.xml")))
        ' The invoice now refers to the rate's month, unpadded ("2024-4"), in the same format as
        ' customer invoices.
        Assert.Equal({"2024-4"}, New FattureFornitori With {.ConfigurazioniSoftware = cs}.GetFatturaByID(Forn.Codice, 1).PagamentiRiferimenti)
        ClicCella(Grid, Campo(Of C1DataColumn)(g, "gridPagamenti_colPagato"), 0)
        Toolbar(g, "SALVA")
        g.Close()

        g = New Pagamenti.GestioneFornitori With {.ConfigurazioniSoftware = Riavvia()}
        g.Show()
        Visualizza()
        ' After the restart, the rate is read back as paid, with today's date from the Pagato
        ' click.
        Assert.Equal({"A-17 500 True " & Testo(Today)}, Righe(Campo(Of MyDataGrid)(g, "_gridPagamenti"), "NumeroFattura", "Importo", "Pagato", "DataPagamento"))
        g.Close()
    End Sub

    <Fact>
    Public Sub SceltaFatturaFornitore()
        Dim cs = Avvia()
        Dim Fornitori = ArchivioFornitori(cs)
        Dim Senza As New FornitoreClass With {.RagioneSociale = "Senza fatture"}, Con As New FornitoreClass With {.RagioneSociale = "Con fattura"}
        ' Senza is saved first, so the two suppliers get different codes and only Con owns an
        ' invoice.
        Fornitori.Save(Senza) : Fornitori.Save(Con)
        Call New FattureFornitori With {.ConfigurazioniSoftware = cs}.Save(New List(Of FatturaFornitoreClass) From {New FatturaFornitoreClass With {.IDFornitore = Con.Codice, .ID = 1, .DataFattura = New Date(2024, 5, 2), .NumeroFattura = "B-3", .TotaleFattura = 80}})
        Dim p As New Pagamenti.ParametriRicercaFornitore With {.ConfigurazioniSoftware = cs}
        p.Show()
        Campo(Of MyComboBox)(p, "cmbFornitore").SelectedValue = Senza.Codice
        ' A supplier with no invoices gives one message, answered OK, and no selection.
        Assert.Single(ConRisposta(DialogResult.OK, Sub() Campo(Of MyButton)(p, "btnOK").PerformClick()))
        Assert.False(p.bSeleziona)
        Campo(Of MyComboBox)(p, "cmbFornitore").SelectedValue = Con.Codice
        ' OK takes a Form, so AddressOf OK converts to Action(Of Ricerca.FattureFornitore) and
        ' confirms the list on its current row.
        ConFinestra(Of Ricerca.FattureFornitore)(AddressOf OK, Sub() Campo(Of MyButton)(p, "btnOK").PerformClick())
        Assert.True(p.bSeleziona)
        ' rigaFattura exposes the chosen invoice with the columns Numero and Importo.
        Assert.Equal({"B-3", "80"}, {p.rigaFattura("Numero").ToString, Testo(p.rigaFattura("Importo"))})
    End Sub

    <Fact>
    Public Sub SceltaFatturaCliente()
        Dim cs = Avvia()
        Dim d = Fattura(cs, ModelloPagamento(cs))
        Dim p As New Pagamenti.ParametriRicerca With {.ConfigurazioniSoftware = cs}
        p.Show()
        ' The invoice is dated 10 March, so February 2024 finds nothing and gives one message.
        Campo(Of MyComboBox)(p, "cmbMese").SelectedValue = 2
        Campo(Of MyNumericBox)(p, "txtAnno").Text = "2024"
        Assert.Single(ConRisposta(DialogResult.OK, Sub() Campo(Of MyButton)(p, "btnOK").PerformClick()))
        Campo(Of MyComboBox)(p, "cmbMese").SelectedValue = 3
        ' In March the list holds the invoice. Its OK returns it, and Numero and ID must match the
        ' created one.
        ConFinestra(Of Ricerca.Fatture)(AddressOf OK, Sub() Campo(Of MyButton)(p, "btnOK").PerformClick())
        Assert.True(p.bSeleziona)
        Assert.Equal({d.Numero, d.ID}, {CInt(p.rigaFattura("Numero")), CInt(p.rigaFattura("ID"))})
    End Sub

    <Fact>
    Public Sub ModelliDiPagamentoPercentualiA100()
        Dim cs = Avvia()
        ' Come lo aprono anagrafica clienti, fattura e fornitori.
        Dim f As New Pagamenti.Configura With {.ConfigurazioniSoftware = cs, .GestionePagamentiConfigura = New PagamentiConfigura With {.ConfigurazioniSoftware = cs}}
        f.Show()
        Dim g = Campo(Of MyDataGrid)(f, "gridPagamenti")
        Campo(Of MyTextBox)(f, "txtDescrizione").Text = "30/60"
        ' Row 0 asks for 30% at 30 days with due type 947.
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colPercentuale"), 0, "30")
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colGiorni"), 0, "30")
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colTipoScadenza"), 0, cs.DescrizioniInLingua(947))
        ' UpdateData commits row 0 before row 1 is written, so both rows reach the model.
        g.UpdateData()
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colPercentuale"), 1, "60")
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colGiorni"), 1, "60")
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colTipoScadenza"), 1, cs.DescrizioniInLingua(948))
        ' 30 + 60 = 90: il messaggio del modulo, niente salvato.
        Assert.Contains(cs.DescrizioniInLingua(262), ConRisposta(DialogResult.OK, Sub() Toolbar(f, "SALVA")).Single)
        ' Because of the rejected save, the models file was never created.
        Assert.False(File.Exists(Path.Combine("Dati", "PagamentiConfigura.xml")))
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colPercentuale"), 1, "70")
        ' 30 + 70 = 100, so the save goes through without a message.
        Assert.Empty(ConRisposta(DialogResult.OK, Sub() Toolbar(f, "SALVA")))
        ' Secondo modello, poi navigazione ed eliminazione.
        Toolbar(f, "NUOVO")
        Campo(Of MyTextBox)(f, "txtDescrizione").Text = "Rimessa diretta"
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colPercentuale"), 0, "100")
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colGiorni"), 0, "0")
        Scrivi(g, Campo(Of C1DataColumn)(f, "gridPagamenti_colTipoScadenza"), 0, cs.DescrizioniInLingua(947))
        Toolbar(f, "SALVA")
        ' PRIMO returns to the first model, which must still have its two rows.
        Toolbar(f, "PRIMO")
        Assert.Equal({"30/60", "2"}, {Campo(Of MyTextBox)(f, "txtDescrizione").Text, g.RowCount.ToString})
        Toolbar(f, "SUCCESSIVO")
        Assert.Equal("Rimessa diretta", Campo(Of MyTextBox)(f, "txtDescrizione").Text)
        ' The current model, "Rimessa diretta", is deleted after a Yes to the confirmation.
        ConRisposta(DialogResult.Yes, Sub() Toolbar(f, "ELIMINA"))
        ' Ricerca (Ricerca.PagamentiConfigura): il modello scelto torna nella scheda.
        Toolbar(f, "NUOVO")
        ' After NUOVO, TROVA opens the search, and OK on its current row loads "30/60" back into
        ' the form.
        ConFinestra(Of Ricerca.PagamentiConfigura)(AddressOf OK, Sub() Toolbar(f, "TROVA"))
        Assert.Equal("30/60", Campo(Of MyTextBox)(f, "txtDescrizione").Text)
        f.Close()
        ' Riletto: resta il primo, e genera le rate.
        Dim pc As New PagamentiConfigura With {.ConfigurazioniSoftware = Riavvia()}
        ' After the restart, only the first model is left.
        Assert.Equal({"30/60"}, pc.Load.Select(Function(x) x.Descrizione))
        ' Model 1 applied to 1000 on 10 March: 30% gives 300 due 30 days later, on 9 April. 60
        ' days gives 9 May, but the expected 700 falls on the last day of May.
        Assert.Equal({"2024-04-09 300", "2024-05-31 700"}, pc.GetScadenzeConfigura(1, New Date(2024, 3, 10), 1000).Select(Function(r) Testo(r.DataScadenza) & " " & Testo(r.Importo)))
    End Sub

    <Fact>
    Public Sub RateNuoveInMesiDiversiConIdDistintiNelMese()
        Dim cs = Avvia()
        Dim p As New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}
        Dim Rata = Function(Mese As Integer) New PagamentoClass With {.DataFattura = New Date(2024, 3, 10), .DocumentoID = 1, .DataScadenza = New Date(2024, Mese, 10), .Importo = 100}
        ' The first save fills April with IDs 1, 2 and 3.
        p.Save(New List(Of PagamentoClass) From {Rata(4), Rata(4), Rata(4)})
        ' Una rata di giugno tra due di aprile: ogni rata di aprile prende l'ID libero di aprile.
        p.Save(New List(Of PagamentoClass) From {Rata(4), Rata(6), Rata(4)})
        ' The two new April rates take IDs 4 and 5, and the June rate is numbered in its own
        ' month. Load covers only April, and the IDs are sorted because the load order is not
        ' asserted.
        Assert.Equal({1, 2, 3, 4, 5}, p.Load(4, 2024, 4, 2024, True).Select(Function(x) x.ID).OrderBy(Function(i) i))
    End Sub

End Class
