' Keeps invoices in one XML file per month under PercorsoFilesDB, at "<year>\GestioneFatture
' MM.xml", and converts between those rows and DocumentoClass objects. LoadTable is the single
' entry to a month: it reads the file, drops rows from other months, fills defaults, rewrites the
' file and caches the table in dtArchiviList. SaveTable writes a table back and evicts it from
' that cache, so the next LoadTable rereads the file. Save, the numbering helpers and the lookups
' all go through LoadTable, so ConfigurazioniSoftware must be set first. AllineaArchivioToRel_9_7
' is a separate bulk conversion of older archives, and the last region tracks e-mail sends in
' "FattureInviate MM.xml".
Imports System.Xml
Imports System.IO
Imports FunzioniComuni

''' <summary>
''' Holds two pieces of state: the configuration, which supplies every path and option, and the
''' month-table cache dtArchiviList. Tables returned by LoadTable are the cached instances
''' themselves, so edits made by callers land in the table that a later SaveTable writes.
''' </summary>
Public Class Fatture

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Must be assigned before any other member is called, because every path is built from
    ''' PercorsoFilesDB and every numbering or rounding choice reads CurrentOptions.
    ''' AllineaArchivioToRel_9_7 and AllineamentoImporti also hand this same object to the Pagamenti
    ''' and CodiciIva helpers they create.
    ''' </summary>
    Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' String helper; the migration and cleanup loops accept a folder only when
    ''' Stringa_Destra(folder, 4) is numeric.
    ''' </summary>
    ReadOnly FunzioniStringhe As New FormattaStringhe
    ''' <summary>
    ''' File helper used for existence checks before reading optional files, for deleting the
    ''' converted legacy files and for creating the year folder before a write.
    ''' </summary>
    ReadOnly FunzioniFiles As New GestioneFiles

    ''' <summary>
    ''' Opens one legacy month file into the given table and returns that same instance.
    ''' GeneraTabellaFatture adds the current schema only if the table has no columns. The legacy
    ''' flat-amount and reference columns are added next, so FastOpenXml has typed columns to fill
    ''' from the old file. AllineamentoImporti then turns those flat amounts into an Importi list.
    ''' </summary>
    Function AllineaArchivioToRel_9_7_Open(ByVal dtArchivio As DataTable, ByVal NomeFile As String) As DataTable
        GeneraTabellaFatture(dtArchivio)

        With dtArchivio.Columns

            ' Each legacy column is added only when missing, because DataColumnCollection.Add
            ' throws on a duplicate name and the table may already carry some of these columns.
            If .Contains("AliquotaIVA") = False Then
                .Add("AliquotaIVA", GetType(Double))
            End If
            If .Contains("AliquotaRitenuta") = False Then
                .Add("AliquotaRitenuta", GetType(Double))
            End If
            If .Contains("Imponibile") = False Then
                .Add("Imponibile", GetType(Double))
            End If
            If .Contains("ImportoIVA") = False Then
                .Add("ImportoIVA", GetType(Double))
            End If

            If .Contains("Ritenuta") = False Then
                .Add("Ritenuta", GetType(Double))
            End If

            If .Contains("DocumentoRiferimentoNumero") = False Then
                .Add("DocumentoRiferimentoNumero", GetType(Integer))
            End If

            If .Contains("DocumentoRiferimentoSigla") = False Then
                .Add("DocumentoRiferimentoSigla", GetType(String))
            End If

        End With

        ' FastOpenXml takes its tables as a list, so the single archive is wrapped in a
        ' one-element list together with the file path.
        Dim tbArchivi As New List(Of DataTable)
        tbArchivi.Add(dtArchivio)
        Me.ConfigurazioniSoftware.FastOpenXml(tbArchivi, NomeFile)

        ' Called with only the table, so AliquotaIvaNuova and AliquotaRitenutaNuova stay 0. Only
        ' rows whose Importi is null or empty get a new single CodiceIva 1 entry built from the
        ' flat columns read just above. Rows that already have Importi are left as they are.
        AllineamentoImporti(dtArchivio)

        Return dtArchivio

    End Function

    ''' <summary>
    ''' Bulk conversion of every invoice archive. For each month file it renumbers IDs in
    ''' Numero/Sigla order, moves times to noon, fills flags and resolves old number-based
    ''' references into IDs. It attaches material lines from GestioneMateriali files and stamps
    ''' payment rows with the new document ID. It then drops the legacy columns and saves every
    ''' archive, deletes materials files and unused payment files, and rewrites the payment tables
    ''' it loaded. Every file read is cached in a dictionary, so each month is opened at most once.
    ''' </summary>
    Sub AllineaArchivioToRel_9_7()

        ' The Pagamenti helper shares this configuration. It supplies the payment-table schema and
        ' writes the payment files at the end.
        Dim Pagamenti As New Pagamenti
        Pagamenti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        ' Payment tables keyed "yyyy-MM" with the month zero-padded. The same keys decide which
        ' GestionePagamenti files survive the cleanup pass and where each table is written back.
        Dim dtPagamenti As New Dictionary(Of String, DataTable)

        ' Invoice archives keyed by year and month suffix, for example "2020-03". A month opened
        ' earlier as the target of a reference is reused, so any IDs already given to its rows are
        ' kept.
        Dim dtArchivi As New Dictionary(Of String, DataTable)
        ' Material tables keyed "year-month" with the month not padded, for example "2020-3"; the
        ' key is only used within this dictionary.
        Dim dtMateriali As New Dictionary(Of String, DataTable)

        For Each CurrentDirectory As String In Directory.GetDirectories(Me.ConfigurazioniSoftware.PercorsoFilesDB)

            For Each CurrentFile As String In Directory.GetFiles(CurrentDirectory)

                ' The length test guards Substring(0, 15) and the later Substring(16). Only names
                ' starting with "GESTIONEFATTURE" in any case, inside a folder that passes the
                ' numeric check, are converted.
                If Path.GetFileName(CurrentFile).Length > 15 Then
                    If Path.GetFileName(CurrentFile).Substring(0, 15).ToUpper = "GESTIONEFATTURE" AndAlso IsNumeric(FunzioniStringhe.Stringa_Destra(CurrentDirectory, 4)) Then

                        Dim dtFatture As New DataTable
                        ' Takes the four-digit folder suffix plus whatever follows
                        ' "GestioneFatture " in the name. A folder ending "2020" with file
                        ' "GestioneFatture 03.xml" gives "2020-03", the same form built later for
                        ' referenced documents.
                        Dim chiaveArchivio As String = FunzioniStringhe.Stringa_Destra(CurrentDirectory, 4) & "-" & Path.GetFileNameWithoutExtension(CurrentFile).Substring(16)
                        If dtArchivi.ContainsKey(chiaveArchivio) = False Then
                            dtArchivi.Add(chiaveArchivio, AllineaArchivioToRel_9_7_Open(dtFatture, CurrentFile))
                        End If
                        dtFatture = dtArchivi(chiaveArchivio)

                        ' The view is sorted by Numero then Sigla, so IDs follow numbering order
                        ' within the file. The counter restarts at 1 for every file, which makes
                        ' an ID unique only within its month.
                        Dim dvFatture As New DataView(dtFatture, String.Empty, "Numero,Sigla", DataViewRowState.CurrentRows)
                        Dim ContatoreFatture As Integer = 1
                        For Each drDocumento As DataRowView In dvFatture
                            ' Rows without a Numero are skipped entirely and get no ID, no
                            ' materials and no payment links.
                            If drDocumento.Item("Numero") Is DBNull.Value = False Then

                                With drDocumento

                                    ' The ID is captured before the counter moves on, because it
                                    ' is used again further down to stamp this document's payment
                                    ' rows.
                                    Dim IDDocumento As Integer = ContatoreFatture
                                    .Item("ID") = IDDocumento
                                    ContatoreFatture += 1

                                    ' Times after 20:00 move to noon of the next day and times
                                    ' before 08:00 move to noon of the same day; hours 8 to 20 are
                                    ' left unchanged. For example, the 10th at 23:00 becomes the
                                    ' 11th at 12:00, and the 10th at 06:00 becomes the 10th at
                                    ' 12:00. Save and GetFattura_FromDataRow likewise keep every
                                    ' document at 12:00.
                                    If CType(.Item("Data"), DateTime).Hour > 20 Then
                                        Dim NewDate As Date = DateAdd(DateInterval.Day, 1, (CType(.Item("Data"), DateTime)))
                                        .Item("Data") = New DateTime(NewDate.Year, NewDate.Month, NewDate.Day, 12, 0, 0, New System.Globalization.GregorianCalendar)
                                    ElseIf CType(.Item("Data"), DateTime).Hour < 8 Then
                                        .Item("Data") = New DateTime(CType(.Item("Data"), DateTime).Year, CType(.Item("Data"), DateTime).Month, CType(.Item("Data"), DateTime).Day, 12, 0, 0, New System.Globalization.GregorianCalendar)
                                    End If

                                    ' Defaults for missing fields: an empty Sigla, printed
                                    ' payments on, and not pro-forma. HasRitenuta is derived from
                                    ' the legacy Ritenuta amount, so 35.5 gives True while null or
                                    ' 0 gives False.
                                    If .Item("Sigla") Is DBNull.Value Then
                                        .Item("Sigla") = String.Empty
                                    End If

                                    If .Item("HasStampaPagamenti") Is DBNull.Value Then
                                        .Item("HasStampaPagamenti") = True
                                    End If

                                    If .Item("HasRitenuta") Is DBNull.Value Then
                                        If .Item("Ritenuta") Is DBNull.Value = False AndAlso CType(.Item("Ritenuta"), Double) > 0 Then
                                            .Item("HasRitenuta") = True
                                        Else
                                            .Item("HasRitenuta") = False
                                        End If
                                    End If

                                    If .Item("IsProForma") Is DBNull.Value Then
                                        .Item("IsProForma") = False
                                    End If

                                    ' These local copies drive the materials and payments lookups
                                    ' below. Sigla is already non-null at this point, but it is
                                    ' read defensively.
                                    Dim DataFattura As Date = .Item("Data")
                                    Dim NumeroFattura As Integer = .Item("Numero")
                                    Dim SiglaFattura As String = String.Empty
                                    If .Item("Sigla") Is DBNull.Value = False Then
                                        SiglaFattura = .Item("Sigla").ToString
                                    End If
                                    Dim TipoProForma As Boolean = False
                                    If .Item("IsProForma") Is DBNull.Value = False Then
                                        TipoProForma = .Item("IsProForma")
                                    End If
                                    Dim IsNotaCredito As Boolean = False
                                    If .Item("NotaAccredito") Is DBNull.Value = False Then
                                        IsNotaCredito = .Item("NotaAccredito")
                                    End If

                                    ' Old references stored a number, a sigla and a date. Only a
                                    ' positive number is resolved. DocumentoRiferimentoData must
                                    ' then be non-null, because it is cast to DateTime to build
                                    ' the target month's path and its "yyyy-MM" key.
                                    If .Item("DocumentoRiferimentoNumero") Is DBNull.Value = False AndAlso CType(.Item("DocumentoRiferimentoNumero"), Integer) > 0 Then
                                        Dim NomeFileDoc As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & CType(.Item("DocumentoRiferimentoData"), DateTime).Year & "\GestioneFatture " & CType(.Item("DocumentoRiferimentoData"), DateTime).Month.ToString.PadLeft(2, CType("0", Char)) & ".xml"
                                        Dim chiaveArchivioDoc As String = CType(.Item("DocumentoRiferimentoData"), DateTime).Year & "-" & CType(.Item("DocumentoRiferimentoData"), DateTime).Month.ToString.PadLeft(2, CType("0", Char))
                                        If dtArchivi.ContainsKey(chiaveArchivioDoc) = False Then
                                            dtArchivi.Add(chiaveArchivioDoc, AllineaArchivioToRel_9_7_Open(dtFatture, NomeFileDoc))
                                        End If
                                        dtFatture = dtArchivi(chiaveArchivioDoc)
                                        ' The referenced document is found by Numero, and also by
                                        ' Sigla when one is stored. Example: number 12 with sigla
                                        ' "B" gives "[Numero] = 12 AND [Sigla] = 'B'".
                                        Dim str As String = "[Numero] = " & .Item("DocumentoRiferimentoNumero").ToString
                                        If .Item("DocumentoRiferimentoSigla") Is DBNull.Value = False Then
                                            str &= " AND [Sigla] = '" & .Item("DocumentoRiferimentoSigla").ToString & "'"
                                        End If
                                        Dim dvDocumento As New DataView(dtFatture, str, String.Empty, DataViewRowState.CurrentRows)
                                        If dvDocumento.Count > 0 Then
                                            ' A target that has no ID yet, because its file has
                                            ' not been numbered or it sorts later, takes the
                                            ' current counter value and advances the counter. That
                                            ' lets the reference be written now.
                                            If dvDocumento(0).Item("ID") Is DBNull.Value Then
                                                dvDocumento(0).Item("ID") = ContatoreFatture
                                                ContatoreFatture += 1
                                            End If
                                            ' This sets the single legacy reference ID. LoadTable
                                            ' later converts that ID and DocumentoRiferimentoData
                                            ' into the DocumentoRiferimenti list.
                                            .Item("DocumentoRiferimentoID") = dvDocumento(0).Item("ID")
                                        End If
                                    End If

                                    'RECUPERO MATERIALI
                                    Dim NomeFileMateriali As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & CType(.Item("Data"), DateTime).Year & "\GestioneMateriali " & CType(.Item("Data"), DateTime).Month.ToString.PadLeft(2, CType("0", Char)) & ".xml"
                                    ' The list is always stored in the row (see Materiali below),
                                    ' so a document with no materials file or no matching lines
                                    ' ends up with an empty list rather than null.
                                    Dim Materiali As New List(Of FatturaMaterialeClass)
                                    If FunzioniFiles.File.TestaEsistenza(NomeFileMateriali) = True Then

                                        ' The month is not padded here, unlike the file name
                                        ' above, so month 3 is cached as "2020-3".
                                        Dim chiaveArchiviomateriale As String = CType(.Item("Data"), DateTime).Year.ToString.TrimEnd & "-" & CType(.Item("Data"), DateTime).Month.ToString.TrimEnd
                                        Dim dtMateriale As New DataTable
                                        If dtMateriali.ContainsKey(chiaveArchiviomateriale) = False Then

                                            ' The legacy material columns are declared before
                                            ' reading so FastOpenXml fills typed columns; the
                                            ' table is read once per month and cached.
                                            With dtMateriale.Columns
                                                .Add("Numero", GetType(Integer))
                                                .Add("FatturaSigla", GetType(String))
                                                .Add("Codice", GetType(Integer))
                                                .Add("Descrizione", GetType(String))
                                                .Add("ImportoUnitario", GetType(Double))
                                                .Add("Quantita", GetType(Double))
                                                .Add("ImportoTotale", GetType(Double))
                                                .Add("Sconto", GetType(Double))
                                                .Add("IsProForma", GetType(Boolean))
                                                .Add("ImportoNetto", GetType(Double))
                                                .Add("CodiceIva", GetType(Integer))
                                            End With

                                            Dim tbArchiviMateriale As New List(Of DataTable)
                                            tbArchiviMateriale.Add(dtMateriale)
                                            Me.ConfigurazioniSoftware.FastOpenXml(tbArchiviMateriale, NomeFileMateriali)

                                            tbArchiviMateriale.Clear()

                                            dtMateriali.Add(chiaveArchiviomateriale, dtMateriale)

                                        End If

                                        dtMateriale = dtMateriali(chiaveArchiviomateriale)

                                        ' Lines match on number, sigla and pro-forma kind. A blank
                                        ' sigla also matches null, and a null IsProForma counts as
                                        ' not pro-forma. Example: number 15, no sigla, normal
                                        ' invoice gives "[Numero] = 15 AND ([FatturaSigla] IS NULL
                                        ' OR [FatturaSigla] = '') AND ([IsProForma] IS NULL OR NOT
                                        ' [IsProForma])".
                                        Dim filtroMateriale As String = "[Numero] = " & NumeroFattura.ToString
                                        If SiglaFattura.Length > 0 Then
                                            filtroMateriale &= " AND [FatturaSigla] = '" & SiglaFattura & "'"
                                        Else
                                            filtroMateriale &= " AND ([FatturaSigla] IS NULL OR [FatturaSigla] = '')"
                                        End If
                                        If TipoProForma Then
                                            filtroMateriale &= " AND [IsProForma]"
                                        Else
                                            filtroMateriale &= " AND ([IsProForma] IS NULL OR NOT [IsProForma])"
                                        End If

                                        Dim dvMateriale As New DataView(dtMateriale, filtroMateriale, String.Empty, DataViewRowState.CurrentRows)

                                        For Each drMateriale As DataRowView In dvMateriale

                                            ' Only non-null legacy fields are copied; the rest
                                            ' keep the FatturaMaterialeClass defaults.
                                            Dim NuovoMateriale As New FatturaMaterialeClass
                                            With NuovoMateriale
                                                If drMateriale.Item("Codice") Is DBNull.Value = False Then
                                                    .MaterialeCodice = drMateriale.Item("Codice")
                                                End If
                                                If drMateriale.Item("Descrizione") Is DBNull.Value = False Then
                                                    .MaterialeDescrizione = drMateriale.Item("Descrizione").ToString
                                                End If
                                                If drMateriale.Item("ImportoUnitario") Is DBNull.Value = False Then
                                                    .MaterialeImportoUnitario = drMateriale.Item("ImportoUnitario")
                                                End If
                                                If drMateriale.Item("Quantita") Is DBNull.Value = False Then
                                                    .MaterialeQuantita = drMateriale.Item("Quantita")
                                                End If
                                                If drMateriale.Item("ImportoTotale") Is DBNull.Value = False Then
                                                    .MaterialeImportoTotale = drMateriale.Item("ImportoTotale")
                                                End If
                                                If drMateriale.Item("Sconto") Is DBNull.Value = False Then
                                                    .MaterialeSconto = drMateriale.Item("Sconto")
                                                End If
                                                If drMateriale.Item("CodiceIva") Is DBNull.Value = False Then
                                                    .MaterialeCodiceIva = drMateriale.Item("CodiceIva")
                                                End If
                                            End With

                                            Materiali.Add(NuovoMateriale)

                                        Next

                                    End If
                                    .Item("Materiali") = Materiali

                                    'RECUPERO I RIFERIMENTI DEI PAGAMENTI
                                    Dim PagamentiRiferimenti As New List(Of String)
                                    ' The per-document payment file is chosen by kind, and
                                    ' pro-forma wins over credit note. Example: invoice 15 with
                                    ' sigla "A" in year 2020 gives
                                    ' "<PercorsoFilesDB>2020\PagamentiFattura_15-A.xml"; without a
                                    ' sigla it is "PagamentiFattura_15.xml".
                                    Dim NomeFileFatture As String = "PagamentiFattura"
                                    If TipoProForma Then
                                        NomeFileFatture = "PagamentiProForma"
                                    ElseIf IsNotaCredito Then
                                        NomeFileFatture = "PagamentiNotaCredito"
                                    End If
                                    Dim NomeFile_Fattura As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & DataFattura.Year & "\" & NomeFileFatture & "_" & NumeroFattura.ToString
                                    If SiglaFattura.Length > 0 Then
                                        NomeFile_Fattura &= "-" & SiglaFattura
                                    End If
                                    NomeFile_Fattura &= ".xml"
                                    ' When the file exists, each Anno/Mese row becomes an unpadded
                                    ' "year-month" string such as "2020-3". The list is stored in
                                    ' the row and the file is deleted, so a second run finds no
                                    ' file and falls back to the list already saved in the row.
                                    If FunzioniFiles.File.TestaEsistenza(NomeFile_Fattura) = True Then

                                        Dim dtAppoggioPagamento As New DataTable
                                        With dtAppoggioPagamento.Columns
                                            .Add("Anno", GetType(Integer))
                                            .Add("Mese", GetType(Integer))
                                        End With

                                        Dim tbAppoggioPagamenti As New List(Of DataTable)
                                        tbAppoggioPagamenti.Add(dtAppoggioPagamento)
                                        Me.ConfigurazioniSoftware.FastOpenXml(tbAppoggioPagamenti, NomeFile_Fattura)

                                        For Each drRelazionePagamenti As DataRow In dtAppoggioPagamento.Rows
                                            PagamentiRiferimenti.Add(drRelazionePagamenti.Item("Anno").ToString.TrimEnd & "-" & drRelazionePagamenti.Item("Mese").ToString.TrimEnd)
                                        Next
                                        dtAppoggioPagamento.Dispose()
                                        .Item("PagamentiRiferimenti") = PagamentiRiferimenti
                                        FunzioniFiles.File.Delete(NomeFile_Fattura)

                                    ElseIf .Item("PagamentiRiferimenti") Is DBNull.Value = False Then
                                        PagamentiRiferimenti = .Item("PagamentiRiferimenti")
                                    End If

                                    'SE HA RIFERIMENTI A PAGAMENTO
                                    If PagamentiRiferimenti.Count > 0 Then
                                        ' The previous year and month start at 0, so the first
                                        ' reference always counts as a change. Only immediately
                                        ' repeated year-month pairs are skipped.
                                        Dim AnnoPrecedente As Integer = 0
                                        Dim MesePrecedente As Integer = 0

                                        For Each strRiferimento As String In PagamentiRiferimenti

                                            ' Each reference is split on "-" and both parts are
                                            ' parsed as integers, so "2020-3" means year 2020,
                                            ' month 3.
                                            If CType(strRiferimento.Split(CType("-", Char))(0), Integer) <> AnnoPrecedente OrElse CType(strRiferimento.Split(CType("-", Char))(1), Integer) <> MesePrecedente Then

                                                AnnoPrecedente = CType(strRiferimento.Split(CType("-", Char))(0), Integer)
                                                MesePrecedente = CType(strRiferimento.Split(CType("-", Char))(1), Integer)

                                                ' Only a month whose GestionePagamenti file exists
                                                ' is processed; other references are ignored without
                                                ' error.
                                                If FunzioniFiles.File.TestaEsistenza(Me.ConfigurazioniSoftware.PercorsoFilesDB & AnnoPrecedente.ToString & "\GestionePagamenti " & MesePrecedente.ToString.PadLeft(2, CType("0", Char)) & ".xml") = True Then

                                                    Dim dtPagamento As New DataTable
                                                    ' The cache key pads the month ("2020-03"), so it
                                                    ' matches the names that the cleanup pass parses and
                                                    ' the path rebuilt when saving.
                                                    Dim chiavetablePagamenti As String = AnnoPrecedente.ToString & "-" & MesePrecedente.ToString.PadLeft(2, CType("0", Char))
                                                    If dtPagamenti.ContainsKey(chiavetablePagamenti) = False Then
                                                        ' Starts from the Pagamenti schema and adds four
                                                        ' legacy match columns that the old file fills. They
                                                        ' are removed again before the table is written
                                                        ' back.
                                                        Pagamenti.GeneraTabellaPagamenti(dtPagamento)
                                                        With dtPagamento.Columns
                                                            .Add("NumeroFattura", GetType(Integer))
                                                            .Add("FatturaSigla", GetType(String))
                                                            .Add("IsProForma", GetType(Boolean))
                                                            .Add("IsNotaCredito", GetType(Boolean))
                                                        End With
                                                        Dim NomeFilePagamento As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & AnnoPrecedente.ToString & "\GestionePagamenti " & MesePrecedente.ToString.PadLeft(2, CType("0", Char)) & ".xml"
                                                        Dim tbArchivi As New List(Of DataTable)
                                                        tbArchivi.Add(dtPagamento)
                                                        Me.ConfigurazioniSoftware.FastOpenXml(tbArchivi, NomeFilePagamento)
                                                        tbArchivi.Clear()
                                                        dtPagamenti.Add(chiavetablePagamenti, dtPagamento)
                                                    End If

                                                    dtPagamento = dtPagamenti(chiavetablePagamenti)

                                                    ' An empty payment month is cached but never
                                                    ' filtered.
                                                    If dtPagamento.Rows.Count > 0 Then

                                                        ' Payments are matched to this invoice by number,
                                                        ' year, month, sigla and kind. A blank sigla also
                                                        ' matches null. Kind is pro-forma first, then credit
                                                        ' note, otherwise neither flag set.
                                                        Dim filtroRiferimenti As String = "[NumeroFattura] = " & NumeroFattura.ToString & " AND [AnnoFattura] = " & DataFattura.Year & " AND [MeseFattura] = " & DataFattura.Month
                                                        If SiglaFattura.Length > 0 Then
                                                            filtroRiferimenti &= " AND [FatturaSigla] = '" & SiglaFattura & "'"
                                                        Else
                                                            filtroRiferimenti &= " AND ([FatturaSigla] IS NULL OR [FatturaSigla] = '')"
                                                        End If
                                                        If TipoProForma Then
                                                            filtroRiferimenti &= " AND [IsProForma]"
                                                        ElseIf IsNotaCredito Then
                                                            filtroRiferimenti &= " AND [IsNotaCredito]"
                                                        Else
                                                            filtroRiferimenti &= " AND NOT [IsProForma] AND NOT [IsNotaCredito]"
                                                        End If

                                                        ' Every matching payment gets this document's new
                                                        ' ID. That links payments to invoices by ID once the
                                                        ' legacy match columns are dropped.
                                                        Dim dvPagamento As New DataView(dtPagamento, filtroRiferimenti, "Giorno", DataViewRowState.CurrentRows)
                                                        For Each drPagamento As DataRowView In dvPagamento
                                                            drPagamento.Item("DocumentoID") = IDDocumento
                                                        Next

                                                    End If

                                                End If

                                            End If

                                        Next

                                    End If

                                End With

                            End If
                        Next

                    End If
                End If

            Next

        Next

        ' Runs only after all files are processed, because invoices in later months may still have
        ' written IDs into earlier cached tables. Removing the legacy columns here means the saved
        ' schema no longer carries them.
        For Each chiaveArchivio As String In dtArchivi.Keys
            With dtArchivi(chiaveArchivio).Columns
                If .Contains("AliquotaIVA") = True Then
                    .Remove("AliquotaIVA")
                End If
                If .Contains("AliquotaRitenuta") = True Then
                    .Remove("AliquotaRitenuta")
                End If
                If .Contains("Imponibile") = True Then
                    .Remove("Imponibile")
                End If
                If .Contains("ImportoIVA") = True Then
                    .Remove("ImportoIVA")
                End If
                If .Contains("Ritenuta") = True Then
                    .Remove("Ritenuta")
                End If
                If .Contains("DocumentoRiferimentoNumero") = True Then
                    .Remove("DocumentoRiferimentoNumero")
                End If
                If .Contains("DocumentoRiferimentoSigla") = True Then
                    .Remove("DocumentoRiferimentoSigla")
                End If
            End With
            ' The month and year come back out of the key, so "2020-03" is saved as Mese 3, Anno
            ' 2020. Integer.Parse throws if the file-name suffix was not numeric.
            SaveTable(dtArchivi(chiaveArchivio), Integer.Parse(chiaveArchivio.Split(CType("-", Char))(1)), Integer.Parse(chiaveArchivio.Split(CType("-", Char))(0)))
        Next

        'CANCELLO LE VECCHIE GESTIONI
        For Each currentPath As String In Directory.GetDirectories(Me.ConfigurazioniSoftware.PercorsoFilesDB)

            ' Both prefixes are 17 characters long, so a single length check covers both
            ' comparisons.
            For Each CurrentFile As String In Directory.GetFiles(currentPath)

                If Path.GetFileName(CurrentFile).Length > 17 Then
                    ' Materials files are deleted in every subfolder with no year check, since
                    ' their lines now live inside the invoice rows.
                    If Path.GetFileName(CurrentFile).Substring(0, 17).ToUpper = "GESTIONEMATERIALI" Then
                        FunzioniFiles.File.Delete(CurrentFile)
                    ElseIf Path.GetFileName(CurrentFile).Substring(0, 17).ToUpper = "GESTIONEPAGAMENTI" AndAlso IsNumeric(FunzioniStringhe.Stringa_Destra(currentPath, 4)) Then
                        ' Payment files are kept when the name contains "fornitori" or when the
                        ' table was loaded above, because loaded tables are rewritten next.
                        ' "GestionePagamenti 03" in folder 2020 gives the key "2020-03".
                        Dim AnnoMese As String = FunzioniStringhe.Stringa_Destra(currentPath, 4) & "-" & Path.GetFileNameWithoutExtension(CurrentFile).Substring(18)
                        If AnnoMese.ToLower.Contains("fornitori") = False AndAlso dtPagamenti.ContainsKey(AnnoMese) = False Then
                            FunzioniFiles.File.Delete(CurrentFile)
                        End If
                    End If
                End If

            Next

        Next

        ' Each loaded payment table is saved back to the path rebuilt from its key, after its four
        ' temporary match columns are removed.
        For Each chiaveTable As String In dtPagamenti.Keys

            Dim NomeFilePagamento As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & chiaveTable.Split(CType("-", Char))(0) & "\GestionePagamenti " & chiaveTable.Split(CType("-", Char))(1).PadLeft(2, CType("0", Char)) & ".xml"

            With dtPagamenti(chiaveTable).Columns
                .Remove("NumeroFattura")
                .Remove("FatturaSigla")
                .Remove("IsProForma")
                .Remove("IsNotaCredito")
            End With

            Pagamenti.SaveTable(dtPagamenti(chiaveTable), NomeFilePagamento)

        Next

    End Sub

    ''' <summary>
    ''' Cache of cleaned month tables keyed by full file path. Only LoadTable adds entries, and only
    ''' after it has saved the cleaned file; SaveTable removes the entry for the file it writes.
    ''' </summary>
    Public dtArchiviList As New Dictionary(Of String, DataTable)

    ''' <summary>
    ''' Has three outcomes. A cached table is returned as is. An existing file is read, cleaned,
    ''' normalised, rewritten and cached. A missing file gives a fresh table with the full schema,
    ''' which is neither cached nor saved. Month 3 of year 2020 maps to
    ''' "&lt;PercorsoFilesDB&gt;2020\GestioneFatture 03.xml".
    ''' </summary>
    Function LoadTable(ByVal Mese As Integer, ByVal Anno As Integer) As DataTable
        Dim NomeFile As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & Anno & "\GestioneFatture " & Mese.ToString.PadLeft(2, "0") & ".xml"
        Dim dtArchivio As New DataTable

        If dtArchiviList.ContainsKey(NomeFile) Then
            dtArchivio = dtArchiviList.Item(NomeFile)
        ElseIf FunzioniFiles.File.TestaEsistenza(NomeFile) Then

            GeneraTabellaFatture(dtArchivio)
            Dim tbArchivi As New List(Of DataTable)
            tbArchivi.Add(dtArchivio)
            Me.ConfigurazioniSoftware.FastOpenXml(tbArchivi, NomeFile)

            'ELIMINAZIONE RECORD NULLI
            For Index As Integer = dtArchivio.Rows.Count - 1 To 0 Step -1
                ' Rows without a Data, or dated outside the requested year and month, are removed.
                ' For example, a row dated in April inside the March file is dropped. The loop
                ' runs backwards so removing a row does not shift the rows still to be visited.
                Dim Elimina As Boolean = False
                If dtArchivio.Rows(Index).Item("Data") Is DBNull.Value Then
                    Elimina = True
                ElseIf CType(dtArchivio.Rows(Index).Item("Data"), DateTime).Year = Anno AndAlso CType(dtArchivio.Rows(Index).Item("Data"), DateTime).Month = Mese Then
                Else
                    Elimina = True
                End If
                If Elimina = True Then
                    dtArchivio.Rows.Remove(dtArchivio.Rows(Index))
                End If
            Next

            'DA ID A DUPLICATI
            For Index As Integer = dtArchivio.Rows.Count - 1 To 0 Step -1

                ' The second backwards pass fills defaults that later code relies on: Save casts
                ' IsDdt to Boolean and iterates DocumentoRiferimenti.
                Dim rowWork As DataRow = dtArchivio.Rows(Index)

                'RECUPERO I DATI PER GLI IDS
                If rowWork.Item("IsDdt") Is DBNull.Value Then
                    rowWork.Item("IsDdt") = False
                End If

                ' A legacy single reference (positive ID plus date) becomes a one-element
                ' DocumentoRiferimenti list; the date must then be non-null for the cast. Without
                ' a legacy ID, an existing list is kept and a null one becomes empty.
                If rowWork.Item("DocumentoRiferimentoID") Is DBNull.Value = False AndAlso CType(rowWork.Item("DocumentoRiferimentoID"), Integer) > 0 Then

                    'VECCHIA GESTIONE
                    Dim NewRiferimento As New DocumentoRiferimentoClass
                    NewRiferimento.DocumentoRiferimentoID = CType(rowWork.Item("DocumentoRiferimentoID"), Integer)
                    NewRiferimento.DocumentoRiferimentoData = CType(rowWork.Item("DocumentoRiferimentoData"), Date)
                    Dim DocumentoRiferimenti As New List(Of DocumentoRiferimentoClass)
                    DocumentoRiferimenti.Add(NewRiferimento)
                    rowWork.Item("DocumentoRiferimenti") = DocumentoRiferimenti

                ElseIf rowWork.Item("DocumentoRiferimenti") Is DBNull.Value Then
                    rowWork.Item("DocumentoRiferimenti") = New List(Of DocumentoRiferimentoClass)
                End If

                If rowWork.Item("ClienteTipo") Is DBNull.Value Then
                    rowWork.Item("ClienteTipo") = ClienteTipoClass.Azienda
                End If

                ' ClienteHasIvaPers is derived only when it is null and Importi exists, and only
                ' the first CodiceIva 1 entry is checked. Its rate is compared with the standard
                ' rate for the invoice date: 22, 21 or 20, across the two cut-offs below. A
                ' differing rate stores a personal rate. A rate of 0 also sets the electronic code
                ' "N6". Example: a date in the 21 band with an entry at 10 gives True and
                ' ClienteIvaAliquota 10.
                If rowWork.Item("ClienteHasIvaPers") Is DBNull.Value AndAlso rowWork.Item("Importi") Is DBNull.Value = False Then
                    Dim ListaImporti As List(Of DocumentoImportoClass) = rowWork.Item("Importi")
                    For Each ImportoElement As DocumentoImportoClass In ListaImporti
                        If ImportoElement.CodiceIva = 1 Then

                            Dim AliquotaIVA As Double = 22
                            If CType(dtArchivio.Rows(Index).Item("Data"), Date) >= #10/1/2013# Then
                                AliquotaIVA = 22
                            ElseIf CType(dtArchivio.Rows(Index).Item("Data"), Date) >= #9/17/2011# Then
                                AliquotaIVA = 21
                            Else
                                AliquotaIVA = 20
                            End If

                            If ImportoElement.AliquotaIVA <> AliquotaIVA Then
                                rowWork.Item("ClienteHasIvaPers") = True
                                rowWork.Item("ClienteIvaAliquota") = ImportoElement.AliquotaIVA
                                If ImportoElement.AliquotaIVA = 0 Then
                                    rowWork.Item("ClienteFatturaElettronicaIvaCodice") = "N6"
                                End If
                            Else
                                rowWork.Item("ClienteHasIvaPers") = False
                            End If
                            Exit For
                        End If
                    Next
                End If


                'PAGAMENTO CONFIGURAZIONE
                If rowWork.Item("PagamentoConfigurazione") Is DBNull.Value Then
                    rowWork.Item("PagamentoConfigurazione") = 0
                End If

            Next

            ' The legacy reference columns are dropped once converted, so the rewritten file and
            ' the cached table no longer have them. A table from the no-file branch below still
            ' carries both columns.
            dtArchivio.Columns.Remove("DocumentoRiferimentoID")
            dtArchivio.Columns.Remove("DocumentoRiferimentoData")

            ' The cleaned data is written back before caching. The order matters, because
            ' SaveTable evicts this path: adding to the cache first would lose the entry.
            SaveTable(dtArchivio, Mese, Anno)

            Me.dtArchiviList.Add(NomeFile, dtArchivio)

        Else
            ' With no file there is nothing to cache. Save adds rows to this table and SaveTable
            ' then creates the file.
            GeneraTabellaFatture(dtArchivio)
        End If

        Return dtArchivio

    End Function

    ''' <summary>
    ''' Returns the documents dated between DataDa and the end of DataA's day, in Data, Sigla,
    ''' Numero order within each month. The loops load every month in range through LoadTable.
    ''' Example: the 15th of month 11 in 2019 through the 10th of month 2 in 2020 reads 2019 months
    ''' 11 to 12, then 2020 months 1 to 2.
    ''' </summary>
    Function Load(ByVal DataDa As Date, ByVal DataA As Date) As List(Of DocumentoClass)
        Dim FattureLista As New List(Of DocumentoClass)
        Dim dtAppoggio As DataTable
        Dim AnnoIniziale As Integer
        Dim AnnoFinale As Integer
        Dim MeseIniziale As Integer
        Dim MeseFinale As Integer
        Dim i As Integer
        Dim j As Integer

        AnnoIniziale = DataDa.Year
        AnnoFinale = DataA.Year

        For i = AnnoIniziale To AnnoFinale

            MeseIniziale = DataDa.Month
            MeseFinale = DataA.Month

            ' Middle years read all twelve months and the first year starts at DataDa's month. The
            ' final year starts at month 1 unless the range lies in a single year, where it runs
            ' from DataDa's month to DataA's month.
            If i <> DataA.Year Then
                If i > DataDa.Year Then
                    MeseIniziale = 1
                End If
                MeseFinale = 12
            Else
                If DataDa.Year <> DataA.Year Then
                    MeseIniziale = 1
                End If
            End If

            For j = MeseIniziale To MeseFinale

                dtAppoggio = LoadTable(j, i)

                If dtAppoggio IsNot Nothing AndAlso dtAppoggio.Rows.Count > 0 Then

                    Dim dvDocumenti As New DataView(dtAppoggio, String.Empty, "Data, Sigla, Numero", DataViewRowState.CurrentRows)

                    For Each drDocumento As DataRowView In dvDocumenti
                        If drDocumento.Item("Data") Is DBNull.Value = False AndAlso drDocumento.Item("Numero") Is DBNull.Value = False Then
                            With drDocumento
                                Dim DataFattura As Date = CType(.Item("Data"), Date)
                                ' The upper bound is DataA's day at 23:59:59, so documents stored
                                ' at 12:00 on DataA are included. The lower bound uses DataDa as
                                ' given, so a DataDa later than 12:00 excludes that day's
                                ' documents.
                                If DataFattura >= DataDa AndAlso DataFattura <= New DateTime(DataA.Year, DataA.Month, DataA.Day, 23, 59, 59, New System.Globalization.GregorianCalendar()) Then
                                    FattureLista.Add(GetFattura_FromDataRow(.Row))
                                End If
                            End With
                        End If
                    Next
                    dvDocumenti.Dispose()
                End If

            Next

        Next

        Return FattureLista

    End Function

    ''' <summary>
    ''' IDs are unique only within a month file, so the document's date selects the table to search.
    ''' A missing ID returns an empty DocumentoClass rather than Nothing.
    ''' </summary>
    Function GetByID(ByVal DocumentoData As Date, ByVal DocumentoID As Integer) As DocumentoClass

        Dim dtFatture As DataTable = LoadTable(DocumentoData.Month, DocumentoData.Year)

        Dim Filtro As String = "[ID] = " & DocumentoID.ToString

        Dim dvFatture As New DataView(dtFatture, Filtro, String.Empty, DataViewRowState.CurrentRows)
        If dvFatture.Count > 0 Then
            Return GetFattura_FromDataRow(dvFatture(0).Row)
        End If

        Return New DocumentoClass

    End Function

    ''' <summary>
    ''' Returns the live row of the cached month table, or Nothing when the ID is absent. Edits to
    ''' the row change the table that Save and SaveTable write.
    ''' </summary>
    Function GetFatturaRow(ByVal DocumentoData As Date, ByVal DocumentoID As Integer) As DataRow

        Dim dtFatture As DataTable = LoadTable(DocumentoData.Month, DocumentoData.Year)

        Dim Filtro As String = "[ID] = " & DocumentoID.ToString

        Dim dvFatture As New DataView(dtFatture, Filtro, String.Empty, DataViewRowState.CurrentRows)
        If dvFatture.Count > 0 Then
            Return dvFatture(0).Row
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Builds a DocumentoClass from a row. A row without Data or Numero yields a default object.
    ''' Each other field is copied only when non-null. List columns are assigned by reference, so
    ''' the object shares its Materiali, Importi and reference lists with the row.
    ''' </summary>
    Public Function GetFattura_FromDataRow(ByVal rowFattura As DataRow) As DocumentoClass
        Dim Fattura As New DocumentoClass
        With Fattura
            If rowFattura.Item("Data") IsNot DBNull.Value AndAlso rowFattura.Item("Numero") IsNot DBNull.Value Then
                If rowFattura.Item("ID") IsNot DBNull.Value Then
                    .ID = rowFattura.Item("ID")
                End If
                ' The time is forced to 12:00 and DataOld gets the same value. Save compares
                ' DataOld with Data to detect a document moved to another month.
                .Data = New DateTime(CType(rowFattura.Item("Data"), DateTime).Year, CType(rowFattura.Item("Data"), DateTime).Month, CType(rowFattura.Item("Data"), DateTime).Day, 12, 0, 0, New System.Globalization.GregorianCalendar)
                .DataOld = .Data
                .Numero = Integer.Parse(rowFattura.Item("Numero"))
                If rowFattura.Item("Sigla") IsNot DBNull.Value Then
                    .Sigla = rowFattura.Item("Sigla").ToString
                End If
                If rowFattura.Item("CodiceCliente") IsNot DBNull.Value Then
                    .ClienteCodice = Integer.Parse(rowFattura.Item("CodiceCliente"))
                End If
                If rowFattura.Item("ClienteTipo") IsNot DBNull.Value Then
                    .ClienteTipo = CType(rowFattura.Item("ClienteTipo"), ClienteTipoClass)
                End If
                If rowFattura.Item("RagioneSociale") IsNot DBNull.Value Then
                    .ClienteRagioneSociale = rowFattura.Item("RagioneSociale").ToString
                End If
                If rowFattura.Item("CodiceFiscale") IsNot DBNull.Value Then
                    .ClienteCodiceFiscale = rowFattura.Item("CodiceFiscale").ToString
                End If
                If rowFattura.Item("PartitaIVA") IsNot DBNull.Value Then
                    .ClientePartitaIVA = rowFattura.Item("PartitaIVA").ToString
                End If
                If rowFattura.Item("Indirizzo") IsNot DBNull.Value Then
                    .ClienteIndirizzo = rowFattura.Item("Indirizzo").ToString
                End If
                If rowFattura.Item("CAP") IsNot DBNull.Value Then
                    .ClienteCAP = rowFattura.Item("CAP").ToString
                End If
                If rowFattura.Item("Citta") IsNot DBNull.Value Then
                    .ClienteCitta = rowFattura.Item("Citta").ToString
                End If
                If rowFattura.Item("Provincia") IsNot DBNull.Value Then
                    .ClienteProvincia = rowFattura.Item("Provincia").ToString
                End If
                If rowFattura.Item("AmministratoreID") IsNot DBNull.Value Then
                    .AmministratoreID = rowFattura.Item("AmministratoreID")
                End If
                If rowFattura.Item("ClienteHasIvaPers") IsNot DBNull.Value Then
                    .ClienteHasIvaPers = CType(rowFattura.Item("ClienteHasIvaPers"), Boolean)
                End If
                If rowFattura.Item("ClienteIvaAliquota") IsNot DBNull.Value Then
                    .ClienteIvaAliquota = rowFattura.Item("ClienteIvaAliquota")
                End If
                If rowFattura.Item("ClienteFatturaElettronicaIvaCodice") IsNot DBNull.Value Then
                    .ClienteFatturaElettronicaIvaCodice = rowFattura.Item("ClienteFatturaElettronicaIvaCodice").ToString
                End If
                If rowFattura.Item("FatturaElettronicaCodice") IsNot DBNull.Value Then
                    .FatturaElettronicaCodice = rowFattura.Item("FatturaElettronicaCodice").ToString
                End If
                If rowFattura.Item("FatturaElettronicaPec") IsNot DBNull.Value Then
                    .FatturaElettronicaPec = rowFattura.Item("FatturaElettronicaPec").ToString
                End If
                If rowFattura.Item("CorpoFattura") IsNot DBNull.Value Then
                    .CorpoFattura = rowFattura.Item("CorpoFattura").ToString
                End If
                If rowFattura.Item("PagamentoConfigurazione") IsNot DBNull.Value Then
                    .PagamentoConfigurazione = CType(rowFattura.Item("PagamentoConfigurazione"), Integer)
                End If
                If rowFattura.Item("PagamentoDescrizione") IsNot DBNull.Value Then
                    .PagamentoDescrizione = rowFattura.Item("PagamentoDescrizione").ToString
                End If
                If rowFattura.Item("HasStampaPagamenti") IsNot DBNull.Value Then
                    .HasStampaPagamenti = CType(rowFattura.Item("HasStampaPagamenti"), Boolean)
                End If
                If rowFattura.Item("HasRitenuta") IsNot DBNull.Value Then
                    .HasRitenuta = CType(rowFattura.Item("HasRitenuta"), Boolean)
                End If
                If rowFattura.Item("Materiali") IsNot DBNull.Value Then
                    .Materiali = CType(rowFattura.Item("Materiali"), List(Of FatturaMaterialeClass))
                End If
                If rowFattura.Item("Importi") IsNot DBNull.Value Then
                    .Importi = CType(rowFattura.Item("Importi"), List(Of DocumentoImportoClass))
                End If
                If rowFattura.Item("InterventiOrdinari") IsNot DBNull.Value Then
                    .InterventiOrdinari = rowFattura.Item("InterventiOrdinari")
                End If
                If rowFattura.Item("IvaDicitura") IsNot DBNull.Value Then
                    .IvaDicitura = rowFattura.Item("IvaDicitura").ToString
                End If
                If rowFattura.Item("ImpostaBolloDicitura") IsNot DBNull.Value Then
                    .ImpostaBolloDicitura = rowFattura.Item("ImpostaBolloDicitura").ToString
                End If
                If rowFattura.Item("ImpostaBollo") IsNot DBNull.Value Then
                    .ImpostaBollo = rowFattura.Item("ImpostaBollo")
                End If
                If rowFattura.Item("Totale") IsNot DBNull.Value Then
                    .TotaleFattura = rowFattura.Item("Totale")
                End If
                ' Totals are recomputed from Importi rather than read from stored columns.
                ' Example: entries of 100/22/0 and 50/5/0 give Imponibile 150, ImportoIVA 27 and
                ' Ritenuta 0.
                .Imponibile = 0
                .ImportoIVA = 0
                .Ritenuta = 0
                For Each OneImporto As DocumentoImportoClass In .Importi
                    .Imponibile += OneImporto.Imponibile
                    .ImportoIVA += OneImporto.ImportoIVA
                    .Ritenuta += OneImporto.ImportoRitenuta
                Next
                If rowFattura.Item("NotaAccredito") IsNot DBNull.Value Then
                    .IsNotaAccredito = CType(rowFattura.Item("NotaAccredito"), Boolean)
                End If
                If rowFattura.Item("IsProForma") IsNot DBNull.Value Then
                    .IsProForma = CType(rowFattura.Item("IsProForma"), Boolean)
                End If
                If rowFattura.Item("IsDdt") IsNot DBNull.Value Then
                    .IsDdt = CType(rowFattura.Item("IsDdt"), Boolean)
                End If
                If rowFattura.Item("DocumentoRiferimenti") IsNot DBNull.Value Then
                    .DocumentoRiferimenti = CType(rowFattura.Item("DocumentoRiferimenti"), List(Of DocumentoRiferimentoClass))
                End If
                If rowFattura.Item("PagamentiRiferimenti") IsNot DBNull.Value Then
                    .PagamentiRiferimenti = CType(rowFattura.Item("PagamentiRiferimenti"), List(Of String))
                End If
            End If
        End With
        Return Fattura
    End Function

    ''' <summary>
    ''' Writes a batch of documents, loading each affected month once under a "year_month" key such
    ''' as "2020_3". A delete, or a month change (DataOld set and in another month), removes the old
    ''' row and clears it from the documents it references; unless deleted, a new row is then added.
    ''' Otherwise the matching row is updated in place, or a row is added. Every touched month is
    ''' saved once at the end.
    ''' </summary>
    Sub Save(ByVal FattureLista As List(Of DocumentoClass))
        Dim dtAppoggio As DataTable
        Dim drAppoggio As DataRow
        Dim ChiaviTabelle As New Specialized.StringCollection
        Dim Tabelle As New Dictionary(Of String, DataTable)
        Dim nuovaRiga As Boolean = True
        Dim Chiave As String
        Dim ChiaveOLD As String

        For Each SingoloMovimento As DocumentoClass In FattureLista

            Chiave = SingoloMovimento.Data.Year.ToString & "_" & SingoloMovimento.Data.Month.ToString
            ChiaveOLD = SingoloMovimento.DataOld.Year.ToString & "_" & SingoloMovimento.DataOld.Month.ToString

            If Tabelle.ContainsKey(Chiave) = False Then

                ChiaviTabelle.Add(Chiave)
                dtAppoggio = LoadTable(SingoloMovimento.Data.Month, SingoloMovimento.Data.Year)
                Tabelle.Add(Chiave, dtAppoggio)

            Else
                dtAppoggio = Tabelle.Item(Chiave)
            End If

            ' A DataOld of Date.MinValue marks a document never saved, so a new document without
            ' Elimina takes the update-or-add branch below.
            If SingoloMovimento.Elimina OrElse (SingoloMovimento.DataOld <> Date.MinValue AndAlso ChiaveOLD <> Chiave) Then

                Dim dtAppoggioOld As DataTable

                If Tabelle.ContainsKey(ChiaveOLD) = False Then

                    ChiaviTabelle.Add(ChiaveOLD)
                    dtAppoggioOld = LoadTable(SingoloMovimento.DataOld.Month, SingoloMovimento.DataOld.Year)
                    Tabelle.Add(ChiaveOLD, dtAppoggioOld)

                Else
                    dtAppoggioOld = Tabelle.Item(ChiaveOLD)
                End If


                'ELIMINA DOCUMENTO DALLA TABELLA SALVATA
                Dim dvAppoggioSave As New DataView(dtAppoggioOld, "ID = " & SingoloMovimento.ID, String.Empty, DataViewRowState.CurrentRows)
                ' If no row with this ID exists in the old month, nothing is removed and the ID is
                ' kept, so a moved document may keep its old number in the new month.
                If dvAppoggioSave.Count > 0 Then

                    ' For each document this one references, the target's month is loaded and the
                    ' target's own DocumentoRiferimenti list is rebuilt. Entries whose ID equals
                    ' this document's ID and whose date falls on the day of this document's
                    ' current Data are left out. The row's list must be non-null, which
                    ' LoadTable's defaults ensure for loaded rows.
                    For Each documentoRiferimento As DocumentoRiferimentoClass In CType(dvAppoggioSave.Item(0).Item("DocumentoRiferimenti"), List(Of DocumentoRiferimentoClass))

                        Dim DocChiave = documentoRiferimento.DocumentoRiferimentoData.Year.ToString & "_" & documentoRiferimento.DocumentoRiferimentoData.Month.ToString
                        Dim dtRiferimento As DataTable

                        If Tabelle.ContainsKey(DocChiave) = False Then

                            ChiaviTabelle.Add(DocChiave)
                            dtRiferimento = LoadTable(documentoRiferimento.DocumentoRiferimentoData.Month, documentoRiferimento.DocumentoRiferimentoData.Year)
                            Tabelle.Add(DocChiave, dtRiferimento)

                        Else
                            dtRiferimento = Tabelle.Item(DocChiave)
                        End If

                        Dim dvdtAppoggio As New DataView(dtRiferimento, "ID = " & documentoRiferimento.DocumentoRiferimentoID.ToString, String.Empty, DataViewRowState.CurrentRows)

                        If dvdtAppoggio.Count > 0 Then

                            Dim newDocumentoRiferimenti As New List(Of DocumentoRiferimentoClass)

                            For Each documentoRiferimentoOLD As DocumentoRiferimentoClass In CType(dvdtAppoggio.Item(0).Item("DocumentoRiferimenti"), List(Of DocumentoRiferimentoClass))

                                Dim ReplaceRiferimento As Boolean = False

                                If documentoRiferimentoOLD.DocumentoRiferimentoID = SingoloMovimento.ID Then
                                    If documentoRiferimentoOLD.DocumentoRiferimentoData.Date = SingoloMovimento.Data.Date Then
                                        ReplaceRiferimento = True
                                    End If
                                End If

                                If ReplaceRiferimento = False Then
                                    newDocumentoRiferimenti.Add(documentoRiferimentoOLD)
                                End If

                            Next

                            dvdtAppoggio.Item(0).Item("DocumentoRiferimenti") = newDocumentoRiferimenti

                        End If

                    Next

                    ' The old row goes, and the ID is reset to 0 so the new row below gets a fresh
                    ' ID in the target month.
                    dtAppoggioOld.Rows.Remove(dvAppoggioSave.Item(0).Row)

                    SingoloMovimento.ID = 0
                End If

                If SingoloMovimento.Elimina = False Then
                    ' Rows.Add() appends an empty row first. The ID view therefore includes this
                    ' row, whose null ID sorts last in descending order. Example: existing IDs up
                    ' to 7 give 8; if the table held only this new row, Val("") is 0 and the ID is
                    ' 1.
                    drAppoggio = dtAppoggio.Rows.Add()

                    If SingoloMovimento.ID = 0 Then
                        Dim dvAppoggio As New DataView(dtAppoggio, String.Empty, "ID Desc", DataViewRowState.CurrentRows)
                        drAppoggio.Item("ID") = Val(dvAppoggio.Item(0).Item("ID").ToString) + 1
                    Else
                        drAppoggio.Item("ID") = SingoloMovimento.ID
                    End If


                    drAppoggio.Item("Data") = New DateTime(SingoloMovimento.Data.Year, SingoloMovimento.Data.Month, SingoloMovimento.Data.Day, 12, 0, 0, New System.Globalization.GregorianCalendar)

                    drAppoggio.Item("Numero") = SingoloMovimento.Numero
                    drAppoggio.Item("Sigla") = SingoloMovimento.Sigla

                    'INTESTAZIONE CLIENTE
                    drAppoggio.Item("CodiceCliente") = SingoloMovimento.ClienteCodice
                    drAppoggio.Item("ClienteTipo") = SingoloMovimento.ClienteTipo
                    drAppoggio.Item("RagioneSociale") = SingoloMovimento.ClienteRagioneSociale
                    drAppoggio.Item("CodiceFiscale") = SingoloMovimento.ClienteCodiceFiscale
                    drAppoggio.Item("PartitaIVA") = SingoloMovimento.ClientePartitaIVA
                    drAppoggio.Item("Indirizzo") = SingoloMovimento.ClienteIndirizzo
                    drAppoggio.Item("CAP") = SingoloMovimento.ClienteCAP
                    drAppoggio.Item("Citta") = SingoloMovimento.ClienteCitta
                    drAppoggio.Item("Provincia") = SingoloMovimento.ClienteProvincia

                    drAppoggio.Item("AmministratoreID") = SingoloMovimento.AmministratoreID

                    drAppoggio.Item("ClienteHasIvaPers") = SingoloMovimento.ClienteHasIvaPers
                    drAppoggio.Item("ClienteIvaAliquota") = SingoloMovimento.ClienteIvaAliquota
                    drAppoggio.Item("ClienteFatturaElettronicaIvaCodice") = SingoloMovimento.ClienteFatturaElettronicaIvaCodice

                    'INTESTAZIONE PER FATTURA ELETTRONICA
                    drAppoggio.Item("FatturaElettronicaCodice") = SingoloMovimento.FatturaElettronicaCodice
                    drAppoggio.Item("FatturaElettronicaPec") = SingoloMovimento.FatturaElettronicaPec
                    drAppoggio.Item("CorpoFattura") = SingoloMovimento.CorpoFattura

                    'INTESTAZIONE PER GESTIONE PAGAMENTI
                    drAppoggio.Item("PagamentoConfigurazione") = SingoloMovimento.PagamentoConfigurazione
                    drAppoggio.Item("PagamentoDescrizione") = SingoloMovimento.PagamentoDescrizione
                    drAppoggio.Item("HasStampaPagamenti") = SingoloMovimento.HasStampaPagamenti
                    drAppoggio.Item("HasRitenuta") = SingoloMovimento.HasRitenuta


                    drAppoggio.Item("Materiali") = SingoloMovimento.Materiali
                    drAppoggio.Item("Importi") = SingoloMovimento.Importi

                    drAppoggio.Item("IvaDicitura") = SingoloMovimento.IvaDicitura
                    drAppoggio.Item("ImpostaBolloDicitura") = SingoloMovimento.ImpostaBolloDicitura
                    drAppoggio.Item("ImpostaBollo") = SingoloMovimento.ImpostaBollo
                    drAppoggio.Item("Totale") = SingoloMovimento.TotaleFattura

                    drAppoggio.Item("InterventiOrdinari") = SingoloMovimento.InterventiOrdinari

                    drAppoggio.Item("NotaAccredito") = SingoloMovimento.IsNotaAccredito
                    drAppoggio.Item("IsProForma") = SingoloMovimento.IsProForma
                    drAppoggio.Item("IsDdt") = SingoloMovimento.IsDdt

                    drAppoggio.Item("DocumentoRiferimenti") = SingoloMovimento.DocumentoRiferimenti

                    drAppoggio.Item("PagamentiRiferimenti") = SingoloMovimento.PagamentiRiferimenti

                End If

            Else

                nuovaRiga = True
                ' An existing row matches on Numero, Sigla, IsProForma, IsDdt and NotaAccredito.
                ' The first match is overwritten, otherwise a new row is added. Any matched row
                ' must have non-null values in the three flag columns for the Boolean casts.
                For Each drAppoggio In dtAppoggio.Rows
                    If drAppoggio.Item("Numero") Is DBNull.Value = False Then
                        If SingoloMovimento.Numero = Integer.Parse(drAppoggio.Item("Numero")) AndAlso SingoloMovimento.Sigla = drAppoggio.Item("Sigla").ToString AndAlso SingoloMovimento.IsProForma = CType(drAppoggio.Item("IsProForma"), Boolean) AndAlso SingoloMovimento.IsDdt = CType(drAppoggio.Item("IsDdt"), Boolean) AndAlso SingoloMovimento.IsNotaAccredito = CType(drAppoggio.Item("NotaAccredito"), Boolean) Then
                            nuovaRiga = False
                            Exit For
                        End If
                    End If
                Next

                If nuovaRiga = True Then
                    drAppoggio = dtAppoggio.Rows.Add()
                End If

                With drAppoggio

                    .Item("Data") = New DateTime(SingoloMovimento.Data.Year, SingoloMovimento.Data.Month, SingoloMovimento.Data.Day, 12, 0, 0, New System.Globalization.GregorianCalendar)

                    ' As in the move branch, a zero ID takes the month's highest ID plus 1, and a
                    ' nonzero ID is kept.
                    If SingoloMovimento.ID = 0 Then
                        Dim dvAppoggio As New DataView(dtAppoggio, String.Empty, "ID Desc", DataViewRowState.CurrentRows)
                        .Item("ID") = CType(dvAppoggio.Item(0).Item("ID"), Integer) + 1
                    Else
                        .Item("ID") = SingoloMovimento.ID
                    End If

                    .Item("Numero") = SingoloMovimento.Numero
                    .Item("Sigla") = SingoloMovimento.Sigla

                    'INTESTAZIONE CLIENTE
                    .Item("CodiceCliente") = SingoloMovimento.ClienteCodice
                    .Item("ClienteTipo") = SingoloMovimento.ClienteTipo
                    .Item("RagioneSociale") = SingoloMovimento.ClienteRagioneSociale
                    .Item("CodiceFiscale") = SingoloMovimento.ClienteCodiceFiscale
                    .Item("PartitaIVA") = SingoloMovimento.ClientePartitaIVA
                    .Item("Indirizzo") = SingoloMovimento.ClienteIndirizzo
                    .Item("CAP") = SingoloMovimento.ClienteCAP
                    .Item("Citta") = SingoloMovimento.ClienteCitta
                    .Item("Provincia") = SingoloMovimento.ClienteProvincia

                    .Item("AmministratoreID") = SingoloMovimento.AmministratoreID

                    .Item("ClienteHasIvaPers") = SingoloMovimento.ClienteHasIvaPers
                    .Item("ClienteIvaAliquota") = SingoloMovimento.ClienteIvaAliquota
                    .Item("ClienteFatturaElettronicaIvaCodice") = SingoloMovimento.ClienteFatturaElettronicaIvaCodice

                    'INTESTAZIONE PER FATTURA ELETTRONICA
                    .Item("FatturaElettronicaCodice") = SingoloMovimento.FatturaElettronicaCodice
                    .Item("FatturaElettronicaPec") = SingoloMovimento.FatturaElettronicaPec
                    .Item("CorpoFattura") = SingoloMovimento.CorpoFattura

                    'INTESTAZIONE PER GESTIONE PAGAMENTI
                    .Item("PagamentoConfigurazione") = SingoloMovimento.PagamentoConfigurazione
                    .Item("PagamentoDescrizione") = SingoloMovimento.PagamentoDescrizione
                    .Item("HasStampaPagamenti") = SingoloMovimento.HasStampaPagamenti
                    .Item("HasRitenuta") = SingoloMovimento.HasRitenuta

                    .Item("Materiali") = SingoloMovimento.Materiali
                    .Item("Importi") = SingoloMovimento.Importi

                    .Item("IvaDicitura") = SingoloMovimento.IvaDicitura
                    .Item("ImpostaBolloDicitura") = SingoloMovimento.ImpostaBolloDicitura
                    .Item("ImpostaBollo") = SingoloMovimento.ImpostaBollo
                    .Item("Totale") = SingoloMovimento.TotaleFattura

                    .Item("InterventiOrdinari") = SingoloMovimento.InterventiOrdinari

                    .Item("NotaAccredito") = SingoloMovimento.IsNotaAccredito
                    .Item("IsProForma") = SingoloMovimento.IsProForma
                    .Item("IsDdt") = SingoloMovimento.IsDdt

                    .Item("DocumentoRiferimenti") = SingoloMovimento.DocumentoRiferimenti

                    .Item("PagamentiRiferimenti") = SingoloMovimento.PagamentiRiferimenti
                End With

            End If

        Next

        ' The key is split back into month and year, so "2020_3" is saved as Mese 3, Anno 2020.
        ' Each SaveTable also evicts that month from the cache.
        For Each chiave In ChiaviTabelle
            SaveTable(Tabelle.Item(chiave), Integer.Parse(chiave.Split(CType("_", Char))(1)), Integer.Parse(chiave.Split(CType("_", Char))(0)))
        Next

    End Sub

    ''' <summary>
    ''' Creates the year folder, then writes the table with its schema so the column types are
    ''' stored with the data. The write goes to the same path that LoadTable reads.
    ''' </summary>
    Sub SaveTable(ByVal dtArchivio As DataTable, ByVal Mese As Integer, ByVal Anno As Integer)

        FunzioniFiles.Directory.Create(Me.ConfigurazioniSoftware.PercorsoFilesDB & Anno.ToString)
        Dim NomeFile As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & Anno & "\GestioneFatture " & Mese.ToString.PadLeft(2, "0") & ".xml"

        Dim dsDataSet As New DataSet
        ' A DataTable can belong to only one DataSet. The table is attached to a temporary set
        ' only for the write and detached in Finally, even on failure, so the caller can keep or
        ' reuse it.
        dsDataSet.Tables.Add(dtArchivio)
        Try
            dsDataSet.WriteXml(NomeFile, XmlWriteMode.WriteSchema)
        Finally
            dsDataSet.Tables.Clear()
            dsDataSet.Dispose()
        End Try

        'LA CANCELLO PER FORZARE LA RILETTURA DEI DATI E RICALCOLARMI I TOTALI
        If dtArchiviList.ContainsKey(NomeFile) Then
            dtArchiviList.Remove(NomeFile)
        End If


    End Sub

    ''' <summary>
    ''' Checks a proposed date and number against the same year, under the numbering rules in the
    ''' options. It returns 1 if a later-dated document exists, 2 if a higher number exists, 3 if
    ''' the same number exists, and 0 otherwise. Months are scanned from 12 down to 1. In each month
    ''' the date test runs before the number test.
    ''' </summary>
    Function FattureConDataNumeroSuperiore(ByVal DataFattura As Date, Optional ByVal NumeroFattura As Integer = 0, Optional ByVal Sigla As String = "", Optional ByVal IsNotaCredito As Boolean = False, Optional ByVal IsProForma As Boolean = False, Optional ByVal IsDdt As Boolean = False) As Integer

        Dim AnnoTrovato As Boolean = False
        Dim NumeroTrovato As Boolean = False

        If NumeroFattura = 0 Then
            NumeroTrovato = True
        End If

        ' The time is moved to 23:59:59, so documents stored at 12:00 on the same day never count
        ' as later. Example: checking the 10th finds a document on the 11th and returns 1.
        DataFattura = New Date(DataFattura.Year, DataFattura.Month, DataFattura.Day, 23, 59, 59)

        For Mese As Integer = 12 To 1 Step -1

            Dim dtFatture As DataTable = LoadTable(Mese, DataFattura.Year)

            If dtFatture IsNot Nothing AndAlso dtFatture.Rows.Count > 0 Then

                'CERCO DATA SUPERIORE
                Dim Filtro As String = "Data IS NOT Null"
                ' With separate numbering per sigla, only documents with the same sigla compete.
                ' With NumerazioneSeparataNoteAccredito off, the empty branch adds no filter, so
                ' credit notes and invoices share one sequence.
                If Me.ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneSeparata Then
                    Filtro &= " AND Sigla = '" & Sigla & "'"
                End If
                If Me.ConfigurazioniSoftware.CurrentOptions.NumerazioneSeparataNoteAccredito = False Then
                ElseIf IsNotaCredito Then
                    Filtro &= " AND NotaAccredito"
                Else
                    Filtro &= " AND NOT NotaAccredito"
                End If
                If IsProForma Then
                    Filtro &= " AND [IsProForma]"
                Else
                    Filtro &= " AND ([IsProForma] IS NULL OR NOT [IsProForma])"
                End If
                If IsDdt Then
                    Filtro &= " AND [IsDdt]"
                Else
                    Filtro &= " AND ([IsDdt] IS NULL OR NOT [IsDdt])"
                End If

                ' Sorted newest first, so the first row holds the latest matching date in this
                ' month.
                Dim dvData As New DataView(dtFatture, Filtro, "Data DESC", DataViewRowState.CurrentRows)

                If dvData.Count > 0 Then

                    AnnoTrovato = True

                    If CType(dvData.Item(0).Row.Item("Data"), Date) > DataFattura Then
                        Return 1
                    End If

                End If

                'CERCO NUMERO SUPERIORE
                If NumeroFattura > 0 Then

                    ' Sorted by number descending, so the first row is the highest number in this
                    ' month.
                    Dim dvNumero As New DataView(dtFatture, Filtro, "Numero DESC", DataViewRowState.CurrentRows)

                    If dvNumero.Count > 0 Then

                        NumeroTrovato = True

                        If Integer.Parse(dvNumero.Item(0).Row.Item("Numero")) > NumeroFattura Then
                            Return 2
                        ElseIf Integer.Parse(dvNumero.Item(0).Row.Item("Numero")) = NumeroFattura Then
                            Return 3
                        End If

                    End If

                    dvNumero.Dispose()

                End If

                dvData.Dispose()
                dtFatture.Dispose()

            End If

            ' The scan stops at the latest month that has matching documents, once both tests have
            ' run. With NumeroFattura 0, only the date test is needed.
            If AnnoTrovato AndAlso NumeroTrovato Then
                Exit For
            End If

        Next

        Return 0

    End Function

    ''' <summary>
    ''' Returns the next number for a document kind: the highest matching Numero plus 1 in the
    ''' latest month that has any match, or 1 when none is found. Every year scanned covers months
    ''' 12 down to 1. With FattureNumerazioneProgressione = 1 the search also goes back three extra
    ''' years, so Anno 2020 searches 2020 to 2017.
    ''' </summary>
    Function TrovaPrimoNumero(ByVal Anno As Integer, ByVal Mese As Integer, Optional ByVal Sigla As String = "", Optional ByVal IsNotaCredito As Boolean = False, Optional ByVal IsProForma As Boolean = False, Optional ByVal IsDdt As Boolean = False) As Long

        Dim AnnoPartenza As Integer = Anno
        If Me.ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneProgressione = 1 Then
            AnnoPartenza -= 3
        End If

        For Index As Integer = Anno To AnnoPartenza Step -1

            If Index = Anno Then
                Mese = 12
            End If

            For Index2 As Integer = Mese To 1 Step -1

                Dim dtFatture As DataTable = LoadTable(Index2, Index)

                If dtFatture IsNot Nothing AndAlso dtFatture.Rows.Count > 0 Then

                    ' Same filter rules as FattureConDataNumeroSuperiore, so both methods agree on
                    ' which documents share a numbering sequence.
                    Dim Filtro As String = "Data IS NOT Null"
                    If Me.ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneSeparata Then
                        Filtro &= " AND Sigla = '" & Sigla & "'"
                    End If
                    If Me.ConfigurazioniSoftware.CurrentOptions.NumerazioneSeparataNoteAccredito = False Then
                    ElseIf IsNotaCredito Then
                        Filtro &= " AND NotaAccredito"
                    Else
                        Filtro &= " AND NOT NotaAccredito"
                    End If
                    If IsProForma Then
                        Filtro &= " AND [IsProForma]"
                    Else
                        Filtro &= " AND ([IsProForma] IS NULL OR NOT [IsProForma])"
                    End If
                    If IsDdt Then
                        Filtro &= " AND [IsDdt]"
                    Else
                        Filtro &= " AND ([IsDdt] IS NULL OR NOT [IsDdt])"
                    End If

                    Dim dvNumero As New DataView(dtFatture, Filtro, "Numero DESC", DataViewRowState.CurrentRows)

                    If dvNumero.Count > 0 Then
                        If dvNumero.Item(0).Row.Item("Numero") IsNot DBNull.Value Then

                            Return Integer.Parse(dvNumero.Item(0).Row.Item("Numero")) + 1

                        End If
                    End If

                    dvNumero.Dispose()
                    dtFatture.Dispose()

                End If

            Next

        Next

        Return 1

    End Function

    ''' <summary>
    ''' Gives the next ID for a month: the highest ID plus 1, or 1 for an empty or missing month.
    ''' Example: IDs 3, 5 and 9 give 10. Nulls sort last in descending order, so the top value is
    ''' null only when every ID is null.
    ''' </summary>
    Function GetFreeID(ByVal Anno As Integer, ByVal Mese As Integer) As Integer

        Dim dtFatture As DataTable = LoadTable(Mese, Anno)

        Dim NuovoId As Integer = 1

        If dtFatture IsNot Nothing AndAlso dtFatture.Rows.Count > 0 Then

            Dim dv As New DataView(dtFatture, String.Empty, "ID Desc", DataViewRowState.CurrentRows)
            If dv.Item(0).Item("ID") Is DBNull.Value Then
                NuovoId = 1
            Else
                NuovoId = CType(dv.Item(0).Item("ID"), Integer) + 1
            End If

        End If

        Return NuovoId

    End Function

    ''' <summary>
    ''' Defines the full invoice schema, but only on a table with no columns, so calling it on a
    ''' table already loaded or set up changes nothing. The list-typed columns store the object
    ''' references given to them.
    ''' </summary>
    Sub GeneraTabellaFatture(ByVal dtFatture As DataTable)

        With dtFatture.Columns

            If .Count = 0 Then

                .Add("ID", GetType(Integer))
                .Add("Data", GetType(DateTime))
                .Add("Numero", GetType(Integer))
                .Add("Sigla", GetType(String))
                .Add("CodiceCliente", GetType(Integer))
                .Add("ClienteTipo", GetType(Integer))
                .Add("RagioneSociale", GetType(String))
                .Add("CodiceFiscale", GetType(String))
                .Add("PartitaIVA", GetType(String))
                .Add("Indirizzo", GetType(String))
                .Add("CAP", GetType(String))
                .Add("Citta", GetType(String))
                .Add("Provincia", GetType(String))
                ' The Riferimento column exists only while the option
                ' HasDoneAggiornamentoArchivioAmministratoriToRel_9_7 is still false.
                If Me.ConfigurazioniSoftware.CurrentOptions.HasDoneAggiornamentoArchivioAmministratoriToRel_9_7 = False Then
                    .Add("Riferimento", GetType(String))
                End If
                .Add("AmministratoreID", GetType(Integer))
                .Add("FatturaElettronicaCodice", GetType(String))
                .Add("FatturaElettronicaPec", GetType(String))
                .Add("CorpoFattura", GetType(String))
                .Add("PagamentoConfigurazione", GetType(Integer))
                .Add("PagamentoDescrizione", GetType(String))
                .Add("HasStampaPagamenti", GetType(Boolean))
                .Add("HasRitenuta", GetType(Boolean))
                .Add("Materiali", GetType(List(Of FatturaMaterialeClass)))
                .Add("Importi", GetType(List(Of DocumentoImportoClass)))

                .Add("ClienteHasIvaPers", GetType(Boolean))
                .Add("ClienteIvaAliquota", GetType(Double))
                .Add("IvaDicitura", GetType(String))
                .Add("ImpostaBolloDicitura", GetType(String))
                .Add("ClienteFatturaElettronicaIvaCodice", GetType(String))
                .Add("ImpostaBollo", GetType(Double))
                .Add("Totale", GetType(Double))
                .Add("InterventiOrdinari", GetType(Double))

                .Add("StampaDettagliata", GetType(Boolean))

                .Add("NotaAccredito", GetType(Boolean))
                .Add("IsProForma", GetType(Boolean))
                .Add("IsDdt", GetType(Boolean))

                ' The legacy single-reference columns stay in the schema so old files still load.
                ' LoadTable converts them into DocumentoRiferimenti and then removes them.
                .Add("DocumentoRiferimentoData", GetType(DateTime))
                .Add("DocumentoRiferimentoID", GetType(Integer))
                .Add("DocumentoRiferimenti", GetType(List(Of DocumentoRiferimentoClass)))

                .Add("IsPreventivo", GetType(Boolean))
                .Add("NumeroPreventivo", GetType(String))

                .Add("PagamentiRiferimenti", GetType(List(Of String)))

            End If

        End With

    End Sub

    ''' <summary>
    ''' Sets up Importi and Totale on every row in two cases. A row with no Importi gets one
    ''' CodiceIva 1 entry built from the legacy flat columns. When a new VAT or withholding rate is
    ''' given, the first CodiceIva 1 entry is rebuilt with recomputed amounts. DataCambio picks old
    ''' or new rates by comparing only the day of the month. Example: change on day 15 makes the
    ''' 20th use the new rates and the 10th the old ones.
    ''' </summary>
    Sub AllineamentoImporti(ByVal dtArchivio As DataTable, Optional ByVal AliquotaIvaVecchia As Double = 0, Optional ByVal AliquotaRitenutaVecchia As Double = 0, Optional ByVal DataCambio As Date = Nothing, Optional ByVal AliquotaIvaNuova As Double = 0, Optional ByVal AliquotaRitenutaNuova As Double = 0)

        Dim Arrotondamento As Double

        Arrotondamento = 0
        ' The offset pushes values before Math.Round, which rounds half to even by default. With 2
        ' decimals, "ECCESSO" adds 0.0049, so a VAT of 22.022 becomes 22.0269 and rounds to 22.03.
        ' "DIFETTO" subtracts it, giving 22.0171 and 22.02. Any other setting uses no offset and
        ' gives 22.02.
        If Me.ConfigurazioniSoftware.CurrentOptions.TipoArrotondamentoIVA = "ECCESSO" Then
            Arrotondamento = (4.9 / 10 ^ (Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA + 1))
        ElseIf Me.ConfigurazioniSoftware.CurrentOptions.TipoArrotondamentoIVA = "DIFETTO" Then
            Arrotondamento = (-4.9 / 10 ^ (Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA + 1))
        End If

        ' VAT code 1 is read once. Its Sigla labels the new entries, and its DescrizioneStampa
        ' supplies the printed wording, with "<<K1>>" replaced by the rate.
        Dim CodiceIvaClassIVA As CodiceIvaClass = New CodiciIva With {.ConfigurazioniSoftware = ConfigurazioniSoftware}.GetCodiceIva_ByID(1)

        For Each rowFattura As DataRow In dtArchivio.Rows

            With rowFattura

                If .Item("Importi") Is DBNull.Value OrElse CType(.Item("Importi"), List(Of DocumentoImportoClass)).Count = 0 Then

                    Dim ImportiLista As New List(Of DocumentoImportoClass)
                    Dim ImportoClass As New DocumentoImportoClass
                    ImportoClass.CodiceIva = 1
                    ImportoClass.Sigla = CodiceIvaClassIVA.Sigla

                    ' These legacy columns exist only after AllineaArchivioToRel_9_7_Open has
                    ' added them. Column lookup falls back to a case-insensitive match, so
                    ' "AliquotaIva" finds "AliquotaIVA".
                    If .Item("Imponibile") Is DBNull.Value Then
                        ImportoClass.Imponibile = 0
                    Else
                        ImportoClass.Imponibile = .Item("Imponibile")
                    End If

                    If AliquotaIvaNuova > 0 Then
                        If DataCambio = Nothing OrElse CType(.Item("Data"), Date).Day >= DataCambio.Day Then
                            ImportoClass.AliquotaIVA = AliquotaIvaNuova
                        Else
                            ImportoClass.AliquotaIVA = AliquotaIvaVecchia
                        End If
                    Else
                        ' Without a new rate, the row's legacy rate is used, falling back to the
                        ' configured default when it is null.
                        If .Item("AliquotaIva") Is DBNull.Value Then
                            ImportoClass.AliquotaIVA = ConfigurazioniSoftware.CurrentOptions.AliquotaIVA
                        Else
                            ImportoClass.AliquotaIVA = .Item("AliquotaIva")
                        End If
                    End If

                    If AliquotaRitenutaNuova > 0 Then
                        If DataCambio = Nothing OrElse CType(.Item("Data"), Date).Day >= DataCambio.Day Then
                            ImportoClass.AliquotaRitenuta = AliquotaRitenutaNuova
                        Else
                            ImportoClass.AliquotaRitenuta = AliquotaRitenutaVecchia
                        End If
                    Else
                        If .Item("AliquotaRitenuta") Is DBNull.Value OrElse .Item("AliquotaRitenuta").ToString.Length = 0 Then
                            ImportoClass.AliquotaRitenuta = ConfigurazioniSoftware.CurrentOptions.Ritenuta
                        Else
                            ImportoClass.AliquotaRitenuta = .Item("AliquotaRitenuta")
                        End If
                    End If

                    ' A stored legacy amount wins. Only a missing one is computed, as Imponibile
                    ' times rate over 100 plus the rounding offset. Example: 100 at 22 with the
                    ' offset gives 22.00.
                    If .Item("ImportoIVA") Is DBNull.Value Then
                        ImportoClass.ImportoIVA = Math.Round((ImportoClass.Imponibile * ImportoClass.AliquotaIVA / 100) + Arrotondamento, Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
                    Else
                        ImportoClass.ImportoIVA = .Item("ImportoIva")
                    End If
                    ImportoClass.IvaDicitura = CodiceIvaClassIVA.DescrizioneStampa.Replace("<<K1>>", ImportoClass.AliquotaIVA.ToString)

                    ' A missing withholding is computed without the rounding offset but with the
                    ' VAT decimal count, so 100 at 20 gives 20.
                    If .Item("Ritenuta") Is DBNull.Value Then
                        ImportoClass.ImportoRitenuta = Math.Round((ImportoClass.Imponibile * ImportoClass.AliquotaRitenuta / 100), Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
                    Else
                        ImportoClass.ImportoRitenuta = .Item("Ritenuta")
                    End If

                    ImportiLista.Add(ImportoClass)
                    .Item("Importi") = ImportiLista

                    ' RitenutaFunzione "-" subtracts the withholding, and any other value adds it.
                    ' Example: 100 + 22 − 20 gives 102.
                    If Me.ConfigurazioniSoftware.CurrentOptions.RitenutaFunzione = "-" Then
                        .Item("Totale") = ImportoClass.Imponibile + ImportoClass.ImportoIVA - ImportoClass.ImportoRitenuta
                    Else
                        .Item("Totale") = ImportoClass.Imponibile + ImportoClass.ImportoIVA + ImportoClass.ImportoRitenuta
                    End If

                ElseIf AliquotaIvaNuova > 0 OrElse AliquotaRitenutaNuova > 0 Then

                    ' The row's own list is edited in place; the New list created on this line is
                    ' replaced straight away.
                    Dim ImportiLista As New List(Of DocumentoImportoClass)
                    ImportiLista = .Item("Importi")

                    ' Only the first CodiceIva 1 entry is replaced. It is removed and a recomputed
                    ' copy is appended. The Exit For below is required, because continuing a For
                    ' Each over a modified List throws InvalidOperationException.
                    For Each Importo As DocumentoImportoClass In ImportiLista
                        If Importo.CodiceIva = 1 Then

                            Dim NewImporto As New DocumentoImportoClass

                            With NewImporto
                                .AliquotaRitenuta = Importo.AliquotaRitenuta
                                .CodiceIva = Importo.CodiceIva
                                .Imponibile = Importo.Imponibile
                                .ImportoRitenuta = Importo.ImportoRitenuta
                                .Sigla = Importo.Sigla

                                ' On or after the change day, a new rate greater than 0 applies
                                ' and otherwise the entry's rate is kept. Before that day, an old
                                ' rate greater than 0 applies, with the same fallback.
                                If DataCambio = Nothing OrElse CType(rowFattura.Item("Data"), Date).Day >= DataCambio.Day Then
                                    If AliquotaIvaNuova > 0 Then
                                        .AliquotaIVA = AliquotaIvaNuova
                                    Else
                                        .AliquotaIVA = Importo.AliquotaIVA
                                    End If
                                    If AliquotaRitenutaNuova > 0 Then
                                        .AliquotaRitenuta = AliquotaRitenutaNuova
                                    Else
                                        .AliquotaRitenuta = Importo.AliquotaRitenuta
                                    End If
                                Else
                                    If AliquotaIvaVecchia > 0 Then
                                        .AliquotaIVA = AliquotaIvaVecchia
                                    Else
                                        .AliquotaIVA = Importo.AliquotaIVA
                                    End If
                                    If AliquotaRitenutaVecchia > 0 Then
                                        .AliquotaRitenuta = AliquotaRitenutaVecchia
                                    Else
                                        .AliquotaRitenuta = Importo.AliquotaRitenuta
                                    End If
                                End If

                                ' Unlike the no-Importi branch, both amounts here are recomputed
                                ' and both include the rounding offset.
                                .ImportoIVA = Math.Round((.Imponibile * .AliquotaIVA / 100) + Arrotondamento, Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
                                .ImportoRitenuta = Math.Round((.Imponibile * .AliquotaRitenuta / 100) + Arrotondamento, Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
                                .IvaDicitura = CodiceIvaClassIVA.DescrizioneStampa.Replace("<<K1>>", .AliquotaIVA.ToString)
                            End With

                            ImportiLista.Remove(Importo)
                            ImportiLista.Add(NewImporto)
                            .Item("Importi") = ImportiLista

                            If Me.ConfigurazioniSoftware.CurrentOptions.RitenutaFunzione = "-" Then
                                .Item("Totale") = NewImporto.Imponibile + NewImporto.ImportoIVA - NewImporto.ImportoRitenuta
                            Else
                                .Item("Totale") = NewImporto.Imponibile + NewImporto.ImportoIVA + NewImporto.ImportoRitenuta
                            End If
                            ' The stamp duty, when present, is added on top of the recomputed
                            ' total.
                            If .Item("ImpostaBollo") Is DBNull.Value = False Then
                                .Item("Totale") += .Item("ImpostaBollo")
                            End If

                            Exit For

                        End If
                    Next

                End If

            End With

        Next

    End Sub

#Region "Invii Email"

    ''' <summary>
    ''' Opens "&lt;year&gt;\FattureInviate MM.xml" if it exists and ensures the columns used below.
    ''' A missing file yields an empty table with those columns. DataTable.ReadXml needs the schema
    ''' in the file, which SaveInvii_Email writes.
    ''' </summary>
    Public Function InviiEmail_OpenTable(ByVal Anno As Integer, ByVal Mese As Integer) As DataTable

        Dim NomeFile As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & Anno.ToString & "\FattureInviate " & Mese.ToString.PadLeft(2, CType("0", Char)) & ".xml"
        Dim dtArchivio As New DataTable

        If FunzioniFiles.File.TestaEsistenza(NomeFile) Then
            dtArchivio.ReadXml(NomeFile)
        End If

        With dtArchivio.Columns

            ' Intestazione_0 holds an e-mail address and Intestazione_3 holds an invoice number
            ' stored as text; SaveInvii_Email fills one or the other for each row.
            If .Contains("Intestazione_0") = False Then .Add("Intestazione_0", GetType(String))
            If .Contains("Intestazione_3") = False Then .Add("Intestazione_3", GetType(String))

            If .Contains("IsSended") = False Then
                .Add("IsSended", GetType(Boolean))
            End If
            If .Contains("HasReceived") = False Then
                .Add("HasReceived", GetType(Boolean))
            End If

        End With

        Return dtArchivio

    End Function

    ''' <summary>
    ''' Fills the caller's dictionaries with send and receive flags for a month. A row goes to
    ''' EmailLista when the list is given and the row has a non-blank address. Otherwise it goes to
    ''' NumeriFatturaLista when that list is given and the row has a number. The first row for a key
    ''' wins and later duplicates are ignored.
    ''' </summary>
    Public Sub GetInvii_Email(ByVal Anno As Integer, ByVal Mese As Integer, Optional ByRef EmailLista As Dictionary(Of String, InvioEmailClass) = Nothing, Optional ByRef NumeriFatturaLista As Dictionary(Of String, InvioEmailClass) = Nothing)

        Dim ListaRed As New List(Of GenericListClass)

        Dim dtInviiMail As DataTable = InviiEmail_OpenTable(Anno, Mese)

        For Each drInvioMail As DataRow In dtInviiMail.Rows

            ' Flags that are null in the file keep the InvioEmailClass defaults.
            Dim NewCeckEmail As New InvioEmailClass

            If drInvioMail.Item("IsSended") Is DBNull.Value = False Then
                NewCeckEmail.IsSended = drInvioMail.Item("IsSended")
            End If

            If drInvioMail.Item("HasReceived") Is DBNull.Value = False Then
                NewCeckEmail.HasReceived = drInvioMail.Item("HasReceived")
            End If


            If EmailLista IsNot Nothing AndAlso drInvioMail.Item("Intestazione_0") Is DBNull.Value = False AndAlso drInvioMail.Item("Intestazione_0").ToString.TrimEnd.Length > 0 Then

                If EmailLista.ContainsKey(drInvioMail.Item("Intestazione_0").ToString.TrimEnd) = False Then
                    EmailLista.Add(drInvioMail.Item("Intestazione_0").ToString.TrimEnd, NewCeckEmail)
                End If

            ElseIf NumeriFatturaLista IsNot Nothing AndAlso drInvioMail.Item("Intestazione_3") Is DBNull.Value = False Then

                If NumeriFatturaLista.ContainsKey(drInvioMail.Item("Intestazione_3").ToString.TrimEnd) = False Then
                    NumeriFatturaLista.Add(drInvioMail.Item("Intestazione_3").ToString.TrimEnd, NewCeckEmail)
                End If

            End If

        Next

        dtInviiMail.Dispose()

    End Sub

    ''' <summary>
    ''' Updates or adds one row for each element marked sent or received; other elements are not
    ''' written. The row key is the e-mail address when present, otherwise a positive invoice
    ''' number. The whole month file is rewritten afterwards.
    ''' </summary>
    Sub SaveInvii_Email(ByVal Anno As Integer, ByVal Mese As Integer, ByVal InviiLista As List(Of InvioEmailClass))

        Dim dtInviiMail As DataTable = InviiEmail_OpenTable(Anno, Mese)

        Dim dv As New DataView(dtInviiMail, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        For Each EmailElement As InvioEmailClass In InviiLista

            If EmailElement.IsSended OrElse EmailElement.HasReceived Then

                Dim Intestazione As String = String.Empty
                Dim Valore As String = String.Empty
                Dim Filtro As String = String.Empty

                If EmailElement.Email.Length > 0 Then

                    Intestazione = "Intestazione_0"
                    Valore = EmailElement.Email
                    ' Single quotes in the address are doubled so the DataView expression parses.
                    ' For example, "o'neil@x" becomes 'o''neil@x'.
                    Filtro = Intestazione & " = '" & Valore.Replace("'", "''") & "'"

                ElseIf EmailElement.FatturaNumero > 0 Then

                    Intestazione = "Intestazione_3"
                    Valore = EmailElement.FatturaNumero.ToString.TrimEnd
                    Filtro = Intestazione & " = " & Valore

                End If

                ' One view is reused, with its RowFilter reset for each element; a match is
                ' updated and a miss adds a row.
                dv.RowFilter = Filtro

                Dim drEmail As DataRow

                If dv.Count = 0 Then
                    drEmail = dtInviiMail.Rows.Add()
                Else
                    drEmail = dv.Item(0).Row
                End If

                drEmail.Item(Intestazione) = Valore

                drEmail.Item("IsSended") = EmailElement.IsSended
                drEmail.Item("HasReceived") = EmailElement.HasReceived

            End If

        Next

        Dim NomeFile As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & Anno.ToString & "\FattureInviate " & Mese.ToString.PadLeft(2, CType("0", Char)) & ".xml"
        ' DataTable.WriteXml throws on a table without a name, and a table read from a file
        ' missing at open time has none. The schema is written so InviiEmail_OpenTable can read
        ' the file back.
        dtInviiMail.TableName = "FattureInviate"
        dtInviiMail.WriteXml(NomeFile, XmlWriteMode.WriteSchema)

    End Sub

#End Region

End Class
