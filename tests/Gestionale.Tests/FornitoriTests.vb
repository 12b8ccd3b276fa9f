Imports System.IO
Imports System.Reflection
Imports Xunit
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid
Imports Gestionale.Tests.ModuliGuida

''' <summary>
''' Fornitori (013) e Scanner (019) come li apre il programma: anagrafica, fatture con rate,
''' allegati con scansione, opzioni e ricerca avanzata, con i dati riletti dopo un riavvio.
''' </summary>
Public Class FornitoriTests

    ''' <summary>
    ''' Instance members of any visibility, so the tests reach private fields, protected On...
    ''' methods and private members of the file dialog.
    ''' </summary>
    Private Const Tutti As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ' Campo privato, anche WithEvents (proprietà generata da VB).
    Private Shared Function C(Of T)(ByVal o As Object, ByVal Nome As String) As T
        Dim f As FieldInfo = o.GetType.GetField(Nome, Tutti)
        ' When neither a field nor a property has that name, GetProperty returns Nothing and the
        ' call throws NullReferenceException.
        Return CType(If(f IsNot Nothing, f.GetValue(o), o.GetType.GetProperty(Nome, Tutti).GetValue(o)), T)
    End Function

    ' Pulsante della barra, come il clic dell'utente.
    Private Shared Sub Premi(ByVal f As Form, ByVal Tag As String)
        Dim Barra As ToolBar = C(Of ToolBar)(f, "tlbStandard")
        ' Same as the click on the invoicing forms' toolbar: the first button with a matching Tag,
        ' raised through the protected OnButtonClick.
        GetType(ToolBar).GetMethod("OnButtonClick", Tutti).Invoke(Barra, {New ToolBarButtonClickEventArgs(Barra.Buttons.Cast(Of ToolBarButton).First(Function(x) CStr(x.Tag) = Tag))})
    End Sub

    Private Shared Sub Evento(ByVal o As Control, ByVal Metodo As String)
        ' Calls a protected Control handler such as OnGotFocus with empty arguments, raising the
        ' event as focus changes would.
        GetType(Control).GetMethod(Metodo, Tutti).Invoke(o, {EventArgs.Empty})
    End Sub

    ' Campi scritti come l'utente: entra, scrive, esce.
    Private Shared Sub Compila(ByVal f As Form, ByVal ParamArray NomiTesti() As String)
        ' Arguments come in name/text pairs; an odd count fails with IndexOutOfRangeException on
        ' the last name.
        For i As Integer = 0 To NomiTesti.Length - 1 Step 2
            Dim Campo As Control = C(Of Control)(f, NomiTesti(i))
            Evento(Campo, "OnGotFocus")
            Campo.Text = NomiTesti(i + 1)
            Evento(Campo, "OnLostFocus")
        Next
    End Sub

    Private Shared Sub Scrivi(ByVal g As MyDataGrid, ByVal Colonna As C1DataColumn, ByVal Riga As Integer, ByVal Testo As String)
        ' Selects the cell by the column's index, then edits it through the editing control.
        ' UpdateData commits the row, so the form's totals and lists see the value.
        g.CurrentCell = g.Rows(Riga).Cells(g.Columns.IndexOf(Colonna))
        g.BeginEdit(True) : g.EditingControl.Text = Testo : g.EndEdit()
        g.UpdateData()
    End Sub

    Private Shared Function Testo(ByVal v As Object) As String
        ' Dates as yyyy-MM-dd, everything else in invariant culture: 12.5 gives "12.5", and
        ' Nothing gives "".
        Return If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
    End Function

    ' Righe della griglia, colonne per DataField.
    Private Shared Function Righe(ByVal g As MyDataGrid, ByVal ParamArray Campi() As String) As String()
        ' For each row, each field is looked up by DataField and the cell values are joined with
        ' spaces; an unknown field makes First throw.
        Return Enumerable.Range(0, g.RowCount).Select(Function(r) String.Join(" ", Campi.Select(Function(n) Testo(g.Columns.Cast(Of C1DataColumn).First(Function(x) x.DataField = n).CellValue(r))))).ToArray
    End Function

    ' Il file scelto nella finestra di Mono per aprire o salvare un file.
    Private Shared Sub ScegliFile(ByVal Finestra As Form, ByVal Percorso As String)
        ' The window is the dialog's form; its owner field leads to the FileDialog, whose private
        ' file name box and open/save button are driven like a user would.
        Dim Dialogo As Object = Finestra.GetType.GetField("owner", Tutti).GetValue(Finestra)
        CType(GetType(FileDialog).GetField("fileNameComboBox", Tutti).GetValue(Dialogo), ComboBox).Text = Percorso
        CType(GetType(FileDialog).GetField("openSaveButton", Tutti).GetValue(Dialogo), Button).PerformClick()
    End Sub

    Private Shared Function Riavvia() As ConfigurazioniSoftware
        ' Waits just over a second, then starts the program again from its stored data.
        Threading.Thread.Sleep(1100)
        Return Avvio.Programma.Inizializza()
    End Function

    ' Anagrafica aperta come dal menu fornitori (Menu.vb btnOK).
    Private Shared Function ApriScheda(ByVal cs As ConfigurazioniSoftware) As Fornitori.Scheda
        ' Shown modeless with the flags the menu sets, so the test keeps control while the form
        ' stays open.
        Dim s As New Fornitori.Scheda With {.ConfigurazioniSoftware = cs, .RicercaDaMenu = True, .IsOpen = True}
        s.Show()
        Return s
    End Function

    ' Anagrafica dopo un riavvio: la ricerca (Ricerca.Fornitori) sceglie il primo fornitore.
    Private Shared Function RiapriScheda(ByVal cs As ConfigurazioniSoftware) As Fornitori.Scheda
        Dim s As Fornitori.Scheda = Nothing
        ' Opening the form after a restart brings up the supplier search, whose OK picks the first
        ' entry.
        ConFinestra(Of Ricerca.Fornitori)(Sub(r) C(Of Button)(r, "btnOK").PerformClick(), Sub() s = ApriScheda(cs))
        Return s
    End Function

    Private Shared Function NuovoFornitore(ByVal cs As ConfigurazioniSoftware, ByVal ParamArray NomiTesti() As String) As Fornitori.Scheda
        Dim s = ApriScheda(cs)
        Compila(s, NomiTesti)
        Premi(s, "SALVA")
        Return s
    End Function

    ' Fattura del 10/03/2024 di 1000 nel dialogo come lo apre la scheda (nuova fattura).
    Private Shared Function Dialogo(ByVal cs As ConfigurazioniSoftware, ByVal Ritenuta As Boolean, Optional ByVal Modello As Integer = 0) As Fornitori.Fatture
        ' Invoice of 10 March 2024 at 22% VAT. The withholding rate comes from the options only
        ' when Ritenuta is set, otherwise 0. Modello selects the payment model used to generate
        ' instalments.
        Dim f As New Fornitori.Fatture With {.ConfigurazioniSoftware = cs, .PagamentoConfiguraFornitore = Modello, .PagamentiFattura = New List(Of PagamentoFornitoreClass),
            .Fattura = New FatturaFornitoreClass With {.DataFattura = New Date(2024, 3, 10), .AliquotaIVA = 22, .AliquotaRitenuta = If(Ritenuta, cs.CurrentOptions.Fornitori_Ritenuta, 0)}}
        f.Show()
        Compila(f, "txtNumero", "A-17", "txtImportoFattura", "1000")
        Return f
    End Function

    <Fact>
    Public Sub MenuFornitoriDalMenuPrincipale()
        Dim cs = Avvia()
        Dim Menu = DirectCast(cs.frmAvvio, Avvio.MenuPrincipale)
        Menu.Show()
        Dim Aperte As New List(Of String)
        ' Forms already open, such as the main menu, are seeded here so that only new windows are
        ' recorded.
        Dim Viste As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        ' Il menu apre scheda e ricerca senza modale e aspetta che si chiudano.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                       ' Hidden forms are not added yet, so they are recorded once
                                       ' they become visible.
                                       If Not f.Visible OrElse Not Viste.Add(f) Then Continue For
                                       Aperte.Add(f.GetType.FullName)
                                       If TypeOf f Is Fornitori.Menu Then
                                           ' BeginInvoke runs the clicks after the Tick handler
                                           ' returns, on the UI thread. The first OK opens the
                                           ' form for the default option; the second opens the one
                                           ' for optFatture.
                                           f.BeginInvoke(Sub()
                                                             C(Of Button)(f, "btnOK").PerformClick()
                                                             C(Of RadioButton)(f, "optFatture").Checked = True
                                                             C(Of Button)(f, "btnOK").PerformClick()
                                                             f.Close()
                                                         End Sub)
                                       Else
                                           f.BeginInvoke(Sub() f.Close())
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' The Fornitori menu item is found by its text 1309 in the current language.
            Menu.mnuPrincipale.Items.Cast(Of ToolStripItem).First(Function(x) x.Text = cs.DescrizioniInLingua(1309)).PerformClick()
        End Using
        ' Exactly three forms, in order: the menu, the supplier form from the first OK and the
        ' advanced search from the second.
        Assert.Equal({"Fornitori.Menu", "Fornitori.Scheda", "Fornitori.FattureRicercaAvanzata"}, Aperte)
        Menu.Close()
    End Sub

    <Fact>
    Public Sub AnagraficaNuovaSalvataNavigataEliminataERiletta()
        Dim cs = Avvia()
        ' Installazione nuova: niente Fornitori.xml, la scheda crea il primo fornitore.
        Dim s = NuovoFornitore(cs, "txtRagioneSociale", "Idraulica Bianchi", "txtPartitaIva", "01234567890", "txtIndirizzo", "Via Roma 1", "txtCitta", "Milano", "cmbRiferimento", "Rossi")
        ' The withholding flag set after the first save is stored by the second save.
        C(Of CheckBox)(s, "chkRitenuta").Checked = True
        Premi(s, "SALVA")
        For Each Nome In {"Ferramenta Sud", "Da eliminare"}
            Premi(s, "NUOVO")
            Compila(s, "txtRagioneSociale", Nome)
            Premi(s, "SALVA")
        Next
        Premi(s, "PRIMO")
        Assert.Equal("Idraulica Bianchi", C(Of Control)(s, "txtRagioneSociale").Text)
        Premi(s, "SUCCESSIVO")
        Assert.Equal("Ferramenta Sud", C(Of Control)(s, "txtRagioneSociale").Text)
        Premi(s, "ULTIMO")
        ' The delete confirmation names the supplier shown after ULTIMO, and Yes removes it.
        Assert.Contains(cs.DescrizioniInLingua(1059) & " 'Da eliminare'?", Messaggi(DialogResult.Yes, Sub() Premi(s, "ELIMINA")).Single)
        s.Close()

        s = RiapriScheda(Riavvia())
        ' After a restart the search picks "Ferramenta Sud", first by name, which sorts before
        ' "Idraulica Bianchi".
        Assert.Equal("Ferramenta Sud", C(Of Control)(s, "txtRagioneSociale").Text)
        Premi(s, "PRIMO")
        Assert.Equal({"Idraulica Bianchi", "01234567890", "Via Roma 1", "Milano", "Rossi", "True"},
                     {"txtRagioneSociale", "txtPartitaIva", "txtIndirizzo", "txtCitta", "cmbRiferimento", "chkRitenuta"}.Select(Function(n) If(n = "chkRitenuta", C(Of CheckBox)(s, n).Checked.ToString, C(Of Control)(s, n).Text)))
        ' Load("RagioneSociale") returns the two remaining suppliers sorted by name.
        Assert.Equal({"Ferramenta Sud", "Idraulica Bianchi"}, New Configurazioni.Fornitori With {.ConfigurazioniSoftware = s.ConfigurazioniSoftware}.Load("RagioneSociale").Select(Function(x) x.RagioneSociale))
        ' Lasciata una modifica per la ricerca, annullarla chiude la scheda senza chiedere di nuovo.
        ConFinestra(Of Fornitori.Allegati)(Sub(a) C(Of Button)(a, "btnOK").PerformClick(), Sub() Premi(s, "ALLEGATI"))
        ' Single checks that only one window, the search, opened during TROVA.
        Assert.Single(ConFinestra(Of Ricerca.Fornitori)(Sub(r) C(Of Button)(r, "btnAnnulla").PerformClick(), Sub() Premi(s, "TROVA")))
        Assert.True(s.IsDisposed)
    End Sub

    <Fact>
    Public Sub DoppioneDiPartitaIvaODiRagioneSociale()
        Dim cs = Avvia()
        Dim s = NuovoFornitore(cs, "txtRagioneSociale", "Idraulica Bianchi", "txtPartitaIva", "01234567890")
        Premi(s, "NUOVO")
        Compila(s, "txtRagioneSociale", "Bianchi Srl", "txtPartitaIva", "01234567890")
        ' La partita IVA c'è già: No lascia il fornitore da salvare.
        Dim Testi = Messaggi(DialogResult.No, Sub() Premi(s, "SALVA"))
        ' The duplicate VAT number warning (150), the existing supplier's code and name, and the
        ' question (151).
        Assert.Equal(cs.DescrizioniInLingua(150) & Environment.NewLine & "1 - Idraulica Bianchi" & Environment.NewLine & cs.DescrizioniInLingua(151), Testi.Single)
        ' Answering No leaves the supplier unsaved, so it has no code.
        Assert.Equal("", C(Of Control)(s, "txtCodice").Text)
        ' Stessa ragione sociale, altra partita IVA: Sì salva comunque.
        Compila(s, "txtRagioneSociale", "Idraulica Bianchi", "txtPartitaIva", "11111111111")
        Testi = Messaggi(DialogResult.Yes, Sub() Premi(s, "SALVA"))
        ' Same company name with a different VAT number gives warning 152; Yes saves the supplier
        ' as code 2.
        Assert.StartsWith(cs.DescrizioniInLingua(152) & Environment.NewLine & "1 - Idraulica Bianchi", Testi.Single)
        Assert.Equal("2", C(Of Control)(s, "txtCodice").Text)
        s.Close()
        Assert.Equal(2, New Configurazioni.Fornitori With {.ConfigurazioniSoftware = cs}.Load().Count)
    End Sub

    <Fact>
    Public Sub TotaliConRitenuta()
        Dim cs = Avvia()
        cs.CurrentOptions.Fornitori_Ritenuta = 20
        Dim Totali As New List(Of String)
        ' Each case pairs withholding on/off with the sign option applied to the withholding.
        For Each Caso In {(True, "-"), (True, "+"), (False, "-")}
            cs.CurrentOptions.Fornitori_RitenutaFunzione = Caso.Item2
            Dim f = Dialogo(cs, Caso.Item1)
            ' The invoice object is kept before OK so its figures can be read after the dialog
            ' ends.
            Dim Fattura = f.Fattura
            C(Of Button)(f, "btnOK").PerformClick()
            Totali.Add(String.Join(" ", {Fattura.Imponibile, Fattura.ImportoIVA, Fattura.Ritenuta, Fattura.AliquotaRitenuta, Fattura.TotaleFattura}.Select(AddressOf Testo)))
        Next
        ' 1000 + 220 − 200 = 1020 with "-", 1000 + 220 + 200 = 1420 with "+", and 1000 + 220 =
        ' 1220 without withholding.
        Assert.Equal({"1000 220 200 20 1020", "1000 220 200 20 1420", "1000 220 0 0 1220"}, Totali)
    End Sub

    <Fact>
    Public Sub RateDaModello()
        Dim cs = Avvia()
        Dim Id = ModelloPagamento(cs)
        Dim Rate As New List(Of String)
        For Each NotaCredito In {False, True}
            Dim f = Dialogo(cs, False, Id)
            C(Of CheckBox)(f, "chkIsNotaCredito").Checked = NotaCredito
            ' Generated twice: the second run marks the first run's instalments with Elimina, and
            ' those are filtered out below.
            C(Of Button)(f, "btnPagamentiGenera").PerformClick()
            ' Rigenerate: le precedenti tornano da eliminare.
            C(Of Button)(f, "btnPagamentiGenera").PerformClick()
            Dim Fattura = f.Fattura
            C(Of Button)(f, "btnOK").PerformClick()
            Rate.Add(String.Join(" ", f.PagamentiFattura.Where(Function(p) Not p.Elimina).Select(Function(p) Testo(p.DataScadenza) & "=" & Testo(p.Importo))) & " " & String.Join(",", Fattura.PagamentiRiferimenti))
        Next
        ' The two instalments sum to 1220 = 1000 + 22% VAT; a credit note gives the same amounts
        ' negated. PagamentiRiferimenti lists the year and month of each due date.
        Assert.Equal({"2024-04-09=366 2024-06-10=854 2024-4,2024-6", "2024-04-09=-366 2024-06-10=-854 2024-4,2024-6"}, Rate)
    End Sub

    <Fact>
    Public Sub FatturaConMaterialiERateSalvataRilettaEInPagamenti()
        Dim cs = Avvia()
        cs.CurrentOptions.Fornitori_Ritenuta = 20
        cs.CurrentOptions.AliquotaIVA = 22
        Dim Materiali As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Materiali.LoadTable()
        ' Material 1, "Tubo rame", at 12.5.
        Materiali.dtArchivio.Rows.Add(1, "Tubo rame", 12.5, 1, "")
        Materiali.SaveTable()
        Dim s = NuovoFornitore(cs, "txtRagioneSociale", "Idraulica Bianchi")
        C(Of CheckBox)(s, "chkRitenuta").Checked = True
        ' Il modello di pagamento si crea dalla scheda (Pagamenti.Configura) e si sceglie subito.
        ConFinestra(Of Pagamenti.Configura)(Sub(p)
                                                Dim g = C(Of MyDataGrid)(p, "gridPagamenti")
                                                C(Of Control)(p, "txtDescrizione").Text = "A 30 giorni"
                                                Scrivi(g, C(Of C1DataColumn)(p, "gridPagamenti_colPercentuale"), 0, "100")
                                                Scrivi(g, C(Of C1DataColumn)(p, "gridPagamenti_colGiorni"), 0, "30")
                                                ' The due-date type is chosen by its text 947 in the
                                                ' current language.
                                                Scrivi(g, C(Of C1DataColumn)(p, "gridPagamenti_colTipoScadenza"), 0, cs.DescrizioniInLingua(947))
                                                Toolbar(p, "SALVA")
                                                p.Close()
                                            End Sub, Sub() C(Of Button)(s, "btnPagamentoConfigura").PerformClick())
        ' Selects model 1, the one just created.
        C(Of ComboBox)(s, "cmbPagamentoConfigura").SelectedValue = 1
        ' The supplier is saved before the invoice is added.
        Premi(s, "SALVA")
        ConFinestra(Of Fornitori.Fatture)(Sub(f)
                                              Compila(f, "txtNumero", "A-17", "txtImportoFattura", "1000")
                                              C(Of MyDateBox)(f, "txtData").Value = New Date(2024, 3, 10)
                                              Dim g = C(Of MyDataGrid)(f, "gridMateriali")
                                              Scrivi(g, C(Of C1DataColumn)(f, "gridMateriali_colDescrizione"), 0, "Tubo rame")
                                              Scrivi(g, C(Of C1DataColumn)(f, "gridMateriali_colQuantita"), 0, "4")
                                              C(Of Button)(f, "btnPagamentiGenera").PerformClick()
                                              C(Of Button)(f, "btnOK").PerformClick()
                                          End Sub, Sub() C(Of Button)(s, "btnFatturaNew").PerformClick())
        ' Imponibile 1000 + 4 × 12.5 = 1050 and VAT 231; 1071 = 1050 + 231 − 210, the 20%
        ' withholding subtracted.
        Assert.Equal({"A-17 1050 231 1071"}, Righe(C(Of MyDataGrid)(s, "gridFatture"), "Numero", "Imponibile", "Iva", "Importo"))
        ' This save stores the invoice with the supplier.
        Premi(s, "SALVA")
        s.Close()

        cs = Riavvia()
        Dim Pag As New Pagamenti.GestioneFornitori With {.ConfigurazioniSoftware = cs}
        Pag.Show()
        C(Of ComboBox)(Pag, "panelLimiti_cmbMeseDal").SelectedValue = 1
        C(Of Control)(Pag, "panelLimiti_txtAnnoDa").Text = "2024"
        C(Of ComboBox)(Pag, "panelLimiti_cmbMeseAl").SelectedValue = 12
        C(Of Control)(Pag, "panelLimiti_txtAnnoA").Text = "2024"
        C(Of Button)(Pag, "btnVisualizza").PerformClick()
        ' One instalment at 100% of 1071, due 10 March + 30 days = 9 April.
        Assert.Equal({"A-17 Idraulica Bianchi 2024-04-09 1071"}, Righe(C(Of MyDataGrid)(Pag, "gridPagamenti"), "NumeroFattura", "Fornitore", "Data", "Importo"))
        Pag.Close()
        ' Riaperta dalla scheda: materiali e rate (ritrovate da PagamentiRiferimenti).
        s = RiapriScheda(cs)
        Dim Letti As New List(Of String)
        ConFinestra(Of Fornitori.Fatture)(Sub(f)
                                              Letti.AddRange(Righe(C(Of MyDataGrid)(f, "gridMateriali"), "Descrizione", "Quantita", "ImportoTotale"))
                                              ' Rows that render blank are dropped.
                                              Letti.AddRange(Righe(C(Of MyDataGrid)(f, "gridPagamenti"), "Data", "Importo").Where(Function(r) r.Trim.Length > 0))
                                              f.Close()
                                          End Sub, Sub() ClicCella(C(Of MyDataGrid)(s, "gridFatture"), C(Of C1DataColumn)(s, "gridFatture_colOpenRow"), 0))
        Assert.Equal({"Tubo rame 4 50", "2024-04-09 1071"}, Letti)
        ' Eliminato il fornitore, uno nuovo scritto nella scheda vuota (di nuovo codice 1) non ne prende le fatture.
        Messaggi(DialogResult.Yes, Sub() Premi(s, "ELIMINA"))
        Compila(s, "txtRagioneSociale", "Ferramenta Sud")
        Premi(s, "SALVA")
        s.Close()
        ' Code 1 returns no invoices: the deleted supplier's invoices do not pass to the new one.
        Assert.Empty(New FattureFornitori With {.ConfigurazioniSoftware = cs}.GetFattureForFornitore(1))
    End Sub

    <Fact>
    Public Sub RateNonRipetuteAlSecondoSalva()
        Dim cs = Avvia()
        Dim Id = ModelloPagamento(cs)
        Dim s = ApriScheda(cs)
        Compila(s, "txtRagioneSociale", "Idraulica Bianchi")
        Dim NuovaFattura = Sub()
                               C(Of ComboBox)(s, "cmbPagamentoConfigura").SelectedValue = Id
                               ConFinestra(Of Fornitori.Fatture)(Sub(f)
                                                                     Compila(f, "txtNumero", "A-17", "txtImportoFattura", "1000")
                                                                     C(Of Button)(f, "btnPagamentiGenera").PerformClick()
                                                                     C(Of Button)(f, "btnOK").PerformClick()
                                                                 End Sub, Sub() C(Of Button)(s, "btnFatturaNew").PerformClick())
                           End Sub
        NuovaFattura()
        ' Abbandonato il fornitore nuovo, la sua fattura e le sue rate non passano a quello scritto dopo.
        Premi(s, "ABBANDONA")
        Compila(s, "txtRagioneSociale", "Idraulica Bianchi")
        NuovaFattura()
        Premi(s, "SALVA")
        ' A second save must not write the instalments again.
        Premi(s, "SALVA")
        s.Close()
        Dim Rate = Directory.GetFiles(Path.Combine(cs.MainDirectory, "Dati"), "GestionePagamenti_Fornitori *.xml", SearchOption.AllDirectories)
        ' Two rows in total, the two instalments of the single kept invoice; the abandoned one and
        ' the repeated save add none.
        Assert.Equal(2, Rate.Sum(Function(x) XElement.Load(x).Elements("Table1").Count))
    End Sub

    <Fact>
    Public Sub AllegatiSfogliatiApertiScansionatiEliminati()
        Dim cs = Avvia()
        Dim s = NuovoFornitore(cs, "txtRagioneSociale", "Idraulica Bianchi")
        Dim Documento = Path.Combine(cs.MainDirectory, "contratto.pdf")
        File.WriteAllText(Documento, "%PDF-1.4")
        Dim Pagina = Path.Combine(cs.MainDirectory, "pagina.png")
        Using b As New Bitmap(210, 297)
            b.Save(Pagina, Imaging.ImageFormat.Png)
        End Using
        ' The scanner device is given this page image as its result.
        ScannerDevice.Dispositivo.Pagina = Pagina
        ' L'apertura passa a xdg-open: qui uno che annota il file e la cartella.
        Dim Bin = Directory.CreateDirectory(Path.Combine(cs.MainDirectory, "bin")).FullName
        ' A script named xdg-open, placed first in PATH, writes its argument and its working
        ' directory to aperto.txt.
        File.WriteAllText(Path.Combine(Bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1 $PWD"" > " & Path.Combine(cs.MainDirectory, "aperto.txt") & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(Bin, "xdg-open")).WaitForExit()
        Dim PathOriginale = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", Bin & ":" & PathOriginale)
        Try
            ConFinestra(Of Form)(Sub(f)
                                     If TypeOf f Is Fornitori.Allegati Then
                                         Dim g = C(Of MyDataGrid)(f, "gridAllegati")
                                         Dim Col = Function(n As String) C(Of C1DataColumn)(f, "gridAllegati_col" & n)
                                         Scrivi(g, Col("Descrizione"), 0, "Contratto")
                                         ClicCella(g, Col("FileSearch"), 0)
                                         ClicCella(g, Col("FileOpen"), 0)
                                         Scrivi(g, Col("Descrizione"), 1, "Bolla")
                                         ClicCella(g, Col("FileScan"), 1)
                                         Scrivi(g, Col("Descrizione"), 2, "Da togliere")
                                         ' Row 2 is deleted, and its confirmation is answered Yes
                                         ' below.
                                         ClicCella(g, Col("DeleteRow"), 2)
                                         C(Of Button)(f, "btnOK").PerformClick()
                                     ElseIf TypeOf f Is Scanner.Scan Then
                                         C(Of Button)(f, "btnScan").PerformClick()
                                         C(Of Button)(f, "btnOK").PerformClick()
                                     ElseIf f.GetType.Name = "MessageBoxForm" Then
                                         f.DialogResult = DialogResult.Yes
                                     Else
                                         ScegliFile(f, Documento)
                                     End If
                                 End Sub, Sub() Premi(s, "ALLEGATI"))
        Finally
            ' PATH is restored even if a window handler throws.
            Environment.SetEnvironmentVariable("PATH", PathOriginale)
        End Try
        Premi(s, "SALVA")
        ' Un nuovo fornitore non prende gli allegati di quello mostrato.
        Premi(s, "NUOVO")
        Compila(s, "txtRagioneSociale", "Ferramenta Sud")
        Premi(s, "SALVA")
        s.Close()
        Dim Files = Path.Combine(cs.MainDirectory, "Dati", "Files")
        ' The chosen file is copied into Dati/Files.
        Assert.Equal("%PDF-1.4", File.ReadAllText(Path.Combine(Files, "contratto.pdf")))
        ' The opener received the bare file name and ran in the Files folder.
        Assert.Equal("contratto.pdf " & Files, File.ReadAllText(Path.Combine(cs.MainDirectory, "aperto.txt")).Trim)
        Dim Jpeg = File.ReadAllBytes(Path.Combine(Files, "Idraulica Bianchi - Bolla.jpg"))
        ' A JPEG starts with the bytes FF D8: the scanned page is stored as a JPEG named after the
        ' supplier and the description.
        Assert.Equal({&HFF, &HD8}, Jpeg.Take(2).Select(Function(x) CInt(x)))
        Dim Archivio As New Configurazioni.Fornitori With {.ConfigurazioniSoftware = Riavvia()}
        Assert.Equal({"Contratto=contratto.pdf", "Bolla=Idraulica Bianchi - Bolla.jpg"}, Archivio.LoadAllegati(1).Select(Function(a) a.Descrizione & "=" & a.FileName))
        ' Supplier 2, created after NUOVO, has no attachments.
        Assert.Empty(Archivio.LoadAllegati(2))
    End Sub

    <Fact>
    Public Sub OpzioniRitenutaSalvate()
        Dim cs = Avvia()
        Dim s = ApriScheda(cs)
        ConFinestra(Of Fornitori.Opzioni)(Sub(o)
                                              C(Of Control)(o, "txtRitenuta").Text = "4"
                                              ' The function option is chosen by its text 750, and
                                              ' it is stored as "+", as checked after the restart.
                                              C(Of ComboBox)(o, "cmbRitenuta").Text = cs.DescrizioniInLingua(750)
                                              C(Of Button)(o, "btnOK").PerformClick()
                                          End Sub, Sub() Premi(s, "OPZIONI"))
        ' The supplier form's label shows the new rate at once.
        Assert.EndsWith("(4%)", C(Of Control)(s, "lblRitenuta").Text)
        s.Close()
        Dim Opzioni As New Configurazioni.Opzioni With {.ConfigurazioniSoftware = Riavvia()}
        Opzioni.Load()
        Assert.Equal({"4", "+"}, {Testo(Opzioni.Fornitori_Ritenuta), Opzioni.Fornitori_RitenutaFunzione})
    End Sub

    ' Ricerca avanzata aperta come dal menu fornitori, su marzo-dicembre 2024, con una fattura.
    Private Shared Function ApriRicerca(ByVal cs As ConfigurazioniSoftware) As Fornitori.FattureRicercaAvanzata
        NuovoFornitore(cs, "txtRagioneSociale", "Idraulica Bianchi").Close()
        ' The invoice is written straight to the archive for supplier 1: 100 + 22 = 122.
        Call New FattureFornitori With {.ConfigurazioniSoftware = cs}.Save(New List(Of FatturaFornitoreClass) From {New FatturaFornitoreClass With {.IDFornitore = 1, .ID = 1, .DataFattura = New Date(2024, 3, 10), .NumeroFattura = "A-17", .ImportoFattura = 100, .Imponibile = 100, .AliquotaIVA = 22, .ImportoIVA = 22, .TotaleFattura = 122}})
        Dim r As New Fornitori.FattureRicercaAvanzata With {.ConfigurazioniSoftware = cs, .IsOpen = True}
        r.Show()
        ' The search covers March to December 2024, which includes the invoice of 10 March.
        C(Of ComboBox)(r, "panelLimiti_cmbMeseDal").SelectedValue = 3
        C(Of ComboBox)(r, "panelLimiti_cmbAnnoDa").Text = "2024"
        C(Of ComboBox)(r, "panelLimiti_cmbMeseAl").SelectedValue = 12
        C(Of ComboBox)(r, "panelLimiti_cmbAnnoA").Text = "2024"
        C(Of Button)(r, "btnVisualizza").PerformClick()
        Return r
    End Function

    <Fact>
    Public Sub RicercaAvanzataApreEModificaLaFattura()
        Dim cs = Avvia()
        Dim r = ApriRicerca(cs)
        Dim g = C(Of MyDataGrid)(r, "gridFatture")
        ' The grid row is found by invoice number rather than by position.
        Dim Riga = Enumerable.Range(0, g.RowCount).First(Function(i) Testo(C(Of C1DataColumn)(r, "gridFatture_colNumero").CellValue(i)) = "A-17")
        ' Le modifiche fatte nella fattura aperta da qui restano (numero e una rata).
        ConFinestra(Of Fornitori.Fatture)(Sub(f)
                                              Compila(f, "txtNumero", "A-17/bis")
                                              Scrivi(C(Of MyDataGrid)(f, "gridPagamenti"), C(Of C1DataColumn)(f, "gridPagamenti_colData"), 0, New Date(2024, 4, 30).ToShortDateString)
                                              Scrivi(C(Of MyDataGrid)(f, "gridPagamenti"), C(Of C1DataColumn)(f, "gridPagamenti_colImporto"), 0, "122")
                                              C(Of Button)(f, "btnOK").PerformClick()
                                          End Sub, Sub() ClicCella(g, C(Of C1DataColumn)(r, "gridFatture_colOpen"), Riga))
        ' The grid is refreshed with the edited number and the instalment total.
        Assert.Contains("A-17/bis Idraulica Bianchi 122", Righe(g, "NumeroFattura", "Fornitore", "TotaleFattura"))
        r.Close()

        cs = Riavvia()
        Dim Fattura = New FattureFornitori With {.ConfigurazioniSoftware = cs}.GetFatturaByID(1, 1)
        ' PagamentiRiferimenti now points to April 2024, the month of the edited due date.
        Assert.Equal("A-17/bis 2024-4", Fattura.NumeroFattura & " " & String.Join(",", Fattura.PagamentiRiferimenti))
        Assert.Equal({"2024-04-30 122"}, New PagamentiFornitori With {.ConfigurazioniSoftware = cs}.LoadForFattura(1, 1, Fattura.PagamentiRiferimenti).Select(Function(p) Testo(p.DataScadenza) & " " & Testo(p.Importo)))
    End Sub

    <Fact>
    Public Sub RicercaAvanzataEsportaInExcel()
        Dim cs = Avvia()
        Dim r = ApriRicerca(cs)
        ' EXCEL: il file scelto nella finestra di salvataggio.
        Dim Xlsx = Path.Combine(cs.MainDirectory, "fatture.xlsx")
        ' Any window that opens during EXCEL is treated as the save dialog and given the .xlsx
        ' path.
        ConFinestra(Of Form)(Sub(f) ScegliFile(f, Xlsx), Sub() Premi(r, "EXCEL"))
        ' Workbook designer windows left open by the export are closed.
        Application.OpenForms.OfType(Of SpreadsheetGear.Windows.Forms.WorkbookDesigner).ToList.ForEach(Sub(w) w.Close())
        r.Close()
        Using Wb As New ClosedXML.Excel.XLWorkbook(Xlsx)
            ' The file is read back with ClosedXML; the first sheet must contain the invoice
            ' number.
            Assert.Contains("A-17", Wb.Worksheet(1).CellsUsed().Select(Function(x) x.GetString()))
        End Using
    End Sub

End Class
