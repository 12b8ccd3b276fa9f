' Keeps supplier payment instalments in one XML file per year and month under PercorsoFilesDB.
' Each row holds the day of the month, the invoice and supplier IDs, the amount and whether it is
' paid. LoadTable caches each file's table by path, so Load, LoadForFattura and Save work on the
' same DataTable objects until Save writes every month table it touched and empties the cache. A
' due date is rebuilt from the file's year and month plus the stored Giorno. Save compares
' DataScadenza with DataScadenzaOld to move an instalment from one month file to another.
Imports FunzioniComuni

Public Class PagamentiFornitori
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles

    ''' <summary>
    ''' Month tables keyed by full file path. Save fills this cache and then clears it, so later
    ''' reads go back to disk.
    ''' </summary>
    Private dtArchiviList As New Dictionary(Of String, DataTable)

    ''' <summary>
    ''' Returns the cached table for a path, or loads it and caches it. A missing file still yields
    ''' an empty table with the full schema, so a later Save can add rows and create that month's
    ''' file.
    ''' </summary>
    Private Function LoadTable(NomeFilePagamenti As String) As DataTable

        Dim dtPagamenti As New DataTable

        If dtArchiviList.ContainsKey(NomeFilePagamenti) Then
            dtPagamenti = dtArchiviList(NomeFilePagamenti)
        ElseIf FunzioniFiles.File.TestaEsistenza(NomeFilePagamenti) Then
            ' The columns are created before FastOpenXml receives the table, so the table has a
            ' fixed schema whether or not the file contains rows.
            GeneraTabellaPagamenti(dtPagamenti)

            Dim dtList As New List(Of DataTable)
            dtList.Add(dtPagamenti)
            Me.ConfigurazioniSoftware.FastOpenXml(dtList, NomeFilePagamenti)

            dtArchiviList.Add(NomeFilePagamenti, dtPagamenti)
        Else
            GeneraTabellaPagamenti(dtPagamenti)
            dtArchiviList.Add(NomeFilePagamenti, dtPagamenti)
        End If

        Return dtPagamenti

    End Function

    ''' <summary>
    ''' Every month file shares this schema. Year and month are not columns, because they come from
    ''' the file's folder and name.
    ''' </summary>
    Private Sub GeneraTabellaPagamenti(ByVal dtPagamenti As DataTable)
        With dtPagamenti.Columns
            .Add("ID", GetType(Integer))
            .Add("AnnoFattura", GetType(Integer))
            .Add("MeseFattura", GetType(Integer))
            .Add("Giorno", GetType(Integer))
            .Add("FatturaID", GetType(Integer))
            .Add("FornitoreID", GetType(Integer))
            .Add("Importo", GetType(Double))
            .Add("Pagato", GetType(Boolean))
            .Add("DataPagamento", GetType(Date))
            .Add("Note", GetType(String))
        End With
    End Sub

    ''' <summary>
    ''' Gathers instalments from every month file between two year and month pairs, sorted by day
    ''' within each month. Unpaid ones are always included, and paid ones only when VisualizzaPagati
    ''' is set.
    ''' </summary>
    Public Function Load(MeseDa As Integer, AnnoDA As Integer, MeseA As Integer, AnnoA As Integer, VisualizzaPagati As Boolean) As List(Of PagamentoFornitoreClass)
        Dim PagamentoList As New List(Of PagamentoFornitoreClass)
        Dim MeseDaTemp, MeseATemp As Integer
        Dim NomeFilePagamenti As String
        Dim dtPagamenti As DataTable

        Dim Fornitori As New FattureFornitori
        Fornitori.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

        For AnnoTemp As Integer = AnnoDA To AnnoA
            MeseDaTemp = MeseDa
            MeseATemp = MeseA

            ' Middle and end years are clamped to full months. For example, from month 10 of year
            ' Y to month 3 of year Y+2 reads months 10 to 12, then 1 to 12, then 1 to 3. Within a
            ' single year, it reads MeseDa to MeseA only.
            If AnnoTemp <> AnnoA Then
                If AnnoTemp > AnnoDA Then
                    MeseDaTemp = 1
                End If
                MeseATemp = 12
            ElseIf AnnoDA <> AnnoA Then
                MeseDaTemp = 1
            End If

            For MeseTemp As Integer = MeseDaTemp To MeseATemp
                ' The month is padded to two digits, so month 3 reads the file ending " 03.xml".
                NomeFilePagamenti = Me.ConfigurazioniSoftware.PercorsoFilesDB & AnnoTemp & "\" & "GestionePagamenti_Fornitori " & MeseTemp.ToString.PadLeft(2, "0") & ".xml"
                dtPagamenti = LoadTable(NomeFilePagamenti)
                If dtPagamenti.Rows.Count > 0 Then
                    Dim dtView As New DataView(dtPagamenti, String.Empty, "Giorno", DataViewRowState.CurrentRows)
                    For Each dtRowView As DataRowView In dtView
                        If VisualizzaPagati OrElse Not dtRowView("Pagato") Then
                            Dim Pagamento As New PagamentoFornitoreClass
                            With Pagamento
                                .ID = dtRowView("ID")
                                .Importo = dtRowView("Importo")
                                .Pagato = dtRowView("Pagato")
                                .FornitoreID = dtRowView("FornitoreID")
                                .FatturaID = dtRowView("FatturaID")
                                If dtRowView("DataPagamento") IsNot DBNull.Value Then
                                    .DataPagamento = dtRowView("DataPagamento")
                                End If
                                ' Giorno must be a valid day for that year and month, or building
                                ' the date fails.
                                .DataScadenza = New Date(AnnoTemp, MeseTemp, dtRowView("Giorno"), New System.Globalization.GregorianCalendar)
                                If dtRowView("Note") IsNot DBNull.Value Then
                                    .Note = dtRowView("Note").ToString
                                End If
                            End With
                            PagamentoList.Add(Pagamento)
                        End If
                    Next
                    dtView.Dispose()
                End If
            Next
        Next

        Return PagamentoList
    End Function

    ''' <summary>
    ''' Each reference is expected as "year-month" and names a month file to search for rows of this
    ''' supplier and invoice. A file is opened again only when the reference differs from the
    ''' previous one, so consecutive repeats are skipped.
    ''' </summary>
    Public Function LoadForFattura(FornitoreID As Integer, FatturaID As Integer, PagamentiRiferimenti As List(Of String)) As List(Of PagamentoFornitoreClass)
        Dim PagamentoList As New List(Of PagamentoFornitoreClass)
        If PagamentiRiferimenti.Count > 0 Then
            Dim dtPagamenti As New DataTable
            Dim AnnoCorrente As Integer = 0
            Dim MeseCorrente As Integer = 0

            For Each Riferimento As String In PagamentiRiferimenti
                ' A reference without a "-" or with non-numeric parts makes Integer.Parse or the
                ' index throw.
                If Integer.Parse(Riferimento.Split("-")(0)) <> AnnoCorrente OrElse Integer.Parse(Riferimento.Split("-")(1)) <> MeseCorrente Then
                    AnnoCorrente = Integer.Parse(Riferimento.Split("-")(0))
                    MeseCorrente = Integer.Parse(Riferimento.Split("-")(1))
                    Dim NomeFilePagamenti As String = Me.ConfigurazioniSoftware.PercorsoFilesDB & AnnoCorrente.ToString & "\GestionePagamenti_Fornitori " & MeseCorrente.ToString.PadLeft(2, "0") & ".xml"
                    dtPagamenti = LoadTable(NomeFilePagamenti)
                    If dtPagamenti.Rows.Count > 0 Then
                        Dim str As String = "[FatturaID] = " & FatturaID.ToString & " AND [FornitoreID] = " & FornitoreID.ToString
                        Dim dtView As New DataView(dtPagamenti, str, "Giorno", DataViewRowState.CurrentRows)
                        For Each dtRowView As DataRowView In dtView
                            Dim Pagamento As New PagamentoFornitoreClass
                            With Pagamento
                                .ID = dtRowView("ID")
                                .DataScadenza = New Date(AnnoCorrente, MeseCorrente, dtRowView("Giorno"), New System.Globalization.GregorianCalendar)
                                .Importo = dtRowView("Importo")
                                .Pagato = dtRowView("Pagato")
                                .FornitoreID = dtRowView("FornitoreID")
                                .FatturaID = dtRowView("FatturaID")
                                If dtRowView("DataPagamento") IsNot DBNull.Value Then
                                    .DataPagamento = dtRowView("DataPagamento")
                                End If
                                ' Recording the loaded month in DataScadenzaOld lets Save tell a
                                ' moved instalment from one that stays in its month.
                                .DataScadenzaOld = .DataScadenza
                                If dtRowView("Note") IsNot DBNull.Value Then
                                    .Note = dtRowView("Note").ToString
                                End If
                            End With
                            PagamentoList.Add(Pagamento)
                        Next
                    End If
                End If
            Next
        End If

        Return PagamentoList
    End Function
    ''' <summary>
    ''' Loads the invoice's instalments, marks each for deletion and saves, which removes their rows
    ''' from their month files. It then deletes the invoice's own instalment file under
    ''' PercorsoFilesFornitori.
    ''' </summary>
    Public Sub DeleteForFattura(FornitoreID As Integer, FatturaID As Integer, PagamentiRiferimenti As List(Of String))
        Dim PagamentoList As New List(Of PagamentoFornitoreClass)
        For Each Pagamento As PagamentoFornitoreClass In LoadForFattura(FornitoreID, FatturaID, PagamentiRiferimenti)
            Pagamento.DataScadenzaOld = Pagamento.DataScadenza
            Pagamento.Elimina = True
            PagamentoList.Add(Pagamento)
        Next
        Save(PagamentoList)

        Dim NomeFileFattura As String = "PagamentiFattura_Fornitore"
        FunzioniFiles.File.Delete(Me.ConfigurazioniSoftware.PercorsoFilesFornitori & NomeFileFattura & "_" & FornitoreID.ToString & "_" & FatturaID.ToString & ".xml")

    End Sub

    ''' <summary>
    ''' Applies a batch of added, changed, moved and deleted instalments, grouping them by month in
    ''' memory and writing each touched month file once at the end. Keys in dtTableList use the
    ''' unpadded "year_month" form.
    ''' </summary>
    Public Sub Save(PagamentiLista As List(Of PagamentoFornitoreClass))

        Dim dtListFiles As New Specialized.StringCollection
        Dim dtTableList As New Dictionary(Of String, DataTable)
        Dim NomeFilePagamentiNuovo, NomeFilePagamentiOLD As String
        NomeFilePagamentiNuovo = String.Empty
        NomeFilePagamentiOLD = String.Empty
        Dim bNuovo As Boolean = True
        Dim RiferimentoFile, RiferimentoFileOld As String
        Dim ID As Integer = 1

        For Each Pagamento As PagamentoFornitoreClass In PagamentiLista
            NomeFilePagamentiNuovo = Me.ConfigurazioniSoftware.PercorsoFilesDB & Pagamento.DataScadenza.Year.ToString & "\" & "GestionePagamenti_Fornitori " & FunzioniStringhe.Stringa_Destra("0" & Pagamento.DataScadenza.Month.ToString, 2) & ".xml"
            NomeFilePagamentiOLD = Me.ConfigurazioniSoftware.PercorsoFilesDB & Pagamento.DataScadenzaOld.Year.ToString & "\" & "GestionePagamenti_Fornitori " & FunzioniStringhe.Stringa_Destra("0" & Pagamento.DataScadenzaOld.Month.ToString, 2) & ".xml"
            RiferimentoFile = Pagamento.DataScadenza.Year.ToString & "_" & Pagamento.DataScadenza.Month.ToString
            RiferimentoFileOld = Pagamento.DataScadenzaOld.Year.ToString & "_" & Pagamento.DataScadenzaOld.Month.ToString
            Dim dtPagamentiNuovo As New DataTable
            Dim dtPagamentiOld As New DataTable

            ' A month's table is loaded only once per call. The next ID for it is taken for each
            ' instalment as its highest ID plus 1, or 1 if it is empty.
            If Not dtTableList.ContainsKey(RiferimentoFile) Then
                dtListFiles.Add(RiferimentoFile)
                dtPagamentiNuovo = LoadTable(NomeFilePagamentiNuovo)
                dtTableList.Add(RiferimentoFile, dtPagamentiNuovo)
            Else
                dtPagamentiNuovo = dtTableList(RiferimentoFile)
            End If
            If dtPagamentiNuovo.Rows.Count > 0 Then
                Dim DtView As New DataView(dtPagamentiNuovo, String.Empty, "ID Desc", DataViewRowState.CurrentRows)
                ID = DtView(0).Row("ID") + 1
            Else
                ID = 1
            End If

            ' Deleted instalments, and those whose old month differs from the new one, are removed
            ' by ID from the old month's table. A never-saved instalment has DataScadenzaOld equal
            ' to Date.MinValue, which skips this branch.
            If Pagamento.Elimina OrElse (Pagamento.DataScadenzaOld <> Date.MinValue AndAlso RiferimentoFileOld <> RiferimentoFile) Then
                If Not dtTableList.ContainsKey(RiferimentoFileOld) Then
                    dtListFiles.Add(RiferimentoFileOld)
                    dtPagamentiOld = LoadTable(NomeFilePagamentiOLD)
                    dtTableList.Add(RiferimentoFileOld, dtPagamentiOld)
                Else
                    dtPagamentiOld = dtTableList(RiferimentoFileOld)
                End If

                ' The loop runs backwards so that removing a row does not shift the rows still to
                ' be visited. Only the first matching ID is removed.
                For Riga As Integer = dtPagamentiOld.Rows.Count - 1 To 0 Step -1
                    Dim dtRow As DataRow = dtPagamentiOld.Rows(Riga)
                    If Pagamento.ID = dtRow("ID") Then
                        dtPagamentiOld.Rows.Remove(dtRow)
                        Exit For
                    End If
                Next

                ' A moved instalment is added to the new month under that month's next free ID,
                ' because IDs are unique only within one month file.
                If Not Pagamento.Elimina Then
                    With dtPagamentiNuovo.Rows.Add
                        .Item("ID") = ID
                        .Item("FornitoreID") = Pagamento.FornitoreID
                        .Item("FatturaID") = Pagamento.FatturaID
                        .Item("Giorno") = Pagamento.DataScadenza.Day
                        .Item("Importo") = Pagamento.Importo
                        .Item("Pagato") = Pagamento.Pagato
                        .Item("DataPagamento") = Pagamento.DataPagamento
                        .Item("Note") = Pagamento.Note
                    End With
                    ID += 1
                End If
            Else
                Dim dtRow As DataRow
                ' In the same month, ID 0 means a new row, and the instalment takes its new ID so
                ' that a later save updates that row. A non-zero ID updates the matching row, or
                ' adds a row with that ID if none matches.
                If Pagamento.ID = 0 Then
                    dtRow = dtPagamentiNuovo.Rows.Add
                Else
                    bNuovo = True
                    For Each dtRow In dtPagamentiNuovo.Rows
                        If Pagamento.ID = dtRow("ID") Then
                            bNuovo = False
                            Exit For
                        End If
                    Next
                    If bNuovo Then
                        dtRow = dtPagamentiNuovo.Rows.Add
                    End If
                End If

                With dtRow
                    If Pagamento.ID = 0 Then
                        Pagamento.ID = ID
                        .Item("ID") = ID
                        ID += 1
                    Else
                        .Item("ID") = Pagamento.ID
                    End If

                    .Item("FornitoreID") = Pagamento.FornitoreID
                    .Item("FatturaID") = Pagamento.FatturaID
                    .Item("Giorno") = Pagamento.DataScadenza.Day
                    .Item("Importo") = Pagamento.Importo
                    .Item("Pagato") = Pagamento.Pagato
                    .Item("DataPagamento") = Pagamento.DataPagamento
                    .Item("Note") = Pagamento.Note
                End With

            End If

        Next

        ' Every month table loaded during this call is written, including old months that only
        ' lost rows. The year folder is created first, so a month in a new year can be saved.
        For Each RiferimentoSalvato As String In dtListFiles
            NomeFilePagamentiNuovo = Me.ConfigurazioniSoftware.PercorsoFilesDB & RiferimentoSalvato.Split("_")(0).ToString & "\" & "GestionePagamenti_Fornitori " & FunzioniStringhe.Stringa_Destra("0" & RiferimentoSalvato.Split("_")(1).ToString, 2) & ".xml"
            FunzioniFiles.Directory.Create(Me.ConfigurazioniSoftware.PercorsoFilesDB & RiferimentoSalvato.Split("_")(0).ToString)
            SaveTable(dtTableList(RiferimentoSalvato), NomeFilePagamentiNuovo)
        Next
        ' Clearing the cache makes the next load read the files just written, instead of reusing
        ' these table objects.
        dtArchiviList.Clear()

    End Sub

    ''' <summary>
    ''' The table is detached in Finally because a DataTable can belong to only one DataSet. This
    ''' lets the same table be saved again later.
    ''' </summary>
    Private Sub SaveTable(dtArchivio As DataTable, FileName As String)
        Dim dsImportazioni As New DataSet
        dsImportazioni.Tables.Add(dtArchivio)

        Try
            dsImportazioni.WriteXml(FileName, XmlWriteMode.WriteSchema)
        Finally
            dsImportazioni.Tables.Clear()
            dsImportazioni.Dispose()
        End Try
    End Sub


End Class
