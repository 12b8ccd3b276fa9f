Imports System.IO
Imports Xunit
Imports Configurazioni
Imports Reports
Imports DataDynamics.ActiveReports

''' <summary>
''' Tests that build customers, invoices, payments, staff and visits through the application's
''' archive classes, then run the ReportConfig_New report window and check the text of the pages it
''' produces. Output always ends up as a PDF whose text is read back with pdftotext; the PDF is
''' either written by the window itself or exported from its on-screen viewer. Each test starts from
''' the configuration returned by Avvia and seeds data with NuovoCliente and NuovaFattura. Expected
''' amounts are formatted by Importo, so they match the configured number format. Calls that open
''' dialogs are wrapped in ConRisposta with a DialogResult.
''' </summary>
Public Class ReportsTests

    Private Shared Function TestoPdf(ByVal FilePdf As String) As String
        ' pdftotext gets "-" as its output file, so the text comes back on standard output.
        ' -layout keeps columns in place and separates pages with form feeds, which the tests
        ' split on. UseShellExecute must be False for the output to be redirected.
        Using p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & FilePdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' ReadToEnd returns only when pdftotext closes its output, so the whole text is read
            ' before the Using disposes the process.
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function

    ' La finestra dei report come la aprono i chiamanti; in Video il testo è quello delle pagine del
    ' visualizzatore, esportate come fa il suo pulsante PDF.
    Private Shared Function TestoVideo(ByVal cs As ConfigurazioniSoftware, ByVal Nome As String, ByVal Imposta As Action(Of ReportConfig_New)) As String
        ' The Using disposes the window after each call, so every report starts from a freshly
        ' built window.
        Using r As New ReportConfig_New With {.ConfigurazioniSoftware = cs, .ReportName = Nome, .TipoDiStampa = ReportConfig_New.valTipoDiStampa.Video}
            ' Imposta runs before Show, so data sources and fields are set before the window loads
            ' the report.
            Imposta(r)
            r.Show()
            ' Single fails the test unless there is exactly one viewer on the window.
            Dim v = r.Controls.OfType(Of Viewer.Viewer).Single
            Assert.True(v.Visible)
            ' Checks that the viewer toolbar offers the PDF export button, id 999, that the export
            ' below stands in for.
            Assert.Contains(v.Toolbar.Tools.OfType(Of Toolbar.Button), Function(b) b.Id = 999 AndAlso b.Caption = "PDF Export")
            ' A relative name resolves against the current directory, and each call overwrites the
            ' same file.
            Dim FilePdf = Path.GetFullPath("video.pdf")
            Call New Export.Pdf.PdfExport().Export(v.Document, FilePdf)
            Return TestoPdf(FilePdf)
        End Using
    End Function

    ' Una DataTable dalle proprietà degli oggetti; "Colonna=Proprieta" rinomina.
    Private Shared Function Tabella(Of T)(ByVal Righe As IEnumerable(Of T), ByVal ParamArray Campi() As String) As DataTable
        ' Each entry of Campi must name a public property of T. For an unknown name GetProperty
        ' returns Nothing, and the column loop then stops at PropertyType.
        Dim dt As New DataTable
        ' The text after "=" names the property. Without "=", Last and (0) give the same text, so
        ' the column and property names coincide.
        Dim Proprieta = Campi.Select(Function(c) GetType(T).GetProperty(c.Split("="c).Last)).ToArray
        For i = 0 To Campi.Length - 1
            ' For example, "ImportoScadenza=Importo" makes a column ImportoScadenza typed like the
            ' Importo property.
            dt.Columns.Add(Campi(i).Split("="c)(0), Proprieta(i).PropertyType)
        Next
        For Each r In Righe
            ' Values are added in the order of Campi, matching the columns added above.
            dt.Rows.Add(Proprieta.Select(Function(p) p.GetValue(r)).ToArray)
        Next
        Return dt
    End Function

    Private Shared Function NuovoCliente(ByVal cs As ConfigurazioniSoftware, ByVal Nome As String, ByVal Citta As String) As ClienteClass
        Dim c As New ClienteClass With {.RagioneSociale = Nome, .Indirizzo = "Via Roma 1", .CAP = "10100", .Citta = Citta, .Provincia = "TO", .PartitaIVA = "01234567890", .Telefono = "011 555 12", .Mail = "info@" & Citta.ToLower & ".it", .HasStampaPagamenti = True}
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(c)
        Return c
    End Function

    ' Fattura di marzo 2024 salvata come GestioneManuale (due aliquote, ritenuta, righe, due scadenze) e riletta.
    Private Shared Function NuovaFattura(ByVal cs As ConfigurazioniSoftware, ByVal Cliente As ClienteClass, Optional ByVal Righe As Integer = 2) As DocumentoClass
        Dim f As New Fatture With {.ConfigurazioniSoftware = cs}
        ' Totals agree with the two rates: imponibile 1000 + 100 = 1100 and IVA 220 + 10 = 230.
        ' The 4% ritenuta on 1000 is 40, so the total is 1100 + 230 − 40 = 1290.
        Dim d As New DocumentoClass With {.Data = New Date(2024, 3, 10), .ClienteCodice = Cliente.Codice, .ClienteRagioneSociale = Cliente.RagioneSociale, .ClienteIndirizzo = Cliente.Indirizzo,
            .ClienteCAP = Cliente.CAP, .ClienteCitta = Cliente.Citta, .ClienteProvincia = Cliente.Provincia, .ClientePartitaIVA = Cliente.PartitaIVA, .HasStampaPagamenti = True, .HasRitenuta = True,
            .Imponibile = 1100, .ImportoIVA = 230, .Ritenuta = 40, .TotaleFattura = 1290, .PagamentoDescrizione = "Bonifico bancario", .PagamentiRiferimenti = New List(Of String) From {"2024-4", "2024-5"},
            .Importi = New List(Of DocumentoImportoClass) From {
                New DocumentoImportoClass With {.CodiceIva = 1, .Sigla = "22", .AliquotaIVA = 22, .Imponibile = 1000, .ImportoIVA = 220, .AliquotaRitenuta = 4, .ImportoRitenuta = 40},
                New DocumentoImportoClass With {.CodiceIva = 2, .Sigla = "10", .AliquotaIVA = 10, .Imponibile = 100, .ImportoIVA = 10}}}
        ' The rows share the 1000 taxed at rate code 1. With 80 rows each is 12.5, and with the
        ' default 2 rows each is 500.
        For i = 1 To Righe
            d.Materiali.Add(New FatturaMaterialeClass With {.MaterialeDescrizione = "Manutenzione impianto " & i, .MaterialeQuantita = 1, .MaterialeImportoUnitario = 1000 / Righe, .MaterialeImportoTotale = 1000 / Righe, .MaterialeCodiceIva = 1})
        Next
        ' Number and ID are taken from the archive for March 2024 before saving, so consecutive
        ' calls give distinct invoices.
        d.Numero = CInt(f.TrovaPrimoNumero(2024, 3))
        d.ID = f.GetFreeID(2024, 3)
        f.Save(New List(Of DocumentoClass) From {d})
        ' Payments are saved apart from the invoice and tied to it by DocumentoID and DataFattura.
        ' The two instalments of 645 add up to the 1290 total.
        Call New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.Save(New List(Of PagamentoClass) From {
            New PagamentoClass With {.DataFattura = d.Data, .DocumentoID = d.ID, .DataScadenza = New Date(2024, 4, 30), .Importo = 645},
            New PagamentoClass With {.DataFattura = d.Data, .DocumentoID = d.ID, .DataScadenza = New Date(2024, 5, 31), .Importo = 645}})
        ' The invoice is re-read, so tests work with the stored document rather than the object
        ' built here.
        Return New Fatture With {.ConfigurazioniSoftware = cs}.GetByID(d.Data, d.ID)
    End Function

    ' "FATTURE" come lo chiedono GestioneManuale e Ristampa.
    Private Shared Sub StampaFatture(ByVal cs As ConfigurazioniSoftware, ByVal Tipo As ReportConfig_New.valTipoDiStampa, ByVal FilePdf As String, ByVal ParamArray Documenti() As DocumentoClass)
        ' FileName is the PDF target for the PDF print types. VisualizzaPagamenti together with
        ' GestionePagamenti makes the report load the invoice's due dates.
        Using r As New ReportConfig_New With {.ConfigurazioniSoftware = cs, .ReportName = "FATTURE", .FileName = FilePdf, .TipoDiStampa = Tipo, .DocumentiToPrint = Documenti.ToList,
                                               .VisualizzaPagamenti = True, .GestionePagamenti = New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}}
            r.ShowDialog()
        End Using
    End Sub

    Private Shared Function Importo(ByVal cs As ConfigurazioniSoftware, ByVal v As Double) As String
        ' The expected strings use the format string the configuration returns, so they match
        ' amounts as the reports write them.
        Return v.ToString(cs.GetFormatoNumeri())
    End Function

    <Fact>
    Public Sub FatturaInPdfConClienteRigheIvaRitenutaEScadenze()
        Dim cs = Avvia()
        Dim Documento = NuovaFattura(cs, NuovoCliente(cs, "Condominio Le Rose", "Torino"))
        Dim FilePdf = Path.GetFullPath(cs.PercorsoFilesPdf & "2024-1.pdf")
        ' The same configuration also builds the expected strings below, such as 1220 (1000 + 220)
        ' and 110 (100 + 10), the per-rate totals.
        ConRisposta(DialogResult.OK, Sub() StampaFatture(cs, ReportConfig_New.valTipoDiStampa.PrintToPdf, FilePdf, Documento))
        Dim Testo = TestoPdf(FilePdf)
        ' Totali per aliquota (imponibile + IVA), ritenuta, totale documento, scadenze.
        For Each Atteso In {"Fattura n. 1/2024", "Condominio Le Rose", "Via Roma 1", "Manutenzione impianto 2", "Bonifico bancario", Importo(cs, 1220), Importo(cs, 110),
                            Importo(cs, 40), Importo(cs, 1290), cs.DescrizioniInLingua(925), New Date(2024, 5, 31).ToShortDateString, Importo(cs, 645)}
            Assert.Contains(Atteso, Testo)
        Next
    End Sub

    <Fact>
    Public Sub FatturaAVideoEInStampa()
        Dim cs = Avvia()
        Dim Documento = NuovaFattura(cs, NuovoCliente(cs, "Condominio Le Rose", "Torino"))
        ' GestionePagamenti is set as well, so the video report can show the due dates, just as
        ' the printed one does.
        Dim Testo = TestoVideo(cs, "FATTURE", Sub(r)
                                                  r.DocumentiToPrint = New List(Of DocumentoClass) From {Documento}
                                                  r.GestionePagamenti = New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}
                                              End Sub)
        Assert.Contains("Condominio Le Rose", Testo)
        Assert.Contains(Importo(cs, 1290), Testo)

        ' Stampante: nessun dialogo; senza stampante la stampa finisce in InvalidPrinterException.
        Dim Errori As New List(Of Exception)
        ' Exceptions raised on the UI thread during printing are collected here instead of going
        ' to EccezioneFinestra, which is put back once the print returns.
        Dim Gestore As Threading.ThreadExceptionEventHandler = Sub(s, e) Errori.Add(e.Exception)
        RemoveHandler Application.ThreadException, AddressOf EccezioneFinestra
        AddHandler Application.ThreadException, Gestore
        Dim Finestre = ConRisposta(DialogResult.Cancel, Sub() StampaFatture(cs, ReportConfig_New.valTipoDiStampa.STAMPA_VERA, Nothing, Documento))
        RemoveHandler Application.ThreadException, Gestore
        AddHandler Application.ThreadException, AddressOf EccezioneFinestra
        ' With no printer, the print may end in exactly one InvalidPrinterException. More than one
        ' error makes Single throw, and the message then lists all of them.
        Assert.True(Errori.Count = 0 OrElse TypeOf Errori.Single Is Drawing.Printing.InvalidPrinterException, String.Join(vbLf, Errori))
        ' Every window the print opened must start with the same localized text.
        Assert.All(Finestre, Sub(f) Assert.StartsWith(cs.DescrizioniInLingua(131), f))
    End Sub

    <Fact>
    Public Sub FatturaPiuLungaDiUnaPaginaRistampata()
        Dim cs = Avvia()
        Dim Lunga = NuovaFattura(cs, NuovoCliente(cs, "Condominio Le Rose", "Torino"), 80)
        Dim Breve = NuovaFattura(cs, NuovoCliente(cs, "Studio Bianchi", "Asti"))
        Dim Prima As New Fatture_New With {.ConfigurazioniSoftware = cs, .DocumentiToPrint = New List(Of DocumentoClass) From {Lunga, Breve}}
        ' Run(False) marks only the invoice that overflows one page. The 80-row invoice is listed
        ' once, and the short one not at all.
        Prima.Run(False)
        Assert.Equal({Lunga.ID}, Prima.DocumentsToReprint.Keys)
        Assert.Equal(1, Prima.DocumentsToReprint(Lunga.ID))

        Dim FilePdf = Path.GetFullPath(cs.PercorsoFilesPdf & "lotto.pdf")
        ConRisposta(DialogResult.OK, Sub() StampaFatture(cs, ReportConfig_New.valTipoDiStampa.Pdf, FilePdf, Lunga, Breve))
        ' After the batch print the long invoice's ReportPages is expected to be 1.
        Assert.Equal(1, Lunga.ReportPages)
        ' La fattura lunga è ristampata per intero dopo le altre: prima e ultima riga nelle pagine finali.
        Dim Pagine = TestoPdf(FilePdf).Split(ChrW(12))
        ' Le pagine della fattura lunga sono tolte dal lotto, che comincia con quella breve.
        Assert.Contains("Studio Bianchi", Pagine(0))
        Assert.Equal(1, Pagine.Count(Function(p) p.Contains("Studio Bianchi")))
        ' Joins every page after the short invoice's page, that is, the reprinted long invoice.
        Dim Ristampa = String.Join("", Pagine.SkipWhile(Function(p) Not p.Contains("Studio Bianchi")).Skip(1))
        ' The trailing space keeps "Manutenzione impianto 1" from matching rows 10 to 19.
        Assert.Contains("Manutenzione impianto 1 ", Ristampa)
        Assert.Contains("Manutenzione impianto 80", Ristampa)
        ' Con la fattura lunga dopo quella breve, la breve resta nel lotto.
        ConRisposta(DialogResult.OK, Sub() StampaFatture(cs, ReportConfig_New.valTipoDiStampa.Pdf, FilePdf, Breve, Lunga))
        Pagine = TestoPdf(FilePdf).Split(ChrW(12))
        Assert.Contains("Studio Bianchi", Pagine(0))
        Assert.Equal(1, Pagine.Count(Function(p) p.Contains("Studio Bianchi")))
    End Sub

    <Fact>
    Public Sub DueFattureConPiedeInUnPdfComeCiascunaDaSola()
        Dim cs = Avvia()
        cs.CurrentOptions.PiedeFattura = "Piede di prova"
        ' The footer is saved to the options before printing, so both reports read it.
        cs.CurrentOptions.Save()
        Dim Cliente = NuovoCliente(cs, "Condominio Le Rose", "Torino")
        Dim Prima = NuovaFattura(cs, Cliente), Seconda = NuovaFattura(cs, Cliente)
        Dim Lotto = Path.GetFullPath(cs.PercorsoFilesPdf & "lotto.pdf"), Sola = Path.GetFullPath(cs.PercorsoFilesPdf & "sola.pdf")
        ConRisposta(DialogResult.OK, Sub() StampaFatture(cs, ReportConfig_New.valTipoDiStampa.Pdf, Lotto, Prima, Seconda))
        ConRisposta(DialogResult.OK, Sub() StampaFatture(cs, ReportConfig_New.valTipoDiStampa.Pdf, Sola, Seconda))
        ' La seconda fattura del lotto ha righe, totali e piede dove li ha stampata da sola.
        Dim Righe = Function(t As String) Text.RegularExpressions.Regex.Replace(t, "[ \t]+", " ").Trim
        ' Page 1 of the batch is the second invoice, so each invoice is expected to fit on one
        ' page.
        Assert.Equal(Righe(TestoPdf(Sola).Split(ChrW(12))(0)), Righe(TestoPdf(Lotto).Split(ChrW(12))(1)))
    End Sub

    <Fact>
    Public Sub ElencoERubricaClienti()
        Dim cs = Avvia()
        NuovoCliente(cs, "Condominio Le Rose", "Torino")
        NuovoCliente(cs, "Studio Bianchi", "Asti")
        Dim Archivio As New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}
        ' The list report receives customer objects from Load, while the address book below
        ' receives the archive DataTable.
        Dim Testo = TestoVideo(cs, "CLIENTI", Sub(r) r.ClientiToPrint = Archivio.Load(String.Empty, False, False, False, 0, False))
        For Each Atteso In {cs.DescrizioniInLingua(128), "Condominio Le Rose", "Studio Bianchi", "Asti", "info@torino.it"}
            Assert.Contains(Atteso, Testo)
        Next
        ' La rubrica riceve la tabella dell'archivio, come Ricerca.Fornitori.
        Dim Rubrica As New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}
        Rubrica.LoadTable()
        ' LoadTable fills dtArchivio, so it must run before the table is handed to the report.
        Testo = TestoVideo(cs, "RUBRICA CLIENTI", Sub(r) r.dtDetails = Rubrica.dtArchivio)
        For Each Atteso In {cs.DescrizioniInLingua(161), "Condominio Le Rose", "Studio Bianchi", "011 555 12", "info@asti.it"}
            Assert.Contains(Atteso, Testo)
        Next
    End Sub

    <Fact>
    Public Sub ReportSenzaChiamanti()
        Dim cs = Avvia()
        Dim Cliente = NuovoCliente(cs, "Condominio Le Rose", "Torino")
        Dim Documenti = {NuovaFattura(cs, Cliente), NuovaFattura(cs, NuovoCliente(cs, "Studio Bianchi", "Asti"))}

        Dim Dip As New Dipendenti With {.ConfigurazioniSoftware = cs}
        Dip.Load()
        ' The staff member is added to the loaded table and stored with SaveTable. A second
        ' Dipendenti then reads it back inside Imposta.
        Dim Riga = Dip.dtArchivio.Rows.Add()
        Riga("Codice") = 1 : Riga("Cognome") = "Verdi" : Riga("Nome") = "Mario" : Riga("DataAssunzione") = New Date(2020, 2, 1)
        Dip.SaveTable()
        Dim Testo = TestoVideo(cs, "DIPENDENTI", Sub(r)
                                                     Dim Lista As New Dipendenti With {.ConfigurazioniSoftware = cs}
                                                     Lista.Load()
                                                     r.dtDetails = Lista.dtArchivio
                                                     ' Without a caller, the fields are passed
                                                     ' explicitly: a title field, then one column for the
                                                     ' surname and one for the hire date.
                                                     r.CampiReport = New List(Of clsCampoReport) From {New clsCampoReport With {.LabelIndex = 892, .Tipo = TipoCampoReport.RptTitle},
                                                         New clsCampoReport With {.DataField = "Cognome", .LabelIndex = 860}, New clsCampoReport With {.DataField = "DataAssunzione", .LabelIndex = 926}}
                                                 End Sub)
        For Each Atteso In {cs.DescrizioniInLingua(892), "Verdi", New Date(2020, 2, 1).ToShortDateString}
            Assert.Contains(Atteso, Testo)
        Next

        ' Only ClienteID is stored. The report is expected to show the customer's name through
        ' ClienteRagioneSociale on the loaded visit.
        Call New Visite With {.ConfigurazioniSoftware = cs}.Save(New List(Of VisitaClass) From {New VisitaClass With {.Data = New Date(2024, 3, 12), .ClienteID = Cliente.Codice, .OraDa = "09:00", .OraA = "10:30", .Promemoria = "Portare chiavi"}})
        ' Load covers March 2024 to March 2024, the month of the saved visit.
        Testo = TestoVideo(cs, "GESTIONE VISITE", Sub(r) r.dvDetails = Tabella(New Visite With {.ConfigurazioniSoftware = cs}.Load(3, 2024, 3, 2024), "Data", "ClienteRagioneSociale", "OraDa", "OraA", "Promemoria").DefaultView)
        For Each Atteso In {cs.DescrizioniInLingua(92), New Date(2024, 3, 12).ToShortDateString, "Condominio Le Rose", "10:30", "Portare chiavi"}
            Assert.Contains(Atteso, Testo)
        Next

        ' Fatturato: una riga per cliente e i totali delle colonne.
        Dim Lette = New Fatture With {.ConfigurazioniSoftware = cs}.Load(New Date(2024, 3, 1), New Date(2024, 3, 31))
        Testo = TestoVideo(cs, "FATTURATO CLIENTI", Sub(r) r.dvDetails = Tabella(Lette, "ClienteRagioneSociale", "Imponibile", "ImportoIVA", "TotaleFattura").DefaultView)
        ' Each invoice totals 1290, and the column totals are 1100 × 2 = 2200, 230 × 2 = 460 and
        ' 1290 × 2 = 2580.
        For Each Atteso In {cs.DescrizioniInLingua(800), "Studio Bianchi", Importo(cs, 1290), Importo(cs, 2200), Importo(cs, 460), Importo(cs, 2580)}
            Assert.Contains(Atteso, Testo)
        Next

        ' "Raggruppamento=Cliente" copies the customer into a separate grouping column while
        ' Cliente stays as a column of its own. The period is April to May 2024, which holds both
        ' instalments of each invoice.
        Dim Scadenze = Tabella(New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.Load(4, 2024, 5, 2024, True), "Raggruppamento=Cliente", "Cliente", "DataFattura", "NumeroFattura=DocumentoNumero", "TotaleFattura", "DataScadenza", "ImportoScadenza=Importo")
        ' Sorting by group then due date keeps each customer's instalments together and in date
        ' order.
        Testo = TestoVideo(cs, "PAGAMENTI", Sub(r) r.dvDetails = New DataView(Scadenze, "", "Raggruppamento, DataScadenza", DataViewRowState.CurrentRows))
        ' 2580 is the sum of the four instalments of 645.
        For Each Atteso In {"Condominio Le Rose", "Studio Bianchi", New Date(2024, 5, 31).ToShortDateString, Importo(cs, 645), Importo(cs, 2580)}
            Assert.Contains(Atteso, Testo)
        Next

        Dim Saldo As New DataTable
        For Each c In {"ClientiImponibile", "FornitoriImponibile", "ClientiIva", "FornitoriIva", "ClientiRitenuta", "FornitoriRitenuta"}
            Saldo.Columns.Add(c, GetType(Double))
        Next
        ' Customer values come from the two invoices, and supplier values are fixed: 400, 88 and
        ' 0.
        Saldo.Rows.Add(Lette.Sum(Function(d) d.Imponibile), 400, Lette.Sum(Function(d) d.ImportoIVA), 88, Lette.Sum(Function(d) d.Ritenuta), 0)
        Testo = TestoVideo(cs, "SALDO IVA", Sub(r) r.dvDetails = Saldo.DefaultView)
        ' The expected 1800 and 372 are customer minus supplier (2200 − 400 and 460 − 88), and 80
        ' is the two ritenute of 40.
        For Each Atteso In {Importo(cs, 2200), Importo(cs, 1800), Importo(cs, 372), Importo(cs, 80)}
            Assert.Contains(Atteso, Testo)
        Next
    End Sub

End Class
