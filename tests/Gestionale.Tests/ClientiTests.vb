Imports System.IO
Imports System.Reflection
Imports Xunit
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid

''' <summary>
''' Clienti: la scheda come la aprono il menu e la fatturazione, guidata dai suoi
''' controlli e dialoghi; quanto scrive in Dati\ è riletto dopo un riavvio.
''' </summary>
Public Class ClientiTests

    ''' <summary>
    ''' Tutti binds both public and non-public instance members. This lets the helpers reach the
    ''' form's private controls and the controls' protected On* methods.
    ''' </summary>
    Private Const Tutti As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>
    ''' C reads a member by name, a field if there is one and otherwise a property. With neither,
    ''' GetProperty returns Nothing and the GetValue call throws. The value is then converted to T
    ''' with CType.
    ''' </summary>
    Private Shared Function C(Of T)(ByVal o As Object, ByVal Nome As String) As T
        Dim f As FieldInfo = o.GetType.GetField(Nome, Tutti)
        Return CType(If(f IsNot Nothing, f.GetValue(o), o.GetType.GetProperty(Nome, Tutti).GetValue(o)), T)
    End Function

    Private Shared Function Testo(ByVal o As Object, ByVal Nome As String) As String
        Return C(Of Control)(o, Nome).Text
    End Function

    ''' <summary>
    ''' NomiTesti holds name/text pairs: ("a", "1", "b", "2") sets a to "1" and then b to "2". An
    ''' odd count makes the last NomiTesti(i + 1) read past the end and throw.
    ''' </summary>
    Private Shared Sub Scrivi(ByVal o As Object, ByVal ParamArray NomiTesti() As String)
        For i As Integer = 0 To NomiTesti.Length - 1 Step 2
            C(Of Control)(o, NomiTesti(i)).Text = NomiTesti(i + 1)
        Next
    End Sub

    ''' <summary>
    ''' Toolbar calls the form's FunzioniToolbar with the tag directly and skips the toolbar click
    ''' event. Premi below goes through the click handler instead.
    ''' </summary>
    Private Shared Sub Toolbar(ByVal f As Object, ByVal Tag As String)
        Invoca(f, "FunzioniToolbar", Tag)
    End Sub

    ''' <summary>
    ''' The lookup is by name only, so an overloaded method name would make GetMethod throw an
    ''' ambiguity exception.
    ''' </summary>
    Private Shared Sub Invoca(ByVal o As Object, ByVal Metodo As String, ByVal ParamArray Argomenti() As Object)
        o.GetType.GetMethod(Metodo, Tutti).Invoke(o, Argomenti)
    End Sub

    ' Pulsante della barra come il clic dell'utente (tlbStandard_ButtonClick).
    Private Shared Sub Premi(ByVal f As Object, ByVal Tag As String)
        Dim Barra As ToolBar = C(Of ToolBar)(f, "tlbStandard")
        ' Raises the toolbar's protected OnButtonClick for the first button whose Tag equals the
        ' given text. If no button matches, First throws.
        GetType(ToolBar).GetMethod("OnButtonClick", Tutti).Invoke(Barra, {New ToolBarButtonClickEventArgs(Barra.Buttons.Cast(Of ToolBarButton).First(Function(b) CStr(b.Tag) = Tag))})
    End Sub

    Private Shared Sub Clic(ByVal f As Object, ByVal Nome As String)
        ' Control.OnClick raises Click for any kind of control, not only for those that offer
        ' PerformClick.
        GetType(Control).GetMethod("OnClick", Tutti).Invoke(C(Of Control)(f, Nome), {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Recurses depth-first, listing each child's descendants before the parent itself, so the root
    ''' comes last.
    ''' </summary>
    Private Shared Function Controlli(ByVal Padre As Control) As IEnumerable(Of Control)
        Return Padre.Controls.Cast(Of Control).SelectMany(Function(x) Controlli(x)).Concat({Padre})
    End Function

    Private Shared Sub Pulsante(ByVal Padre As Control, ByVal Scritta As String)
        ' Matches the button's visible caption, so the lookup depends on the caption text the form
        ' sets.
        Controlli(Padre).OfType(Of Button).First(Function(b) b.Text = Scritta).PerformClick()
    End Sub

    ''' <summary>
    ''' Cella selects the cell by the column's index. With no value it raises the grid's CellClick,
    ''' as a user click would. With a value it edits through the editing control and commits with
    ''' EndEdit.
    ''' </summary>
    Private Shared Sub Cella(ByVal g As MyDataGrid, ByVal Colonna As C1DataColumn, ByVal Riga As Integer, Optional ByVal Valore As String = Nothing)
        Dim i As Integer = g.Columns.IndexOf(Colonna)
        g.CurrentCell = g.Rows(Riga).Cells(i)
        If Valore Is Nothing Then
            GetType(DataGridView).GetMethod("OnCellClick", Tutti).Invoke(g, {New DataGridViewCellEventArgs(i, Riga)})
        Else
            g.BeginEdit(True) : g.EditingControl.Text = Valore : g.EndEdit()
        End If
    End Sub

    ''' <summary>
    ''' Come ConRisposta; le finestre modali per cui Pilota ritorna True le guida il test (con
    ''' BeginInvoke, dentro il loro ciclo modale).
    ''' </summary>
    Private Shared Function Guida(ByVal Pilota As Func(Of Form, Boolean), ByVal Azione As Action, Optional ByVal Risposta As DialogResult = DialogResult.Cancel) As List(Of String)
        ' ConFinestre hands each form to Pilota. Errors caught in Esegui collect in Errori, and
        ' the first is rethrown here as the inner exception after the list is cleared, so a later
        ' call starts empty.
        Dim Testi As List(Of String) = ConFinestre(Azione, Pilota, False, Risposta)
        If Errori.Count > 0 Then
            Dim Primo = Errori(0)
            Errori.Clear()
            Throw New Exception("Finestra guidata", Primo)
        End If
        Return Testi
    End Function

    ''' <summary>
    ''' Shared by every test in the class. Guida clears it each time it reports an error.
    ''' </summary>
    Private Shared ReadOnly Errori As New List(Of Exception)

    ' Guida la finestra dentro il suo ciclo modale; un errore la chiude e fa fallire Guida.
    Private Shared Sub Esegui(ByVal f As Form, ByVal Azione As Action)
        ' BeginInvoke queues the action, so it runs once the dialog's modal loop is pumping
        ' messages rather than before the dialog exists. On failure the form is closed so that its
        ' modal loop ends instead of waiting forever.
        f.BeginInvoke(Sub()
                          Try
                              Azione()
                          Catch ex As Exception
                              Errori.Add(ex)
                              f.Close()
                          End Try
                      End Sub)
    End Sub

    ''' <summary>
    ''' The Pilota built here takes only forms of type T and returns False for all others, leaving
    ''' them to ConFinestre.
    ''' </summary>
    Private Shared Function Dialogo(Of T As Form)(ByVal Azione As Action(Of T)) As Func(Of Form, Boolean)
        Return Function(f)
                   If Not TypeOf f Is T Then Return False
                   Esegui(f, Sub() Azione(DirectCast(f, T)))
                   Return True
               End Function
    End Function

    Private Shared Function Apri(ByVal cs As ConfigurazioniSoftware, Optional ByVal Codice As Integer = 0) As Clienti.Gestione
        ' Both the payments and the employees views are switched on. Codice picks the customer
        ' shown, and the tests pass 1 after a restart to reopen the first saved customer.
        Dim g As New Clienti.Gestione With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True, .VisualizzaDipendenti = True, .CodiceClienteSelezionato = Codice}
        g.Show()
        Return g
    End Function

    Private Shared Function Nuovo(ByVal cs As ConfigurazioniSoftware, ByVal Nome As String) As Clienti.Gestione
        Dim g As Clienti.Gestione = Apri(cs)
        Scrivi(g, "txtRagioneSociale", Nome)
        Toolbar(g, "SALVA")
        Return g
    End Function

    Private Shared Function Riavvia() As ConfigurazioniSoftware
        ' Waits just over a second and then builds a fresh configuration with Inizializza, so what
        ' follows reads only what earlier steps wrote to disk.
        Threading.Thread.Sleep(1100)
        Return Avvio.Programma.Inizializza()
    End Function

    Private Shared Function Archivio(ByVal cs As ConfigurazioniSoftware) As Configurazioni.Clienti
        Return New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}
    End Function

    Private Shared Sub Fatturazione(ByVal g As Clienti.Gestione)
        ' Selects the billing tab, where the month and visit grids the tests click are placed.
        Dim Tab As TabControl = C(Of TabControl)(g, "tabScheda")
        Tab.SelectedTab = C(Of TabPage)(g, "TabItemFatturazione")
    End Sub

    <Fact>
    Public Sub MenuApreSchedaNuovaPoiRicercaEAnnullaChiude()
        Dim cs = Avvia()
        Dim Menu = DirectCast(cs.frmAvvio, Avvio.MenuPrincipale)
        Menu.Show()
        ' The menu entry is found by its caption.
        Dim Voce = Menu.mnuPrincipale.Items.Cast(Of ToolStripItem).First(Function(v) v.Text = "Clienti")
        Dim Viste As New List(Of String)
        ' Archivio vuoto: la scheda parte su un cliente nuovo (nessuna ricerca).
        Guida(Dialogo(Of Clienti.Gestione)(Sub(g)
                                                Viste.Add(g.Text.Split(" "c)(0) & " " & C(Of Control)(g, "txtCodice").Enabled)
                                                Scrivi(g, "txtRagioneSociale", "Rossi Impianti Srl")
                                                Toolbar(g, "SALVA")
                                                g.Close()
                                            End Sub), Sub() Voce.PerformClick())
        ' Poi la ricerca clienti (Ricerca.Clienti) viene prima: OK apre il cliente scelto, Annulla chiude.
        For Each Scritta In {"OK", "Annulla"}
            Guida(Function(f)
                      If TypeOf f Is Ricerca.Clienti Then
                          Viste.Add("Ricerca")
                          Esegui(f, Sub() Pulsante(f, Scritta))
                      ElseIf TypeOf f Is Clienti.Gestione AndAlso f.IsDisposed Then
                          Viste.Add("chiusa")
                      ElseIf TypeOf f Is Clienti.Gestione Then
                          Viste.Add(Testo(f, "txtRagioneSociale"))
                          Esegui(f, Sub() f.Close())
                      Else
                          Return False
                      End If
                      Return True
                  End Function, Sub() Voce.PerformClick())
        Next
        ' Four entries: the direct open, then the search and the customer for OK, then only the
        ' search for Annulla.
        Assert.Equal({"Gestione True", "Ricerca", "Rossi Impianti Srl", "Ricerca"}, Viste)
        Menu.Close()
    End Sub

    <Fact>
    Public Sub SchedaNuovoSalvaControlliNavigaAbbandonaEliminaERiavvio()
        Dim cs = Avvia()
        Dim g = Apri(cs)
        Scrivi(g, "txtRagioneSociale", "Rossi Impianti Srl", "txtPartitaIva", "01234567890", "txtIndirizzo", "Via Roma 1", "txtCitta", "Torino", "txtMail", "info@rossi.it")
        Toolbar(g, "SALVA")
        ' Codes are assigned in sequence from 1, so the second save gets 2.
        Assert.Equal("1", Testo(g, "txtCodice"))
        Toolbar(g, "NUOVO")
        Scrivi(g, "txtRagioneSociale", "Bianchi Mario", "txtCodiceFiscale", "BNCMRA70A01L219X")
        C(Of RadioButton)(g, "optAnagraficaSoggettoPersonaFisica").Checked = True
        Toolbar(g, "SALVA")
        Assert.Equal("2", Testo(g, "txtCodice"))

        ' Gli errori che la scheda controlla: partita IVA già usata (No annulla), codice già usato.
        Toolbar(g, "NUOVO")
        Scrivi(g, "txtRagioneSociale", "Verdi Spa", "txtPartitaIva", "01234567890")
        ' Reusing a VAT number raises description 150, and No cancels the save. Clearing the VAT
        ' number and forcing code 1 then raises description 259. The archive still holds two
        ' customers.
        Assert.Contains(cs.DescrizioniInLingua(150), ConRisposta(DialogResult.No, Sub() Toolbar(g, "SALVA")).Single)
        Scrivi(g, "txtPartitaIva", "", "txtCodice", "1")
        Assert.Contains(cs.DescrizioniInLingua(259), ConRisposta(DialogResult.OK, Sub() Toolbar(g, "SALVA")).Single)
        Assert.Equal(2, Archivio(cs).Load(ShowIfNotAttivo:=True).Count)

        ' Navigazione nella stessa sessione del primo salvataggio.
        Dim Nomi As New List(Of String)
        ' Over two records, first, next, previous and last give alternating names.
        For Each Comando In {"PRIMO", "SUCCESSIVO", "PRECEDENTE", "ULTIMO"}
            Toolbar(g, Comando)
            Nomi.Add(Testo(g, "txtRagioneSociale"))
        Next
        Assert.Equal({"Rossi Impianti Srl", "Bianchi Mario", "Rossi Impianti Srl", "Bianchi Mario"}, Nomi)
        ' ULTIMO left the second record showing, and its natural-person choice must have been
        ' stored and reloaded.
        Assert.True(C(Of RadioButton)(g, "optAnagraficaSoggettoPersonaFisica").Checked)
        Scrivi(g, "txtCitta", "Milano")
        Toolbar(g, "ABBANDONA")
        ' ABBANDONA drops the unsaved city change and shows the stored empty value again.
        Assert.Equal("", Testo(g, "txtCitta"))
        ' Yes confirms deleting the record shown, the second one, after which the form shows the
        ' first.
        ConRisposta(DialogResult.Yes, Sub() Toolbar(g, "ELIMINA"))
        Assert.Equal("Rossi Impianti Srl", Testo(g, "txtRagioneSociale"))
        g.Close()

        Dim cs2 = Riavvia()
        ' After the restart only the first customer remains, and every field typed for it reads
        ' back unchanged.
        Assert.Equal({"Rossi Impianti Srl"}, Archivio(cs2).Load(ShowIfNotAttivo:=True).Select(Function(x) x.RagioneSociale))
        Dim g2 = Apri(cs2, 1)
        Assert.Equal({"Rossi Impianti Srl", "01234567890", "Via Roma 1", "Torino", "info@rossi.it"},
                     {"txtRagioneSociale", "txtPartitaIva", "txtIndirizzo", "txtCitta", "txtMail"}.Select(Function(n) Testo(g2, n)))
        g2.Close()
    End Sub

    <Fact>
    Public Sub AmministratoreDaRicercaEPagamentoCreatoInConfigura()
        Dim cs = Avvia()
        Dim Amministratori As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        Amministratori.LoadTable()
        ' The administrator row is written straight into the table, giving ID 1 for the search to
        ' find.
        Amministratori.dtArchivio.Rows.Add(1, "Studio Neri")
        Amministratori.SaveTable()
        Dim g = Apri(cs)
        Scrivi(g, "txtRagioneSociale", "Condominio Aurora")
        ' btnRiferimento opens the administrator search. OK picks the only row, which fills both
        ' the ID and the description fields.
        Guida(Dialogo(Of Ricerca.Amministratori)(Sub(f) Pulsante(f, "OK")), Sub() Clic(g, "btnRiferimento"))
        Assert.Equal("1", Testo(g, "txtRiferimentoID"))
        Assert.Contains("Studio Neri", Testo(g, "txtRiferimento"))
        ' Il modello salvato in Pagamenti.Configura si sceglie subito nella scheda.
        Guida(Dialogo(Of Pagamenti.Configura)(Sub(f)
                                                   Dim t As New PagamentoConfiguraClass With {.Descrizione = "Rimessa 30 gg", .PagamentoTipo = "MP05"}
                                                   t.Dettaglio.Add(New PagamentoConfiguraDettaglioClass With {.Percentuale = 100, .Giorni = 30})
                                                   f.GestionePagamentiConfigura.Save(t)
                                                   f.Close()
                                               End Sub), Sub() Clic(g, "btnPagamentoConfigura"))
        Dim Pagamento = C(Of ComboBox)(g, "cmbPagamentoConfigura")
        Pagamento.Text = "Rimessa 30 gg"
        Toolbar(g, "SALVA")
        g.Close()
        Dim Cliente = Archivio(Riavvia()).GetCliente_ByCodice(1)
        ' Both the administrator and the payment setting point to ID 1, the first of each created.
        Assert.Equal({1, 1}, {Cliente.AmministratoreID, Cliente.PagamentoConfigurazione})
    End Sub

    <Fact>
    Public Sub TipoImportoEMesiDiFatturazioneSalvatiERiletti()
        Dim cs = Avvia()
        Dim g = Apri(cs)
        ' Combo index i goes with Caselle(i): 0 fixed amount, 1 per visit, 2 hourly. The amounts
        ' typed are 10, 20 and 30.
        Dim Caselle = {"txtImportoFisso", "txtImportoVisita", "txtImportoOrario"}
        For i As Integer = 0 To 2
            Toolbar(g, "NUOVO")
            Scrivi(g, "txtRagioneSociale", "Cliente " & i)
            C(Of ComboBox)(g, "cmbImportoConfigura").SelectedIndex = i
            Scrivi(g, Caselle(i), CStr(10 * (i + 1)))
            If i = 2 Then
                ' Gennaio non considerato, luglio non emesso.
                Fatturazione(g)
                Dim Mesi = C(Of MyDataGrid)(g, "gridMesiFatturazione")
                ' Row 0 of the month grid carries two months, one in column set 1 and one in set
                ' 2. One click unticks Considera1 and the other unticks Emetti2.
                Cella(Mesi, C(Of C1DataColumn)(g, "gridMesiFatturazione_colConsidera1"), 0)
                Cella(Mesi, C(Of C1DataColumn)(g, "gridMesiFatturazione_colEmetti2"), 0)
            End If
            Toolbar(g, "SALVA")
        Next
        g.Close()

        Dim cs2 = Riavvia()
        Dim Letti = Archivio(cs2).Load(ShowIfNotAttivo:=True)
        Assert.Equal({TipoCalcolo.ImportoFisso, TipoCalcolo.Visite, TipoCalcolo.Ore}.Cast(Of Integer), Letti.Select(Function(x) CInt(x.TipoCalcolo)))
        Assert.Equal({10.0, 20.0, 30.0}, {Letti(0).ImportoFissoMensile, Letti(1).ImportoVisita, Letti(2).ImportoOrario})
        ' Months are stored as concatenated two-digit codes, and all twelve is the default. The
        ' third customer loses 01 from MesiDaFatturare and 07 from MesiFatturazione. The space in
        ' the literal is only removed by Replace.
        Assert.Equal({"010203040506070809101112", "020304050607080910 1112".Replace(" ", ""), "0102030405060809101112"},
                     {Letti(1).MesiDaFatturare, Letti(2).MesiDaFatturare, Letti(2).MesiFatturazione})
        For i As Integer = 0 To 2
            Dim g2 = Apri(cs2, i + 1)
            Assert.Equal(i, C(Of ComboBox)(g2, "cmbImportoConfigura").SelectedIndex)
            Assert.Equal(CStr(10 * (i + 1)), Testo(g2, Caselle(i)))
            If i = 2 Then
                Dim Mese1 = C(Of DataTable)(g2, "dtMesiFatturazione").Rows(0)
                ' After reloading, row 0 must show set 1 as false/true and set 2 as true/false,
                ' matching the two clicks.
                Assert.Equal({False, True, True, False}, {Mese1("Considera1"), Mese1("Emetti1"), Mese1("Considera2"), Mese1("Emetti2")})
            End If
            g2.Close()
        Next
    End Sub

    <Fact>
    Public Sub StampaElencoClienti()
        Dim cs = Avvia()
        Nuovo(cs, "Rossi Impianti Srl").Close()
        Dim g = Nuovo(cs, "Bianchi Mario")
        Dim FilePdf = Path.GetFullPath("clienti.pdf")
        Dim Viste As New List(Of String)
        ' The driver records every form type it is handed. The print options form confirms with
        ' OK, and the report form's viewer document is exported to PDF before the form closes.
        Guida(Function(f)
                  Viste.Add(f.GetType.Name)
                  If TypeOf f Is Clienti.Stampe Then
                      Esegui(f, Sub()
                                        Clic(f, "btnOK")
                                        f.Close()
                                    End Sub)
                  ElseIf TypeOf f Is Reports.ReportConfig_New Then
                      Esegui(f, Sub()
                                        Call New DataDynamics.ActiveReports.Export.Pdf.PdfExport().Export(f.Controls.OfType(Of DataDynamics.ActiveReports.Viewer.Viewer).Single.Document, FilePdf)
                                        f.Close()
                                    End Sub)
                  Else
                      Return False
                  End If
                  Return True
              End Function, Sub() Premi(g, "VIDEO"))
        g.Close()
        ' Exactly two forms are shown, options first and then the report.
        Assert.Equal({"Stampe", "ReportConfig_New"}, Viste)
        ' Runs pdftotext with "-" so the text goes to standard output, which is read whole. The
        ' tool must be on the path.
        Using p = Process.Start(New ProcessStartInfo("pdftotext", """" & FilePdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Elenco = p.StandardOutput.ReadToEnd()
            Assert.Contains("Rossi Impianti Srl", Elenco)
            Assert.Contains("Bianchi Mario", Elenco)
        End Using
    End Sub

    <Fact>
    Public Sub AllegatiSalvatiConLaScheda()
        Dim cs = Avvia()
        Dim g = Nuovo(cs, "Rossi Impianti Srl")
        Dim Intestazione As String = Nothing
        Guida(Dialogo(Of Clienti.Allegati)(Sub(f)
                                                ' The attachments window is headed with the name of
                                                ' the customer just saved.
                                                Intestazione = f.txtRagioneSociale.Text
                                                C(Of DataTable)(f, "dtAllegatiGrid").Rows.Add("Contratto", "contratto.pdf")
                                                Clic(f, "btnOK")
                                            End Sub), Sub() Premi(g, "ALLEGATI"))
        Assert.Equal("Rossi Impianti Srl", Intestazione)
        Toolbar(g, "SALVA")
        g.Close()
        ' Reopens customer 1 after a restart. Each attachment row is read back as
        ' "description=file".
        Dim g2 = Apri(Riavvia(), 1)
        Dim Righe As New List(Of String)
        Guida(Dialogo(Of Clienti.Allegati)(Sub(f)
                                                Righe.AddRange(C(Of DataTable)(f, "dtAllegatiGrid").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)) & "=" & CStr(r(1))))
                                                f.Close()
                                            End Sub), Sub() Premi(g2, "ALLEGATI"))
        Assert.Equal({"Contratto=contratto.pdf"}, Righe)
        g2.Close()
    End Sub

    <Fact>
    Public Sub OpzioniMultiArchivioImpiantiESituazionePagamenti()
        Dim cs = Avvia()
        Dim g = Nuovo(cs, "Rossi Impianti Srl")
        Guida(Dialogo(Of Clienti.Opzioni)(Sub(f)
                                               ' All three options are ticked and the payments
                                               ' window is set to 12 months.
                                               For Each Casella In {"chkGestioneMultiArchivio", "chkAbilitaImpiantiAntenna", "chkVisualizzaSituazionePagamenti"}
                                                   C(Of CheckBox)(f, Casella).Checked = True
                                               Next
                                               Scrivi(f, "txtVisualizzaPagamentiUtimiMesi", "12")
                                               Clic(f, "btnOK")
                                           End Sub), Sub() Premi(g, "OPZIONI"))
        ' Enabling antenna systems makes the router toolbar button visible on the form that is
        ' already open.
        Assert.True(C(Of ToolBarButton)(g, "tlbBtnRouter").Visible)
        g.Close()
        Dim cs2 = Riavvia()
        With cs2.CurrentOptions
            Assert.Equal({True, True, True}, {.ClientiGestioneMultiArchivio, .HasGestioneImpiantiAntenne, .ClientiVisualizzaSituazionePagamenti})
            ' ClientiPagamentiOrange is not set by the test, yet it is saved as 20, and the
            ' parameters file must contain its key.
            Assert.Equal({12, 20}, {.ClientiVisualizzaSituazionePagamentiPerMesi, .ClientiPagamentiOrange})
        End With
        Assert.Contains("CLIENTI PAGAMENTI ORANGE", File.ReadAllText(Path.Combine("Dati", "Parametri.xml")))
        ' Con più archivi il cliente ricorda il suo.
        Dim g2 = Apri(cs2, 1)
        ' With several archives enabled the archive combo is shown. Its text is set directly and,
        ' after a restart, is both the value shown and one of the items.
        Assert.True(C(Of Control)(g2, "cmbArchivioRiferimento").Visible)
        Scrivi(g2, "cmbArchivioRiferimento", "Condomini")
        Toolbar(g2, "SALVA")
        g2.Close()
        Dim g3 = Apri(Riavvia(), 1)
        Assert.Equal("Condomini", Testo(g3, "cmbArchivioRiferimento"))
        Assert.Contains("Condomini", C(Of ComboBox)(g3, "cmbArchivioRiferimento").Items.Cast(Of String))
        g3.Close()
    End Sub

    <Fact>
    Public Sub AccontiESituazionePagamenti()
        Dim cs = Avvia()
        Nuovo(cs, "Rossi Impianti Srl").Close()
        ' Una fattura di tre mesi fa con una rata scaduta da due mesi e non pagata.
        Dim Fatture As New Fatture With {.ConfigurazioniSoftware = cs}
        ' An invoice dated three months back for 645. Its number and ID come from the archive's
        ' next free values for that year and month.
        Dim d As New DocumentoClass With {.Data = Today.AddMonths(-3), .ClienteCodice = 1, .ClienteRagioneSociale = "Rossi Impianti Srl", .TotaleFattura = 645}
        d.Numero = CInt(Fatture.TrovaPrimoNumero(d.Data.Year, d.Data.Month))
        d.ID = Fatture.GetFreeID(d.Data.Year, d.Data.Month)
        Fatture.Save(New List(Of DocumentoClass) From {d})
        Call New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.Save(New List(Of PagamentoClass) From {
            New PagamentoClass With {.DocumentoID = d.ID, .DataFattura = d.Data, .DataScadenza = d.Data.AddMonths(1), .Importo = 645}})
        ' The option is set in memory only and not saved. The form opened next reads it from this
        ' same configuration object.
        cs.CurrentOptions.ClientiVisualizzaSituazionePagamenti = True
        Dim g = Apri(cs, 1)
        ' Image has no value equality, so the images are compared as base64 of their PNG bytes.
        Dim Png = Function(i As Image)
                      Using m As New MemoryStream
                          i.Save(m, Imaging.ImageFormat.Png)
                          Return Convert.ToBase64String(m.ToArray)
                      End Using
                  End Function
        ' The payments button must show the red icon because the instalment is overdue.
        Assert.Equal(Png(cs.imlStandard.Images("PAGAMENTIRED")), Png(C(Of Button)(g, "btnPagamentiGestione").Image))
        Dim Letti As New List(Of String)
        Guida(Dialogo(Of Clienti.GestionePagamenti)(Sub(f)
                                                         Letti.Add(f.lblCliente.Text & " " & C(Of DataTable)(f, "dtPagamentiGrid").Rows.Count & " " & Testo(f, "txtSituazioneContabile"))
                                                         ' A new advance row: today's date, amount 500, 100
                                                         ' of it used, and a note.
                                                         C(Of DataTable)(f, "dtAccontiGrid").Rows.Add(Today, 500, 100, "Anticipo")
                                                         Clic(f, "btnOK")
                                                     End Sub), Sub() Clic(g, "btnPagamentiGestione"))
        ' The ledger shows -645 in the program's number format, meaning the whole invoice is
        ' unpaid. One payment row is listed.
        Assert.Equal({"Rossi Impianti Srl 1 " & (-645.0).ToString(cs.GetFormatoNumeri())}, Letti)
        Toolbar(g, "SALVA")
        g.Close()
        Dim Acconto = Archivio(Riavvia()).GetCliente_ByCodice(1).Acconti.Single
        Assert.Equal({500.0, 100.0}, {Acconto.Importo, Acconto.ImportoUtilizzato})
    End Sub

    <Fact>
    Public Sub CorpoFatturaConCampiSpeciali()
        Dim cs = Avvia()
        Dim g = Nuovo(cs, "Rossi Impianti Srl")
        C(Of RadioButton)(g, "optCorpoFatturaPersonalizzato").Checked = True
        ' Choosing the custom body first lets the enlarge button open the advanced editor. Special
        ' field 0 is appended after the typed text.
        Guida(Dialogo(Of Clienti.CorpoFattura_Advanced)(Sub(f)
                                                             f.txtTestoFattura.Text = "Canone "
                                                             C(Of ComboBox)(f, "cmbCampiSpeciali").SelectedIndex = 0
                                                             Clic(f, "btnCampiSpeciali")
                                                             Clic(f, "btnOK")
                                                         End Sub), Sub() Clic(g, "btnCorpoIngrandisci"))
        ' The field is shown as description 124 inside double angle brackets but stored as <<K1>>,
        ' and reopening turns it back into the shown form.
        Dim Mese = "<<" & cs.DescrizioniInLingua(124) & ">>"
        Assert.Equal("Canone " & Mese, Testo(g, "txtCorpoFattura"))
        Toolbar(g, "SALVA")
        g.Close()
        Dim cs2 = Riavvia()
        Assert.Equal("Canone <<K1>>", Archivio(cs2).GetCliente_ByCodice(1).CorpoFattura)
        Dim g2 = Apri(cs2, 1)
        Assert.Equal("Canone " & Mese, Testo(g2, "txtCorpoFattura"))
        g2.Close()
    End Sub

    <Fact>
    Public Sub InterventiStandardConMesiDiFatturazione()
        Dim cs = Avvia()
        Dim Materiali As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Materiali.LoadTable()
        ' Material code 7 priced at 80, which the quantity entered below multiplies.
        Materiali.dtArchivio.Rows.Add(7, "Manutenzione caldaia", 80.0, 1, "")
        Materiali.SaveTable()
        Dim g = Nuovo(cs, "Rossi Impianti Srl")
        Dim Viste As New List(Of String)
        ' Expected order: MaterialiStandard, then the archive opened by btnMateriali (closed at
        ' once), then the month editor twice, once for each row.
        Guida(Function(f)
                  Viste.Add(f.GetType.Name)
                  If TypeOf f Is Clienti.MaterialiStandard Then
                      Esegui(f, Sub()
                                        Clic(f, "btnMateriali")
                                        Dim Griglia = C(Of MyDataGrid)(f, "gridMateriali")
                                        Cella(Griglia, C(Of C1DataColumn)(f, "gridMateriali_colDescrizione"), 0, "Manutenzione caldaia")
                                        Cella(Griglia, C(Of C1DataColumn)(f, "gridMateriali_colQuantita"), 0, "2")
                                        Cella(Griglia, C(Of C1DataColumn)(f, "gridMateriali_colMesiFatturazioneOpen"), 0)
                                        ' Una seconda riga senza alcun mese.
                                        Cella(Griglia, C(Of C1DataColumn)(f, "gridMateriali_colDescrizione"), 1, "Manutenzione caldaia")
                                        Cella(Griglia, C(Of C1DataColumn)(f, "gridMateriali_colMesiFatturazioneOpen"), 1)
                                        Clic(f, "btnOK")
                                    End Sub)
                  ElseIf TypeOf f Is Clienti.MaterialiStandard_Advanced Then
                      ' Solo marzo e settembre; la seconda volta nessun mese.
                      Esegui(f, Sub()
                                        Dim Albero = C(Of TreeView)(f, "tvwMesi")
                                        For Each Nodo As TreeNode In Albero.Nodes
                                            ' On the first month editor only the nodes other than
                                            ' index 2 and 8 are clicked, which leaves March and
                                            ' September. On the second, Viste.Count is 4, so every
                                            ' node is clicked and no month stays ticked.
                                            If Viste.Count > 3 OrElse (Nodo.Index <> 2 AndAlso Nodo.Index <> 8) Then GetType(TreeView).GetMethod("OnNodeMouseClick", Tutti).Invoke(Albero, {New TreeNodeMouseClickEventArgs(Nodo, MouseButtons.Left, 1, 0, 0)})
                                        Next
                                        Clic(f, "btnOK")
                                    End Sub)
                  ElseIf TypeOf f Is Materiali.Archivio Then
                      Esegui(f, Sub() f.Close())
                  Else
                      Return False
                  End If
                  Return True
              End Function, Sub() Clic(g, "btnInterventiStandard"))
        Assert.Equal({"MaterialiStandard", "Archivio", "MaterialiStandard_Advanced", "MaterialiStandard_Advanced"}, Viste)
        Toolbar(g, "SALVA")
        g.Close()
        Dim Lista = Archivio(Riavvia()).LoadMaterialiStandard(1), m = Lista(0)
        ' The total 160 is 80 × 2. Months are stored as numbers, each followed by ", ".
        Assert.Equal({"7", "Manutenzione caldaia", "2", "160", "3, 9, "}, {CStr(m.MaterialeCodice), m.MaterialeDescrizione, CStr(m.MaterialeQuantita), CStr(m.MaterialeImportoTotale), m.MesiFatturazione})
        ' Nessun mese spuntato non torna come "tutti i mesi" (valore vuoto).
        Assert.Equal("0, ", Lista(1).MesiFatturazione)
    End Sub

    <Fact>
    Public Sub VisiteStandardConPeriodicitaMesiOreEDipendenti()
        Dim cs = Avvia()
        Dim Dipendenti As New Configurazioni.Dipendenti With {.ConfigurazioniSoftware = cs}
        Dipendenti.Load()
        Dim d = Dipendenti.dtArchivio.Rows.Add()
        d("Codice") = 1 : d("Cognome") = "Verdi" : d("Nome") = "Luca"
        Dipendenti.SaveTable()
        Dim g = Nuovo(cs, "Rossi Impianti Srl")
        Fatturazione(g)
        Dim Periodicita = cs.GlobalPeriodicitaVisite(1)
        Dim Mostrati As New List(Of String)
        Guida(Function(f)
                  If TypeOf f Is Clienti.Visite_Advanced Then
                      Esegui(f, Sub()
                                        ' Adds a row with the periodicity ID from index 1 of the
                                        ' global list and hours 08:00 to 10:00. The other columns
                                        ' are empty or null in the table's column order.
                                        C(Of DataTable)(f, "dtGiorniVisita").Rows.Add(Nothing, Periodicita.ID, "", "", "08:00", "10:00", DBNull.Value, DBNull.Value, "", "", False)
                                        Dim Griglia = C(Of MyDataGrid)(f, "gridGiorniVisita")
                                        ' The months column opens Visite_Advanced_Mesi, and the
                                        ' employees button opens DipendentiSeleziona, which adds
                                        ' employee 1.
                                        Cella(Griglia, C(Of C1DataColumn)(f, "gridGiorniVisita_colPeriodicitaMesiOpen"), 0)
                                        Cella(Griglia, C(Of C1DataColumn)(f, "gridGiorniVisita_colDipendentiBtn"), 0)
                                        ' Captures what the grid shows: the month names and then
                                        ' "surname name" of the employee.
                                        Mostrati.Add(C(Of C1DataColumn)(f, "gridGiorniVisita_colPeriodicitaMesiDescrizione").Text & "|" & C(Of C1DataColumn)(f, "gridGiorniVisita_colDipendenti").Text)
                                        ' Una riga aggiunta senza periodicità non si salva.
                                        C(Of DataTable)(f, "dtGiorniVisita").Rows.Add(Nothing, DBNull.Value, "", "", "09:00", "", DBNull.Value, DBNull.Value, "", "", DBNull.Value)
                                        Clic(f, "btnOK")
                                    End Sub)
                  ElseIf TypeOf f Is Clienti.Visite_Advanced_Mesi Then
                      ' Tutti i mesi partono spuntati: tolti tutti tranne gennaio e giugno.
                      Esegui(f, Sub()
                                        Dim Albero = C(Of TreeView)(f, "tvwMesi")
                                        For Each Nodo As TreeNode In Albero.Nodes
                                            ' Clicks every node except index 0 and 5, leaving
                                            ' January and June ticked.
                                            If Nodo.Index <> 0 AndAlso Nodo.Index <> 5 Then GetType(TreeView).GetMethod("OnNodeMouseClick", Tutti).Invoke(Albero, {New TreeNodeMouseClickEventArgs(Nodo, MouseButtons.Left, 1, 0, 0)})
                                        Next
                                        Clic(f, "btnOK")
                                    End Sub)
                  ElseIf TypeOf f Is Clienti.DipendentiSeleziona Then
                      Esegui(f, Sub()
                                        C(Of DataTable)(f, "dtDipendenti").Rows.Add(1)
                                        Clic(f, "btnOK")
                                    End Sub)
                  Else
                      Return False
                  End If
                  Return True
              End Function, Sub() Cella(C(Of MyDataGrid)(g, "gridVisite"), C(Of C1DataColumn)(g, "gridVisite_colAdvanced"), 0))
        Assert.Equal({cs.FindMonthName(1) & ", " & cs.FindMonthName(6) & "|Verdi Luca"}, Mostrati)
        ' HasVisite on the customer's row 0 must become true once the dialog saves visits.
        Assert.True(CBool(C(Of DataTable)(g, "dtVisite").Rows(0)("HasVisite")))
        Toolbar(g, "SALVA")
        g.Close()
        Dim v = Archivio(Riavvia()).LoadVisiteStandard(1).Single
        ' La prima riga è il lunedì: Giorno 2, cioè DayOfWeek + 1 come lo legge GestioneVisite.
        Assert.Equal({"2", CStr(Periodicita.ID), "1, 6, ", "08:00", "10:00", "1, "}, {CStr(v.Giorno), CStr(v.Periodicita), v.PeriodicitaMesi, v.OraDa, v.OraA, v.DipendentiStandard})

        ' Visite senza ID (archivio di prima del 2014): una di un altro cliente prima di quella del
        ' cliente 1, una del cliente 1 dopo. Risalvare il cliente 1 non la duplica, e togliere la
        ' sua prima visita non tocca le altre.
        Dim FileVisite = Path.Combine("Dati", "ClientiVisiteStandard.xml")
        ' Inserts two rows with no ID, one for customer 2 at position 0 and one for customer 1 at
        ' position 2, after the saved row. Writing the schema keeps the column types readable.
        Dim Visite As New DataSet
        Visite.ReadXml(FileVisite)
        For Each Posizione In {0, 2}
            Dim r = Visite.Tables(0).NewRow
            r("ClienteCodice") = If(Posizione = 0, 2, 1) : r("Giorno") = 3 : r("OraDa") = "08:00" : r("OraA") = "23:30"
            Visite.Tables(0).Rows.InsertAt(r, Posizione)
        Next
        Visite.WriteXml(FileVisite, XmlWriteMode.WriteSchema)
        Dim g2 = Apri(Riavvia(), 1)
        ' Saving customer 1 unchanged must not duplicate the visit that has no ID.
        Toolbar(g2, "SALVA")
        Fatturazione(g2)
        Guida(Dialogo(Of Clienti.Visite_Advanced)(Sub(f)
                                                       Cella(C(Of MyDataGrid)(f, "gridGiorniVisita"), C(Of C1DataColumn)(f, "gridGiorniVisita_colDeleteRow"), 0)
                                                       Clic(f, "btnOK")
                                                   End Sub), Sub() Cella(C(Of MyDataGrid)(g2, "gridVisite"), C(Of C1DataColumn)(g2, "gridVisite_colAdvanced"), 0), DialogResult.Yes)
        Toolbar(g2, "SALVA")
        g2.Close()
        Dim a = Archivio(Riavvia())
        ' Customer 1 keeps one visit after its first is removed, and customer 2 keeps its own.
        Assert.Equal({1, 1}, {a.LoadVisiteStandard(1).Count, a.LoadVisiteStandard(2).Count})
    End Sub

    <Fact>
    Public Sub AntennaERouterConSuggerimenti()
        Dim cs = Avvia()
        ' The antenna option is saved, so the ROUTER command is available on the forms opened
        ' next.
        cs.CurrentOptions.HasGestioneImpiantiAntenne = True
        cs.CurrentOptions.Save()
        Dim g = Nuovo(cs, "Rossi Impianti Srl")
        Guida(Dialogo(Of Clienti.GestioneAntennaImpianto)(Sub(f)
                                                               Scrivi(f, "txtIndirizzo", "Via Po 3", "cmbAntennaModello", "NanoStation M5", "txtAntennaMac", "AA:BB:CC", "cmbRouterModello", "Fritz 7530")
                                                               Clic(f, "btnOK")
                                                           End Sub), Sub() Premi(g, "ROUTER"))
        Toolbar(g, "SALVA")
        g.Close()
        Dim cs2 = Riavvia()
        ' Le date IP TV e VoIP lasciate vuote restano vuote.
        Dim Salvato = New Configurazioni.AntenneImpianti With {.ConfigurazioniSoftware = cs2}.GetAntennaImpianto_ByParameter(0, 1)
        ' Dates left empty in the dialog read back as Date.MinValue.
        Assert.Equal({Date.MinValue, Date.MinValue, Date.MinValue}, {Salvato.IpTvDataAttivazione, Salvato.IpTvDataScadenza, Salvato.VoipDataAttivazione})
        Dim Letto As String = Nothing
        Dim g2 = Apri(cs2, 1)
        Guida(Dialogo(Of Clienti.GestioneAntennaImpianto)(Sub(f)
                                                               ' Reopening the dialog after a restart must show the
                                                               ' four values typed, joined with "|".
                                                               Letto = String.Join("|", {"txtIndirizzo", "cmbAntennaModello", "txtAntennaMac", "cmbRouterModello"}.Select(Function(n) Testo(f, n)))
                                                               f.Close()
                                                           End Sub), Sub() Premi(g2, "ROUTER"))
        g2.Close()
        Assert.Equal("Via Po 3|NanoStation M5|AA:BB:CC|Fritz 7530", Letto)
        ' Un altro cliente trova il modello tra i suggerimenti.
        Dim g3 = Nuovo(cs2, "Bianchi Mario")
        Dim Modelli As New List(Of String)
        Guida(Dialogo(Of Clienti.GestioneAntennaImpianto)(Sub(f)
                                                               Modelli.AddRange(C(Of ComboBox)(f, "cmbAntennaModello").Items.Cast(Of String))
                                                               f.Close()
                                                           End Sub), Sub() Premi(g3, "ROUTER"))
        g3.Close()
        ' A model typed for one customer shows up in the model combo of another customer.
        Assert.Contains("NanoStation M5", Modelli)
    End Sub

End Class
