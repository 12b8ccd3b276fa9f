' Keeps one main table of customer rows, plus three companion tables (standard visits, standard
' materials and attachments), in XML files under ConfigurazioniSoftware.PercorsoFilesDB, and turns
' their rows into ClienteClass, VisitaStandardClass, MaterialeStandardClass and
' AllegatoClienteClass objects and back. The main table and the visit table are built on first
' use, filled from file once, and then kept in memory; every save writes the whole table back to
' its file. The materials and attachments tables are rebuilt from file on every call and saved by
' deleting a customer's rows and writing the new ones. ConfigurazioniSoftware must be assigned
' before any other member is used. Loading fills defaults into null columns of older rows, and the
' first load of visits can move two old columns out of the main table into the visit table.
Imports FunzioniComuni


Public Class Clienti

    ''' <summary>
    ''' Must be set before anything else is called: every file path comes from its PercorsoFilesDB,
    ''' and LoadTable and Load read its CurrentOptions and DescrizioniInLingua.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles

    ''' <summary>
    ''' File name of the main table; FileArchivio appends it to PercorsoFilesDB.
    ''' </summary>
    Private ReadOnly NomeXml As String = "Clienti.xml"

    ''' <summary>
    ''' The single in-memory main table that every lookup, filter, save and delete works on;
    ''' LoadTable creates its columns on first use. Replacing it through the dtArchivio property
    ''' changes the data that all methods see.
    ''' </summary>
    Private _dtArchivio As New DataTable
    ''' <summary>
    ''' Lookups replace its RowFilter, so it keeps the filter of the last lookup.
    ''' </summary>
    Private dvArchivio As DataView

    ''' <summary>
    ''' Cached visit table, shared across calls once LoadVisiteStandardTable has filled it; unlike
    ''' the materials and attachments tables it is not read from file again on each call.
    ''' </summary>
    Private dtVisiteStandard As New DataTable

    ''' <summary>
    ''' Set by LoadTable even when the main file does not exist, so callers that test it do not load
    ''' a second time; the GetCliente_ByPartitaIva, ByRagioneSociale and ByCodiceFiscale lookups
    ''' test the row count instead.
    ''' </summary>
    Private _HasLoaded As Boolean = False
    ''' <summary>
    ''' Set at the end of LoadVisiteStandardTable; every public visit method tests it before using
    ''' dtVisiteStandard.
    ''' </summary>
    Private _HasLoadedVisite As Boolean = False

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property


    ''' <summary>
    ''' PercorsoFilesDB is joined to the file name as it stands, with no separator added, so it must
    ''' already end with one; the three companion paths below are built the same way.
    ''' </summary>
    Public ReadOnly Property FileArchivio As String
        Get
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & NomeXml
        End Get
    End Property

    Private ReadOnly Property NomeFileClientiVisiteStandard As String
        Get
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & "ClientiVisiteStandard.xml"
        End Get
    End Property

    Private ReadOnly Property NomeFileClientiMaterialiStandard As String
        Get
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & "ClientiMaterialiStandard.xml"
        End Get
    End Property

    Private ReadOnly Property NomeFileClientiAllegati As String
        Get
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & "ClientiAllegati.xml"
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared table itself, so a caller that edits its rows changes what Save,
    ''' SaveTable and Delete write.
    ''' </summary>
    Public Property dtArchivio As DataTable
        Get
            Return _dtArchivio
        End Get
        Set(value As DataTable)
            _dtArchivio = value
        End Set
    End Property

    ''' <summary>
    ''' Creates the columns, reads the main file when it exists, puts defaults into the columns that
    ''' each loaded row has left null, then creates the shared view. Columns are added only while
    ''' the table has none, so calling this again keeps the schema but passes the same table to
    ''' FastOpenXml a second time.
    ''' </summary>
    Public Sub LoadTable()
        With dtArchivio.Columns
            If .Count = 0 Then
                .Add("Codice", GetType(System.Int32))
                .Add("CodiceAlternativo", GetType(System.String))
                .Add("IsNotAttivo", GetType(System.Boolean))
                .Add("ClienteTipo", GetType(System.Int32))
                .Add("RagioneSociale", GetType(System.String))
                .Add("CodiceFiscale", GetType(System.String))
                .Add("PartitaIVA", GetType(System.String))
                .Add("Indirizzo", GetType(System.String))
                .Add("CAP", GetType(System.String))
                .Add("Citta", GetType(System.String))
                .Add("Provincia", GetType(System.String))
                .Add("Telefono", GetType(System.String))
                .Add("Fax", GetType(System.String))
                .Add("Mail", GetType(System.String))
                .Add("MailFatture", GetType(System.String))
                .Add("Note", GetType(System.String))
                .Add("AmministratoreID", GetType(System.Int32))
                ' The Riferimento column is created only while this option is False; once it is
                ' True the table has no such column, and no method here reads or writes it.
                If Me.ConfigurazioniSoftware.CurrentOptions.HasDoneAggiornamentoArchivioAmministratoriToRel_9_7 = False Then
                    .Add("Riferimento", GetType(System.String))
                End If
                .Add("FatturaElettronicaCodice", GetType(System.String))
                .Add("FatturaElettronicaPec", GetType(System.String))

                .Add("TipoCalcolo", GetType(System.Int32))
                .Add("ImportoVisita", GetType(System.Double))
                .Add("ImportoFisso", GetType(System.Double))
                .Add("ImportoOrario", GetType(System.Double))

                .Add("IvaPers", GetType(System.Boolean))
                .Add("IvaAliquota", GetType(System.Double))
                .Add("IvaDicitura", GetType(System.String))
                .Add("FatturaElettronicaIvaCodice", GetType(System.String))
                .Add("Ritenuta", GetType(System.Boolean))

                .Add("MesiFatturazione", GetType(System.String))
                .Add("MesiDaFatturare", GetType(System.String))
                .Add("CorpoFatturaPers", GetType(System.Boolean))
                .Add("CorpoFatturaTesto", GetType(System.String))
                .Add("HasDicituraPagamentiPersonalizzata", GetType(System.Boolean))
                .Add("PagamentoDescrizione", GetType(System.String))

                .Add("PagamentoConfigurazione", GetType(System.Int32))
                .Add("HasDdtStampaImporti", GetType(System.Boolean))
                .Add("HasStampaPagamenti", GetType(System.Boolean))
                .Add("HasProforma", GetType(System.Boolean))
                .Add("GiornoFatturazione", GetType(System.String))
                .Add("ArchivioRiferimento", GetType(System.String))

                ' Each row holds a whole List(Of AccontoClienteClass) object, which Load and
                ' GetCliente_ByCodice assign to the ClienteClass and Save assigns back, so the
                ' list object itself passes between the row and the customer.
                .Add("Acconti", GetType(System.Collections.Generic.List(Of AccontoClienteClass)))
            End If
        End With


        ' When the file is missing the table stays empty, but it still gets its view and the
        ' loaded flag, so later calls do not try again.
        If FunzioniFiles.File.TestaEsistenza(FileArchivio) Then
            Dim Archivi As New List(Of DataTable) From {dtArchivio}
            Me.ConfigurazioniSoftware.FastOpenXml(Archivi, FileArchivio)

            ' Rows read from older files carry DBNull in columns they did not have; each such
            ' column gets a default here so later code sees a value, for example the "NOT
            ' IsNotAttivo" filter in Load. A null MesiDaFatturare becomes the string of the
            ' two-digit month numbers 01 through 12.
            For Each MyRow As DataRow In dtArchivio.Rows
                If MyRow("MesiDaFatturare") Is DBNull.Value Then
                    'vecchia gestione
                    MyRow("MesiDaFatturare") = "010203040506070809101112"
                End If

                If MyRow("IsNotAttivo") Is DBNull.Value Then
                    MyRow("IsNotAttivo") = False 'vecchia versione
                End If

                If MyRow("HasProforma") Is DBNull.Value Then
                    MyRow("HasProforma") = False 'vecchia versione
                End If

                If MyRow("GiornoFatturazione") Is DBNull.Value Then
                    MyRow("GiornoFatturazione") = "0"
                End If

                If MyRow("HasDdtStampaImporti") Is DBNull.Value Then
                    MyRow("HasDdtStampaImporti") = False
                End If

                If MyRow("HasStampaPagamenti") Is DBNull.Value Then
                    MyRow("HasStampaPagamenti") = True
                End If

                If MyRow("HasDicituraPagamentiPersonalizzata") Is DBNull.Value Then
                    MyRow("HasDicituraPagamentiPersonalizzata") = True
                End If

                ' A row with no TipoCalcolo becomes TipoCalcolo.ImportoFisso, and its
                ' ImportoOrario is set to 0 even when it already held a value.
                If MyRow("TipoCalcolo") Is DBNull.Value Then
                    MyRow("TipoCalcolo") = TipoCalcolo.ImportoFisso
                    MyRow("ImportoOrario") = 0

                End If

                ' A row with no ClienteTipo is treated as ClienteTipoClass.Azienda.
                If MyRow("ClienteTipo") Is DBNull.Value Then
                    MyRow("ClienteTipo") = ClienteTipoClass.Azienda
                End If

                ' Only a row whose IvaAliquota is present and exactly 0, and whose
                ' FatturaElettronicaIvaCodice is null, gets "N6"; a null rate, a nonzero rate or
                ' an existing code is left unchanged.
                If MyRow("IvaAliquota") IsNot DBNull.Value AndAlso CDbl(MyRow("IvaAliquota")) = 0 AndAlso MyRow("FatturaElettronicaIvaCodice") Is DBNull.Value Then
                    MyRow("FatturaElettronicaIvaCodice") = "N6"
                End If
            Next
        End If

        ' The shared view starts with no filter; GetCliente_ByCodice, GetCliente_ByRagioneSociale
        ' and GetCliente_ByCodiceFiscale each replace its RowFilter.
        dvArchivio = New DataView(dtArchivio, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        _HasLoaded = True
    End Sub

    ''' <summary>
    ''' Returns one ClienteClass for each row that passes the optional filters, sorted by OrderBy
    ''' (Codice when it is empty), preceded by any requested placeholder entries. OrderBy goes
    ''' straight into a DataView sort expression, so it must name existing columns, for example
    ''' "RagioneSociale DESC". When the table has no rows the result is empty, with no placeholders
    ''' either.
    ''' </summary>
    Public Function Load(Optional ByVal OrderBy As String = "",
                         Optional ByVal ShowAll As Boolean = False,
                         Optional ByVal ShowNotArchived As Boolean = False,
                         Optional ByVal ShowIfNotAttivo As Boolean = False,
                         Optional ByVal AmministratoreID As Integer = 0,
                         Optional ByVal ShowAdvancedSearch As Boolean = False) As List(Of ClienteClass)
        If Not _HasLoaded Then LoadTable()

        Dim CollectionClienteClass As New List(Of ClienteClass)(0)
        If dtArchivio.Rows.Count > 0 Then
            If OrderBy.Length = 0 Then OrderBy = "Codice"

            Dim StringaFiltro As String = String.Empty

            ' The filter is built from up to three parts joined by " AND ". For example, with
            ' ShowIfNotAttivo False, the selected archive A'B and AmministratoreID 4 it reads: NOT
            ' IsNotAttivo AND ArchivioRiferimento = 'A''B' AND AmministratoreID = 4.
            If ShowIfNotAttivo = False Then
                StringaFiltro = "NOT IsNotAttivo"
            End If

            ' The value "*" turns off the archive filter; any other value, the empty string
            ' included, keeps only rows whose ArchivioRiferimento equals it. Single quotes are
            ' doubled to fit the filter syntax.
            If Me.ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio_ArchivioSelecetd <> "*" Then
                If StringaFiltro.Length > 0 Then
                    StringaFiltro = StringaFiltro & " AND "
                End If

                StringaFiltro = StringaFiltro & "ArchivioRiferimento = '" & Me.ConfigurazioniSoftware.CurrentOptions.ClientiGestioneMultiArchivio_ArchivioSelecetd.Replace("'", "''") & "'"
            End If

            ' An AmministratoreID of 0 or less adds no administrator condition.
            If AmministratoreID > 0 Then
                If StringaFiltro.Length > 0 Then
                    StringaFiltro = StringaFiltro & " AND "
                End If

                StringaFiltro = StringaFiltro & "AmministratoreID = " & AmministratoreID
            End If

            Dim CustomView As New DataView(dtArchivio, StringaFiltro, OrderBy, DataViewRowState.CurrentRows)

            ' Placeholder entries come before the real rows, in the order Codice -1, 0, -2, and
            ' take their names from DescrizioniInLingua entries 958, 1001 and 1366; callers tell
            ' them apart by these Codice values.
            If ShowAll Then
                Dim MyCliente As New ClienteClass
                MyCliente.Codice = -1
                MyCliente.RagioneSociale = Me.ConfigurazioniSoftware.DescrizioniInLingua.Item(958)
                CollectionClienteClass.Add(MyCliente)
            End If

            If ShowNotArchived Then
                Dim MyCliente As New ClienteClass
                MyCliente.Codice = 0
                MyCliente.RagioneSociale = Me.ConfigurazioniSoftware.DescrizioniInLingua.Item(1001)
                CollectionClienteClass.Add(MyCliente)
            End If

            If ShowAdvancedSearch Then
                Dim MyCliente As New ClienteClass
                MyCliente.Codice = -2
                MyCliente.RagioneSociale = Me.ConfigurazioniSoftware.DescrizioniInLingua.Item(1366)
                CollectionClienteClass.Add(MyCliente)
            End If

            ' A column is copied only when it is not DBNull, so a null leaves the ClienteClass
            ' default in place. Some columns map to properties with other names (ImportoFisso to
            ' ImportoFissoMensile, IvaPers to HasIvaPersonalizzata, CorpoFatturaTesto to
            ' CorpoFattura), and IsNotAttivo is inverted into IsAttivo. The longer text fields and
            ' the e-invoice fields are trimmed at the end.
            For Each MyRow As DataRowView In CustomView
                Dim MyCliente As ClienteClass = New ClienteClass

                With MyRow
                    MyCliente.Codice = .Item("Codice")
                    If .Item("CodiceAlternativo") IsNot DBNull.Value Then MyCliente.CodiceAlternativo = .Item("CodiceAlternativo").ToString
                    If .Item("ClienteTipo") IsNot DBNull.Value Then MyCliente.ClienteTipo = .Item("ClienteTipo")

                    If .Item("RagioneSociale") IsNot DBNull.Value Then MyCliente.RagioneSociale = .Item("RagioneSociale").ToString
                    If .Item("CodiceFiscale") IsNot DBNull.Value Then MyCliente.CodiceFiscale = .Item("CodiceFiscale").ToString
                    If .Item("PartitaIVA") IsNot DBNull.Value Then MyCliente.PartitaIVA = .Item("PartitaIVA").ToString
                    If .Item("Indirizzo") IsNot DBNull.Value Then MyCliente.Indirizzo = .Item("Indirizzo").ToString
                    If .Item("CAP") IsNot DBNull.Value Then MyCliente.CAP = .Item("CAP").ToString
                    If .Item("Citta") IsNot DBNull.Value Then MyCliente.Citta = .Item("Citta").ToString
                    If .Item("Provincia") IsNot DBNull.Value Then MyCliente.Provincia = .Item("Provincia").ToString

                    If .Item("Telefono") IsNot DBNull.Value Then MyCliente.Telefono = .Item("Telefono").ToString
                    If .Item("Fax") IsNot DBNull.Value Then MyCliente.Fax = .Item("Fax").ToString
                    If .Item("AmministratoreID") IsNot DBNull.Value Then MyCliente.AmministratoreID = .Item("AmministratoreID")
                    If .Item("Mail") IsNot DBNull.Value Then MyCliente.Mail = .Item("Mail").ToString
                    If .Item("MailFatture") IsNot DBNull.Value Then MyCliente.MailFatture = .Item("MailFatture").ToString

                    If .Item("TipoCalcolo") IsNot DBNull.Value Then MyCliente.TipoCalcolo = .Item("TipoCalcolo")
                    If .Item("ImportoVisita") IsNot DBNull.Value Then MyCliente.ImportoVisita = .Item("ImportoVisita")
                    If .Item("ImportoFisso") IsNot DBNull.Value Then MyCliente.ImportoFissoMensile = .Item("ImportoFisso")
                    If .Item("ImportoOrario") IsNot DBNull.Value Then MyCliente.ImportoOrario = .Item("ImportoOrario")

                    If .Item("IvaPers") IsNot DBNull.Value Then MyCliente.HasIvaPersonalizzata = .Item("IvaPers")
                    If .Item("IvaAliquota") IsNot DBNull.Value Then MyCliente.AliquotaIVA = .Item("IvaAliquota")
                    If .Item("IvaDicitura") IsNot DBNull.Value Then MyCliente.IvaDicitura = .Item("IvaDicitura").ToString
                    If .Item("FatturaElettronicaIvaCodice") IsNot DBNull.Value Then MyCliente.FatturaElettronicaIvaCodice = .Item("FatturaElettronicaIvaCodice").ToString
                    If .Item("Ritenuta") IsNot DBNull.Value Then MyCliente.HasRitenuta = .Item("Ritenuta")

                    If .Item("MesiFatturazione") IsNot DBNull.Value Then MyCliente.MesiFatturazione = .Item("MesiFatturazione").ToString
                    If .Item("MesiDaFatturare") IsNot DBNull.Value Then MyCliente.MesiDaFatturare = .Item("MesiDaFatturare").ToString

                    If .Item("CorpoFatturaPers") IsNot DBNull.Value Then MyCliente.HasCorpoFatturaPersonalizzato = .Item("CorpoFatturaPers")
                    If .Item("CorpoFatturaTesto") IsNot DBNull.Value Then MyCliente.CorpoFattura = .Item("CorpoFatturaTesto").ToString.TrimEnd

                    If .Item("HasDicituraPagamentiPersonalizzata") IsNot DBNull.Value Then MyCliente.HasDicituraPagamentiPersonalizzata = .Item("HasDicituraPagamentiPersonalizzata")
                    If .Item("PagamentoDescrizione") IsNot DBNull.Value Then MyCliente.PagamentoDescrizione = .Item("PagamentoDescrizione").ToString.TrimEnd

                    If .Item("Note") IsNot DBNull.Value Then MyCliente.Note = .Item("Note").ToString.TrimEnd
                    If .Item("PagamentoConfigurazione") IsNot DBNull.Value Then MyCliente.PagamentoConfigurazione = .Item("PagamentoConfigurazione")
                    If .Item("HasDdtStampaImporti") IsNot DBNull.Value Then MyCliente.HasDdtStampaImporti = .Item("HasDdtStampaImporti")
                    If .Item("HasStampaPagamenti") IsNot DBNull.Value Then MyCliente.HasStampaPagamenti = .Item("HasStampaPagamenti")
                    If .Item("HasProforma") IsNot DBNull.Value Then MyCliente.HasProforma = .Item("HasProforma")
                    If .Item("GiornoFatturazione") IsNot DBNull.Value Then MyCliente.GiornoFatturazione = .Item("GiornoFatturazione").ToString
                    If .Item("ArchivioRiferimento") IsNot DBNull.Value Then MyCliente.ArchivioRiferimento = .Item("ArchivioRiferimento").ToString.TrimEnd
                    If .Item("IsNotAttivo") IsNot DBNull.Value Then MyCliente.IsAttivo = Not CBool(.Item("IsNotAttivo"))

                    If .Item("Acconti") IsNot DBNull.Value Then MyCliente.Acconti = .Item("Acconti")

                    If .Item("FatturaElettronicaCodice") IsNot DBNull.Value Then MyCliente.FatturaElettronicaCodice = .Item("FatturaElettronicaCodice").ToString.TrimEnd
                    If .Item("FatturaElettronicaPec") IsNot DBNull.Value Then MyCliente.FatturaElettronicaPec = .Item("FatturaElettronicaPec").ToString.TrimEnd
                End With

                CollectionClienteClass.Add(MyCliente)
            Next

            CustomView.Dispose()
        End If

        Return CollectionClienteClass
    End Function

    ''' <summary>
    ''' Returns the live DataRow, so changes to it change the table; the first match is returned
    ''' when codes repeat, and Nothing when none matches.
    ''' </summary>
    Public Function GetClienteRow(ByVal CodiceCliente As Integer) As DataRow
        If Not _HasLoaded Then LoadTable()

        Dim MyView As New DataView(dtArchivio, "Codice = " & CodiceCliente.ToString, String.Empty, DataViewRowState.CurrentRows)
        If MyView.Count > 0 Then
            Return MyView(0).Row
        Else
            MyView.Dispose()
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' A Codice of 0 means a new customer: it takes the next free code, which is written back into
    ''' the caller's object, and a new row. A nonzero code that has no row also gets a new row under
    ''' that same code. For example, with codes 1 to 7 present, saving Codice 0 gives 8, and saving
    ''' Codice 20 adds row 20, after which GetFreeNumber returns 21.
    ''' </summary>
    Public Sub Save(ByVal Cliente As ClienteClass)
        If Not _HasLoaded Then LoadTable()

        Dim ClienteRow As DataRow

        If Cliente.Codice = 0 Then
            Cliente.Codice = GetFreeNumber()
            ClienteRow = dtArchivio.Rows.Add
        Else
            ClienteRow = GetClienteRow(Cliente.Codice)
        End If

        ' Reached only for a nonzero code that has no row yet.
        If ClienteRow Is Nothing Then
            ClienteRow = dtArchivio.Rows.Add
        End If

        ClienteRow("Codice") = Cliente.Codice
        ClienteRow("CodiceAlternativo") = Cliente.CodiceAlternativo
        ClienteRow("IsNotAttivo") = Not Cliente.IsAttivo
        ClienteRow("ClienteTipo") = Cliente.ClienteTipo


        ClienteRow("RagioneSociale") = Cliente.RagioneSociale
        ' PartitaIva and Cap differ in case from the column names PartitaIVA and CAP but still
        ' resolve, because a DataRow lookup by name falls back to a case-insensitive match.
        ClienteRow("PartitaIva") = Cliente.PartitaIVA
        ClienteRow("CodiceFiscale") = Cliente.CodiceFiscale
        ClienteRow("Indirizzo") = Cliente.Indirizzo
        ClienteRow("Cap") = Cliente.CAP
        ClienteRow("Citta") = Cliente.Citta
        ClienteRow("Provincia") = Cliente.Provincia

        ClienteRow("Telefono") = Cliente.Telefono
        ClienteRow("Fax") = Cliente.Fax
        ClienteRow("AmministratoreID") = Cliente.AmministratoreID
        ClienteRow("Mail") = Cliente.Mail
        ClienteRow("MailFatture") = Cliente.MailFatture
        ClienteRow("ImportoVisita") = Cliente.ImportoVisita
        ClienteRow("Note") = Cliente.Note

        ClienteRow("TipoCalcolo") = Cliente.TipoCalcolo
        ClienteRow("ImportoFisso") = Cliente.ImportoFissoMensile
        ClienteRow("ImportoOrario") = Cliente.ImportoOrario
        ClienteRow("HasDicituraPagamentiPersonalizzata") = Cliente.HasDicituraPagamentiPersonalizzata
        ClienteRow("PagamentoDescrizione") = Cliente.PagamentoDescrizione

        ClienteRow("Ritenuta") = Cliente.HasRitenuta
        ClienteRow("IvaPers") = Cliente.HasIvaPersonalizzata
        ClienteRow("IvaAliquota") = Cliente.AliquotaIVA
        ClienteRow("IvaDicitura") = Cliente.IvaDicitura
        ClienteRow("FatturaElettronicaIvaCodice") = Cliente.FatturaElettronicaIvaCodice

        ClienteRow("MesiFatturazione") = Cliente.MesiFatturazione
        ClienteRow("MesiDaFatturare") = Cliente.MesiDaFatturare

        ClienteRow("CorpoFatturaPers") = Cliente.HasCorpoFatturaPersonalizzato
        ClienteRow("CorpoFatturaTesto") = Cliente.CorpoFattura

        ClienteRow("PagamentoConfigurazione") = Cliente.PagamentoConfigurazione
        ClienteRow("HasDdtStampaImporti") = Cliente.HasDdtStampaImporti
        ClienteRow("HasStampaPagamenti") = Cliente.HasStampaPagamenti
        ClienteRow("HasProforma") = Cliente.HasProforma
        ClienteRow("GiornoFatturazione") = Cliente.GiornoFatturazione
        ClienteRow("ArchivioRiferimento") = Cliente.ArchivioRiferimento

        ClienteRow("Acconti") = Cliente.Acconti

        ClienteRow("FatturaElettronicaCodice") = Cliente.FatturaElettronicaCodice
        ClienteRow("FatturaElettronicaPec") = Cliente.FatturaElettronicaPec

        ' Each save writes the whole table, so saving one customer rewrites the file for all of
        ' them.
        Me.SaveTable()
    End Sub

    ''' <summary>
    ''' The table is placed in a temporary DataSet so that WriteXml can write it together with its
    ''' schema, which keeps the column types in the file. The Finally block takes the table out of
    ''' the DataSet even when writing throws; a DataTable can belong to only one DataSet at a time,
    ''' and the next call adds it again.
    ''' </summary>
    Public Sub SaveTable()
        Dim IoDataSet As New DataSet()

        With IoDataSet
            .Tables.AddRange(New DataTable() {dtArchivio})
            Try
                .WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
            Finally
                .Tables.Clear()
                .Dispose()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Filters the shared view on the code and copies the first match into a new ClienteClass,
    ''' which is returned through the function name. With no match the returned object keeps all its
    ''' defaults. The columns copied are the same as in Load, but here FatturaElettronicaCodice and
    ''' FatturaElettronicaPec are not trimmed.
    ''' </summary>
    Public Function GetCliente_ByCodice(ByVal Codice As Integer) As ClienteClass
        If Not _HasLoaded Then LoadTable()

        GetCliente_ByCodice = New ClienteClass
        dvArchivio.RowFilter = "Codice = " & Codice.ToString

        If dvArchivio.Count > 0 Then
            With GetCliente_ByCodice
                .Codice = dvArchivio(0).Item("Codice")
                If dvArchivio(0).Item("IsNotAttivo") IsNot DBNull.Value Then .IsAttivo = Not CBool(dvArchivio(0).Item("IsNotAttivo"))
                If dvArchivio(0).Item("CodiceAlternativo") IsNot DBNull.Value Then .CodiceAlternativo = dvArchivio(0).Item("CodiceAlternativo").ToString

                If dvArchivio(0).Item("ClienteTipo") IsNot DBNull.Value Then GetCliente_ByCodice.ClienteTipo = dvArchivio(0).Item("ClienteTipo")

                If dvArchivio(0).Item("RagioneSociale") IsNot DBNull.Value Then .RagioneSociale = dvArchivio(0).Item("RagioneSociale").ToString
                If dvArchivio(0).Item("CodiceFiscale") IsNot DBNull.Value Then .CodiceFiscale = dvArchivio(0).Item("CodiceFiscale").ToString
                If dvArchivio(0).Item("PartitaIVA") IsNot DBNull.Value Then .PartitaIVA = dvArchivio(0).Item("PartitaIVA").ToString
                If dvArchivio(0).Item("Indirizzo") IsNot DBNull.Value Then .Indirizzo = dvArchivio(0).Item("Indirizzo").ToString
                If dvArchivio(0).Item("CAP") IsNot DBNull.Value Then .CAP = dvArchivio(0).Item("CAP").ToString
                If dvArchivio(0).Item("Citta") IsNot DBNull.Value Then .Citta = dvArchivio(0).Item("Citta").ToString
                If dvArchivio(0).Item("Provincia") IsNot DBNull.Value Then .Provincia = dvArchivio(0).Item("Provincia").ToString

                If dvArchivio(0).Item("AmministratoreID") IsNot DBNull.Value Then .AmministratoreID = dvArchivio(0).Item("AmministratoreID")


                If dvArchivio(0).Item("Telefono") IsNot DBNull.Value Then .Telefono = dvArchivio(0).Item("Telefono").ToString
                If dvArchivio(0).Item("Fax") IsNot DBNull.Value Then .Fax = dvArchivio(0).Item("Fax").ToString

                If dvArchivio(0).Item("Mail") IsNot DBNull.Value Then .Mail = dvArchivio(0).Item("Mail").ToString
                If dvArchivio(0).Item("MailFatture") IsNot DBNull.Value Then .MailFatture = dvArchivio(0).Item("MailFatture").ToString

                If dvArchivio(0).Item("IvaPers") IsNot DBNull.Value Then .HasIvaPersonalizzata = dvArchivio(0).Item("IvaPers")
                If dvArchivio(0).Item("IvaAliquota") IsNot DBNull.Value Then .AliquotaIVA = dvArchivio(0).Item("IvaAliquota")
                If dvArchivio(0).Item("IvaDicitura") IsNot DBNull.Value Then .IvaDicitura = dvArchivio(0).Item("IvaDicitura").ToString
                If dvArchivio(0).Item("FatturaElettronicaIvaCodice") IsNot DBNull.Value Then .FatturaElettronicaIvaCodice = dvArchivio(0).Item("FatturaElettronicaIvaCodice").ToString

                If dvArchivio(0).Item("TipoCalcolo") IsNot DBNull.Value Then GetCliente_ByCodice.TipoCalcolo = dvArchivio(0).Item("TipoCalcolo")
                If dvArchivio(0).Item("ImportoVisita") IsNot DBNull.Value Then .ImportoVisita = dvArchivio(0).Item("ImportoVisita")
                If dvArchivio(0).Item("ImportoFisso") IsNot DBNull.Value Then .ImportoFissoMensile = dvArchivio(0).Item("ImportoFisso")
                If dvArchivio(0).Item("ImportoOrario") IsNot DBNull.Value Then .ImportoOrario = dvArchivio(0).Item("ImportoOrario")

                If dvArchivio(0).Item("MesiFatturazione") IsNot DBNull.Value Then .MesiFatturazione = dvArchivio(0).Item("MesiFatturazione").ToString
                If dvArchivio(0).Item("MesiDaFatturare") IsNot DBNull.Value Then .MesiDaFatturare = dvArchivio(0).Item("MesiDaFatturare").ToString

                If dvArchivio(0).Item("CorpoFatturaPers") IsNot DBNull.Value Then .HasCorpoFatturaPersonalizzato = dvArchivio(0).Item("CorpoFatturaPers")
                If dvArchivio(0).Item("CorpoFatturaTesto") IsNot DBNull.Value Then .CorpoFattura = dvArchivio(0).Item("CorpoFatturaTesto").ToString.TrimEnd

                If dvArchivio(0).Item("HasDicituraPagamentiPersonalizzata") IsNot DBNull.Value Then .HasDicituraPagamentiPersonalizzata = dvArchivio(0).Item("HasDicituraPagamentiPersonalizzata")
                If dvArchivio(0).Item("PagamentoDescrizione") IsNot DBNull.Value Then .PagamentoDescrizione = dvArchivio(0).Item("PagamentoDescrizione").ToString.TrimEnd

                If dvArchivio(0).Item("Note") IsNot DBNull.Value Then .Note = dvArchivio(0).Item("Note").ToString.TrimEnd
                If dvArchivio(0).Item("Ritenuta") IsNot DBNull.Value Then .HasRitenuta = dvArchivio(0).Item("Ritenuta")

                If dvArchivio(0).Item("PagamentoConfigurazione") IsNot DBNull.Value Then .PagamentoConfigurazione = dvArchivio(0).Item("PagamentoConfigurazione")
                If dvArchivio(0).Item("HasDdtStampaImporti") IsNot DBNull.Value Then .HasDdtStampaImporti = dvArchivio(0).Item("HasDdtStampaImporti")
                If dvArchivio(0).Item("HasStampaPagamenti") IsNot DBNull.Value Then .HasStampaPagamenti = dvArchivio(0).Item("HasStampaPagamenti")
                If dvArchivio(0).Item("HasProforma") IsNot DBNull.Value Then .HasProforma = dvArchivio(0).Item("HasProforma")
                If dvArchivio(0).Item("GiornoFatturazione") IsNot DBNull.Value Then .GiornoFatturazione = dvArchivio(0).Item("GiornoFatturazione").ToString
                If dvArchivio(0).Item("ArchivioRiferimento") IsNot DBNull.Value Then .ArchivioRiferimento = dvArchivio(0).Item("ArchivioRiferimento").ToString.TrimEnd

                If dvArchivio(0).Item("Acconti") IsNot DBNull.Value Then .Acconti = dvArchivio(0).Item("Acconti")

                If dvArchivio(0).Item("FatturaElettronicaCodice") IsNot DBNull.Value Then .FatturaElettronicaCodice = dvArchivio(0).Item("FatturaElettronicaCodice").ToString
                If dvArchivio(0).Item("FatturaElettronicaPec") IsNot DBNull.Value Then .FatturaElettronicaPec = dvArchivio(0).Item("FatturaElettronicaPec").ToString
            End With
        End If
    End Function

    ''' <summary>
    ''' Reloads whenever the table is Nothing or has no rows, rather than testing _HasLoaded, so
    ''' with an empty archive LoadTable runs on every call. It uses its own view and leaves the
    ''' shared view's filter alone. PartitaIva must not be Nothing, since Replace is called on it.
    ''' </summary>
    Public Function GetCliente_ByPartitaIva(ByVal PartitaIva As String) As ClienteClass
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then LoadTable()

        GetCliente_ByPartitaIva = New ClienteClass

        Dim CustomView As New DataView(dtArchivio, "PartitaIva = '" & PartitaIva.Replace("'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)

        ' Only Codice and the name, tax-code and address fields are filled; every other property
        ' keeps its default, so a caller that needs the full record passes the returned Codice to
        ' GetCliente_ByCodice.
        If CustomView.Count > 0 Then
            With GetCliente_ByPartitaIva
                .Codice = CustomView(0).Item("Codice")
                If CustomView(0).Item("CodiceAlternativo") IsNot DBNull.Value Then .CodiceAlternativo = CustomView(0).Item("CodiceAlternativo").ToString
                If CustomView(0).Item("RagioneSociale") IsNot DBNull.Value Then .RagioneSociale = CustomView(0).Item("RagioneSociale").ToString
                If CustomView(0).Item("CodiceFiscale") IsNot DBNull.Value Then .CodiceFiscale = CustomView(0).Item("CodiceFiscale").ToString
                If CustomView(0).Item("PartitaIVA") IsNot DBNull.Value Then .PartitaIVA = CustomView(0).Item("PartitaIVA").ToString
                If CustomView(0).Item("Indirizzo") IsNot DBNull.Value Then .Indirizzo = CustomView(0).Item("Indirizzo").ToString
                If CustomView(0).Item("CAP") IsNot DBNull.Value Then .CAP = CustomView(0).Item("CAP").ToString
                If CustomView(0).Item("Citta") IsNot DBNull.Value Then .Citta = CustomView(0).Item("Citta").ToString
                If CustomView(0).Item("Provincia") IsNot DBNull.Value Then .Provincia = CustomView(0).Item("Provincia").ToString
            End With
        End If

        CustomView.Dispose()
    End Function

    ''' <summary>
    ''' Looks for an exact RagioneSociale match; a Nothing argument returns an empty ClienteClass.
    ''' The code of the first match is read from the shared view and passed to GetCliente_ByCodice,
    ''' which then replaces the view's filter with that code. The argument is evaluated before the
    ''' call, so the filter change does not affect it.
    ''' </summary>
    Public Function GetCliente_ByRagioneSociale(ByVal RagioneSociale As String) As ClienteClass
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then LoadTable()

        GetCliente_ByRagioneSociale = New ClienteClass

        If Not RagioneSociale Is Nothing Then
            dvArchivio.RowFilter = "RagioneSociale = '" & RagioneSociale.Replace("'", "''") & "'"

            If dvArchivio.Count > 0 Then
                GetCliente_ByRagioneSociale = GetCliente_ByCodice(CInt(dvArchivio(0).Item("Codice")))
            End If
        End If
    End Function

    ''' <summary>
    ''' Works in the same two steps as GetCliente_ByRagioneSociale, but has no Nothing guard, so
    ''' CodiceFiscale must not be Nothing because Replace is called on it.
    ''' </summary>
    Public Function GetCliente_ByCodiceFiscale(ByVal CodiceFiscale As String) As ClienteClass
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then LoadTable()

        GetCliente_ByCodiceFiscale = New ClienteClass

        dvArchivio.RowFilter = "CodiceFiscale = '" & CodiceFiscale.Replace("'", "''") & "'"

        If dvArchivio.Count > 0 Then
            GetCliente_ByCodiceFiscale = GetCliente_ByCodice(CInt(dvArchivio(0).Item("Codice")))
        End If
    End Function

    ''' <summary>
    ''' Returns the highest Codice plus one: with codes 3, 7 and 5 the view sorted "Codice DESC"
    ''' starts at 7, giving 8. With no rows it returns 1. Gaps are not reused, so with only codes 1
    ''' and 7 the result is 8. It does not call LoadTable; Save loads the table before it calls
    ''' this.
    ''' </summary>
    Public Function GetFreeNumber() As Integer
        If dtArchivio.Rows.Count > 0 Then
            Dim NewView As New DataView(dtArchivio, String.Empty, "Codice DESC", DataViewRowState.CurrentRows)

            GetFreeNumber = CInt(NewView(0).Row.Item("Codice")) + 1
        Else
            GetFreeNumber = 1
        End If
    End Function

    ''' <summary>
    ''' Returns the distinct ArchivioRiferimento values: first the optional "all" entry
    ''' (DescrizioniInLingua entry 958), then always an empty string, then each value in sort order
    ''' with trailing spaces trimmed.
    ''' </summary>
    Public Function GetArchiviRiferimento(Optional ByVal ShowAll As Boolean = False) As Specialized.StringCollection
        If Not _HasLoaded Then LoadTable()

        Dim myStringCollection As New Specialized.StringCollection
        Dim MyNewView As New DataView(dtArchivio, String.Empty, "ArchivioRiferimento", DataViewRowState.CurrentRows)

        Dim LastValue As String = String.Empty

        If ShowAll Then
            myStringCollection.Add(Me.ConfigurazioniSoftware.DescrizioniInLingua.Item(958))
        End If

        myStringCollection.Add(String.Empty)

        For Each MyRow As DataRowView In MyNewView
            With MyRow
                ' Each value is compared, trimmed and upper-cased, with the previous row's value;
                ' this relies on the sort putting equal values next to each other. For example,
                ' the sorted values null, "Nord", "nord ", "Sud" add only "Nord" and "Sud": the
                ' null gives "", which equals the starting LastValue, so the empty entry is not
                ' added twice.
                If .Item("ArchivioRiferimento").ToString.TrimEnd.ToUpper <> LastValue Then
                    myStringCollection.Add(.Item("ArchivioRiferimento").ToString.TrimEnd)
                End If
                LastValue = .Item("ArchivioRiferimento").ToString.TrimEnd.ToUpper
            End With
        Next

        Return myStringCollection
    End Function

