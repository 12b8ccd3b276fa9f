Imports FunzioniComuni

Public Class Pagamenti

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles

    ''' <summary>
    ''' Cache of payment tables keyed by full file path. It is shared by all the methods of one
    ''' instance and is emptied only at the end of Save, so later reads go back to disk.
    ''' </summary>
    Private dtArchiviList As New Dictionary(Of String, DataTable)
    ''' <summary>
    ''' Returns the payment table for one month file. A cache hit returns the same DataTable
    ''' instance that is already stored, so any change a caller makes to it is seen by every later
    ''' caller until the cache is cleared.
    ''' </summary>
    Private Function LoadTable(ByVal NomeFilePagamenti As String) As DataTable
        Dim TableArchivio As New DataTable

        If dtArchiviList.ContainsKey(NomeFilePagamenti) Then
            TableArchivio = dtArchiviList(NomeFilePagamenti)
        Else
            ' Whether or not the file exists, the result is a table with the payment schema, and
            ' it is cached under this path.
            If FunzioniFiles.File.TestaEsistenza(NomeFilePagamenti) Then
                '---------------------------------------------------
                ' Carica tabella pagamenti
                '---------------------------------------------------
                GeneraTabellaPagamenti(TableArchivio)

                Dim DataTables As New List(Of DataTable)
                DataTables.Add(TableArchivio)

                ' The table gets its columns first and is then filled from the file through the
                ' list passed to FastOpenXml.
                ConfigurazioniSoftware.FastOpenXml(DataTables, NomeFilePagamenti)

                dtArchiviList.Add(NomeFilePagamenti, TableArchivio)
            Else
                '---------------------------------------------------
                ' Genera la tabella pagamenti
                '---------------------------------------------------
                GeneraTabellaPagamenti(TableArchivio)

                ' A missing month is cached as an empty table that still has all its columns. This
                ' lets Save add rows to it and write a new file.
                dtArchiviList.Add(NomeFilePagamenti, TableArchivio)
            End If
        End If

        Return TableArchivio
    End Function

    ''' <summary>
    ''' Adds the nine payment columns to the given table. A row stores only the day of its due date,
    ''' because the year and month come from the file that holds it. The invoice is referenced by
    ''' AnnoFattura, MeseFattura and DocumentoID, since invoice IDs are looked up within that
    ''' invoice month's table. Calling this twice on the same table throws, because
    ''' DataColumnCollection rejects duplicate column names.
    ''' </summary>
    Public Sub GeneraTabellaPagamenti(ByVal dtPagamenti As DataTable)
        Dim TableColumns As DataColumnCollection = dtPagamenti.Columns
        TableColumns.Add("ID", GetType(System.Int32))
        TableColumns.Add("AnnoFattura", GetType(System.Int32))
        TableColumns.Add("MeseFattura", GetType(System.Int32))
        TableColumns.Add("DocumentoID", GetType(System.Int32))
        TableColumns.Add("Giorno", GetType(Integer))
        TableColumns.Add("Importo", GetType(System.Double))
        TableColumns.Add("Pagato", GetType(System.Boolean))
        TableColumns.Add("DataPagamento", GetType(System.DateTime))
        TableColumns.Add("Note", GetType(System.String))
    End Sub

    ''' <summary>
    ''' Returns the instalments due from month MeseDa of AnnoDA through month MeseA of AnnoA, each
    ''' enriched with its invoice data. Paid instalments are dropped unless VisualizzaRiscossi is
    ''' true. A non-zero ClienteID keeps only invoices whose ClienteCodice matches it.
    ''' </summary>
    Public Function Load(ByVal MeseDa As Integer, ByVal AnnoDA As Integer, ByVal MeseA As Integer, ByVal AnnoA As Integer, ByVal VisualizzaRiscossi As Boolean, Optional ByVal ClienteID As Integer = 0) As List(Of PagamentoClass)
        Dim ListaPagamenti As New List(Of PagamentoClass)

        '----------------------------------------------------------------------
        ' Load(s)
        '----------------------------------------------------------------------
        Dim dtFatture_List As New Dictionary(Of String, DataView)
        Dim DocumentoKey As String
        Dim NewFatture As New Fatture : NewFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        Dim NewAmministratori As New Amministratori : NewAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware

        '----------------------------------------------------------------------
        ' Carica pagamenti
        '----------------------------------------------------------------------
        For IDAnno As Integer = AnnoDA To AnnoA
            Dim MeseDaRif As Integer = MeseDa
            Dim MeseARif As Integer = MeseA

            ' Month bounds for each year: the first year starts at MeseDa, middle years span 1 to
            ' 12, and the last year ends at MeseA. Example: month 10 of year Y to month 3 of year
            ' Y+2 gives months 10-12, then 1-12, then 1-3. When both years are the same, only
            ' MeseDa to MeseA is visited.
            If IDAnno = AnnoA Then
                If AnnoDA <> AnnoA Then MeseDaRif = 1
            Else
                If IDAnno > AnnoDA Then
                    MeseDaRif = 1
                End If

                MeseARif = 12
            End If

            For IDMese As Integer = MeseDaRif To MeseARif
                ' Month 3 of year Y maps to the file GestionePagamenti 03.xml in folder Y. The
                ' month is zero-padded to two digits.
                Dim NomeFilePagamenti As String = ConfigurazioniSoftware.PercorsoFilesDB & IDAnno & "\GestionePagamenti " & IDMese.ToString.PadLeft(2, "0"c) & ".xml"
                Dim dtPagamenti As DataTable = LoadTable(NomeFilePagamenti)

                If dtPagamenti.Rows.Count > 0 Then
                    ' Rows are sorted by Giorno, and years and months are visited in ascending
                    ' order. The resulting list is therefore in due-date order.
                    Dim dbwPagamenti As New DataView(dtPagamenti, String.Empty, "Giorno", DataViewRowState.CurrentRows)

                    For Each drvPag As DataRowView In dbwPagamenti
                        ' Rows with no DocumentoID are skipped entirely, because there is no
                        ' invoice to join them to.
                        If drvPag("DocumentoID") IsNot DBNull.Value Then
                            ' AndAlso binds tighter than OrElse. The test therefore passes every
                            ' row when VisualizzaRiscossi is true, and only rows with Pagato false
                            ' otherwise.
                            If VisualizzaRiscossi = True OrElse VisualizzaRiscossi = False AndAlso CBool(drvPag("Pagato")) = False Then
                                DocumentoKey = drvPag("AnnoFattura").ToString & "_" & drvPag("MeseFattura").ToString
                                Dim dbwFatture As DataView
                                ' One DataView over each invoice month's table is built once per
                                ' call and reused. The key is invoice year and month, such as Y_3.
                                If dtFatture_List.ContainsKey(DocumentoKey) = False Then
                                    dbwFatture = New DataView(NewFatture.LoadTable(CInt(drvPag("MeseFattura")), CInt(drvPag("AnnoFattura"))), String.Empty, String.Empty, DataViewRowState.CurrentRows)
                                    dtFatture_List.Add(DocumentoKey, dbwFatture)
                                Else
                                    dbwFatture = dtFatture_List(DocumentoKey)
                                End If

                                Dim tmpFattura As New DocumentoClass

                                Dim Filter As String = "[ID] = " & CInt(drvPag("DocumentoID")).ToString
                                ' The shared view is narrowed to a single invoice ID and then
                                ' reset to no filter, so the next row that reuses this cached view
                                ' starts unfiltered.
                                dbwFatture.RowFilter = Filter
                                If dbwFatture.Count > 0 Then
                                    tmpFattura = NewFatture.GetFattura_FromDataRow(dbwFatture(0).Row)
                                End If
                                dbwFatture.RowFilter = String.Empty

                                ' The client filter compares against the fetched invoice. When no
                                ' invoice matched, tmpFattura is a fresh DocumentoClass, and its
                                ' ClienteCodice decides the outcome.
                                If ClienteID = 0 OrElse tmpFattura.ClienteCodice = ClienteID Then
                                    Dim NewPag As New PagamentoClass

                                    With NewPag
                                        .ID = CType(drvPag("ID"), Integer)
                                        .DocumentoID = tmpFattura.ID
                                        .DocumentoNumero = tmpFattura.NumeroComplete
                                        .DataFattura = tmpFattura.Data
                                        .ClienteID = tmpFattura.ClienteCodice
                                        .Cliente = tmpFattura.ClienteRagioneSociale

                                        ' The reference description is looked up only for a
                                        ' positive AmministratoreID. Otherwise ClienteRiferimento
                                        ' keeps its empty-string default.
                                        If tmpFattura.AmministratoreID > 0 Then
                                            .ClienteRiferimento = NewAmministratori.GetAmministratore_ByParameter(tmpFattura.AmministratoreID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty).Descrizione
                                        End If

                                        .TotaleFattura = tmpFattura.TotaleFattura
                                        .Importo = CDbl(drvPag("Importo"))
                                        .Pagato = CBool(drvPag("Pagato"))
                                        If drvPag("DataPagamento") IsNot DBNull.Value Then .DataPagamento = CDate(drvPag("DataPagamento"))

                                        ' The due date is rebuilt from the file's year and month
                                        ' plus the row's Giorno. A Giorno that does not exist in
                                        ' that month, such as 31 in month 4, makes the DateTime
                                        ' constructor throw.
                                        .DataScadenza = New DateTime(IDAnno, IDMese, CInt(drvPag("Giorno")), New System.Globalization.GregorianCalendar())
                                        If drvPag("Note") IsNot DBNull.Value Then .Note = drvPag("Note").ToString
                                    End With

                                    ListaPagamenti.Add(NewPag)
                                End If

                            End If
                        End If
                    Next
                    dbwPagamenti.Dispose()
                End If
            Next
        Next

        Return ListaPagamenti
    End Function

    ''' <summary>
    ''' Returns the paid instalments whose effective payment date falls in the year
    ''' RiscossiNellAnno. It scans all twelve month files of every year that GetAnniDefiniti
    ''' returns, whatever their due dates. Unlike Load, it also copies the invoice's taxable amount,
    ''' VAT and withholding. The invoice number is not copied.
    ''' </summary>
    Public Function LoadForCertificazioni(ByVal RiscossiNellAnno As Integer) As List(Of PagamentoClass)
        Dim ListaPagamenti As New List(Of PagamentoClass)

        '----------------------------------------------------------------------
        ' Load(s)
        '----------------------------------------------------------------------
        Dim dtFatture_List As New Dictionary(Of String, DataTable)
        Dim DocumentoKey As String
        Dim DocumentoKeyList As New Specialized.StringCollection
        Dim NewFatture As New Fatture : NewFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        Dim NewAmministratori As New Amministratori : NewAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware

        '----------------------------------------------------------------------
        ' Carica pagamenti
        '----------------------------------------------------------------------
        For Each IDAnno As Integer In ConfigurazioniSoftware.GetAnniDefiniti()

            For IDMese As Integer = 1 To 12
                Dim NomeFilePagamenti As String = ConfigurazioniSoftware.PercorsoFilesDB & IDAnno & "\GestionePagamenti " & IDMese.ToString.PadLeft(2, "0"c) & ".xml"
                Dim dtPagamenti As DataTable = LoadTable(NomeFilePagamenti)

                If dtPagamenti.Rows.Count > 0 Then
                    ' The row filter is the boolean column Pagato alone, so the view keeps only
                    ' rows where Pagato is true.
                    Dim dbwPagamenti As New DataView(dtPagamenti, "Pagato", "Giorno", DataViewRowState.CurrentRows)

                    For Each drvPag As DataRowView In dbwPagamenti
                        Dim dttFatturePrec As New DataTable
                        DocumentoKey = drvPag("AnnoFattura").ToString & "_" & drvPag("MeseFattura").ToString
                        If dtFatture_List.ContainsKey(DocumentoKey) = False Then
                            DocumentoKeyList.Add(DocumentoKey)
                            dttFatturePrec = NewFatture.LoadTable(CInt(drvPag("MeseFattura")), CInt(drvPag("AnnoFattura")))
                        Else
                            dttFatturePrec = dtFatture_List(DocumentoKey)
                        End If

                        Dim cFattura As New DocumentoClass
                        ' The invoice is searched only when its month table has rows and the
                        ' payment has a DocumentoID. Otherwise cFattura stays a fresh
                        ' DocumentoClass.
                        If dttFatturePrec.Rows.Count > 0 AndAlso drvPag("DocumentoID") IsNot DBNull.Value Then
                            Dim newView As New DataView
                            Dim Filtro As String = "[ID] = " & CInt(drvPag("DocumentoID"))
                            newView = New DataView(dttFatturePrec, Filtro, String.Empty, DataViewRowState.CurrentRows)

                            If newView.Count > 0 Then
                                cFattura = NewFatture.GetFattura_FromDataRow(newView(0).Row)
                            End If
                        End If

                        Dim DataPagamentoElab As Date
                        ' A missing DataPagamento, or one equal to DateTime.MinValue, falls back
                        ' to the invoice date. MinValue is what Save writes when an instalment
                        ' never had a payment date set.
                        If drvPag("DataPagamento") IsNot DBNull.Value AndAlso CDate(drvPag("DataPagamento")) <> DateTime.MinValue Then
                            DataPagamentoElab = CDate(drvPag("DataPagamento"))
                        Else
                            DataPagamentoElab = cFattura.Data
                        End If

                        ' Selection is by the effective payment year, not the due year. An
                        ' instalment due in month 12 of year Y but paid in month 1 of year Y+1 is
                        ' returned only for RiscossiNellAnno = Y+1.
                        If DataPagamentoElab.Year = RiscossiNellAnno Then
                            Dim NewPag As New PagamentoClass

                            With NewPag
                                .ID = CType(drvPag("ID"), Integer)
                                .DocumentoID = cFattura.ID
                                .DataFattura = cFattura.Data
                                .ClienteID = cFattura.ClienteCodice
                                .Cliente = cFattura.ClienteRagioneSociale

                                If cFattura.AmministratoreID > 0 Then
                                    .ClienteRiferimento = NewAmministratori.GetAmministratore_ByParameter(cFattura.AmministratoreID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty).Descrizione
                                End If

                                .FatturaImponibile = cFattura.Imponibile
                                .FatturaIva = cFattura.ImportoIVA
                                .FatturaRitenuta = cFattura.Ritenuta
                                .TotaleFattura = cFattura.TotaleFattura
                                .Importo = CDbl(drvPag("Importo"))
                                .Pagato = CBool(drvPag("Pagato"))
                                ' The stored payment date is the effective one, so it may be the
                                ' invoice date rather than a real payment date.
                                .DataPagamento = DataPagamentoElab

                                .DataScadenza = New DateTime(IDAnno, IDMese, CInt(drvPag("Giorno")), New System.Globalization.GregorianCalendar())
                                If drvPag("Note") IsNot DBNull.Value Then .Note = drvPag("Note").ToString
                            End With

                            ListaPagamenti.Add(NewPag)
                        End If
                    Next
                    dbwPagamenti.Dispose()
                End If
            Next
        Next

        Return ListaPagamenti
    End Function

    ''' <summary>
    ''' Returns the instalments of one invoice. DocumentoData supplies the invoice year and month,
    ''' and PagamentiRiferimenti lists the due months to search. Each reference must split on '-'
    ''' into an integer year followed by an integer month, or Integer.Parse throws. An empty list
    ''' returns an empty list.
    ''' </summary>
    Public Function LoadForFattura(ByVal DocumentoData As Date, ByVal DocumentoID As Integer, ByVal PagamentiRiferimenti As List(Of String)) As List(Of PagamentoClass)
        Dim ListaPagamenti As New List(Of PagamentoClass)

        If PagamentiRiferimenti.Count > 0 Then
            Dim dtPagamenti As New DataTable

            Dim AnnoCorr As Integer = 0
            Dim MeseCorr As Integer = 0
            For Each PagamentoRiferimento As String In PagamentiRiferimenti
                ' A month file is opened only when the year-month differs from the previous
                ' reference. Adjacent duplicates such as Y-3, Y-3 are read once.
                If Integer.Parse(PagamentoRiferimento.Split("-"c)(0)) <> AnnoCorr OrElse Integer.Parse(PagamentoRiferimento.Split("-"c)(1)) <> MeseCorr Then
                    AnnoCorr = Integer.Parse(PagamentoRiferimento.Split("-"c)(0))
                    MeseCorr = Integer.Parse(PagamentoRiferimento.Split("-"c)(1))
                    Dim NomeFilePagamenti As String = ConfigurazioniSoftware.PercorsoFilesDB & AnnoCorr.ToString & "\GestionePagamenti " & MeseCorr.ToString.PadLeft(2, "0"c) & ".xml"
                    dtPagamenti = LoadTable(NomeFilePagamenti)

                    If dtPagamenti.Rows.Count > 0 Then
                        ' Matches rows for this invoice by its year, month and ID, because payment
                        ' rows reference invoices this way.
                        Dim FilterString As String = "[AnnoFattura] = " & DocumentoData.Year.ToString & _
                                                          " AND [MeseFattura] = " & DocumentoData.Month.ToString & _
                                                          " AND [DocumentoID] = " & DocumentoID.ToString
                        Dim dtView As New DataView(dtPagamenti, FilterString, "Giorno", DataViewRowState.CurrentRows)

                        For Each drvPag As DataRowView In dtView
                            Dim NewPag As New PagamentoClass

                            With NewPag
                                .ID = CType(drvPag("ID"), Integer)
                                ' The due date comes from the reference's year and month plus the
                                ' row's Giorno.
                                .DataScadenza = New DateTime(AnnoCorr, MeseCorr, CInt(drvPag("Giorno")), New System.Globalization.GregorianCalendar())
                                .Importo = CDbl(drvPag("Importo"))
                                .Pagato = CBool(drvPag("Pagato"))
                                If drvPag("DataPagamento") IsNot DBNull.Value Then .DataPagamento = CDate(drvPag("DataPagamento"))
                                ' DataScadenzaOld records the month the instalment currently lives
                                ' in. If a caller changes DataScadenza to another month, Save sees
                                ' the different year-month and moves the row out of the old file.
                                .DataScadenzaOld = .DataScadenza
                                If drvPag("Note") IsNot DBNull.Value Then .Note = drvPag("Note").ToString
                            End With

                            ListaPagamenti.Add(NewPag)
                        Next
                    End If
                End If
            Next
        End If

        Return ListaPagamenti
    End Function

    ''' <summary>
    ''' Marks every instalment of the invoice for deletion and passes them to Save in a single call.
    ''' </summary>
    Public Sub DeleteForFattura(ByVal DocumentoData As Date, ByVal DocumentoID As Integer, ByVal PagamentiRiferimenti As List(Of String))
        Dim ListaPagamenti As New List(Of PagamentoClass)

        For Each PagElimina As PagamentoClass In LoadForFattura(DocumentoData, DocumentoID, PagamentiRiferimenti)
            ' Old and new due dates are set equal so that Save looks up the old month's table
            ' under the same key as the current one. The removal then happens in that one table.
            PagElimina.DataScadenzaOld = PagElimina.DataScadenza
            PagElimina.Elimina = True
            ListaPagamenti.Add(PagElimina)
        Next

        Save(ListaPagamenti)
    End Sub

    ''' <summary>
    ''' Applies a batch of instalments to their month files. Tables are gathered per year_month key,
    ''' so one month is loaded and written only once per call. Each instalment either moves or is
    ''' deleted (removed from its old month, added to its new month unless Elimina is set), or is
    ''' updated or inserted within its own month.
    ''' </summary>
    Public Sub Save(ByVal PagamentiLista As List(Of PagamentoClass))
        Dim ListaAnniMesiCaricati As New Specialized.StringCollection
        Dim dtPagamenti_List As New Dictionary(Of String, DataTable)
        Dim keypag As String
        Dim keypagOld As String
        Dim FileNamePag As String = String.Empty
        Dim FileNamePagOld As String = String.Empty
        Dim Ins As Boolean = True
        Dim Pagamento_lastID As Integer = 1

        For Each PagToSave As PagamentoClass In PagamentiLista
            ' The target file and key come from DataScadenza, and the previous ones from
            ' DataScadenzaOld. Keys look like Y_3, with no zero padding.
            FileNamePag = ConfigurazioniSoftware.PercorsoFilesDB & PagToSave.DataScadenza.Year.ToString & "\GestionePagamenti " & FunzioniStringhe.Stringa_Destra("0" & PagToSave.DataScadenza.Month.ToString, 2) & ".xml"
            FileNamePagOld = ConfigurazioniSoftware.PercorsoFilesDB & PagToSave.DataScadenzaOld.Year.ToString & "\GestionePagamenti " & FunzioniStringhe.Stringa_Destra("0" & PagToSave.DataScadenzaOld.Month.ToString, 2) & ".xml"

            keypag = PagToSave.DataScadenza.Year.ToString & "_" & PagToSave.DataScadenza.Month.ToString
            keypagOld = PagToSave.DataScadenzaOld.Year.ToString & "_" & PagToSave.DataScadenzaOld.Month.ToString

            '----------------------------------------------------------------
            ' Inizializza dataTable pagamenti
            '----------------------------------------------------------------
            Dim dtPagamenti As New DataTable

            ' ListaAnniMesiCaricati records every month table obtained here, and the final loop
            ' writes each of them back.
            If dtPagamenti_List.ContainsKey(keypag) = False Then
                ListaAnniMesiCaricati.Add(keypag)
                dtPagamenti = LoadTable(FileNamePag)

                dtPagamenti_List.Add(keypag, dtPagamenti)
            Else
                dtPagamenti = dtPagamenti_List(keypag)
            End If

            ' New IDs continue from the highest ID in the month of this payment. With
            ' existing IDs 3, 7 and 5, the next is 8. An empty month starts from 1.
            If dtPagamenti.Rows.Count > 0 Then
                Dim dvPag As New DataView(dtPagamenti, String.Empty, "ID Desc", DataViewRowState.CurrentRows)
                Pagamento_lastID = CInt(dvPag(0).Row("ID")) + 1
            Else
                Pagamento_lastID = 1
            End If

            '----------------------------------------------------------------
            ' Carica il dtPagamentiOld se esiste e se Anno/Mese differiscono
            '----------------------------------------------------------------
            Dim dtPagamentiPrec As New DataTable

            ' AndAlso binds tighter than OrElse, so this branch runs when Elimina is set, or when
            ' DataScadenzaOld is known and falls in a different month. With DataScadenzaOld still
            ' at MinValue, the instalment is treated as belonging to its DataScadenza month.
            If PagToSave.Elimina = True OrElse PagToSave.DataScadenzaOld <> DateTime.MinValue AndAlso keypagOld <> keypag Then
                If dtPagamenti_List.ContainsKey(keypagOld) = False Then
                    ListaAnniMesiCaricati.Add(keypagOld)
                    dtPagamentiPrec = LoadTable(FileNamePagOld)
                    dtPagamenti_List.Add(keypagOld, dtPagamentiPrec)
                Else
                    dtPagamentiPrec = dtPagamenti_List(keypagOld)
                End If

                '----------------------------------------------------------------
                ' Elimina il pagamento dalla lista precedente
                '----------------------------------------------------------------
                Dim dvPagList As New DataView(dtPagamentiPrec, "ID = " & PagToSave.ID.ToString, String.Empty, DataViewRowState.CurrentRows)
                ' The old row is found by ID in the previous month's table. If no row has that ID,
                ' nothing is removed.
                If dvPagList.Count > 0 Then
                    dtPagamentiPrec.Rows.Remove(dvPagList(0).Row)
                End If
                dvPagList.Dispose()

                ' A moved instalment is added as a new row with the next free ID of its new month.
                ' Example: ID 4 moved into a month whose highest ID is 9 becomes ID 10.
                If PagToSave.Elimina = False Then
                    '----------------------------------------------------------------
                    ' Aggiunge il pagamento nel Nuovo file
                    '----------------------------------------------------------------
                    Dim NewPag As DataRow = dtPagamenti.Rows.Add

                    NewPag.Item("ID") = Pagamento_lastID
                    NewPag.Item("AnnoFattura") = PagToSave.DataFattura.Year
                    NewPag.Item("MeseFattura") = PagToSave.DataFattura.Month
                    NewPag.Item("DocumentoID") = PagToSave.DocumentoID

                    NewPag.Item("Giorno") = PagToSave.DataScadenza.Day
                    NewPag.Item("Importo") = PagToSave.Importo
                    NewPag.Item("Pagato") = PagToSave.Pagato
                    NewPag.Item("DataPagamento") = PagToSave.DataPagamento
                    NewPag.Item("Note") = PagToSave.Note
                    Pagamento_lastID += 1
                End If
            Else
                '----------------------------------------------------------------
                ' Modifica stesso Anno/Mese
                '----------------------------------------------------------------
                Dim NewPag As DataRow

                ' Within the same month, ID 0 means a new row with the next free ID. A non-zero ID
                ' updates the row with that ID, or is inserted under that same ID if the month has
                ' no such row.
                If PagToSave.ID = 0 Then
                    NewPag = dtPagamenti.Rows.Add
                Else
                    Ins = True
                    For Each drPag As DataRow In dtPagamenti.Rows
                        If PagToSave.ID = CInt(drPag.Item("ID")) Then
                            NewPag = drPag
                            Ins = False
                            Exit For
                        End If
                    Next

                    If Ins Then
                        NewPag = dtPagamenti.Rows.Add
                    End If
                End If

                ' Every column is overwritten from the object. DataPagamento is written even when
                ' it is still DateTime.MinValue.
                With NewPag
                    If PagToSave.ID = 0 Then
                        .Item("ID") = Pagamento_lastID
                        Pagamento_lastID += 1
                    Else
                        .Item("ID") = PagToSave.ID
                    End If

                    .Item("AnnoFattura") = PagToSave.DataFattura.Year
                    .Item("MeseFattura") = PagToSave.DataFattura.Month
                    .Item("DocumentoID") = PagToSave.DocumentoID
                    .Item("Giorno") = PagToSave.DataScadenza.Day
                    .Item("Importo") = PagToSave.Importo
                    .Item("Pagato") = PagToSave.Pagato
                    .Item("DataPagamento") = PagToSave.DataPagamento
                    .Item("Note") = PagToSave.Note
                End With
            End If
        Next

        ' Each month table touched in this call is written back in full. Its year folder is
        ' created first, so a new year can be saved.
        For Each AnnoMesePag As String In ListaAnniMesiCaricati
            FileNamePag = ConfigurazioniSoftware.PercorsoFilesDB & AnnoMesePag.Split("_"c)(0).ToString & "\GestionePagamenti " & FunzioniStringhe.Stringa_Destra("0" & AnnoMesePag.Split("_"c)(1).ToString, 2) & ".xml"
            FunzioniFiles.Directory.Create(ConfigurazioniSoftware.PercorsoFilesDB & AnnoMesePag.Split("_"c)(0).ToString)
            SaveTable(dtPagamenti_List(AnnoMesePag), FileNamePag)
        Next

        ' Clearing the cache makes later reads load the files just written, instead of the tables
        ' this call edited.
        dtArchiviList.Clear()
    End Sub

    ''' <summary>
    ''' Writes one table, including its schema, to FileName as XML by wrapping it in a temporary
    ''' DataSet.
    ''' </summary>
    Public Sub SaveTable(ByVal dtArchivio As DataTable, ByVal FileName As String)
        Dim dtArchiviXML As New DataSet
        dtArchiviXML.Tables.Add(dtArchivio)
        Try
            dtArchiviXML.WriteXml(FileName, XmlWriteMode.WriteSchema)
        Finally
            ' A DataTable can belong to only one DataSet at a time. Removing it here lets the same
            ' table be cached and added to another DataSet later, even if WriteXml throws.
            dtArchiviXML.Tables.Clear()
            dtArchiviXML.Dispose()
        End Try
    End Sub
