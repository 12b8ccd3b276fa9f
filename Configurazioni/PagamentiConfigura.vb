' Keeps a list of payment-term configurations. Each configuration is a header row in the
' Descrizioni table, with detail rows in the Configurazioni table joined to it by
' PagamentoConfiguraID. Both tables are stored together in one XML file under PercorsoFilesDB. The
' read methods call LoadTable lazily whenever the header table is empty, so callers never need to
' load first. Save rewrites one configuration's header and all its detail rows, then writes the
' whole file. GetScadenzeConfigura turns one configuration, an invoice date and an amount into
' instalments with due dates and amounts.
Imports FunzioniComuni

Public Class PagamentiConfigura

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniFiles As New GestioneFiles
    Public ReadOnly NomeXml As String = "PagamentiConfigura.xml"
    ''' <summary>
    ''' PercorsoFilesDB is joined to the file name with no separator added, so the folder path must
    ''' already end with one.
    ''' </summary>
    Public ReadOnly Property FileArchivio As String
        Get
            Return ConfigurazioniSoftware.PercorsoFilesDB & NomeXml
        End Get
    End Property

    ''' <summary>
    ''' Header rows, one per configuration and keyed by ID. The read methods treat a table with no
    ''' rows as "not loaded yet".
    ''' </summary>
    Public Property dtArchivio As DataTable = New DataTable
    ''' <summary>
    ''' Detail rows for the instalments of every configuration, linked to a header through
    ''' PagamentoConfiguraID.
    ''' </summary>
    Public Property dtConfigurazioni As DataTable = New DataTable
    ''' <summary>
    ''' Builds both table schemas and, if the file exists, fills them from it. If there is no file,
    ''' the header table stays empty, so every lazy caller runs LoadTable again until a save creates
    ''' the file.
    ''' </summary>
    Public Sub LoadTable()

        With dtArchivio.Columns
            ' Columns are added only on the first call, so repeated lazy loads do not fail on
            ' duplicate column names.
            If .Count = 0 Then
                .Add("ID", GetType(Integer))
                .Add("Descrizione", GetType(String))
                .Add("TipoScadenza", GetType(Integer))
                .Add("DescrizioneStampa", GetType(String))
                .Add("PosizioneStampa", GetType(Integer))
                .Add("PagamentoTipo", GetType(String))
            End If
        End With
        ' The table names must match the element names SaveTable writes, and they are set before
        ' the file is read into these tables.
        dtArchivio.TableName = "Descrizioni"

        With dtConfigurazioni.Columns
            If .Count = 0 Then
                .Add("PagamentoConfiguraID", GetType(Integer))
                .Add("IDRow", GetType(Integer))
                .Add("Percentuale", GetType(Double))
                .Add("Giorni", GetType(Integer))
                .Add("Tipo", GetType(Integer))
                .Add("GiorniAggiuntivi", GetType(Integer))
            End If
        End With
        dtConfigurazioni.TableName = "Configurazioni"

        If FunzioniFiles.File.TestaEsistenza(FileArchivio) Then
            Dim dtList As New List(Of DataTable)
            dtList.Add(dtArchivio)
            dtList.Add(dtConfigurazioni)
            ConfigurazioniSoftware.FastOpenXml(dtList, FileArchivio)

            ' Rows stored without a PagamentoTipo get one derived from TipoScadenza: 0, 1 and 2
            ' map to the three codes below, and any other value or a null maps to "MP05". The
            ' filled value exists only in memory until the next SaveTable.
            For Each dtRow As DataRow In dtArchivio.Rows
                If dtRow("PagamentoTipo") Is DBNull.Value Then
                    If dtRow("TipoScadenza") IsNot DBNull.Value Then
                        Select Case dtRow("TipoScadenza")
                            Case 0
                                dtRow("PagamentoTipo") = "MP12"
                            Case 1
                                dtRow("PagamentoTipo") = "MP05"
                            Case 2
                                dtRow("PagamentoTipo") = "MP01"
                            Case Else
                                dtRow("PagamentoTipo") = "MP05"
                        End Select
                    Else
                        dtRow("PagamentoTipo") = "MP05"
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns ID and trimmed description pairs for every configuration, sorted by Descrizione.
    ''' </summary>
    Public Function Load(Optional HasBlankValue As Boolean = False) As List(Of PagamentoConfiguraClass)
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then
            LoadTable()
        End If

        Dim PagamentoConfiguraList As New List(Of PagamentoConfiguraClass)

        ' The optional blank entry goes first with ID 0, which Save treats as "create new". Its
        ' text comes from the localized description table.
        If HasBlankValue Then
            Dim PagamentoConfigura As New PagamentoConfiguraClass
            With PagamentoConfigura
                .ID = 0
                .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(1475)
            End With

            PagamentoConfiguraList.Add(PagamentoConfigura)
        End If


        Dim dtView As New DataView(dtArchivio, String.Empty, "Descrizione", DataViewRowState.CurrentRows)
        For Each dtRowView As DataRowView In dtView
            Dim PagamentoConfigura As New PagamentoConfiguraClass
            With PagamentoConfigura
                .ID = dtRowView("ID")
                .Descrizione = dtRowView("Descrizione").ToString.Trim
            End With

            PagamentoConfiguraList.Add(PagamentoConfigura)
        Next
        dtView.Dispose()

        Return PagamentoConfiguraList
    End Function
    ''' <summary>
    ''' Returns the table's own row, not a copy, so edits to it change dtArchivio and are written by
    ''' the next SaveTable. Returns Nothing when no row has that ID.
    ''' </summary>
    Public Function GetPagamentoConfiguraRow(ID As Integer) As DataRow
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then
            LoadTable()
        End If

        Dim dtView As New DataView(dtArchivio, "ID = " & ID, String.Empty, DataViewRowState.CurrentRows)
        If dtView.Count > 0 Then
            Return dtView.Item(0).Row
        Else
            dtView.Dispose()
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Always returns an object. For an unknown ID, the result keeps its defaults: ID 0, empty
    ''' strings and an empty Dettaglio.
    ''' </summary>
    Public Function GetPagamentoConfigura_ByID(ID As Integer) As PagamentoConfiguraClass
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then
            LoadTable()
        End If

        Dim PagamentoConfigura As New PagamentoConfiguraClass
        If dtArchivio.Rows.Count > 0 Then
            Dim dtView As New DataView(dtArchivio, "ID = " & ID, String.Empty, DataViewRowState.CurrentRows)
            If dtView.Count > 0 Then
                With dtView.Item(0)
                    PagamentoConfigura.ID = .Item("ID")
                    If Not .Item("Descrizione") Is DBNull.Value Then
                        PagamentoConfigura.Descrizione = .Item("Descrizione").ToString
                    End If
                    ' A null PagamentoTipo becomes an empty string, because DBNull.ToString
                    ' returns String.Empty.
                    PagamentoConfigura.PagamentoTipo = .Item("PagamentoTipo").ToString
                End With
            End If
            dtView.Dispose()
        End If

        If dtConfigurazioni.Rows.Count > 0 Then
            ' Collects every detail row of this configuration. A null GiorniAggiuntivi leaves the
            ' property at its default of 0.
            Dim dtView2 As New DataView(dtConfigurazioni, "PagamentoConfiguraID = " & ID, String.Empty, DataViewRowState.CurrentRows)
            If dtView2.Count > 0 Then
                For Each drRow As DataRowView In dtView2
                    Dim PagamentoConfiguraDettaglio As New PagamentoConfiguraDettaglioClass
                    With PagamentoConfiguraDettaglio
                        .ID = drRow.Item("PagamentoConfiguraID")
                        .IDRow = drRow.Item("IDRow")
                        .Percentuale = drRow.Item("Percentuale")
                        .Giorni = drRow.Item("Giorni")
                        .Tipo = drRow.Item("Tipo")
                        If Not drRow.Item("GiorniAggiuntivi") Is DBNull.Value Then
                            .GiorniAggiuntivi = drRow.Item("GiorniAggiuntivi")
                        End If
                    End With
                    PagamentoConfigura.Dettaglio.Add(PagamentoConfiguraDettaglio)
                Next
            End If
            dtView2.Dispose()
        End If

        Return PagamentoConfigura
    End Function
    ''' <summary>
    ''' Takes the highest existing ID plus one, and never reuses gaps. For example, IDs 3 and 7 give
    ''' 8, and an empty table gives 1.
    ''' </summary>
    Public Function GetFreeID() As Integer
        Dim ID As Integer
        If dtArchivio.Rows.Count > 0 Then
            Dim DtView As New DataView(dtArchivio, String.Empty, "ID DESC", DataViewRowState.CurrentRows)
            ID = DtView(0).Row("ID") + 1
        Else
            ID = 1
        End If
        Return ID
    End Function

    ''' <summary>
    ''' Removes every detail row of one configuration. Save calls it before writing the new set of
    ''' details.
    ''' </summary>
    Public Sub DeleteConfigurazione(ID As Integer)
        Dim DtView As New DataView(dtConfigurazioni, "PagamentoConfiguraID = " & ID, String.Empty, DataViewRowState.CurrentRows)
        For Each drRow As DataRowView In DtView
            dtConfigurazioni.Rows.Remove(drRow.Row)
        Next
        DtView.Dispose()
    End Sub
    ''' <summary>
    ''' Creates or updates one configuration and replaces all its details, then writes the file. A
    ''' new ID assigned here is written back into the caller's object.
    ''' </summary>
    Public Sub Save(ByRef PagamentoConfigura As PagamentoConfiguraClass)
        Dim dtRow As DataRow
        ' ID 0 marks a new configuration. It gets the next free ID and a fresh header row.
        If PagamentoConfigura.ID = 0 Then
            PagamentoConfigura.ID = GetFreeID()
            dtRow = dtArchivio.Rows.Add
        Else
            For Each dtRow In dtArchivio.Rows
                If PagamentoConfigura.ID = dtRow("ID") Then Exit For
            Next
        End If

        With dtRow
            .Item("ID") = PagamentoConfigura.ID
            ' Only ID, Descrizione and PagamentoTipo are written. TipoScadenza in the header row
            ' is left as it was.
            .Item("Descrizione") = PagamentoConfigura.Descrizione
            .Item("PagamentoTipo") = PagamentoConfigura.PagamentoTipo
        End With

        ' The old details are removed rather than matched, so the detail ID and IDRow held by the
        ' caller are ignored.
        DeleteConfigurazione(PagamentoConfigura.ID)

        ' IDRow is renumbered from 1 in list order. For example, three details are stored as rows
        ' 1, 2 and 3.
        Dim Riga As Integer = 1
        For Each PagamentiRigaDettaglio In PagamentoConfigura.Dettaglio
            With PagamentiRigaDettaglio
                Dim dtNewRow As DataRow = dtConfigurazioni.Rows.Add
                dtNewRow("PagamentoConfiguraID") = PagamentoConfigura.ID
                dtNewRow("IDRow") = Riga
                dtNewRow("Percentuale") = PagamentiRigaDettaglio.Percentuale
                dtNewRow("Giorni") = PagamentiRigaDettaglio.Giorni
                dtNewRow("Tipo") = PagamentiRigaDettaglio.Tipo
                dtNewRow("GiorniAggiuntivi") = PagamentiRigaDettaglio.GiorniAggiuntivi
            End With

            Riga += 1
        Next

        SaveTable()

    End Sub
    ''' <summary>
    ''' Writes both tables with their schema into the one file, so column types are read back
    ''' correctly.
    ''' </summary>
    Public Sub SaveTable()
        Dim dsArchivio As New DataSet

        dtArchivio.TableName = "Descrizioni"
        dsArchivio.Tables.Add(dtArchivio)

        dtConfigurazioni.TableName = "Configurazioni"
        dsArchivio.Tables.Add(dtConfigurazioni)

        Try
            dsArchivio.WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
        Finally
            ' Detaching the tables in Finally matters because a DataTable can belong to only one
            ' DataSet at a time. Without it, the next SaveTable could not add them to a new
            ' DataSet, even after a failed write.
            dsArchivio.Tables.Clear()
            dsArchivio.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Builds one instalment per detail row of the configuration. Each due date follows the row's
    ''' Tipo, and each amount is that row's percentage of the invoice amount.
    ''' </summary>
    Public Function GetScadenzeConfigura(IDPagamentoConfigura As Integer, DataFattura As Date, ImportoFattura As Double) As List(Of PagamentoClass)
        Dim PagamentoList As New List(Of PagamentoClass)
        Dim PagamentoConfigura As PagamentoConfiguraClass = GetPagamentoConfigura_ByID(IDPagamentoConfigura)

        For Each PagamentoConfiguraDettaglio In PagamentoConfigura.Dettaglio
            Dim Pagamento As New PagamentoClass

            With Pagamento
                Select Case PagamentoConfiguraDettaglio.Tipo
                    Case TipoScadenzaConfigura.DataFattura
                        ' Plain type: the due date is the invoice date plus Giorni days, for
                        ' example day 10 plus 30 days.
                        .DataScadenza = DateAdd(DateInterval.Day, PagamentoConfiguraDettaglio.Giorni, DataFattura)
                    Case TipoScadenzaConfigura.DataFatturaFineMese
                        ' End-of-month type: start from the first day of the invoice month and add
                        ' Giorni/30 months, rounded up. Then move to the last day of that month
                        ' and add GiorniAggiuntivi. For example, an invoice on day 15 of month 3
                        ' with Giorni 60 moves 2 months to month 5, lands on day 31, and with
                        ' GiorniAggiuntivi 10 becomes day 10 of month 6. Giorni 0 gives the end of
                        ' the invoice month, and Giorni 31 already moves two months.
                        Dim dataFatturaFine As New Date(DataFattura.Year, DataFattura.Month, 1, New System.Globalization.GregorianCalendar)

                        dataFatturaFine = DateAdd(DateInterval.Month, Math.Ceiling(PagamentoConfiguraDettaglio.Giorni / 30), dataFatturaFine)
                        dataFatturaFine = New Date(dataFatturaFine.Year, dataFatturaFine.Month, Date.DaysInMonth(dataFatturaFine.Year, dataFatturaFine.Month), New System.Globalization.GregorianCalendar)
                        dataFatturaFine = DateAdd(DateInterval.Day, PagamentoConfiguraDettaglio.GiorniAggiuntivi, dataFatturaFine)
                        .DataScadenza = dataFatturaFine

                End Select
                ' For example, an invoice of 1000 with Percentuale 30 gives an instalment of 300.
                ' Rounding is left to the caller.
                .Importo = ImportoFattura * PagamentoConfiguraDettaglio.Percentuale / 100

            End With

            PagamentoList.Add(Pagamento)
        Next

        Return PagamentoList

    End Function