#Region "Visite standard"

    ''' <summary>
    ''' Creates the visit columns, moves old visit data out of the main table when needed, and reads
    ''' the visit file once.
    ''' </summary>
    Private Sub LoadVisiteStandardTable()
        With dtVisiteStandard.Columns
            If .Count = 0 Then
                .Add("ID", GetType(System.Int32)) 'dal 30/12/2014
                .Add("ClienteCodice", GetType(System.Int32))
                .Add("Giorno", GetType(System.Int32))
                .Add("Periodicita", GetType(System.Int32))
                .Add("PeriodicitaMesi", GetType(System.String))
                .Add("DataDa", GetType(System.DateTime))
                .Add("DataA", GetType(System.DateTime))
                .Add("OraDa", GetType(System.String))
                .Add("OraA", GetType(System.String))
                .Add("DipendentiStandard", GetType(System.String))
            End If
        End With

        ' The old-column move runs only when this method is the first to load the main table; if
        ' LoadTable has already run, for example through Load, this block is skipped.
        If Not _HasLoaded Then
            LoadTable()

            ' In the old GiorniVisita column each character is one day number, and each becomes
            ' its own visit row with hours 00:00 to 23:30. For example "135" gives three rows with
            ' Giorno 1, 3 and 5. These rows get no ID; they are the null-ID rows that
            ' SaveVisiteStandard matches by customer and day.
            If dtArchivio.Columns.Contains("GiorniVisita") Then
                For Each MyRow As DataRow In dtArchivio.Rows
                    If MyRow("GiorniVisita") IsNot DBNull.Value Then
                        Dim StringaConGiorni As Object = MyRow("GiorniVisita")

                        For i As Integer = 0 To StringaConGiorni.ToString.Length - 1
                            With dtVisiteStandard.Rows.Add
                                .Item("ClienteCodice") = MyRow("Codice")
                                ' CInt of a single character means that each character of
                                ' GiorniVisita must be a digit, or the conversion throws.
                                .Item("Giorno") = CInt(StringaConGiorni.ToString.Substring(i, 1))
                                .Item("OraDa") = "00:00"
                                .Item("OraA") = "23:30"
                            End With
                        Next
                        StringaConGiorni = Nothing
                    End If
                Next

                dtArchivio.Columns.Remove("GiorniVisita")

            End If

            ' A non-empty old DipendentiStandard value is copied onto every visit row of that
            ' customer that exists at this point, the rows just built from GiorniVisita included.
            ' The column is then removed and the main file is saved without it.
            If dtArchivio.Columns.Contains("DipendentiStandard") Then
                For Each MyRow As DataRow In dtArchivio.Rows
                    If MyRow("DipendentiStandard") IsNot DBNull.Value AndAlso MyRow("DipendentiStandard").ToString.Length > 0 Then
                        Dim NV As New DataView(dtVisiteStandard, "ClienteCodice = " & CInt(MyRow("Codice")), String.Empty, DataViewRowState.CurrentRows)
                        For Each NV_R As DataRowView In NV
                            NV_R.Row.Item("DipendentiStandard") = MyRow("DipendentiStandard").ToString
                        Next
                    End If
                Next
                dtArchivio.Columns.Remove("DipendentiStandard")

                ' Only the main table is written here; the visit rows built above reach their file
                ' on the next SaveVisiteStandard or DeleteVisiteStandard.
                Me.SaveTable()
            End If

        End If

        ' The visit file is read only while the table is still empty, so when the old columns
        ' produced rows the file is not read. This check also stops repeated calls from adding the
        ' same rows twice.
        If dtVisiteStandard.Rows.Count = 0 AndAlso FunzioniFiles.File.TestaEsistenza(NomeFileClientiVisiteStandard) Then
            Dim Archivi As New List(Of DataTable) From {dtVisiteStandard}
            Me.ConfigurazioniSoftware.FastOpenXml(Archivi, NomeFileClientiVisiteStandard)
        End If

        _HasLoadedVisite = True
    End Sub

    ''' <summary>
    ''' Returns the customer's visits in table order. Giorno is converted without a null check, so
    ''' every visit row needs one. A null OraDa or OraA becomes an empty string, and a null ID
    ''' leaves the VisitaStandardClass default.
    ''' </summary>
    Public Function LoadVisiteStandard(ByVal ClienteCodice As Integer) As List(Of VisitaStandardClass)
        Dim VisiteStandardCollection As New List(Of VisitaStandardClass)(0)
        If Not _HasLoadedVisite Then LoadVisiteStandardTable()
        Dim CustomView As New DataView
        CustomView = New DataView(dtVisiteStandard, "ClienteCodice = " & ClienteCodice, String.Empty, DataViewRowState.CurrentRows)

        For Each CustomViewRow As DataRowView In CustomView
            Dim VisitaStandard As New VisitaStandardClass

            If CustomViewRow("ID") IsNot DBNull.Value Then VisitaStandard.ID = CustomViewRow("ID")
            VisitaStandard.Giorno = CustomViewRow("Giorno")

            If CustomViewRow("Periodicita") IsNot DBNull.Value Then VisitaStandard.Periodicita = CustomViewRow("Periodicita")
            If CustomViewRow("PeriodicitaMesi") IsNot DBNull.Value Then VisitaStandard.PeriodicitaMesi = CustomViewRow("PeriodicitaMesi").ToString

            VisitaStandard.OraDa = CustomViewRow("OraDa").ToString
            VisitaStandard.OraA = CustomViewRow("OraA").ToString

            If CustomViewRow("DataDa") IsNot DBNull.Value Then VisitaStandard.DataDa = CustomViewRow("DataDa")
            If CustomViewRow("DataA") IsNot DBNull.Value Then VisitaStandard.DataA = CustomViewRow("DataA")

            If CustomViewRow("DipendentiStandard") IsNot DBNull.Value Then VisitaStandard.DipendentiStandard = CustomViewRow("DipendentiStandard").ToString

            VisiteStandardCollection.Add(VisitaStandard)
        Next

        If Not CustomView Is Nothing Then
            CustomView.Dispose()
        End If

        If Not dtArchivio Is Nothing Then
            dtArchivio.Dispose()
        End If

        Return VisiteStandardCollection
    End Function

    ''' <summary>
    ''' Returns the first visit with this ID, or a new empty VisitaStandardClass when none matches.
    ''' Rows whose ID is null never match an ID filter and can only be reached through
    ''' LoadVisiteStandard.
    ''' </summary>
    Public Function GetVisitaStandard_ByID(ByVal ID As Integer) As VisitaStandardClass
        If Not _HasLoadedVisite Then LoadVisiteStandardTable()
        Dim CustomView As New DataView
        CustomView = New DataView(dtVisiteStandard, "ID = " & ID, String.Empty, DataViewRowState.CurrentRows)


        GetVisitaStandard_ByID = New VisitaStandardClass
        If CustomView.Count > 0 Then
            With CustomView(0)
                GetVisitaStandard_ByID.ID = .Item("ID")
                GetVisitaStandard_ByID.Giorno = .Item("Giorno")

                If .Item("Periodicita") IsNot DBNull.Value Then GetVisitaStandard_ByID.Periodicita = .Item("Periodicita")
                If .Item("PeriodicitaMesi") IsNot DBNull.Value Then GetVisitaStandard_ByID.PeriodicitaMesi = .Item("PeriodicitaMesi").ToString

                GetVisitaStandard_ByID.OraDa = .Item("OraDa").ToString
                GetVisitaStandard_ByID.OraA = .Item("OraA").ToString

                If .Item("DataDa") IsNot DBNull.Value Then GetVisitaStandard_ByID.DataDa = .Item("DataDa")
                If .Item("DataA") IsNot DBNull.Value Then GetVisitaStandard_ByID.DataA = .Item("DataA")

                If .Item("DipendentiStandard") IsNot DBNull.Value Then GetVisitaStandard_ByID.DipendentiStandard = .Item("DipendentiStandard").ToString
            End With
        End If

        CustomView.Dispose()
    End Function

    ''' <summary>
    ''' Applies each visit in list order to the cached table, either deleting it when Elimina is set
    ''' or inserting or updating it otherwise, and then writes the whole table once. Visits of the
    ''' customer that are missing from the list are left untouched, so the list changes the stored
    ''' visits rather than replacing them. ClienteCodice is used to match null-ID rows and is
    ''' written onto every saved row.
    ''' </summary>
    Public Function SaveVisiteStandard(ByVal ClienteCodice As Double, ByVal VisiteStandard As List(Of VisitaStandardClass)) As Boolean
        If Not _HasLoadedVisite Then LoadVisiteStandardTable()

        For Each VisitaStandard As VisitaStandardClass In VisiteStandard
            If VisitaStandard.Elimina = True Then
                ' The loop runs backwards, and Exit For stops it after the first removal, so one
                ' flagged visit removes at most one row.
                For i As Integer = dtVisiteStandard.Rows.Count - 1 To 0 Step -1
                    Dim DT_Row As DataRow = dtVisiteStandard.Rows(i)

                    ' A row whose ID is null (a visit from before IDs, loaded with ID 0) matches
                    ' only a visit with ID 0 of this customer and day. The first matching row met
                    ' from the end is removed, and only that one.
                    If If(DT_Row("ID") Is DBNull.Value, VisitaStandard.ID = 0 AndAlso CInt(DT_Row("ClienteCodice")) = ClienteCodice AndAlso CInt(DT_Row("Giorno")) = VisitaStandard.Giorno, VisitaStandard.ID = CInt(DT_Row("ID"))) Then
                        dtVisiteStandard.Rows.Remove(DT_Row)
                        Exit For
                    End If
                Next
            Else
                Dim DT_Row As DataRow
                If VisitaStandard.ID = 0 Then
                    ' The new ID is taken before any row is added and is written back into the
                    ' caller's object. For example, with IDs 2 and 9 present, a new visit gets 10,
                    ' and a second new visit in the same list gets 11, because the first one's row
                    ' already carries 10.
                    VisitaStandard.ID = GetVisitaStandard_FreeID()
                    ' A visit from before IDs takes its ID on its own row, the null-ID row of this
                    ' customer and day, instead of being added a second time.
                    Dim RigheSenzaID() As DataRow = dtVisiteStandard.Select("ID IS NULL AND ClienteCodice = " & ClienteCodice & " AND Giorno = " & VisitaStandard.Giorno)
                    DT_Row = If(RigheSenzaID.Length > 0, RigheSenzaID(0), dtVisiteStandard.Rows.Add)
                Else
                    For Each DT_Row1 As DataRow In dtVisiteStandard.Rows
                        ' The first row in table order whose ID equals the visit's ID is the one
                        ' overwritten.
                        If DT_Row1.Item("ID") IsNot DBNull.Value AndAlso VisitaStandard.ID = CInt(DT_Row1.Item("ID")) Then
                            DT_Row = DT_Row1
                            Exit For
                        End If
                    Next
                End If

                ' Every column of the chosen row is overwritten, and the row's ClienteCodice is
                ' replaced by the parameter even when it held another customer.
                With DT_Row
                    .Item("ID") = VisitaStandard.ID
                    .Item("ClienteCodice") = ClienteCodice
                    .Item("Periodicita") = VisitaStandard.Periodicita
                    .Item("PeriodicitaMesi") = VisitaStandard.PeriodicitaMesi
                    .Item("Giorno") = VisitaStandard.Giorno
                    .Item("OraDa") = VisitaStandard.OraDa
                    .Item("OraA") = VisitaStandard.OraA
                    .Item("DataDa") = VisitaStandard.DataDa
                    .Item("DataA") = VisitaStandard.DataA
                    .Item("DipendentiStandard") = VisitaStandard.DipendentiStandard
                End With
            End If
        Next

        ' The file is written once, after all changes; the Finally block takes the table out of
        ' the temporary DataSet so it can be added to another DataSet on the next save.
        Dim IoDataSet As New DataSet()

        With IoDataSet
            .Tables.AddRange(New DataTable() {dtVisiteStandard})
            Try
                .WriteXml(NomeFileClientiVisiteStandard, XmlWriteMode.WriteSchema)
            Finally
                .Tables.Clear()
                .Dispose()
            End Try
        End With
    End Function

    ''' <summary>
    ''' Returns the highest ID plus one, for example 10 for IDs 2, 9 and null. A sort puts DBNull
    ''' below every value, so the first row of the descending view is null only when every ID is
    ''' null, and then the result is 1, as it is for an empty table.
    ''' </summary>
    Private Function GetVisitaStandard_FreeID() As Integer
        If dtVisiteStandard.Rows.Count > 0 Then
            Dim MyView As New DataView(dtVisiteStandard, String.Empty, "ID DESC", DataViewRowState.CurrentRows)

            If MyView(0).Row.Item("ID") Is DBNull.Value Then
                Return 1
            Else
                Return CInt(MyView(0).Row.Item("ID")) + 1
            End If
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Removes every visit row of the customer, going backwards so that removals do not shift the
    ''' rows still to be checked. The file is rewritten even when nothing was removed, and the
    ''' method returns True.
    ''' </summary>
    Public Function DeleteVisiteStandard(ByVal ClienteCodice As Integer) As Boolean
        If Not _HasLoadedVisite Then LoadVisiteStandardTable()

        With dtVisiteStandard
            For i As Integer = .Rows.Count - 1 To 0 Step -1
                Dim XX As DataRow = .Rows(i)

                If CInt(XX.Item("ClienteCodice")) = ClienteCodice Then
                    .Rows.Remove(XX)
                End If
            Next
        End With

        Dim IoDataSet As New DataSet()

        With IoDataSet
            .Tables.AddRange(New DataTable() {dtVisiteStandard})
            .WriteXml(NomeFileClientiVisiteStandard, XmlWriteMode.WriteSchema)
            .Tables.Clear()
            .Dispose()
        End With

        Return True

    End Function

#End Region


#Region "Materiali standard"

    ''' <summary>
    ''' Builds a new table and fills it from the materials file on every call; nothing is cached,
    ''' and the caller owns the table and disposes it.
    ''' </summary>
    Private Function LoadMaterialiStandardTable() As DataTable
        Dim MaterialiStandardTable As New DataTable

        With MaterialiStandardTable.Columns
            If .Count = 0 Then
                .Add("ClienteCodice", GetType(System.Double))
                .Add("Codice", GetType(System.Int32))

                .Add("Descrizione", GetType(System.String))
                .Add("MesiFatturazione", GetType(System.String))
                .Add("ImportoUnitario", GetType(System.Double))
                .Add("Quantita", GetType(System.Double))
                .Add("ImportoTotale", GetType(System.Double))
                .Add("Sconto", GetType(System.Double))
            End If
        End With

        If FunzioniFiles.File.TestaEsistenza(NomeFileClientiMaterialiStandard) Then
            Dim Archivi As New List(Of DataTable) From {MaterialiStandardTable}
            Me.ConfigurazioniSoftware.FastOpenXml(Archivi, NomeFileClientiMaterialiStandard)
        End If

        Return MaterialiStandardTable
    End Function

    ''' <summary>
    ''' Returns the customer's materials in file order. The code is a Double joined into the filter
    ''' text, so 5 gives "ClienteCodice = 5". The table is disposed once its rows have been copied.
    ''' </summary>
    Public Function LoadMaterialiStandard(ByVal ClienteCodice As Double, Optional ByVal DecodificaDescrizione As Boolean = True) As List(Of MaterialeStandardClass)
        Dim MaterialiStandardCollection As New List(Of MaterialeStandardClass)(0)
        Dim MaterialiStandardTable As DataTable = LoadMaterialiStandardTable()
        Dim CustomView As New DataView
        CustomView = New DataView(MaterialiStandardTable, "ClienteCodice = " & ClienteCodice, String.Empty, DataViewRowState.CurrentRows)

        For Each CustomViewRow As DataRowView In CustomView
            Dim MaterialeStandard As New MaterialeStandardClass

            With MaterialeStandard
                If CustomViewRow.Item("Codice") IsNot DBNull.Value Then .MaterialeCodice = CustomViewRow.Item("Codice")
                If CustomViewRow.Item("Descrizione") IsNot DBNull.Value Then
                    Dim DescrizioneMateriale As String = CustomViewRow.Item("Descrizione").ToString

                    ' Each parameter's Key in the stored text is replaced by its Descrizione, in
                    ' the order LoadParametriCorpoFattura returns them. SaveMaterialiStandard does
                    ' the reverse, so a stored key K shows as its description D and is stored as K
                    ' again. Pass False to get the stored text with its keys.
                    If DecodificaDescrizione Then
                        'NEL CASO DI MATERIALE DECODIFICO TUTTI I PARAMETRI
                        Dim FunzioniGenerali As New GlobalCollections With {.ConfigurazioniSoftware = Me.ConfigurazioniSoftware}
                        For Each ParametroCorpoFattura As GenericListClass In FunzioniGenerali.LoadParametriCorpoFattura(False)
                            DescrizioneMateriale = DescrizioneMateriale.Replace(ParametroCorpoFattura.Key, ParametroCorpoFattura.Descrizione)
                        Next
                    End If

                    .MaterialeDescrizione = DescrizioneMateriale
                End If
                If CustomViewRow.Item("MesiFatturazione") IsNot DBNull.Value Then .MesiFatturazione = CustomViewRow.Item("MesiFatturazione").ToString
                If CustomViewRow.Item("ImportoUnitario") IsNot DBNull.Value Then .MaterialeImportoUnitario = CustomViewRow.Item("ImportoUnitario")
                If CustomViewRow.Item("Quantita") IsNot DBNull.Value Then .MaterialeQuantita = CustomViewRow.Item("Quantita")
                If CustomViewRow.Item("ImportoTotale") IsNot DBNull.Value Then .MaterialeImportoTotale = CustomViewRow.Item("ImportoTotale")
                If CustomViewRow.Item("Sconto") IsNot DBNull.Value Then .MaterialeSconto = CustomViewRow.Item("Sconto")
            End With

            MaterialiStandardCollection.Add(MaterialeStandard)
        Next

        If Not CustomView Is Nothing Then
            CustomView.Dispose()
        End If

        If Not MaterialiStandardTable Is Nothing Then
            MaterialiStandardTable.Dispose()
        End If

        Return MaterialiStandardCollection
    End Function

    ''' <summary>
    ''' Replaces all materials of the customer with the list: DeleteMaterialiStandard writes the
    ''' file without them, then the table is read again from that file, the list is added, and the
    ''' file is written a second time. The table must be read after the delete, or the old rows
    ''' would come back. An empty list leaves the customer with no materials.
    ''' </summary>
    Public Function SaveMaterialiStandard(ByVal ClienteCodice As Double, ByVal MaterialiStandard As List(Of MaterialeStandardClass)) As Boolean
        Me.DeleteMaterialiStandard(ClienteCodice) 'CANCELLO TUTTO E RIPROPONGO
        Dim MaterialiStandardTable As DataTable = LoadMaterialiStandardTable()

        For Each MaterialeStandard As MaterialeStandardClass In MaterialiStandard
            With MaterialiStandardTable.Rows.Add
                .Item("ClienteCodice") = ClienteCodice
                .Item("Codice") = MaterialeStandard.MaterialeCodice

                'TUTTI I PARAMETRI
                Dim FunzioniGenerali As New GlobalCollections With {.ConfigurazioniSoftware = Me.ConfigurazioniSoftware}
                ' MaterialeDescrizione must not be Nothing, since Replace is called on it.
                Dim DescrizioneMateriale As String = MaterialeStandard.MaterialeDescrizione


                ' Every occurrence of a parameter's Descrizione in the text is turned back into
                ' its Key, so ordinary text that contains a description is encoded too.
                For Each ParametroCorpoFattura As GenericListClass In FunzioniGenerali.LoadParametriCorpoFattura(False)
                    DescrizioneMateriale = DescrizioneMateriale.Replace(ParametroCorpoFattura.Descrizione, ParametroCorpoFattura.Key)
                Next

                .Item("Descrizione") = DescrizioneMateriale


                .Item("MesiFatturazione") = MaterialeStandard.MesiFatturazione
                .Item("ImportoUnitario") = MaterialeStandard.MaterialeImportoUnitario
                .Item("Quantita") = MaterialeStandard.MaterialeQuantita
                .Item("ImportoTotale") = MaterialeStandard.MaterialeImportoTotale
                .Item("Sconto") = MaterialeStandard.MaterialeSconto
            End With
        Next

        Dim IoDataSet As New DataSet()

        With IoDataSet
            .Tables.AddRange(New DataTable() {MaterialiStandardTable})
            .WriteXml(NomeFileClientiMaterialiStandard, XmlWriteMode.WriteSchema)
            .Tables.Clear()
            .Dispose()
        End With
    End Function

    ''' <summary>
    ''' Reads the materials file, removes every row of the customer going backwards, and writes the
    ''' file even when nothing was removed; the method always returns True.
    ''' </summary>
    Public Function DeleteMaterialiStandard(ByVal ClienteCodice As Double) As Boolean
        Dim MaterialiStandardTable As DataTable = LoadMaterialiStandardTable()

        With MaterialiStandardTable
            For i As Integer = .Rows.Count - 1 To 0 Step -1
                Dim DT_Row As DataRow = .Rows(i)

                If CDbl(DT_Row.Item("ClienteCodice")) = ClienteCodice Then
                    .Rows.Remove(DT_Row)
                End If
            Next
        End With

        Dim IoDataSet As New DataSet()

        With IoDataSet
            .Tables.AddRange(New DataTable() {MaterialiStandardTable})
            .WriteXml(NomeFileClientiMaterialiStandard, XmlWriteMode.WriteSchema)
            .Tables.Clear()
            .Dispose()
        End With

        Return True
    End Function

#End Region


#Region "Allegati"

    ''' <summary>
    ''' Builds a new table and fills it from the attachments file on every call, in the same way as
    ''' the materials table; the caller owns the table.
    ''' </summary>
    Private Function LoadAllegatiTable() As DataTable
        Dim AllegatiTable As New DataTable

        With AllegatiTable.Columns
            If .Count = 0 Then
                .Add("ClienteCodice", GetType(System.Double))

                .Add("Descrizione", GetType(System.String))
                .Add("FileName", GetType(System.String))
            End If
        End With

        If FunzioniFiles.File.TestaEsistenza(NomeFileClientiAllegati) Then
            Dim Archivi As New List(Of DataTable) From {AllegatiTable}
            Me.ConfigurazioniSoftware.FastOpenXml(Archivi, NomeFileClientiAllegati)
        End If

        Return AllegatiTable
    End Function

    ''' <summary>
    ''' Returns the customer's attachments in file order; only Descrizione and FileName are copied.
    ''' </summary>
    Public Function LoadAllegati(ByVal ClienteCodice As Double) As List(Of AllegatoClienteClass)
        Dim AllegatiCollection As New List(Of AllegatoClienteClass)(0)
        Dim AllegatiTable As DataTable = LoadAllegatiTable()
        Dim CustomView As New DataView
        CustomView = New DataView(AllegatiTable, "ClienteCodice = " & ClienteCodice, String.Empty, DataViewRowState.CurrentRows)

        For Each CustomViewRow As DataRowView In CustomView
            Dim Allegato As New AllegatoClienteClass

            With Allegato
                If CustomViewRow.Item("Descrizione") IsNot DBNull.Value Then .Descrizione = CustomViewRow.Item("Descrizione").ToString
                If CustomViewRow.Item("FileName") IsNot DBNull.Value Then .FileName = CustomViewRow.Item("FileName").ToString
            End With

            AllegatiCollection.Add(Allegato)
        Next

        If CustomView IsNot Nothing Then
            CustomView.Dispose()
        End If

        If Not AllegatiTable Is Nothing Then
            AllegatiTable.Dispose()
        End If

        Return AllegatiCollection
    End Function

    ''' <summary>
    ''' Replaces the customer's attachments with the list in the same order as
    ''' SaveMaterialiStandard: delete and write, read the file again, add the rows, write again. An
    ''' empty list removes them all.
    ''' </summary>
    Public Function SaveAllegati(ByVal ClienteCodice As Double, ByVal Allegati As List(Of AllegatoClienteClass)) As Boolean
        Me.DeleteAllegati(ClienteCodice) 'CANCELLO TUTTO E RIPROPONGO
        Dim AllegatiTable As DataTable = LoadAllegatiTable()

        For Each Allegato As AllegatoClienteClass In Allegati
            With AllegatiTable.Rows.Add
                .Item("ClienteCodice") = ClienteCodice
                .Item("Descrizione") = Allegato.Descrizione
                .Item("FileName") = Allegato.FileName
            End With
        Next

        Dim IoDataSet As New DataSet()

        With IoDataSet
            .Tables.AddRange(New DataTable() {AllegatiTable})
            .WriteXml(NomeFileClientiAllegati, XmlWriteMode.WriteSchema)
            .Tables.Clear()
            .Dispose()
        End With
    End Function

    ''' <summary>
    ''' Removes every attachment row of the customer, going backwards, writes the file whether or
    ''' not anything changed, and returns True.
    ''' </summary>
    Public Function DeleteAllegati(ByVal ClienteCodice As Double) As Boolean
        Dim AllegatiTable As DataTable = LoadAllegatiTable()

        With AllegatiTable
            For i As Integer = .Rows.Count - 1 To 0 Step -1
                Dim DT_Row As DataRow = .Rows(i)

                If CDbl(DT_Row.Item("ClienteCodice")) = ClienteCodice Then
                    .Rows.Remove(DT_Row)
                End If
            Next
        End With

        Dim IoDataSet As New DataSet()

        With IoDataSet
            .Tables.AddRange(New DataTable() {AllegatiTable})
            .WriteXml(NomeFileClientiAllegati, XmlWriteMode.WriteSchema)
            .Tables.Clear()
            .Dispose()
        End With

        Return True
    End Function

#End Region

    ''' <summary>
    ''' Removes the first main-table row with this code and rewrites the file only when a row was
    ''' found. It does not call LoadTable, so it works on whatever is already in dtArchivio. The
    ''' customer's visits, materials and attachments are left to DeleteVisiteStandard,
    ''' DeleteMaterialiStandard and DeleteAllegati.
    ''' </summary>
    Public Sub [Delete](ByVal Codice As Integer)
        Dim FileSaved As Boolean = False

        Dim MyNewView As New DataView(dtArchivio, "Codice = " & Codice.ToString, String.Empty, DataViewRowState.CurrentRows)

        If MyNewView.Count > 0 Then
            dtArchivio.Rows.Remove(MyNewView(0).Row)
            FileSaved = True
        End If

        MyNewView.Dispose()

        If FileSaved = True Then SaveTable()
    End Sub

End Class
