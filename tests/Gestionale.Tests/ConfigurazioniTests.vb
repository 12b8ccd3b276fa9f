Imports System.IO
Imports Xunit
Imports Configurazioni

Public Class ConfigurazioniTests

    ''' <summary>
    ''' Builds one row of a document's VAT breakdown, holding code, taxable amount, VAT and
    ''' withholding, so that a document can carry several rows whose sums become its totals.
    ''' </summary>
    Private Shared Function Importo(ByVal CodiceIva As Integer, ByVal Imponibile As Double, ByVal Iva As Double, ByVal Ritenuta As Double) As DocumentoImportoClass
        Return New DocumentoImportoClass With {.CodiceIva = CodiceIva, .Imponibile = Imponibile, .ImportoIVA = Iva, .ImportoRitenuta = Ritenuta}
    End Function

    ' Come GestioneManuale: numero dalla serie, ID libero del mese, poi Save.
    Private Shared Function NuovoDocumento(ByVal f As Fatture, ByVal Data As Date, Optional ByVal ProForma As Boolean = False) As DocumentoClass
        ' The customer name is taken from the day of the month, so documents saved in the same
        ' month can be told apart when they are reread.
        Dim d As New DocumentoClass With {.Data = Data, .IsProForma = ProForma, .ClienteRagioneSociale = "Cliente " & Data.Day}
        ' The pro-forma flag is passed to TrovaPrimoNumero. In the test below, c is a pro-forma
        ' and gets number 1 while a and b get 1 and 2, so pro-formas are numbered apart from
        ' invoices.
        d.Numero = CInt(f.TrovaPrimoNumero(Data.Year, Data.Month, "", False, ProForma))
        ' The ID is taken from GetFreeID before Save. Each following call therefore sees the
        ' documents already saved in that month.
        d.ID = f.GetFreeID(Data.Year, Data.Month)
        f.Save(New List(Of DocumentoClass) From {d})
        Return d
    End Function

    <Fact>
    Public Sub ArchivioFattureMensileNumeriEID()
        Dim cs = Avvia()
        Dim f As New Fatture With {.ConfigurazioniSoftware = cs}
        Dim a As New DocumentoClass With {.Data = New Date(2024, 3, 10), .ClienteRagioneSociale = "Condominio Rossi", .AmministratoreID = 1, .TotaleFattura = 1290,
            .Importi = New List(Of DocumentoImportoClass) From {Importo(1, 1000, 220, 40), Importo(2, 100, 10, 0)},
            .Materiali = New List(Of FatturaMaterialeClass) From {New FatturaMaterialeClass With {.MaterialeCodice = 7, .MaterialeDescrizione = "Detergente", .MaterialeQuantita = 2, .MaterialeImportoTotale = 25.5}},
            .PagamentiRiferimenti = New List(Of String) From {"2024-4"}}
        ' The two-argument overload is used for an ordinary invoice; its result is converted with
        ' CInt before it is assigned.
        a.Numero = CInt(f.TrovaPrimoNumero(2024, 3))
        a.ID = f.GetFreeID(2024, 3)
        f.Save(New List(Of DocumentoClass) From {a})
        Dim b = NuovoDocumento(f, New Date(2024, 3, 20))
        Dim c = NuovoDocumento(f, New Date(2024, 3, 25), True)
        ' Traced: a gets number 1 and ID 1, b gets number 2 and ID 2, and the pro-forma c gets
        ' number 1 but ID 3. IDs are shared by every document of the month, while numbers follow
        ' separate series.
        Assert.Equal({1, 1, 2, 2, 1, 3}, {a.Numero, a.ID, b.Numero, b.ID, c.Numero, c.ID})
        ' Each month is stored in its own file under Dati and the year, with the month written as
        ' two digits.
        Assert.True(File.Exists(Path.Combine("Dati", "2024", "GestioneFatture 03.xml")))
        ' Only b and the pro-forma c are dated after March 15, yet the count returned is 1.
        Assert.Equal(1, f.FattureConDataNumeroSuperiore(New Date(2024, 3, 15)))
        Assert.Equal(3, f.FattureConDataNumeroSuperiore(New Date(2024, 3, 28), 2))

        ' Riletto da disco con un'istanza nuova, come un altro modulo.
        Dim g As New Fatture With {.ConfigurazioniSoftware = cs}
        ' A fresh instance reads the month file from disk, and the date-range Load returns all
        ' three documents, the pro-forma included.
        Assert.Equal(3, g.Load(New Date(2024, 3, 1), New Date(2024, 3, 31)).Count)
        Dim r = g.GetByID(New Date(2024, 3, 1), 1)
        Assert.Equal({"Condominio Rossi", "1", "Detergente", "2024-4"}, {r.ClienteRagioneSociale, r.NumeroComplete, r.Materiali(0).MaterialeDescrizione, r.PagamentiRiferimenti(0)})
        ' The document totals are the sums of its Importi rows: 1000 + 100 = 1100 taxable, 220 +
        ' 10 = 230 VAT and 40 withholding. The stored total 1290 is 1100 + 230 - 40.
        Assert.Equal({1100, 230, 40, 1290, 25.5, 1}, {r.Imponibile, r.ImportoIVA, r.Ritenuta, r.TotaleFattura, r.Materiali(0).MaterialeImportoTotale, r.AmministratoreID})
        ' With IDs 1, 2 and 3 taken in March, the next free ID is 4.
        Assert.Equal(4, g.GetFreeID(2024, 3))

        ' Cambio di mese: il documento passa nel file di aprile con un ID di quel mese.
        Dim m = g.GetByID(b.Data, b.ID)
        m.Data = New Date(2024, 4, 5)
        ' Saving with an April date moves b out of the March file. March keeps IDs 1 and 3, and in
        ' April b gets ID 1 while keeping its number 2.
        g.Save(New List(Of DocumentoClass) From {m})
        Dim h As New Fatture With {.ConfigurazioniSoftware = cs}
        Assert.Equal({1, 3}, h.Load(New Date(2024, 3, 1), New Date(2024, 3, 31)).Select(Function(x) x.ID))
        Dim Aprile = h.Load(New Date(2024, 4, 1), New Date(2024, 4, 30))
        Assert.Equal({2, 1}, {Aprile.Single.Numero, Aprile.Single.ID})
        ' April now holds number 2, so the next number offered for April is 3.
        Assert.Equal(3, CInt(h.TrovaPrimoNumero(2024, 4)))

        ' Eliminazione della pro-forma.
        Dim p = h.GetByID(c.Data, c.ID)
        ' Setting Elimina and saving removes the document. A new instance then finds only ID 1 in
        ' March.
        p.Elimina = True
        h.Save(New List(Of DocumentoClass) From {p})
        Assert.Equal({1}, New Fatture With {.ConfigurazioniSoftware = cs}.Load(New Date(2024, 3, 1), New Date(2024, 3, 31)).Select(Function(x) x.ID))
    End Sub

    <Fact>
    Public Sub TotaliDocumentoImponibileIvaRitenuta()
        Dim cs = Avvia()
        With cs.CurrentOptions
            ' "-" subtracts the withholding from the total, ECCESSO rounds VAT up to 2 decimals,
            ' and 22 is the rate used when an old row has no AliquotaIVA.
            .RitenutaFunzione = "-" : .TipoArrotondamentoIVA = "ECCESSO" : .DecimaliArrotondamentoIVA = 2 : .Ritenuta = 0 : .AliquotaIVA = 22
        End With
        ' Archivio del vecchio formato: importi in colonne piatte, con la virgola decimale.
        Dim Vecchio = cs.PercorsoFilesDB & "vecchio.xml"
        ' The pipes become CRLF line breaks, giving three flat rows written with decimal commas.
        ' The first has both rates, the second a stored VAT of 210 and no rate, and the third a
        ' negative amount.
        File.WriteAllText(Vecchio, ("<NewDataSet>|<Table1>|<ID>1</ID>|<Data>2019-03-04T12:00:00</Data>|<Numero>5</Numero>|<Imponibile>100,05</Imponibile>|<AliquotaIVA>22</AliquotaIVA>|<AliquotaRitenuta>20</AliquotaRitenuta>|</Table1>|" &
                                    "<Table1>|<ID>2</ID>|<Data>2019-03-05T12:00:00</Data>|<Numero>6</Numero>|<Imponibile>1000</Imponibile>|<ImportoIVA>210</ImportoIVA>|</Table1>|" &
                                    "<Table1>|<ID>3</ID>|<Data>2019-03-06T12:00:00</Data>|<Numero>7</Numero>|<Imponibile>-100,05</Imponibile>|<AliquotaIVA>22</AliquotaIVA>|</Table1>|</NewDataSet>").Replace("|", vbCrLf))
        Dim f As New Fatture With {.ConfigurazioniSoftware = cs}
        ' The old file is read into an empty DataTable. Each row then carries a list of one import
        ' row in Importi and a Totale column.
        Dim dt = f.AllineaArchivioToRel_9_7_Open(New DataTable, Vecchio)
        Dim i1 = CType(dt.Rows(0)("Importi"), List(Of DocumentoImportoClass)).Single
        Dim i2 = CType(dt.Rows(1)("Importi"), List(Of DocumentoImportoClass)).Single
        ' 100,05 al 22% = 22,011 arrotondato per eccesso; ritenuta 20%; totale = imponibile + IVA - ritenuta.
        Assert.Equal({100.05, 22.02, 20.01, 102.06}, {i1.Imponibile, i1.ImportoIVA, i1.ImportoRitenuta, CDbl(dt.Rows(0)("Totale"))}.Select(Function(x) Math.Round(x, 2)))
        ' L'IVA memorizzata vale più di quella calcolata; l'aliquota mancante viene dalle opzioni.
        Assert.Equal({22.0, 210, 0, 1210}, {i2.AliquotaIVA, i2.ImportoIVA, i2.ImportoRitenuta, CDbl(dt.Rows(1)("Totale"))})
        ' In un importo negativo la parte decimale si sottrae: -100,05 resta -100,05.
        Assert.Equal(-100.05, Math.Round(CType(dt.Rows(2)("Importi"), List(Of DocumentoImportoClass)).Single.Imponibile, 2))

        ' Nuova aliquota IVA (ricalcolo): importi e totale seguono il 10%.
        f.AllineamentoImporti(dt, 0, 0, Nothing, 10, 0)
        Dim n2 = CType(dt.Rows(1)("Importi"), List(Of DocumentoImportoClass)).Single
        ' With a new VAT rate of 10, the stored 210 is replaced: 1000 × 10% = 100 VAT, and the
        ' total is 1100.
        Assert.Equal({10.0, 100, 1100}, {n2.AliquotaIVA, n2.ImportoIVA, CDbl(dt.Rows(1)("Totale"))})
        ' Switching to "+" makes the withholding add to the total instead of subtracting from it.
        cs.CurrentOptions.RitenutaFunzione = "+"
        f.AllineamentoImporti(dt, 0, 0, Nothing, 0, 10)
        Dim n1 = CType(dt.Rows(0)("Importi"), List(Of DocumentoImportoClass)).Single
        ' Row one keeps the 10% VAT from the previous call. 100.05 × 10% = 10.005 rounds up to
        ' 10.01 for both VAT and withholding, and the total is 100.05 + 10.01 + 10.01 = 120.07.
        Assert.Equal({10, 10.01, 10.01, 120.07}, {n1.AliquotaRitenuta, n1.ImportoIVA, n1.ImportoRitenuta, CDbl(dt.Rows(0)("Totale"))}.Select(Function(x) Math.Round(x, 2)))
    End Sub

    <Fact>
    Public Sub ScadenzeDaConfigurazionePagamento()
        Dim cs = Avvia()
        Dim pc As New PagamentiConfigura With {.ConfigurazioniSoftware = cs}
        pc.LoadTable()
        Dim t As New PagamentoConfiguraClass With {.Descrizione = "30 gg DF / 60 gg FM + 10"}
        t.Dettaglio.Add(New PagamentoConfiguraDettaglioClass With {.Percentuale = 30, .Giorni = 30, .Tipo = TipoScadenzaConfigura.DataFattura})
        t.Dettaglio.Add(New PagamentoConfiguraDettaglioClass With {.Percentuale = 70, .Giorni = 60, .Tipo = TipoScadenzaConfigura.DataFatturaFineMese, .GiorniAggiuntivi = 10})
        ' On an empty archive the first saved configuration gets ID 1.
        pc.Save(t)
        Assert.Equal(1, t.ID)

        Dim Scadenze = New PagamentiConfigura With {.ConfigurazioniSoftware = cs}.GetScadenzeConfigura(1, New Date(2024, 1, 15), 1220)
        ' For an invoice of 15 January for 1220: 30% is 366, due 30 days later on 14 February, and
        ' the remaining 70% is 854, due on 10 April under the end-of-month rule with 10 extra
        ' days.
        Assert.Equal({New Date(2024, 2, 14), New Date(2024, 4, 10)}, Scadenze.Select(Function(s) s.DataScadenza.Date))
        Assert.Equal({366.0, 854.0}, Scadenze.Select(Function(s) Math.Round(s.Importo, 2)))
        ' Fine mese con 0 giorni: ultimo giorno del mese della fattura (anche bisestile).
        t.Dettaglio.Clear()
        t.Dettaglio.Add(New PagamentoConfiguraDettaglioClass With {.Percentuale = 100, .Tipo = TipoScadenzaConfigura.DataFatturaFineMese})
        ' Saving t again with the same ID replaces its installments, so only the single 100%
        ' end-of-month installment remains.
        pc.Save(t)
        Assert.Equal(New Date(2024, 2, 29), New PagamentiConfigura With {.ConfigurazioniSoftware = cs}.GetScadenzeConfigura(1, New Date(2024, 2, 3), 100).Single.DataScadenza.Date)
        ' An unknown configuration ID gives an empty list rather than an error.
        Assert.Empty(pc.GetScadenzeConfigura(99, New Date(2024, 1, 15), 1220))
    End Sub

    <Fact>
    Public Sub GiacenzaDaiMovimentiDiMagazzino()
        Dim cs = Avvia()
        ' I tipi come li offre il modulo Materiali: 1 inventario (archivio), 2 carico, 3 scarico.
        Dim Tipi = cs.GlobalMovimentiTipo.Select(Function(x) x.ID).ToArray
        Dim mm As New MaterialiMovimenti With {.ConfigurazioniSoftware = cs}
        ' Builds a January movement for material 42, with the day and quantity given.
        Dim Movimento = Function(Tipo As Integer, Giorno As Integer, Quantita As Double) New MaterialeMovimentoClass With {.MaterialeCodice = 42, .MovimentoTipo = Tipo, .MovimentoData = New Date(2024, 1, Giorno), .Quantita = Quantita}
        ' Four movements are saved in date order: load 20, inventory 100, unload 30, load 20. They
        ' receive IDs 1 to 4 in that order and go into a per-material file named from the code
        ' zero-padded to five digits.
        mm.Save(New List(Of MaterialeMovimentoClass) From {Movimento(Tipi(1), 1, 20), Movimento(Tipi(0), 5, 100), Movimento(Tipi(2), 10, 30), Movimento(Tipi(1), 15, 20)})
        Assert.True(File.Exists(cs.PercorsoFilesMagazzino & "00042.xml"))

        Dim Letto As New MaterialiMovimenti With {.ConfigurazioniSoftware = cs}
        ' Il carico prima dell'inventario non conta: 100 - 30 + 20.
        Assert.Equal(90.0, Letto.GetMaterialeQuantitaAMagazzino(42))
        ' A material with no movements gives a quantity of 0.
        Assert.Equal(0.0, Letto.GetMaterialeQuantitaAMagazzino(7))
        Assert.Equal({1, 2, 3, 4}, Letto.GetMovimentiForMateriale(42).Select(Function(x) x.ID))

        ' Modifica dello scarico (ID 3) a 50 ed eliminazione del carico finale (ID 4).
        Dim Scarico = Letto.GetMovimentoForID(42, 3)
        Scarico.Quantita = 50
        Dim Carico = Letto.GetMovimentoForID(42, 4)
        Carico.Elimina = True
        Letto.Save(New List(Of MaterialeMovimentoClass) From {Scarico, Carico})
        ' After the unload becomes 50 and the last load is removed, a fresh read gives 100 - 50 =
        ' 50.
        Assert.Equal(50.0, New MaterialiMovimenti With {.ConfigurazioniSoftware = cs}.GetMaterialeQuantitaAMagazzino(42))
    End Sub

    <Fact>
    Public Sub ArchivioAmministratori()
        Dim cs = Avvia()
        Dim a As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        ' With both flags set, an empty archive still yields two entries with codes -1 and -2.
        Assert.Equal({-1, -2}, a.Load(True, True).Select(Function(x) x.Codice))
        ' Nuove righe come le aggiunge il programma: Codice da GetFreeNumber dopo Rows.Add.
        Dim r1 = a.dtArchivio.Rows.Add()
        ' GetFreeNumber is called after Rows.Add, while the new row's Codice is still empty. It
        ' gives 1 here, 2 for the second row, and 3 once both are saved.
        r1("Codice") = a.GetFreeNumber
        r1("RagioneSociale") = "Condominio Rossi"
        r1("PartitaIVA") = "01234567890"
        ' The Allegati column holds a list object. The second row sets none, and when reread it
        ' comes back as an empty list.
        r1("Allegati") = New List(Of AllegatoClass) From {New AllegatoClass With {.Descrizione = "Contratto", .FileName = "contratto.pdf"}}
        Dim r2 = a.dtArchivio.Rows.Add()
        r2("Codice") = a.GetFreeNumber
        r2("Cognome") = "Bianchi"
        r2("Nome") = "Anna"
        r2("CodiceFiscale") = "BNCNNA80A41H501X"
        a.SaveTable()

        Dim b As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        ' The description is the company name, or surname and first name when there is no company
        ' name.
        Assert.Equal({"Condominio Rossi", "Bianchi Anna"}, b.Load(False, False).Select(Function(x) x.Descrizione))
        Assert.Equal(3, b.GetFreeNumber)
        Dim Allegati = CType(b.GetAmministratoreRow(1)("Allegati"), List(Of AllegatoClass))
        Assert.Equal("Contratto|contratto.pdf", Allegati.Single.Descrizione & "|" & Allegati.Single.FileName)
        Assert.Empty(CType(b.GetAmministratoreRow(2)("Allegati"), List(Of AllegatoClass)))

        ' Lookups by VAT number, by fiscal code, by company name ignoring case, and by surname
        ' plus first name all find the same records. Nothing is accepted where an empty string is.
        ' A failed lookup returns an object with Codice 0.
        Assert.Equal(1, b.GetAmministratore_ByParameter(0, "", "", "", "01234567890", "").Codice)
        Assert.Equal(2, b.GetAmministratore_ByParameter(0, Nothing, Nothing, Nothing, Nothing, "BNCNNA80A41H501X").Codice)
        Assert.Equal(1, b.GetAmministratore_ByParameter(0, "condominio rossi", "", "", "", "").Codice)
        Assert.Equal(2, b.GetAmministratore_ByParameter(0, "", "Bianchi", "Anna", "", "").Codice)
        Assert.Equal("Bianchi Anna", b.GetAmministratore_ByParameter(2, "", "", "", "", "").Descrizione)
        Assert.Equal(0, b.GetAmministratore_ByParameter(0, "", "", "", "99999999999", "").Codice)
        Assert.Equal(0, b.GetAmministratore_ByParameter(5, "", "", "", "", "").Codice)

        ' Save (mail cambiata dall'invio fatture) tiene gli allegati.
        Dim Amm = b.GetAmministratore_ByParameter(1, "", "", "", "", "")
        Amm.Mail = "rossi@example.it"
        ' Saving the object read back by code changes the mail but leaves the attachments stored
        ' on the row.
        b.Save(Amm)
        Dim c As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        Assert.Equal("rossi@example.it", c.GetAmministratore_ByParameter(1, "", "", "", "", "").Mail)
        Assert.Single(CType(c.GetAmministratoreRow(1)("Allegati"), List(Of AllegatoClass)))
    End Sub

    <Fact>
    Public Sub ProvaSuInstallazioneNuova()
        NuovaCartella()
        ' On a new folder the program starts in trial mode with 30 days left.
        Dim cs = Avvio.Programma.Inizializza()
        Assert.Equal(ControlloTrialResult.TrialMode, cs.CurrentUser.Trial.Validita)
        Assert.Equal(30, cs.CurrentUser.Trial.GiorniUtilizzoResiduo)
        Dim Lic As New Licenza With {.ConfigurazioniSoftware = cs}
        ' Rewrites the trial file through a change action, then waits 1.2 seconds before the
        ' program is started again.
        Dim Riscrivi = Sub(Modifica As Action(Of TrialClass))
                           Dim t As New TrialClass With {.FileName = cs.FileTrial}
                           t.Read()
                           Modifica(t)
                           t.Write()
                           Threading.Thread.Sleep(1200)
                       End Sub
        ' Il testo del messaggio Mono non lo espone: lo stato lo dice il file (1 = orologio indietro).
        Dim Controllo = Function()
                            Dim t As New TrialClass With {.FileName = cs.FileTrial}
                            t.Read()
                            Return t.ControlloTrial
                        End Function

        ' Installato 10 giorni fa: ne restano 20.
        Riscrivi(Sub(t) t.DataInstallazione = Lic.DataToControlString(Now.AddDays(-10), Licenza.TipoDalmenoControl.DataAttivazione))
        cs = Avvio.Programma.Inizializza()
        Assert.Equal(ControlloTrialResult.TrialMode, cs.CurrentUser.Trial.Validita)
        Assert.Equal(20, cs.CurrentUser.Trial.GiorniUtilizzoResiduo)

        ' Installato 40 giorni fa: prova scaduta.
        Riscrivi(Sub(t) t.DataInstallazione = Lic.DataToControlString(Now.AddDays(-40), Licenza.TipoDalmenoControl.DataAttivazione))
        ' ConRisposta answers the dialog with OK and returns each message as its title and text
        ' joined by a pipe.
        Dim Testi = ConRisposta(DialogResult.OK, Sub() cs = Avvio.Programma.Inizializza())
        Assert.Equal(ControlloTrialResult.Disabled, cs.CurrentUser.Trial.Validita)
        Assert.StartsWith("Attenzione|" & cs.DescrizioniInLingua(105), Testi.Single)
        ' After 40 days the trial is disabled with message 105, and the file records state 2.
        Assert.Equal(2, Controllo())

        ' Ultimo accesso domani: l'orologio è stato spostato indietro.
        Riscrivi(Sub(t)
                     t.DataInstallazione = Lic.DataToControlString(Now.AddDays(-1), Licenza.TipoDalmenoControl.DataAttivazione)
                     ' A last access dated tomorrow disables the trial with message 102, and the
                     ' file records state 1.
                     t.DataUltimoAccesso = Lic.DataToControlString(Now.AddDays(1), Licenza.TipoDalmenoControl.DataCorrente)
                 End Sub)
        Testi = ConRisposta(DialogResult.OK, Sub() cs = Avvio.Programma.Inizializza())
        Assert.Equal(ControlloTrialResult.Disabled, cs.CurrentUser.Trial.Validita)
        Assert.StartsWith("Attenzione|" & cs.DescrizioniInLingua(102), Testi.Single)
        Assert.Equal(1, Controllo())
    End Sub

End Class
