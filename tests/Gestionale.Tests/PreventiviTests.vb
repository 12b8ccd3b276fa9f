Imports System.IO
Imports Xunit
Imports Configurazioni
Imports Gestionale.Tests.ModuliGuida
Imports WordExport
Imports W = DocumentFormat.OpenXml.Wordprocessing

''' <summary>
''' Preventivi come li apre il menu, e i documenti Word di ExportData scritti
''' dai modelli in Doc\ con dati fatti dal programma, riletti dal file.
''' </summary>
Public Class PreventiviTests

    ' Installazione nuova con i modelli Word del programma in Doc\.
    Private Shared Function AvviaConModelli() As ConfigurazioniSoftware
        ' Each call starts from a new installation. File.Copy does not overwrite, and the target
        ' is built by concatenation, so PercorsoFilesDoc must end with a path separator.
        Dim cs = Avvia()
        For Each Modello In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Doc"))
            File.Copy(Modello, cs.PercorsoFilesDoc & Path.GetFileName(Modello))
        Next
        Return cs
    End Function

    Private Shared Function TestoWord(ByVal FileDoc As String) As String
        ' The document is opened read-only. Each paragraph's InnerText joins its runs, so a phrase
        ' split across runs still matches, but a phrase that spans two paragraphs only matches
        ' with vbLf between them.
        Using d = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(FileDoc, False)
            Return String.Join(vbLf, d.MainDocumentPart.Document.Body.Descendants(Of W.Paragraph).Select(Function(p) p.InnerText))
        End Using
    End Function

    Private Shared Function TestoPdf(ByVal FilePdf As String) As String
        ' pdftotext must be on the PATH. "-" sends the text to standard output, and -layout keeps
        ' the columns of a line on one line. The output is read in full before the process is
        ' disposed.
        Using p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & Path.GetFullPath(FilePdf) & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function

    Private Shared Sub Scrivi(ByVal f As Object, ByVal ParamArray NomiTesti() As String)
        ' Arguments come in name/text pairs. An odd count makes the last NomiTesti(i + 1) go out
        ' of range.
        For i = 0 To NomiTesti.Length - 1 Step 2
            Campo(Of Control)(f, NomiTesti(i)).Text = NomiTesti(i + 1)
        Next
    End Sub

    ' Pulsante della barra come il clic dell'utente (tlbStandard_ButtonClick).
    Private Shared Sub Premi(ByVal f As Object, ByVal Tag As String)
        ' The form's own ButtonClick handler is called directly with a Nothing sender and the
        ' button that has the matching Tag. First throws if no button has that Tag.
        f.GetType.GetMethod("tlbStandard_ButtonClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {Nothing, New ToolBarButtonClickEventArgs(Campo(Of ToolBar)(f, "tlbStandard").Buttons.Cast(Of ToolBarButton).First(Function(b) CStr(b.Tag) = Tag))})
    End Sub

    Private Shared Function Importo(ByVal cs As ConfigurazioniSoftware, ByVal v As Double) As String
        ' Amounts are formatted with the program's number format, so they match the text the
        ' exports write.
        Return v.ToString(cs.GetFormatoNumeri())
    End Function

    Private Shared Function Archivio(ByVal cs As ConfigurazioniSoftware) As DataTable
        Dim p As New Configurazioni.Preventivi With {.ConfigurazioniSoftware = cs}
        ' The archive table is reloaded from storage, so the checks see only what was saved.
        p.LoadTable()
        Return p.dtArchivio
    End Function

    ''' <summary>
    ''' The "&lt;br&gt;" separators split the text into lines. The PDF and Word checks look for each
    ''' line separately.
    ''' </summary>
    Private Const Righe As String = "Sostituzione caldaia: 1.200,00<br>Manutenzione annuale: 300,00<br>Totale preventivo: 1.500,00"

    <Fact>
    Public Sub PreventivoDalMenuSalvatoInPdfInWordEFattoCliente()
        Dim cs = AvviaConModelli()
        ' This client takes code 1, so the client created by btnImportCliente is expected with
        ' code 2.
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(New ClienteClass With {.RagioneSociale = "Condominio Aurora"})
        Dim Menu = DirectCast(cs.frmAvvio, Avvio.MenuPrincipale)
        Menu.Show()
        Dim Voce = Menu.mnuPrincipale.Items.Cast(Of ToolStripItem).First(Function(v) v.Text = "Preventivi")
        ' All the work happens in the modal loop of Gestione, opened from the menu. Messages are
        ' answered OK, and their texts are collected in Finestre.
        Dim Finestre = ConFinestra(Of Preventivi.Gestione)(
            Sub(g)
                Scrivi(g, "txtRagioneSociale", "Studio Verdi", "txtPartitaIva", "09876543210", "txtIndirizzo", "Via Po 3", "txtCap", "10123", "txtCitta", "Torino", "txtProvincia", "TO",
                       "txtNumero", "P-7", "txtData", New Date(2024, 5, 2).ToShortDateString, "txtTestoPreventivo", Righe)
                ' SALVA runs before PDF and WORD, so both exports use the saved preventivo.
                Toolbar(g, "SALVA")
                Premi(g, "PDF")
                Premi(g, "WORD")
                Campo(Of Button)(g, "btnImportCliente").PerformClick()
                ' Closing Gestione ends its modal loop, so Voce.PerformClick can return.
                g.Close()
            End Sub, Sub() Voce.PerformClick(), DialogResult.OK)
        Menu.Close()

        Dim Riga As DataRow = Archivio(cs).Rows.Cast(Of DataRow).Single
        Assert.Equal("1 Studio Verdi P-7 Torino", String.Join(" ", Riga("ID"), Riga("RagioneSociale"), Riga("Numero"), Riga("Citta")))
        ' The PDF is named after the preventivo number, while the Word file below is named after
        ' the client's name.
        Dim Pdf = TestoPdf(cs.PercorsoFilesPdf & "P-7.pdf")
        ' Le righe e il totale scritti nel testo; un preventivo non stampa i totali della fattura.
        For Each Atteso In {"Studio Verdi", "Via Po 3", "Sostituzione caldaia: 1.200,00", "Manutenzione annuale: 300,00", "Totale preventivo: 1.500,00"}
            Assert.Contains(Atteso, Pdf)
        Next
        ' The PDF must not contain language description 723 followed by " (".
        Assert.DoesNotContain(cs.DescrizioniInLingua(723) & " (", Pdf)
        Dim Word = TestoWord(cs.PercorsoFilesPdf & "Studio Verdi.doc")
        For Each Atteso In {"Spett.le Studio Verdi", "Via Po 3", "10123 Torino (TO)", "P.IVA 09876543210", "Preventivo n. P-7", "Sostituzione caldaia: 1.200,00", "Totale preventivo: 1.500,00"}
            Assert.Contains(Atteso, Word)
        Next
        ' No "<<" marker may remain in the Word text.
        Assert.DoesNotContain("<<", Word)
        ' At least one message starts with language description 197, and the last message is
        ' exactly description 220.
        Assert.Contains(Finestre, Function(t) t.StartsWith(cs.DescrizioniInLingua(197)))
        Assert.Equal(cs.DescrizioniInLingua(220), Finestre.Last)
        Dim Nuovo = New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.GetCliente_ByCodice(2)
        Assert.Equal("Studio Verdi 09876543210 Via Po 3 10123 Torino TO", String.Join(" ", Nuovo.RagioneSociale, Nuovo.PartitaIVA, Nuovo.Indirizzo, Nuovo.CAP, Nuovo.Citta, Nuovo.Provincia))
    End Sub

    <Fact>
    Public Sub RegistroNuovoSalvaNavigaCercaClienteAmministratoreAllegatiElimina()
        Dim cs = AvviaConModelli()
        Dim Amministratori As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        ' The archive is loaded before the row is added, so SaveTable writes the existing table
        ' plus administrator 1.
        Amministratori.LoadTable()
        Amministratori.dtArchivio.Rows.Add(1, "Studio Neri")
        Amministratori.SaveTable()
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(New ClienteClass With {.RagioneSociale = "Condominio Aurora", .Citta = "Asti", .PartitaIVA = "01234567890", .AmministratoreID = 1})
        Dim g As New Preventivi.Gestione With {.ConfigurazioniSoftware = cs, .RicercaDaMenu = True}
        g.Show()
        ' Cliente dal codice: i dati e l'amministratore vengono dall'anagrafica.
        Dim Codice = Campo(Of Control)(g, "txtCodiceCliente")
        ' The focus handlers are called directly around the text change, as when the user enters
        ' and leaves the field. The client data is loaded as the field loses focus.
        g.GetType.GetMethod("txtCodiceCliente_GotFocus", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(g, {Codice, EventArgs.Empty})
        Codice.Text = "1"
        g.GetType.GetMethod("txtCodiceCliente_LostFocus", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(g, {Codice, EventArgs.Empty})
        Assert.Equal("Condominio Aurora Asti Studio Neri", String.Join(" ", Campo(Of Control)(g, "txtRagioneSociale").Text, Campo(Of Control)(g, "txtCitta").Text, Campo(Of Control)(g, "txtRiferimento").Text))
        Scrivi(g, "txtNumero", "A-1", "txtData", New Date(2024, 1, 10).ToShortDateString, "txtTestoPreventivo", Righe)
        ConFinestra(Of Scanner.Allegati)(Sub(a)
                                              ' The attachment row has a description and a file
                                              ' name. OK closes Allegati so the ALLEGATI click can
                                              ' return.
                                              Campo(Of DataTable)(a, "dtAllegatiGrid").Rows.Add("Planimetria", "pianta.pdf")
                                              Campo(Of Button)(a, "btnOK").PerformClick()
                                          End Sub, Sub() Toolbar(g, "ALLEGATI"))
        Toolbar(g, "SALVA")
        ' Un secondo preventivo, senza cliente, con l'amministratore scelto dalla ricerca.
        Toolbar(g, "NUOVO")
        Scrivi(g, "txtRagioneSociale", "Studio Verdi", "txtNumero", "B-2", "txtData", New Date(2024, 2, 20).ToShortDateString)
        ConFinestra(Of Ricerca.Amministratori)(Sub(r) Campo(Of Button)(r, "btnOK").PerformClick(), Sub() Campo(Of Button)(g, "btnRiferimento").PerformClick())
        Toolbar(g, "SALVA")
        Dim Visti As New List(Of String)
        ' Each step reads the number shown after the move, so the list records the navigation
        ' order.
        For Each Tag In {"PRIMO", "SUCCESSIVO", "ULTIMO", "PRECEDENTE"}
            Toolbar(g, Tag)
            Visti.Add(Campo(Of Control)(g, "txtNumero").Text)
        Next
        ' Elenco dal più recente: B-2, A-1.
        Assert.Equal({"B-2", "A-1", "A-1", "B-2"}, Visti)
        ConFinestra(Of Ricerca.Preventivi)(Sub(r)
                                                Dim Griglia = Campo(Of MyDataGrid)(r, "gridRicerca")
                                                ' The row is chosen by the text shown in any of its
                                                ' cells, not by its position, and its first cell
                                                ' becomes current before OK.
                                                Griglia.CurrentCell = Griglia.Rows.Cast(Of DataGridViewRow).First(Function(x) x.Cells.Cast(Of DataGridViewCell).Any(Function(c) CStr(c.FormattedValue) = "Condominio Aurora")).Cells(0)
                                                Campo(Of Button)(r, "btnOK").PerformClick()
                                            End Sub, Sub() Toolbar(g, "TROVA"))
        Assert.Equal("A-1", Campo(Of Control)(g, "txtNumero").Text)
        ' After TROVA loads A-1, which has an attachment, the attachments button shows the
        ' "ATTACHWD" image.
        Assert.Equal("ATTACHWD", Campo(Of ToolBarButton)(g, "tlbBtnAllegati").ImageKey)
        ' A video la finestra dei report mostra le pagine del preventivo.
        Dim Video As String = Nothing
        ConFinestra(Of Reports.ReportConfig_New)(Sub(r)
                                                      Dim FilePdf = Path.GetFullPath("video.pdf")
                                                      ' The report already in the viewer is exported to a
                                                      ' PDF file, then read back as text. r.Close ends the
                                                      ' modal loop so VIDEO can return.
                                                      Call New DataDynamics.ActiveReports.Export.Pdf.PdfExport().Export(r.Controls.OfType(Of DataDynamics.ActiveReports.Viewer.Viewer).Single.Document, FilePdf)
                                                      Video = TestoPdf(FilePdf)
                                                      r.Close()
                                                  End Sub, Sub() Premi(g, "VIDEO"))
        Assert.Contains("Condominio Aurora", Video)
        Assert.Contains("Manutenzione annuale: 300,00", Video)
        ' ELIMINA deletes the preventivo on screen, A-1, after a Yes.
        Messaggi(DialogResult.Yes, Sub() Toolbar(g, "ELIMINA"))
        g.Close()

        Dim Riga As DataRow = Archivio(cs).Rows.Cast(Of DataRow).Single
        ' B-2 keeps ID 2 and the administrator chosen from the search.
        Assert.Equal("2 Studio Verdi B-2 1", String.Join(" ", Riga("ID"), Riga("RagioneSociale"), Riga("Numero"), Riga("AmministratoreID")))
        Assert.Equal(New Date(2024, 2, 20), CDate(Riga("Data")))
    End Sub

    <Fact>
    Public Sub OpzioniSalvanoModelloESfondoPerNome()
        Dim cs = AvviaConModelli()
        ' A 20×10 PNG is written into the logos folder, so the background can be chosen by name.
        Using b As New Bitmap(20, 10), s = File.Create(cs.PercorsoFilesLoghi & "carta.png") : b.Save(s, Imaging.ImageFormat.Png) : End Using
        Dim g As New Preventivi.Gestione With {.ConfigurazioniSoftware = cs}
        g.Show()
        ' Pass 1 sets and confirms the options, and pass 2 reopens them to check. OPZIONI does not
        ' block, so after Premi returns the form is found among Application.OpenForms.
        For Giro = 1 To 2
            Premi(g, "OPZIONI")
            Dim o = Application.OpenForms.OfType(Of Preventivi.Opzioni).Single
            Dim Sfondo = Campo(Of ComboBox)(o, "cmbSfondoPreventivo")
            If Giro = 2 Then
                ' Riaperte, le opzioni mostrano le scelte salvate.
                Assert.Equal("carta.png", Sfondo.Text)
                ' The test never picks this template, yet it is shown after reopening.
                Assert.Equal("Preventivo (modello 1).doc", Campo(Of ComboBox)(o, "cmbTemplate").Text)
                o.Close()
                Exit For
            End If
            Campo(Of RadioButton)(o, "optSfondoPreventivo_Personalizzato").Checked = True
            Sfondo.Text = "carta.png"
            Campo(Of Button)(o, "btnOK").PerformClick()
        Next
        g.Close()
        ' Only the file name is stored. The full path comes from PercorsoFilesLoghi.
        Assert.Equal("carta.png", cs.CurrentOptions.Preventivo_Sfondo)
        Assert.True(File.Exists(cs.PercorsoFilesLoghi & cs.CurrentOptions.Preventivo_Sfondo))
    End Sub

    ' ExportData come lo apre il preventivo: modale, esegue il lavoro del modello e si chiude.
    Private Shared Function Esporta(ByVal cs As ConfigurazioniSoftware, ByVal Modello As constExportTemplate, ByVal Imposta As Action(Of ExportData)) As List(Of String)
        ' ShowDialog runs inside Messaggi, so every message is answered OK. Using disposes the
        ' form once the dialog returns.
        Return Messaggi(DialogResult.OK, Sub()
                                             Using e As New ExportData With {.ConfigurazioniSoftware = cs, .ExportTemplate = Modello, .SavingPath = cs.PercorsoFilesPdf}
                                                 Imposta(e)
                                                 e.ShowDialog()
                                             End Using
                                         End Sub)
    End Function

    ' Due fatture di marzo 2024 di due clienti (ritenuta sulla prima), con le scadenze.
    Private Shared Sub Fatture(ByVal cs As ConfigurazioniSoftware)
        ' The IDs and numbers are set by hand, and the client code of each loop is reused as
        ' number, ID and multiplier.
        Dim Archivio As New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}
        For Each Nome In {"Condominio Aurora", "Studio Verdi"}
            Dim c As New ClienteClass With {.RagioneSociale = Nome, .Indirizzo = "Via Po 3", .CAP = "10123", .Citta = "Torino", .Provincia = "TO", .CodiceFiscale = "RSSMRA80A01L219X"}
            Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(c)
            ' Client 1 gets a 200 withholding. Its invoice is 1000 + 220 - 200 = 1020, while
            ' client 2's is 2000 + 440 = 2440.
            Dim Rit = If(c.Codice = 1, 200.0, 0.0)
            ' Client 1's invoice is dated 11 March and client 2's 12 March.
            Dim d As New DocumentoClass With {.Data = New Date(2024, 3, 10 + c.Codice), .ClienteCodice = c.Codice, .ClienteRagioneSociale = Nome, .ClienteCodiceFiscale = c.CodiceFiscale,
                .Imponibile = 1000 * c.Codice, .ImportoIVA = 220 * c.Codice, .Ritenuta = Rit, .TotaleFattura = 1220 * c.Codice - Rit, .Numero = c.Codice, .ID = c.Codice,
                .Importi = New List(Of DocumentoImportoClass) From {New DocumentoImportoClass With {.CodiceIva = 1, .AliquotaIVA = 22, .IvaDicitura = "IVA 22%", .Imponibile = 1000 * c.Codice, .ImportoIVA = 220 * c.Codice, .ImportoRitenuta = Rit}}}
            Archivio.Save(New List(Of DocumentoClass) From {d})
            ' Each invoice gets one rate due 30 April for its whole total.
            Call New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.Save(New List(Of PagamentoClass) From {
                New PagamentoClass With {.DataFattura = d.Data, .DocumentoID = d.ID, .DataScadenza = New Date(2024, 4, 30), .Importo = d.TotaleFattura}})
        Next
    End Sub

    <Fact>
    Public Sub EstrattoContoPerCliente()
        Dim cs = AvviaConModelli()
        Fatture(cs)
        ' Only FromDate is set, so both March invoices are included.
        Esporta(cs, constExportTemplate.EstrattoConto_Cliente, Sub(e) e.FromDate = New Date(2024, 3, 1))
        Dim Testo = TestoWord(cs.PercorsoFilesPdf & "studio verdi.doc")
        ' Studio Verdi's statement shows its invoice of 12 March, its 30 April due date and a
        ' total of 2440.
        For Each Atteso In {"Studio Verdi Via Po 3 10123 Torino (TO)", New Date(2024, 3, 12).ToShortDateString, New Date(2024, 4, 30).ToShortDateString, "Totale " & Importo(cs, 2440)}
            Assert.Contains(Atteso, Testo)
        Next
        Assert.DoesNotContain("<<", Testo)
        ' Each client gets its own file, named in lower case.
        Assert.True(File.Exists(cs.PercorsoFilesPdf & "condominio aurora.doc"))
    End Sub

    <Fact>
    Public Sub RegistroFattureConTotaliEAliquote()
        Dim cs = AvviaConModelli()
        Fatture(cs)
        Esporta(cs, constExportTemplate.RegistroFatture, Sub(e)
                                                             e.FromDate = New Date(2024, 3, 1)
                                                             e.ToDate = New Date(2024, 3, 31)
                                                         End Sub)
        Dim Testo = TestoWord(cs.PercorsoFilesPdf & "RegistroFatture.doc")
        ' 1000 + 2000 = 3000 taxable, 220 + 440 = 660 VAT, and 1020 + 2440 = 3460 in total.
        For Each Atteso In {"Condominio Aurora - RSSMRA80A01L219X", "Studio Verdi", "IVA 22%", Importo(cs, 3000), Importo(cs, 660), Importo(cs, 3460)}
            Assert.Contains(Atteso, Testo)
        Next
        Assert.DoesNotContain("<<", Testo)
    End Sub

    <Fact>
    Public Sub RegistroFattureConUnaFatturaADueAliquote()
        Dim cs = AvviaConModelli()
        ' One invoice is split over two VAT rates: 1000 + 220 at 22% and 500 + 50 at 10%.
        Call New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}.Save(New List(Of DocumentoClass) From {New DocumentoClass With {.Data = New Date(2024, 3, 5), .Numero = 1, .ID = 1, .ClienteRagioneSociale = "Studio Verdi", .TotaleFattura = 1770,
            .Importi = New List(Of DocumentoImportoClass) From {New DocumentoImportoClass With {.IvaDicitura = "IVA 22%", .Imponibile = 1000, .ImportoIVA = 220}, New DocumentoImportoClass With {.IvaDicitura = "IVA 10%", .Imponibile = 500, .ImportoIVA = 50}}}})
        Esporta(cs, constExportTemplate.RegistroFatture, Sub(e)
                                                             e.FromDate = New Date(2024, 3, 1)
                                                             e.ToDate = New Date(2024, 3, 31)
                                                         End Sub)
        Dim Testo = TestoWord(cs.PercorsoFilesPdf & "RegistroFatture.doc")
        ' La fattura una volta nel totale generale; in ogni aliquota il suo imponibile più la sua IVA.
        For Each Riga In {({"Totali", 1500, 270, 0, 0, 1770}), ({"IVA 22%", 1000, 220, 0, 1220}), ({"IVA 10%", 500, 50, 0, 550})}
            ' Each label is followed by its amounts, each in its own paragraph. For example, "IVA
            ' 10%" is followed by 500, 50, 0 and 550, which is 500 + 50.
            Assert.Contains(Riga(0) & vbLf & String.Join(vbLf, Riga.Skip(1).Select(Function(v) Importo(cs, CDbl(v)))), Testo)
        Next
    End Sub

    <Fact>
    Public Sub CertificazioneSuiPagamentiDelClienteScelto()
        Dim cs = AvviaConModelli()
        Fatture(cs)
        ' La fattura con la ritenuta (1.020,00) pagata in due rate: una riga sola; il filtro sceglie il suo cliente.
        Call New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.Save((From Mese In {5, 6} Select New PagamentoClass With {.DataFattura = New Date(2024, 3, 11), .DocumentoID = 1,
            .DataScadenza = New Date(2024, Mese, 30), .DataPagamento = New Date(2024, Mese, 30), .Importo = 510, .Pagato = True}).ToList)
        ' Two payments of 510 cover client 1's 1020 invoice. The option limits the certificate to
        ' client 1.
        cs.CurrentOptions.Certificazioni_ClientiID = "1"
        Esporta(cs, constExportTemplate.Certificazioni, Sub(e) e.FromDate = New Date(2024, 1, 1))
        ' The 1020 invoice is split into 1000 taxable, 220 VAT and 200 withholding.
        Assert.Contains("Totali " & Importo(cs, 1000) & " " & Importo(cs, 220) & " " & Importo(cs, 200), TestoWord(cs.PercorsoFilesPdf & "condominio aurora.doc"))
    End Sub

    <Fact>
    Public Sub CertificazioneDelleRitenute()
        Dim cs = AvviaConModelli()
        cs.CurrentUser.RagioneSociale = "Rossi Impianti"
        Fatture(cs)
        Esporta(cs, constExportTemplate.Certificazioni, Sub(e)
                                                            e.FromDate = New Date(2024, 1, 1)
                                                            ' With TipoArchivio 1, only clients with a
                                                            ' withholding produce a file.
                                                            e.TipoArchivio = 1
                                                        End Sub)
        ' Solo il cliente con la ritenuta.
        Assert.Equal({"condominio aurora.doc"}, Directory.GetFiles(cs.PercorsoFilesPdf, "*.doc").Select(Function(f) Path.GetFileName(f)))
        Dim Testo = TestoWord(cs.PercorsoFilesPdf & "condominio aurora.doc")
        ' The issuing company set on CurrentUser appears as Percipiente, and the client as
        ' Sostituto.
        For Each Atteso In {"anno 2024", "Sostituto: Condominio Aurora", "Percipiente: Rossi Impianti", Importo(cs, 200), "Totali " & Importo(cs, 1000)}
            Assert.Contains(Atteso, Testo)
        Next
        Assert.DoesNotContain("<<", Testo)
    End Sub

    <Fact>
    Public Sub AttoDiNotorietaPerCliente()
        Dim cs = AvviaConModelli()
        cs.CurrentUser.TitolareCognomeNome = "Mario Rossi"
        Fatture(cs)
        Dim Percorsi As List(Of GenericListClass) = Nothing
        Esporta(cs, constExportTemplate.AttoNotorieta, Sub(e)
                                                           e.FromDate = New Date(2024, 3, 1)
                                                           e.ToDate = New Date(2024, 3, 31)
                                                           ' e.IDs is captured before ShowDialog. After the
                                                           ' export, it maps each client name to the file
                                                           ' written for it.
                                                           e.TipoSelezione = Ricerca.SelezioniMultiple.tTipoSelezione.SelezionatoRagioneSociale
                                                           Percorsi = e.IDs
                                                       End Sub)
        Dim FileDoc = cs.PercorsoFilesPdf & "studio verdi (Atto Notorieta).doc"
        ' Ritorna per cliente il file scritto.
        Assert.Equal(FileDoc, Percorsi.Single(Function(p) p.Key = "Studio Verdi").Descrizione)
        Dim Testo = TestoWord(FileDoc)
        ' Studio Verdi's 2000 taxable amount appears as a line and as the total.
        For Each Atteso In {"Il sottoscritto Mario Rossi", "per Studio Verdi", "2", Importo(cs, 2000), "Totali " & Importo(cs, 2000)}
            Assert.Contains(Atteso, Testo)
        Next
        Assert.DoesNotContain("<<", Testo)
    End Sub

    <Fact>
    Public Sub TesserinoDipendente()
        Dim cs = AvviaConModelli()
        cs.CurrentUser.RagioneSociale = "Rossi Impianti"
        Dim Dipendenti As New Configurazioni.Dipendenti With {.ConfigurazioniSoftware = cs}
        Dipendenti.Load()
        ' Rows.Add returns the new row, so Matricola is set on the same row that has ID 4.
        Dipendenti.dtArchivio.Rows.Add(4, "Bianchi", "Luca").Item("Matricola") = "M-44"
        Dipendenti.SaveTable()
        ' Only the employee with ID 4 is exported.
        Esporta(cs, constExportTemplate.DipendentiTesserino, Sub(e) e.IDs.Add(New GenericListClass With {.ID = 4}))
        ' The file is named after the surname and first name, in lower case.
        Dim Testo = TestoWord(cs.PercorsoFilesPdf & "bianchi luca.doc")
        For Each Atteso In {"Bianchi Luca - Rossi Impianti", "Matricola M-44"}
            Assert.Contains(Atteso, Testo)
        Next
        Assert.DoesNotContain("<<", Testo)
    End Sub

End Class