End Class

''' <summary>
''' Holds one instalment together with invoice fields copied for display. Save reads only ID,
''' DocumentoID, DataFattura, DataScadenza, DataScadenzaOld, Importo, Pagato, DataPagamento, Note
''' and Elimina.
''' </summary>
Public Class PagamentoClass
    Private _ID As Integer = 0
    Private _DocumentoID As Integer = 0
    Private _DataFattura As DateTime
    Private _DocumentoNumero As String = String.Empty
    Private _TotaleFattura As Double = 0
    Private _FatturaImponibile As Double = 0
    Private _FatturaIva As Double = 0
    Private _FatturaRitenuta As Double = 0
    Private _ClienteID As Integer = 0
    Private _Cliente As String
    Private _ClienteRiferimento As String = String.Empty
    ''' <summary>
    ''' MinValue means the instalment's previous month is unknown, so Save treats it as staying in
    ''' its DataScadenza month.
    ''' </summary>
    Private _DataScadenzaOld As DateTime = DateTime.MinValue
    Private _DataScadenza As DateTime
    Private _Importo As Double = 0
    Private _Pagato As Boolean = False
    ''' <summary>
    ''' MinValue marks an unset payment date. LoadForCertificazioni treats a stored MinValue as
    ''' missing.
    ''' </summary>
    Private _DataPagamento As DateTime = DateTime.MinValue
    Private _Note As String = String.Empty
    ''' <summary>
    ''' When true, Save removes the row from the DataScadenzaOld month and adds nothing.
    ''' </summary>
    Private _Elimina As Boolean = False

    Public Property ID As Integer
        Set(ByVal value As Integer)
            _ID = value
        End Set
        Get
            Return _ID
        End Get
    End Property

    Public Property DocumentoID() As Integer
        Get
            Return _DocumentoID
        End Get
        Set(ByVal value As Integer)
            _DocumentoID = value
        End Set
    End Property

    Public Property DataFattura() As DateTime
        Get
            Return _DataFattura
        End Get
        Set(ByVal value As DateTime)
            If value <> _DataFattura Then
                _DataFattura = value
            End If
        End Set
    End Property

    Public Property DocumentoNumero() As String
        Get
            Return _DocumentoNumero
        End Get
        Set(ByVal value As String)
            If value <> _DocumentoNumero Then
                _DocumentoNumero = value
            End If
        End Set
    End Property

    Public Property TotaleFattura() As Double
        Get
            Return _TotaleFattura
        End Get
        Set(ByVal value As Double)
            _TotaleFattura = value
        End Set
    End Property

    Public Property FatturaImponibile() As Double
        Get
            Return _FatturaImponibile
        End Get
        Set(ByVal value As Double)
            _FatturaImponibile = value
        End Set
    End Property

    Public Property FatturaIva() As Double
        Get
            Return _FatturaIva
        End Get
        Set(ByVal value As Double)
            _FatturaIva = value
        End Set
    End Property

    Public Property FatturaRitenuta() As Double
        Get
            Return _FatturaRitenuta
        End Get
        Set(ByVal value As Double)
            _FatturaRitenuta = value
        End Set
    End Property

    Public Property ClienteID As Integer
        Get
            Return _ClienteID
        End Get
        Set(ByVal value As Integer)
            If value <> _ClienteID Then
                _ClienteID = value
            End If
        End Set
    End Property

    Public Property Cliente As String
        Get
            Return _Cliente
        End Get
        Set(ByVal value As String)
            ' Visual Basic compares Nothing and the empty string as equal. Assigning String.Empty
            ' while _Cliente is Nothing therefore leaves it Nothing.
            If value <> _Cliente Then
                _Cliente = value
            End If
        End Set
    End Property

    Public Property ClienteRiferimento As String
        Get
            Return _ClienteRiferimento
        End Get
        Set(ByVal value As String)
            If value <> _ClienteRiferimento Then
                _ClienteRiferimento = value
            End If
        End Set
    End Property

    Public Property DataScadenzaOld() As DateTime
        Get
            Return _DataScadenzaOld
        End Get
        Set(ByVal value As DateTime)
            If value <> _DataScadenzaOld Then
                _DataScadenzaOld = value
            End If
        End Set
    End Property

    Public Property DataScadenza() As DateTime
        Get
            Return _DataScadenza
        End Get
        Set(ByVal value As DateTime)
            If value <> _DataScadenza Then
                _DataScadenza = value
            End If
        End Set
    End Property

    Public Property Importo() As Double
        Get
            Return _Importo
        End Get
        Set(ByVal value As Double)
            If value <> _Importo Then
                _Importo = value
            End If
        End Set
    End Property

    Public Property Pagato() As Boolean
        Get
            Return _Pagato
        End Get
        Set(ByVal value As Boolean)
            If value <> _Pagato Then
                _Pagato = value
            End If
        End Set
    End Property

    Public Property DataPagamento() As DateTime
        Get
            Return _DataPagamento
        End Get
        Set(ByVal value As DateTime)
            _DataPagamento = value
        End Set
    End Property

    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal value As String)
            If value <> _Note Then
                _Note = value
            End If
        End Set
    End Property

    Public Property Elimina As Boolean
        Get
            Return _Elimina
        End Get
        Set(ByVal value As Boolean)
            If value <> _Elimina Then
                _Elimina = value
            End If
        End Set
    End Property

End Class
