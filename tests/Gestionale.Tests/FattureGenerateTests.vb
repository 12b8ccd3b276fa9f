Imports System.Reflection
Imports Xunit
Imports Configurazioni
Imports Gestionale.Tests.ModuliGuida

''' <summary>
''' Fatture periodiche (GenerazioneAutomatica) e fatture da DDT (GenerazioneDaDdt) aperte dal menu della fatturazione e
''' guidate dai loro controlli; si rileggono i documenti, i file del mese e i PDF.
''' </summary>
Public Class FattureGenerateTests

    Private Const Tutti As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>
    ''' Shorthand for Campo, so the tests read a form's private controls by field name, e.g. C(Of
    ''' ComboBox)(g, "cmbMese").
    ''' </summary>
    Private Shared Function C(Of T)(ByVal o As Object, ByVal Nome As String) As T
        Return Campo(Of T)(o, Nome)
    End Function

    ''' <summary>
    ''' Simulates a user click on the toolbar. It picks the first button whose Tag matches and calls
    ''' the protected OnButtonClick, which raises ButtonClick just as a real click does. An unknown
    ''' tag makes First throw InvalidOperationException.
    ''' </summary>
    Private Shared Sub Premi(ByVal f As Form, ByVal Tag As String)
        Dim Barra As ToolBar = C(Of ToolBar)(f, "tlbStandard")
        GetType(ToolBar).GetMethod("OnButtonClick", Tutti).Invoke(Barra, {New ToolBarButtonClickEventArgs(Barra.Buttons.Cast(Of ToolBarButton).First(Function(b) CStr(b.Tag) = Tag))})
    End Sub

    Private Shared Function TestoPdf(ByVal FilePdf As String) As String
        ' Extracts the PDF text with pdftotext in layout mode, writing to standard output ("-") so
        ' no text file is left behind. Backslashes become slashes because the paths here are built
        ' with "\" separators. Layout mode keeps each amount on its printed line.
        Using p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & FilePdf.Replace("\", "/") & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function

    ' IVA 1 al 22%, pagamento 1 (metà a 30 e metà a 60 giorni), l'amministratore 1 e due materiali.
    Private Shared Function Prepara() As ConfigurazioniSoftware
        ' The options are saved so that the forms opened later read the 22% rate and the
        ' two-decimal VAT rounding.
        Dim cs = Avvia()
        With cs.CurrentOptions
            .AliquotaIVA = 22 : .DecimaliArrotondamentoIVA = 2 : .Save()
        End With
        Dim Iva As New Configurazioni.CodiciIva With {.ConfigurazioniSoftware = cs}
        Iva.LoadTable()
        ' Saved as VAT code 1, the code that the DDT rows and VAT summaries written by Ddt refer
        ' to.
        Iva.Save(New CodiceIvaClass With {.Descrizione = "IVA ordinaria", .Sigla = "22", .DescrizioneStampa = "IVA <<K1>>%", .HasAliquotaStandard = True})
        Dim Pagamento As New PagamentoConfiguraClass With {.Descrizione = "Bonifico 30-60", .PagamentoTipo = "BONIFICO"}
        ' Two instalments of 50%: a 122 total becomes 61 + 61, due 30 April and 30 May for a
        ' document dated 31 March.
        Pagamento.Dettaglio.Add(New PagamentoConfiguraDettaglioClass With {.Percentuale = 50, .Giorni = 30})
        Pagamento.Dettaglio.Add(New PagamentoConfiguraDettaglioClass With {.Percentuale = 50, .Giorni = 60})
        With New Configurazioni.PagamentiConfigura With {.ConfigurazioniSoftware = cs}
            .LoadTable()
            .Save(Pagamento)
        End With
        With New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
            .LoadTable()
            ' A row with code 1 is placed in the table before the administrator with code 1 is
            ' saved; clients with AmministratoreID = 1 refer to it.
            .dtArchivio.Rows.Add()("Codice") = 1
            .Save(New AmministratoreClass With {.Codice = 1, .RagioneSociale = "Studio Verdi"})
        End With
        With New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
            .LoadTable()
            ' Positional columns: code, description, unit price and a last value of 1. The <<K1>>
            ' in the description is printed as the month name, asserted as "Canone manutenzione
            ' Marzo" for March.
            .dtArchivio.Rows.Add(1, "Canone manutenzione <<K1>>", 100, 1)
            .dtArchivio.Rows.Add(2, "Verifica estintori", 40, 1)
            .SaveTable()
        End With
        Return cs
    End Function

    ''' <summary>
    ''' Saves the client, then takes the code of the last loaded client as the new one's, so the
    ''' materials attach to the client just added. An empty material list is allowed for a client
    ''' with nothing to bill.
    ''' </summary>
    Private Shared Sub Cliente(ByVal cs As ConfigurazioniSoftware, ByVal c As ClienteClass, ByVal ParamArray Materiali() As MaterialeStandardClass)
        With New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}
            .Save(c)
            .SaveMaterialiStandard(.Load().Last.Codice, Materiali.ToList)
        End With
    End Sub

    ''' <summary>
    ''' Standard material with its total computed up front (40 × 2 = 80). Mesi lists month numbers,
    ''' as in "3,6", and MesiDiFatturazione asserts that such a row is billed only in those months.
    ''' </summary>
    Private Shared Function Materiale(ByVal Codice As Integer, ByVal Descrizione As String, ByVal Prezzo As Double, ByVal Quantita As Double, Optional ByVal Mesi As String = "") As MaterialeStandardClass
        Return New MaterialeStandardClass With {.MaterialeCodice = Codice, .MaterialeDescrizione = Descrizione, .MaterialeImportoUnitario = Prezzo, .MaterialeQuantita = Quantita, .MaterialeImportoTotale = Prezzo * Quantita, .MesiFatturazione = Mesi}
    End Function

    ''' <summary>
    ''' Every document dated 2023-2024, DDTs included, in the order Load returns them; the
    ''' assertions index into this order.
    ''' </summary>
    Private Shared Function Documenti(ByVal cs As ConfigurazioniSoftware) As List(Of DocumentoClass)
        Return New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}.Load(New Date(2023, 1, 1), New Date(2024, 12, 31))
    End Function

    ''' <summary>
    ''' Apre il menu della fatturazione dal menu principale, sceglie la voce e lascia ad Agisci la
    ''' form che si apre; ogni altra finestra modale passa a Finestra (MessageBox: testo, Sì).
    ''' </summary>
    Private Shared Function DalMenu(ByVal cs As ConfigurazioniSoftware, ByVal Voce As String, ByVal Agisci As Action(Of Form), Optional ByVal Finestra As Action(Of Form) = Nothing) As List(Of String)
        ' One entry per message box or other dialog that the last branch below answers.
        Dim Testi As New List(Of String)
        Dim Principale = DirectCast(cs.frmAvvio, Avvio.MenuPrincipale)
        Principale.Show()
        ' ConFinestra passes each window that opens while the main menu's "Fatturazione" item is
        ' clicked to this handler. The expected chain is the invoicing menu, then the generation
        ' form, then the PDF parameters, with message boxes in between.
        ConFinestra(Of Form)(Sub(f)
                                 If TypeOf f Is Fatturazione.Menu Then
                                     C(Of RadioButton)(f, Voce).Checked = True
                                     C(Of Button)(f, "btnOK").PerformClick()
                                     f.Close()
                                 ElseIf TypeOf f Is Fatturazione.GenerazioneAutomatica OrElse TypeOf f Is Fatturazione.GenerazioneDaDdt Then
                                     Agisci(f)
                                     f.Close()
                                 ElseIf TypeOf f Is Fatturazione.ParametriStampaPdf AndAlso Finestra IsNot Nothing Then
                                     Finestra(f)
                                 Else
                                     ' Message boxes keep their text in a private msgbox_text
                                     ' field; other dialogs are recorded by type name instead.
                                     Dim Messaggio = f.GetType.GetField("msgbox_text", Tutti)
                                     Testi.Add(If(Messaggio IsNot Nothing, CStr(Messaggio.GetValue(f)), f.GetType.Name))
                                     ' Setting DialogResult on a modal dialog closes it, so the
                                     ' code that opened it carries on as if the user had answered
                                     ' Yes.
                                     f.DialogResult = DialogResult.Yes
                                 End If
                             End Sub, Sub() Principale.mnuPrincipale.Items.Cast(Of ToolStripItem).First(Function(v) v.Text = "Fatturazione").PerformClick())
        Principale.Close()
        Return Testi
    End Function

    ' Un DDT salvato come lo salva la scheda: righe "descrizione|prezzo|quantità" con IVA 1 al 22%.
    Private Shared Sub Ddt(ByVal cs As ConfigurazioniSoftware, ByVal Data As Date, ByVal Numero As Integer, ByVal Codice As Integer, ByVal Nome As String, ByVal ParamArray Righe() As String)
        Dim Archivio As New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}
        ' The ID comes from GetFreeID for the DDT's year and month, so several DDTs in one month
        ' get distinct IDs.
        Dim d As New DocumentoClass With {.IsDdt = True, .Data = Data, .Numero = Numero, .ID = Archivio.GetFreeID(Data.Year, Data.Month), .ClienteCodice = Codice, .ClienteRagioneSociale = Nome}
        For Each r In Righe
            ' "Cavo 3x1.5|2|10" splits into the description, price 2 and quantity 10, for a total
            ' of 20. CDbl parses with the current culture, and the prices and quantities in these
            ' tests are whole numbers.
            Dim v = r.Split("|"c)
            d.Materiali.Add(New FatturaMaterialeClass With {.MaterialeDescrizione = v(0), .MaterialeImportoUnitario = CDbl(v(1)), .MaterialeQuantita = CDbl(v(2)), .MaterialeImportoTotale = CDbl(v(1)) * CDbl(v(2)), .MaterialeCodiceIva = 1})
        Next
        Dim Imponibile = d.Materiali.Sum(Function(m) m.MaterialeImportoTotale)
        ' One VAT line at 22%, rounded to cents: an imponibile of 20 gives VAT 4.4 and a total of
        ' 24.4.
        d.Importi.Add(New DocumentoImportoClass With {.CodiceIva = 1, .Sigla = "22", .AliquotaIVA = 22, .IvaDicitura = "IVA 22%", .Imponibile = Imponibile, .ImportoIVA = Math.Round(Imponibile * 0.22, 2)})
        d.TotaleFattura = Imponibile + d.Importi(0).ImportoIVA
        Archivio.Save(New List(Of DocumentoClass) From {d})
    End Sub

    Private Shared Function Riga(ByVal d As DocumentoClass) As String
        ' One-line summary: kind (DDT, PF for pro-forma, F), number, client, imponibile, VAT and
        ' total, e.g. "F 2 ... 100 22 122".
        Return String.Join(" ", If(d.IsDdt, "DDT", If(d.IsProForma, "PF", "F")), d.Numero, d.ClienteRagioneSociale, d.Imponibile, d.ImportoIVA, d.TotaleFattura)
    End Function

    Private Shared Function Righe(ByVal d As DocumentoClass) As String()
        ' One string per row: description, quantity and line total.
        Return d.Materiali.Select(Function(m) m.MaterialeDescrizione & " " & m.MaterialeQuantita & " " & m.MaterialeImportoTotale).ToArray
    End Function

    Private Shared Function Rate(ByVal cs As ConfigurazioniSoftware, ByVal d As DocumentoClass) As String()
        ' Instalments are found through the document's date, ID and PagamentiRiferimenti, then
        ' formatted as "yyyy-MM-dd amount".
        Return New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.LoadForFattura(d.Data, d.ID, d.PagamentiRiferimenti).Select(Function(p) p.DataScadenza.ToString("yyyy-MM-dd") & " " & p.Importo).ToArray
    End Function

    ' Mese e anno come li sceglie l'utente (il cambio di mese ricostruisce l'albero).
    Private Shared Sub Mese(ByVal g As Form, ByVal Numero As Integer, Optional ByVal Anno As Integer = 2024)
        C(Of ComboBox)(g, "cmbAnno").Text = Anno.ToString
        ' The month first moves to a different value (2 when the target is 1, otherwise 1). The
        ' final assignment therefore always changes SelectedValue, even when the target month is
        ' already selected.
        C(Of ComboBox)(g, "cmbMese").SelectedValue = If(Numero = 1, 2, 1)
        C(Of ComboBox)(g, "cmbMese").SelectedValue = Numero
    End Sub

    Private Shared Function Nodi(ByVal g As Form) As String()
        Dim Albero = C(Of TreeView)(g, "tvwClienti")
        Dim Tutti As New List(Of String)
        ' Only leaf nodes are kept, as "text imageKey colour", e.g. "3 - ... ON WindowText" for an
        ' unbilled client. Visita calls itself through the captured variable, which is assigned
        ' before the first call. The local Tutti hides the class constant.
        Dim Visita As Action(Of TreeNodeCollection) = Sub(l)
                                                          For Each n As TreeNode In l
                                                              If n.Nodes.Count = 0 Then Tutti.Add(n.Text & " " & n.ImageKey & " " & n.ForeColor.Name)
                                                              Visita(n.Nodes)
                                                          Next
                                                      End Sub
        Visita(Albero.Nodes)
        Return Tutti.ToArray
    End Function

    <Fact>
    Public Sub FatturePeriodicheDalMenuPdfPerClienteESecondoGiro()
        Dim cs = Prepara()
        ' Client 1 has administrator 1, payment model 1 and the fee material at 100.
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Rossi Impianti Srl", .Citta = "Torino", .AmministratoreID = 1, .PagamentoConfigurazione = 1},
                Materiale(1, "Canone manutenzione <<K1>>", 100, 1))
        ' Client 2 bills 50 a month in the quarter months 03/06/09/12, plus a material only in
        ' March. March therefore gives 3 × 50 = 150, plus 40 = 190, VAT 41.8, total 231.8.
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Bianchi Srl", .Citta = "Asti", .ImportoFissoMensile = 50, .MesiFatturazione = "03060912"},
                Materiale(2, "Verifica estintori", 40, 1, "3"))
        ' Client 3 has neither a fixed amount nor materials, so it gets no document.
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Verdi Snc"})
        Dim Albero As String() = Nothing
        Dim Testi = DalMenu(cs, "optFattureAutomatiche",
                            Sub(g)
                                Mese(g, 3)
                                ' Ordine per ragione sociale: Bianchi prende il numero 1.
                                C(Of ComboBox)(g, "cmbOrdineFattureAutomatiche").SelectedValue = 3
                                Premi(g, "PDF")
                                ' Tree read after the first run: the billed clients show OFF in
                                ' red.
                                Albero = Nodi(g)
                                ' Secondo giro: i clienti già fatturati restano spenti, nessun documento nuovo.
                                Premi(g, "VIDEO")
                            End Sub,
                            Sub(p)
                                ' Grouping 2 writes one PDF per client code, read back below as
                                ' 1.pdf and 2.pdf.
                                C(Of ComboBox)(p, "cmbRaggruppamento").SelectedValue = 2
                                C(Of Button)(p, "btnOK").PerformClick()
                            End Sub)
        ' Only the first line of each collected message is compared; indexes follow the order in
        ' which the dialogs appeared across both runs.
        Assert.Equal(cs.DescrizioniInLingua(1500) & " 1", Testi(0).Split(ChrW(10))(0))
        Assert.Equal(cs.DescrizioniInLingua(1500) & " 3", Testi(2).Split(ChrW(10))(0))
        ' Client 3, with nothing billed, is the only one still ON.
        Assert.Equal({"1 - Rossi Impianti Srl OFF Red", "2 - Bianchi Srl OFF Red", "3 - Verdi Snc ON WindowText"}, Albero)

        Dim Docs = Documenti(cs)
        ' Only two invoices: client 3 gets none, and the second run adds none.
        Assert.Equal({"F 1 Bianchi Srl 190 41.8 231.8", "F 2 Rossi Impianti Srl 100 22 122"}, Docs.Select(AddressOf Riga))
        Assert.Equal({"Verifica estintori 1 40"}, Righe(Docs(0)))
        Assert.Equal(150.0, Docs(0).InterventiOrdinari)
        Assert.Equal({"Canone manutenzione Marzo 1 100"}, Righe(Docs(1)))
        ' 122 is split in halves; 31 March + 30 days and + 60 days give 30 April and 30 May.
        Assert.Equal({"2024-04-30 61", "2024-05-30 61"}, Rate(cs, Docs(1)))
        ' The administrator is copied from the client onto the invoice.
        Assert.Equal(1, Docs(1).AmministratoreID)
        ' The month file lists the billed client codes in numbering order: 2, then 1.
        Assert.Contains("<ClientiFatture>2,1,</ClientiFatture>", IO.File.ReadAllText(cs.PercorsoFilesDB & "2024\DocumentiGenerati 03.xml"))
        ' The numbering order chosen in the form is written back to the options.
        Assert.Equal(3, CInt(cs.CurrentOptions.OrdineFattureAutomatiche))

        ' Un PDF per codice cliente, con le righe e i totali.
        Dim Pdf = TestoPdf(cs.PercorsoFilesPdf & "1.pdf")
        ' "61.00" is each of the two instalments.
        For Each Atteso In {"Rossi Impianti Srl", "Canone manutenzione Marzo", "100.00", "22.00", "122.00", "61.00"}
            Assert.Contains(Atteso, Pdf)
        Next
        Pdf = TestoPdf(cs.PercorsoFilesPdf & "2.pdf")
        ' The three months of the quarter appear by name next to the fixed 150.
        For Each Atteso In {"Bianchi Srl", "Gennaio, Febbraio, Marzo", "150.00", "Verifica estintori", "190.00", "41.80", "231.80"}
            Assert.Contains(Atteso, Pdf)
        Next
        ' Exactly two PDFs: none for client 3 and none added by the second run.
        Assert.Equal(2, IO.Directory.GetFiles(cs.PercorsoFilesPdf).Length)
    End Sub

    <Fact>
    Public Sub FattureDaDdtDalMenuUnaPerClienteConRiferimenti()
        Dim cs = Prepara()
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Rossi Impianti Srl", .Citta = "Torino", .PagamentoConfigurazione = 1})
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Bianchi Srl", .Citta = "Asti"})
        ' Two March DDTs for client 1: 2 × 10 = 20, then 2 × 5 + 15 = 25. The invoice is 45, VAT
        ' 9.9, total 54.9. The February DDT of client 2 falls outside the first period.
        Ddt(cs, New Date(2024, 3, 5), 1, 1, "Rossi Impianti Srl", "Cavo 3x1.5|2|10")
        Ddt(cs, New Date(2024, 3, 12), 2, 1, "Rossi Impianti Srl", "Cavo 3x1.5|2|5", "Interruttore|15|1")
        Ddt(cs, New Date(2024, 2, 20), 3, 2, "Bianchi Srl", "Lampada|8|2")
        Dim Albero As New List(Of String)
        Dim Testi = DalMenu(cs, "optDdtGeneraFatture",
                            Sub(g)
                                ' The period runs from 1 to 31 March, and the invoice date of 31
                                ' March is the base for the due dates.
                                C(Of DateTimePicker)(g, "txtDataDa").Value = New Date(2024, 3, 1)
                                C(Of DateTimePicker)(g, "txtDataA").Value = New Date(2024, 3, 31)
                                C(Of DateTimePicker)(g, "txtData").Value = New Date(2024, 3, 31)
                                ' Emissione accorpata: una riga per articolo e prezzo.
                                C(Of ComboBox)(g, "cmbTipoEmissione").SelectedValue = 1
                                ' Tree before generating: only client 1 has unlinked DDTs in
                                ' March.
                                Albero.AddRange(Nodi(g))
                                Premi(g, "PDF")
                                ' Di nuovo: i DDT sono già collegati, nessuna fattura nuova.
                                Premi(g, "VIDEO")
                                ' With the start moved to 1 February and the March DDTs already
                                ' linked, only client 2 remains.
                                C(Of DateTimePicker)(g, "txtDataDa").Value = New Date(2024, 2, 1)
                                Albero.AddRange(Nodi(g))
                            End Sub, Sub(p) p.Close())
        ' Solo il cliente con DDT non collegati nel periodo; poi solo quello di febbraio.
        Assert.Equal({"Rossi Impianti Srl ON WindowText", "Bianchi Srl ON WindowText"}, Albero)
        Assert.Equal(cs.DescrizioniInLingua(142) & " 1", Testi(0).Split(ChrW(10))(0))

        Dim Docs = Documenti(cs)
        ' Single: the second run created no invoice.
        Dim Fattura = Docs.Single(Function(d) Not d.IsDdt)
        Assert.Equal("F 1 Rossi Impianti Srl 45 9.9 54.9", Riga(Fattura))
        ' The first row is the reference header, with quantity and total 0. The two cable rows at
        ' price 2 merge into 15 units for 30. Short dates are replaced with fixed text, so the
        ' check holds in any culture.
        Assert.Equal({"Riferimento DDT n. 1, 2 - dal 03/05/2024 al 03/12/2024 0 0", "Cavo 3x1.5 15 30", "Interruttore 1 15"}, Righe(Fattura).Select(Function(r) r.Replace(New Date(2024, 3, 5).ToShortDateString, "03/05/2024").Replace(New Date(2024, 3, 12).ToShortDateString, "03/12/2024")))
        ' 54.9 / 2 = 27.45 each, due 30 April and 30 May.
        Assert.Equal({"2024-04-30 27.45", "2024-05-30 27.45"}, Rate(cs, Fattura))
        ' Collegamenti nei due sensi; il DDT di febbraio resta libero.
        Dim DdtMarzo = Docs.Where(Function(d) d.IsDdt AndAlso d.Data.Month = 3).ToList
        ' The invoice references both March DDT IDs, in their order.
        Assert.Equal(DdtMarzo.Select(Function(d) d.ID), Fattura.DocumentoRiferimenti.Select(Function(r) r.DocumentoRiferimentoID))
        ' Each March DDT points back to the invoice, with day 31 as the reference date.
        Assert.All(DdtMarzo, Sub(d) Assert.Equal(Fattura.ID & " 31", d.DocumentoRiferimenti.Single.DocumentoRiferimentoID & " " & d.DocumentoRiferimenti.Single.DocumentoRiferimentoData.Day))
        Assert.Empty(Docs.Single(Function(d) d.Data.Month = 2).DocumentoRiferimenti)

        ' The parameters window was closed without OK; the PDF read back is named by year and
        ' month.
        Dim Pdf = TestoPdf(cs.PercorsoFilesPdf & "2024_03.pdf")
        For Each Atteso In {"Rossi Impianti Srl", "Riferimento DDT n. 1, 2", "Cavo 3x1.5", "Interruttore", "45.00", "9.90", "54.90", "27.45"}
            Assert.Contains(Atteso, Pdf)
        Next
    End Sub

    ' Mesi di fatturazione: trimestrale, annuale (dall'anno prima), mesi da fatturare, mesi del materiale.
    <Fact>
    Public Sub MesiDiFatturazione()
        Dim cs = Prepara()
        ' Quarterly client: 3 months × 10 = 30, both in March and in June.
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Trimestrale", .ImportoFissoMensile = 10, .MesiFatturazione = "03060912"})
        ' Annual client billed in June: 12 × 10 = 120.
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Annuale", .ImportoFissoMensile = 10, .MesiFatturazione = "06"})
        ' MesiDaFatturare holds only months 01 and 02, so there is no document in March or June.
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Primo bimestre", .ImportoFissoMensile = 10, .MesiDaFatturare = "0102"})
        ' Material months: March bills only 2 × 40 = 80, and June adds the 100 fee for 180.
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Mensile"}, Materiale(2, "Verifica estintori", 40, 2, "3,6"), Materiale(1, "Canone", 100, 1, "6"))
        Dim g As New Fatturazione.GenerazioneAutomatica With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True}
        g.Show()
        For Each m In {3, 6}
            Mese(g, m)
            C(Of ComboBox)(g, "cmbOrdineFattureAutomatiche").SelectedValue = 2
            ' Each run's dialogs are answered Yes.
            Messaggi(DialogResult.Yes, Sub() Premi(g, "VIDEO"))
        Next
        g.Close()
        Assert.Equal({"3 Trimestrale 30 ", "3 Mensile 80 Verifica estintori 2 80",
                      "6 Trimestrale 30 ", "6 Annuale 120 ", "6 Mensile 180 Verifica estintori 2 80|Canone 1 100"},
                     Documenti(cs).Select(Function(d) d.Data.Month & " " & d.ClienteRagioneSociale & " " & d.Imponibile & " " & String.Join("|", Righe(d))))
        ' The documents are dated on the last day of the billed month.
        Assert.Equal(New Date(2024, 6, 30), Documenti(cs).Last.Data.Date)
    End Sub

    ' Raggruppamenti dei PDF (ID 0-4 di ParametriStampaPdf) e ordine di numerazione (opzione 0-3), un mese per caso.
    <Fact>
    Public Sub RaggruppamentiEOrdine()
        Dim cs = Prepara()
        ' Clients 1 and 3 share administrator 1. All three bill 10 a month, so each of months 1-5
        ' gives three invoices.
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Rossi Impianti Srl", .AmministratoreID = 1, .ImportoFissoMensile = 10})
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Bianchi Srl", .ImportoFissoMensile = 10})
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Alfa Condominio", .AmministratoreID = 1, .ImportoFissoMensile = 10})
        Dim g As New Fatturazione.GenerazioneAutomatica With {.ConfigurazioniSoftware = cs}
        g.Show()
        Dim File As New List(Of String)
        ' Month i+1 uses numbering order i Mod 4 (0, 1, 2, 3, 0) and PDF grouping i (0-4), one
        ' combination per month.
        For Each i In Enumerable.Range(0, 5)
            Mese(g, i + 1)
            C(Of ComboBox)(g, "cmbOrdineFattureAutomatiche").SelectedValue = i Mod 4
            ' The PDF folder is emptied first, so each entry lists only that run's files.
            Array.ForEach(IO.Directory.GetFiles(cs.PercorsoFilesPdf), AddressOf IO.File.Delete)
            ConFinestra(Of Fatturazione.ParametriStampaPdf)(Sub(p)
                                                                C(Of ComboBox)(p, "cmbRaggruppamento").SelectedValue = i
                                                                C(Of Button)(p, "btnOK").PerformClick()
                                                            End Sub, Sub() Premi(g, "PDF"))
            ' File names are sorted, so the comparison does not depend on directory order.
            File.Add(String.Join("|", IO.Directory.GetFiles(cs.PercorsoFilesPdf).Select(AddressOf IO.Path.GetFileName).OrderBy(Function(n) n)))
        Next
        g.Close()
        ' By grouping: 0 gives the administrator's file plus 2.pdf, 1 one file per company name, 2
        ' one per client code, 3 three dated files, and 4 a single file named by year and month
        ' name.
        Assert.Equal({"2.pdf|Studio Verdi.pdf", "Alfa Condominio.pdf|Bianchi Srl.pdf|Rossi Impianti Srl.pdf", "1.pdf|2.pdf|3.pdf", "2024-10.pdf|2024-11.pdf|2024-12.pdf", "2024_Maggio.pdf"}, File)
                ' Order 2 numbers by client code (1, 2, 3) and order 3 by company name. Order 0,
                ' used in January and May, gives the same sequence both times.
                Assert.Equal({"Bianchi Srl Rossi Impianti Srl Alfa Condominio", "Bianchi Srl Alfa Condominio Rossi Impianti Srl", "Rossi Impianti Srl Bianchi Srl Alfa Condominio", "Alfa Condominio Bianchi Srl Rossi Impianti Srl", "Bianchi Srl Rossi Impianti Srl Alfa Condominio"},
                     Documenti(cs).GroupBy(Function(d) d.Data.Month).Select(Function(m) String.Join(" ", m.OrderBy(Function(d) d.Numero).Select(Function(d) d.ClienteRagioneSociale))))
    End Sub

    ' Ragioni sociali uguali nei primi 30 caratteri: un PDF per cliente, nelle fatture periodiche come in quelle da DDT.
    <Fact>
    Public Sub PdfPerRagioneSocialeUgualeNeiPrimi30Caratteri()
        Dim cs = Prepara()
        ' The two names are equal in their first 30 characters, "Condominio Residenziale Le Pal".
        For Each Nome In {"Condominio Residenziale Le Palme Nord", "Condominio Residenziale Le Palme Sud"}
            Cliente(cs, New ClienteClass With {.RagioneSociale = Nome, .ImportoFissoMensile = 10})
        Next
        Ddt(cs, New Date(2024, 4, 5), 1, 1, "Condominio Residenziale Le Palme Nord", "Cavo|2|10")
        Ddt(cs, New Date(2024, 4, 6), 2, 2, "Condominio Residenziale Le Palme Sud", "Lampada|8|2")
        Dim PerRagioneSociale = Sub(p As Fatturazione.ParametriStampaPdf)
                                    ' Grouping 1: one PDF per company name.
                                    C(Of ComboBox)(p, "cmbRaggruppamento").SelectedValue = 1
                                    C(Of Button)(p, "btnOK").PerformClick()
                                End Sub
        ' File names are cut at 30 characters; the second client's file gets "_2" instead of
        ' overwriting the first.
        Dim Pdf = Function(Nome As String) TestoPdf(cs.PercorsoFilesPdf & "Condominio Residenziale Le Pal" & Nome & ".pdf")
        Dim g As New Fatturazione.GenerazioneAutomatica With {.ConfigurazioniSoftware = cs}
        g.Show()
        Mese(g, 3)
        ConFinestra(Of Fatturazione.ParametriStampaPdf)(PerRagioneSociale, Sub() Premi(g, "PDF"))
        g.Close()
        Assert.Contains("Le Palme Nord", Pdf(""))
        Assert.Contains("Le Palme Sud", Pdf("_2"))
        Dim d As New Fatturazione.GenerazioneDaDdt With {.ConfigurazioniSoftware = cs}
        d.Show()
        C(Of DateTimePicker)(d, "txtDataDa").Value = New Date(2024, 4, 1)
        C(Of DateTimePicker)(d, "txtDataA").Value = New Date(2024, 4, 30)
        C(Of DateTimePicker)(d, "txtData").Value = New Date(2024, 4, 30)
        ConFinestra(Of Fatturazione.ParametriStampaPdf)(PerRagioneSociale, Sub() Premi(d, "PDF"))
        d.Close()
        ' The DDT run writes the same two file names, now read with the DDT rows.
        Assert.Contains("Cavo", Pdf(""))
        Assert.Contains("Lampada", Pdf("_2"))
    End Sub

    ' Pro-forma: serie sua, non fermata da una fattura più recente (la fattura sì); cliente segnato in arancio.
    <Fact>
    Public Sub ProFormaNumerazioneSuaEDataControllata()
        Dim cs = Prepara()
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Rossi Impianti Srl", .HasProforma = True, .ImportoFissoMensile = 10})
        ' An invoice numbered 1 and dated April already exists for code 1, later than the March
        ' documents generated below.
        Call New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}.Save(New List(Of DocumentoClass) From {New DocumentoClass With {.Data = New Date(2024, 4, 15), .Numero = 1, .ID = 1, .ClienteCodice = 1, .ClienteRagioneSociale = "Rossi Impianti Srl"}})
        Dim g As New Fatturazione.GenerazioneAutomatica With {.ConfigurazioniSoftware = cs}
        g.Show()
        Mese(g, 3)
        ' Emission type 2 produces a pro-forma: PF 1 for 10 + 2.2, which the later April invoice
        ' does not block.
        C(Of ComboBox)(g, "cmbTipoEmissione").SelectedValue = 2
        Messaggi(DialogResult.Yes, Sub() Premi(g, "VIDEO"))
        ' After billing, the pro-forma client shows OFF in orange.
        Assert.Equal({"1 - Rossi Impianti Srl OFF Orange"}, Nodi(g))
        ' Type 0, the ordinary invoice, for the same month.
        C(Of ComboBox)(g, "cmbTipoEmissione").SelectedValue = 0
        Nodi(g)
        Dim Testi = Messaggi(DialogResult.Yes, Sub() Premi(g, "VIDEO"))
        g.Close()
        ' One message, strings 1487 and 139 on two lines; carriage returns are removed so either
        ' line ending matches.
        Assert.Equal(cs.DescrizioniInLingua(1487) & vbLf & cs.DescrizioniInLingua(139), Testi.Single.Replace(vbCr, ""))
        ' Besides the pro-forma, only the pre-saved April invoice (amounts 0) exists: no March
        ' invoice was created.
        Assert.Equal({"PF 1 Rossi Impianti Srl 10 2.2 12.2", "F 1 Rossi Impianti Srl 0 0 0"}, Documenti(cs).Select(AddressOf Riga))
    End Sub

    ' DDT: emissione separata (intestazione per DDT), cliente non codificato preso per nome, DDT già collegato escluso.
    <Fact>
    Public Sub DdtSeparatiClienteNonCodificatoECollegati()
        Dim cs = Prepara()
        Cliente(cs, New ClienteClass With {.RagioneSociale = "Rossi Impianti Srl"})
        Ddt(cs, New Date(2024, 3, 5), 1, 1, "Rossi Impianti Srl", "Cavo|2|10")
        ' Customer without a code (0), written twice with different case and a trailing space;
        ' both DDTs end up on one invoice.
        Ddt(cs, New Date(2024, 3, 6), 2, 0, "Mario Neri", "Lampada|8|2")
        Ddt(cs, New Date(2024, 3, 7), 3, 0, "mario neri ", "Presa|5|1")
        Ddt(cs, New Date(2024, 3, 8), 4, 1, "Rossi Impianti Srl", "Cavo|2|10")
        Dim Archivio As New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}
        ' Only DDT 4 is dated 8 March. A reference to document 99 marks it as already invoiced, so
        ' it is excluded.
        Dim Collegato = Archivio.Load(New Date(2024, 3, 8), New Date(2024, 3, 8)).Single
        Collegato.DocumentoRiferimenti.Add(New DocumentoRiferimentoClass With {.DocumentoRiferimentoID = 99, .DocumentoRiferimentoData = New Date(2024, 3, 8)})
        Archivio.Save(New List(Of DocumentoClass) From {Collegato})
        Dim g As New Fatturazione.GenerazioneDaDdt With {.ConfigurazioniSoftware = cs}
        g.Show()
        C(Of DateTimePicker)(g, "txtDataDa").Value = New Date(2024, 3, 1)
        C(Of DateTimePicker)(g, "txtDataA").Value = New Date(2024, 3, 31)
        C(Of DateTimePicker)(g, "txtData").Value = New Date(2024, 3, 31)
        ' Type 0 is separate emission: a header row for each DDT.
        C(Of ComboBox)(g, "cmbTipoEmissione").SelectedValue = 0
        ' Order 3 numbers the uncoded customer first.
        C(Of ComboBox)(g, "cmbOrdineFattureAutomatiche").SelectedValue = 3
        ' The uncoded customer's node carries the name from its first DDT.
        Assert.Equal({"Rossi Impianti Srl ON WindowText", "Mario Neri ON WindowText"}, Nodi(g))
        Messaggi(DialogResult.Yes, Sub() Premi(g, "VIDEO"))
        g.Close()
        Dim Fatture = Documenti(cs).Where(Function(d) Not d.IsDdt).OrderBy(Function(d) d.Numero).ToList
        ' 16 + 5 = 21, VAT 4.62; client 1 has only DDT 1: 20 + 4.4.
        Assert.Equal({"F 1 Mario Neri 21 4.62 25.62", "F 2 Rossi Impianti Srl 20 4.4 24.4"}, Fatture.Select(AddressOf Riga))
        ' Header, Lampada, header, Presa.
        Assert.Equal(4, Righe(Fatture(0)).Length)
        Assert.StartsWith("Riferimento DDT n. 2 del", Righe(Fatture(0))(0))
        Assert.Equal({"Lampada 2 16", "Presa 1 5"}, {Righe(Fatture(0))(1), Righe(Fatture(0))(3)})
        Assert.Equal({2, 3}, Fatture(0).DocumentoRiferimenti.Select(Function(r) r.DocumentoRiferimentoID))
    End Sub

End Class