End Class

''' <summary>
''' Carries one configuration between the tables and callers. ID 0 means not yet saved.
''' </summary>
Public Class PagamentoConfiguraClass

    Private _Descrizione As String = String.Empty
    Private _PagamentoTipo As String = String.Empty

    Public Property ID As Integer
    Public Property Descrizione As String
        Get
            Return _Descrizione
        End Get
        Set(value As String)
            If value <> _Descrizione Then
                _Descrizione = value
            End If
        End Set
    End Property
    Public Property PagamentoTipo As String
        Get
            Return _PagamentoTipo
        End Get
        Set(value As String)
            If value <> _PagamentoTipo Then
                _PagamentoTipo = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Created empty, so callers can add details without checking for Nothing.
    ''' </summary>
    Public Property Dettaglio As List(Of PagamentoConfiguraDettaglioClass) = New List(Of PagamentoConfiguraDettaglioClass)

End Class

''' <summary>
''' One instalment rule. Percentuale is a share out of 100, Giorni and GiorniAggiuntivi are day
''' counts, and Tipo picks the due-date rule used in GetScadenzeConfigura.
''' </summary>
Public Class PagamentoConfiguraDettaglioClass

    Public Property ID As Integer
    Public Property IDRow As Integer
    Public Property Percentuale As Double = 0
    Public Property Giorni As Integer = 0
    Public Property Tipo As TipoScadenzaConfigura = TipoScadenzaConfigura.DataFattura
    Public Property GiorniAggiuntivi As Integer = 0

End Class
