' Keeps the supplier register in an XML file under the configured data folder and hands it out as
' FornitoreClass objects, with a second XML file holding per-supplier attachments. The whole
' register is cached in one DataTable: each reader first calls LoadTable when that table is
' missing or empty, then filters or sorts it through a DataView and copies column values into new
' FornitoreClass instances, leaving property defaults wherever a column holds DBNull. Save edits
' the cached row in place, or adds one under the next free code, and then SaveTable rewrites the
' whole file with its schema. Attachments are not cached: each call rereads their file, and
' SaveAllegati deletes a supplier's entries before appending the new list. ConfigurazioniSoftware
' must be assigned before any of this, because both file paths and the localized captions come
' from it.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.CallType
Imports FunzioniComuni.FormattaStringhe
Imports System.Data.SqlClient
Imports System.Collections.Specialized
Public Class Fornitori

    ''' <summary>
    ''' Must be set before any method touches a file, since FileArchivio, NomeFileFornitoriAllegati
    ''' and the caption lookups in Load and GetRiferimenti all dereference it.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    ''' <summary>
    ''' Joined to PercorsoFilesDB by plain concatenation, so that folder path must already end with
    ''' a separator.
    ''' </summary>
    Private ReadOnly NomeXml As String = "Fornitori.xml"
    ''' <summary>
    ''' Starts with no columns and no rows; an empty table both makes the readers call LoadTable and
    ''' lets LoadTable's no-file branch build the schema.
    ''' </summary>
    Private _dtArchivio As New DataTable


    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' Full path of the register file, recomputed on each access from the current configuration.
    ''' </summary>
    Public ReadOnly Property FileArchivio() As String
        Get
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & NomeXml
        End Get
    End Property

    ''' <summary>
    ''' Attachments live in their own file next to the register and are linked to suppliers only
    ''' through the FornitoreCodice column.
    ''' </summary>
    Private ReadOnly Property NomeFileFornitoriAllegati() As String
        Get
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & "FornitoriAllegati.xml"
        End Get
    End Property

    Public Property dtArchivio() As DataTable
        Get
            Return _dtArchivio
        End Get
        Set(ByVal value As DataTable)
            _dtArchivio = value
        End Set
    End Property


    ''' <summary>
    ''' Replaces the cached table with the file's contents when the file exists; otherwise it only
    ''' adds the schema, and only while the table has no columns yet, so a call with no file never
    ''' clears rows already held in memory.
    ''' </summary>
    Public Sub LoadTable()
        If FunzioniFiles.File.TestaEsistenza(FileArchivio) Then
            Dim ds As New DataSet
            With ds
                ' WriteXmlSchema mode in SaveTable stores an inline schema, so the column types
                ' come back here as written rather than all as strings.
                .ReadXml(FileArchivio)
                Me.dtArchivio = .Tables(0)
                With dtArchivio
                    ' A file lacking these columns gets them added empty, so the DBNull checks in
                    ' Load and the assignments in Save find every column they address.
                    If Not .Columns.Contains("IvaAliquota") Then
                        .Columns.Add("IvaPers", GetType(System.Boolean))
                        .Columns.Add("IvaAliquota", GetType(System.Double))
                    End If
                    If Not .Columns.Contains("Ritenuta") Then
                        .Columns.Add("Ritenuta", GetType(System.Boolean))
                    End If
                End With
                ' Detaching the table before disposing the DataSet keeps dtArchivio usable and
                ' free of any DataSet, which SaveTable needs because a DataTable can belong to
                ' only one DataSet at a time.
                .Tables.Clear()
                .Dispose()
            End With
        ElseIf dtArchivio.Columns.Count = 0 Then
            ' No file yet: the columns read in Load and written in Save are created here.
            With dtArchivio.Columns
                .Add("Codice", GetType(System.Int32))
                .Add("RagioneSociale", GetType(System.String))
                .Add("CodiceFiscale", GetType(System.String))
                .Add("PartitaIVA", GetType(System.String))
                .Add("Indirizzo", GetType(System.String))
                .Add("CAP", GetType(System.String))
                .Add("Citta", GetType(System.String))
                .Add("Provincia", GetType(System.String))
                .Add("Telefono", GetType(System.String))
                .Add("Fax", GetType(System.String))
                .Add("Riferimento", GetType(System.String))
                .Add("Mail", GetType(System.String))
                .Add("PagamentoDescrizione", GetType(System.String))
                .Add("IvaPers", GetType(System.Boolean))
                .Add("IvaAliquota", GetType(System.Double))
                .Add("Ritenuta", GetType(System.Boolean))
                .Add("Note", GetType(System.String))
                .Add("PagamentoConfigurazione", GetType(System.Int32))
            End With
        End If
    End Sub

    ''' <summary>
    ''' Builds the supplier list in the requested order, optionally preceded by selector entries;
    ''' when the register has no rows the list comes back empty, selectors included.
    ''' </summary>
    Public Function Load(Optional ByVal OrderBy As String = "", Optional ByVal ShowAll As Boolean = False, Optional ByVal ShowNotArchived As Boolean = False) As List(Of FornitoreClass)
        ' An empty table is treated as not yet loaded, so with an empty register each call rereads
        ' the file.
        If (Me.dtArchivio Is Nothing OrElse Me.dtArchivio.Rows.Count = 0) Then LoadTable()
        Load = New List(Of FornitoreClass)
        If dtArchivio.Rows.Count > 0 Then
            Dim dv As DataView
            ' OrderBy uses DataView sort syntax, for example "RagioneSociale DESC"; an empty
            ' string falls back to ascending Codice.
            If OrderBy.Length = 0 Then OrderBy = "Codice"

            dv = New DataView(dtArchivio, String.Empty, OrderBy, DataViewRowState.CurrentRows)
            ' The optional first entry uses code -1 and a localized caption, so callers can tell
            ' it apart from any real supplier, whose codes start at 1.
            If ShowAll = True Then
                Dim FornitoreSelectAll As New FornitoreClass

                FornitoreSelectAll.Codice = -1
                FornitoreSelectAll.RagioneSociale = Me.ConfigurazioniSoftware.DescrizioniInLingua(958)

                Load.Add(FornitoreSelectAll)

            End If
            ' Code 0 is the same value Save reads as "not yet saved", so this entry must not be
            ' passed back to Save.
            If ShowNotArchived = True Then
                Dim FornitoreSelectNotArchived As New FornitoreClass

                FornitoreSelectNotArchived.Codice = 0
                FornitoreSelectNotArchived.RagioneSociale = Me.ConfigurazioniSoftware.DescrizioniInLingua(1046)

                Load.Add(FornitoreSelectNotArchived)

            End If
            ' Each row becomes a new object; string columns holding DBNull keep the empty-string
            ' default and Boolean or numeric ones keep False or 0.
            For Each r As DataRowView In dv
                Dim Fornitore As New FornitoreClass

                With r
                    ' Codice is read without a DBNull check, so every row must carry a code;
                    ' RagioneSociale is safe without one because DBNull.ToString gives an empty
                    ' string.
                    Fornitore.Codice = .Item("Codice")
                    Fornitore.RagioneSociale = .Item("RagioneSociale").ToString
                    If .Item("CodiceFiscale") IsNot DBNull.Value Then Fornitore.CodiceFiscale = .Item("CodiceFiscale").ToString
                    If .Item("PartitaIVA") IsNot DBNull.Value Then Fornitore.PartitaIVA = .Item("PartitaIVA").ToString
                    If .Item("Indirizzo") IsNot DBNull.Value Then Fornitore.Indirizzo = .Item("Indirizzo").ToString
                    If .Item("CAP") IsNot DBNull.Value Then Fornitore.CAP = .Item("CAP").ToString
                    If .Item("Citta") IsNot DBNull.Value Then Fornitore.Citta = .Item("Citta").ToString
                    If .Item("Provincia") IsNot DBNull.Value Then Fornitore.Provincia = .Item("Provincia").ToString
                    If .Item("Telefono") IsNot DBNull.Value Then Fornitore.Telefono = .Item("Telefono").ToString
                    If .Item("Fax") IsNot DBNull.Value Then Fornitore.Fax = .Item("Fax").ToString
                    If .Item("Riferimento") IsNot DBNull.Value Then Fornitore.Riferimento = .Item("Riferimento").ToString
                    If .Item("Mail") IsNot DBNull.Value Then Fornitore.Mail = .Item("Mail").ToString

                    ' Only the description and the notes are right-trimmed here; the other text
                    ' columns are returned as stored.
                    If .Item("PagamentoDescrizione") IsNot DBNull.Value Then Fornitore.PagamentoDescrizione = .Item("PagamentoDescrizione").ToString.TrimEnd
                    If .Item("IvaPers") IsNot DBNull.Value Then Fornitore.HasIvaPersonalizzata = .Item("IvaPers")
                    If .Item("IvaAliquota") IsNot DBNull.Value Then Fornitore.AliquotaIVA = .Item("IvaAliquota")
                    If .Item("Ritenuta") IsNot DBNull.Value Then Fornitore.HasRitenuta = .Item("Ritenuta")
                    If .Item("Note") IsNot DBNull.Value Then Fornitore.Note = .Item("Note").ToString.TrimEnd
                    If .Item("PagamentoConfigurazione") IsNot DBNull.Value Then Fornitore.PagamentoConfigurazione = .Item("PagamentoConfigurazione")
                End With

                Load.Add(Fornitore)

            Next
            dv.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Returns the live row of the cached table, not a copy, so writing to it changes dtArchivio
    ''' directly; Save depends on this to update an existing supplier. Returns Nothing when no row
    ''' has that code.
    ''' </summary>
    Public Function GetFornitoreRow(ByVal CodiceFornitore As Integer) As DataRow
        If (Me.dtArchivio Is Nothing OrElse Me.dtArchivio.Rows.Count = 0) Then LoadTable()
        ' The integer is put into the filter unquoted, which is valid because Codice is an Int32
        ' column.
        Dim dv As New DataView(dtArchivio, "Codice = " & CodiceFornitore.ToString, String.Empty, DataViewRowState.CurrentRows)

        If dv.Count > 0 Then
            GetFornitoreRow = dv.Item(0).Row
        Else
            dv.Dispose()
            GetFornitoreRow = Nothing
        End If
    End Function


    ''' <summary>
    ''' Writes one supplier into the cache and then persists the whole register; a Codice of 0 means
    ''' a new supplier.
    ''' </summary>
    Public Sub Save(ByVal Fornitore As FornitoreClass)
        If (Me.dtArchivio Is Nothing OrElse Me.dtArchivio.Rows.Count = 0) Then LoadTable()
        Dim Riga As DataRow
        ' The new code is written back into the passed object, so after the call the caller sees
        ' the code it was stored under, for example 8 when the highest existing code is 7.
        If Fornitore.Codice = 0 Then
            Fornitore.Codice = GetFreeNumber()
            ' Calling Add with no values appends a row already attached to the table, with every
            ' column at its default, and the assignments below fill it.
            Riga = dtArchivio.Rows.Add
        Else
            ' An existing code is updated through the row object itself, so no second Add or merge
            ' step is needed.
            Riga = GetFornitoreRow(Fornitore.Codice)
        End If

        ' Every column written here must exist, which LoadTable guarantees by adding IvaPers,
        ' IvaAliquota and Ritenuta when the file lacks them.
        Riga("Codice") = Fornitore.Codice
        Riga("RagioneSociale") = Fornitore.RagioneSociale
        Riga("PartitaIva") = Fornitore.PartitaIVA
        Riga("CodiceFiscale") = Fornitore.CodiceFiscale
        Riga("Indirizzo") = Fornitore.Indirizzo
        Riga("Cap") = Fornitore.CAP
        Riga("Citta") = Fornitore.Citta
        Riga("Provincia") = Fornitore.Provincia
        Riga("Telefono") = Fornitore.Telefono
        Riga("Fax") = Fornitore.Fax
        Riga("Riferimento") = Fornitore.Riferimento
        Riga("Mail") = Fornitore.Mail
        Riga("IvaPers") = Fornitore.HasIvaPersonalizzata
        Riga("IvaAliquota") = Fornitore.AliquotaIVA
        Riga("Ritenuta") = Fornitore.HasRitenuta
        Riga("Note") = Fornitore.Note
        Riga("PagamentoConfigurazione") = Fornitore.PagamentoConfigurazione

        ' The file is rewritten on every Save, so a failed write leaves the cached row changed but
        ' the file as it was.
        SaveTable()
    End Sub


    ''' <summary>
    ''' Persists the whole cached table, schema included, over the register file.
    ''' </summary>
    Public Sub SaveTable()
        Dim ds As New DataSet

        With ds
            ' WriteXml belongs to DataSet, so the table is attached to a temporary one just for
            ' the write.
            .Tables.Add(dtArchivio)
            Try
                ' WriteSchema embeds the column types, which lets LoadTable restore Int32, Double
                ' and Boolean columns.
                .WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
            Finally
                ' Runs even when the write throws, so dtArchivio is always detached again and a
                ' later SaveTable can attach it once more.
                .Tables.Clear()
                .Dispose()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Returns a new object in every case; when no supplier has that code its Codice stays 0, which
    ''' callers can test for.
    ''' </summary>
    Public Function GetFornitore_ByCodice(ByVal Codice As Integer) As FornitoreClass
        If (Me.dtArchivio Is Nothing OrElse Me.dtArchivio.Rows.Count = 0) Then LoadTable()
        ' Assigning the function name sets the return value up front, so the empty object is
        ' returned if no row matches.
        GetFornitore_ByCodice = New FornitoreClass
        Dim dv As DataView

        ' Only the first matching row is used; codes from GetFreeNumber are unique, so at most one
        ' row is expected.
        dv = New DataView(dtArchivio, "Codice = " & Codice, String.Empty, DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            With GetFornitore_ByCodice
                .Codice = dv.Item(0).Item("Codice")
                If dv.Item(0).Item("RagioneSociale") IsNot DBNull.Value Then .RagioneSociale = dv.Item(0).Item("RagioneSociale").ToString
                If dv.Item(0).Item("CodiceFiscale") IsNot DBNull.Value Then .CodiceFiscale = dv.Item(0).Item("CodiceFiscale").ToString
                If dv.Item(0).Item("PartitaIVA") IsNot DBNull.Value Then .PartitaIVA = dv.Item(0).Item("PartitaIVA").ToString
                If dv.Item(0).Item("Indirizzo") IsNot DBNull.Value Then .Indirizzo = dv.Item(0).Item("Indirizzo").ToString
                If dv.Item(0).Item("CAP") IsNot DBNull.Value Then .CAP = dv.Item(0).Item("CAP").ToString
                If dv.Item(0).Item("Citta") IsNot DBNull.Value Then .Citta = dv.Item(0).Item("Citta").ToString
                If dv.Item(0).Item("Provincia") IsNot DBNull.Value Then .Provincia = dv.Item(0).Item("Provincia").ToString
                If dv.Item(0).Item("Riferimento") IsNot DBNull.Value Then .Riferimento = dv.Item(0).Item("Riferimento").ToString
                If dv.Item(0).Item("Telefono") IsNot DBNull.Value Then .Telefono = dv.Item(0).Item("Telefono").ToString
                If dv.Item(0).Item("Fax") IsNot DBNull.Value Then .Fax = dv.Item(0).Item("Fax").ToString
                If dv.Item(0).Item("Mail") IsNot DBNull.Value Then .Mail = dv.Item(0).Item("Mail").ToString

                If dv.Item(0).Item("PagamentoDescrizione") IsNot DBNull.Value Then .PagamentoDescrizione = dv.Item(0).Item("PagamentoDescrizione").ToString.TrimEnd
                If dv.Item(0).Item("IvaPers") IsNot DBNull.Value Then .HasIvaPersonalizzata = dv.Item(0).Item("IvaPers")
                If dv.Item(0).Item("IvaAliquota") IsNot DBNull.Value Then .AliquotaIVA = dv.Item(0).Item("IvaAliquota")
                If dv.Item(0).Item("Ritenuta") IsNot DBNull.Value Then .HasRitenuta = dv.Item(0).Item("Ritenuta")
                If dv.Item(0).Item("Note") IsNot DBNull.Value Then .Note = dv.Item(0).Item("Note").ToString.TrimEnd
                If dv.Item(0).Item("PagamentoConfigurazione") IsNot DBNull.Value Then .PagamentoConfigurazione = dv.Item(0).Item("PagamentoConfigurazione")
            End With
        End If
        dv.Dispose()
    End Function

    ''' <summary>
    ''' Fills only the code and the registry and address fields through Provincia; contacts, VAT
    ''' settings, payment and notes keep their defaults in the returned object.
    ''' </summary>
    Public Function GetFornitore_ByPartitaIva(ByVal PartitaIva As String) As FornitoreClass
        If (Me.dtArchivio Is Nothing OrElse Me.dtArchivio.Rows.Count = 0) Then LoadTable()
        GetFornitore_ByPartitaIva = New FornitoreClass
        Dim dv As DataView

        ' Single quotes are doubled to form a valid filter literal, so "O'Neil" becomes 'O''Neil'
        ' and cannot end the string early.
        dv = New DataView(dtArchivio, "PartitaIva = '" & PartitaIva.Replace("'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            ' A Codice of 0 in the result means no supplier has that VAT number; when several
            ' match, the first in the view's order wins.
            With GetFornitore_ByPartitaIva
                .Codice = dv.Item(0).Item("Codice")
                If dv.Item(0).Item("RagioneSociale") IsNot DBNull.Value Then .RagioneSociale = dv.Item(0).Item("RagioneSociale").ToString
                If dv.Item(0).Item("CodiceFiscale") IsNot DBNull.Value Then .CodiceFiscale = dv.Item(0).Item("CodiceFiscale").ToString
                If dv.Item(0).Item("PartitaIVA") IsNot DBNull.Value Then .PartitaIVA = dv.Item(0).Item("PartitaIVA").ToString
                If dv.Item(0).Item("Indirizzo") IsNot DBNull.Value Then .Indirizzo = dv.Item(0).Item("Indirizzo").ToString
                If dv.Item(0).Item("CAP") IsNot DBNull.Value Then .CAP = dv.Item(0).Item("CAP").ToString
                If dv.Item(0).Item("Citta") IsNot DBNull.Value Then .Citta = dv.Item(0).Item("Citta").ToString
                If dv.Item(0).Item("Provincia") IsNot DBNull.Value Then .Provincia = dv.Item(0).Item("Provincia").ToString
            End With
        End If
        dv.Dispose()
    End Function

    ''' <summary>
    ''' Finds the code of the first supplier whose name matches exactly and returns the fully
    ''' populated record for it.
    ''' </summary>
    Public Function GetFornitore_ByRagioneSociale(ByVal RagioneSociale As String) As FornitoreClass
        If (Me.dtArchivio Is Nothing OrElse Me.dtArchivio.Rows.Count = 0) Then LoadTable()
        GetFornitore_ByRagioneSociale = New FornitoreClass
        Dim dv As DataView

        dv = New DataView(dtArchivio, "RagioneSociale = '" & RagioneSociale.Replace("'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            ' Delegating to GetFornitore_ByCodice keeps one place that maps every column, so this
            ' result carries all fields, unlike GetFornitore_ByPartitaIva.
            GetFornitore_ByRagioneSociale = GetFornitore_ByCodice(dv.Item(0).Item("Codice"))
        End If
        dv.Dispose()
    End Function


    ''' <summary>
    ''' Returns one more than the highest code in the cache, or 1 when the cache is empty; gaps are
    ''' never reused, so codes 1, 2 and 5 give 6. It does not load the table itself, so the caller
    ''' must have done so, as Save does.
    ''' </summary>
    Public Function GetFreeNumber() As Integer
        If dtArchivio.Rows.Count > 0 Then
            ' Sorting descending puts the highest code in the first view row.
            Dim dv As New DataView(dtArchivio, String.Empty, "Codice DESC", DataViewRowState.CurrentRows)
            GetFreeNumber = CInt(dv.Item(0).Row.Item("Codice")) + 1
        Else
            GetFreeNumber = 1
        End If
    End Function

    ''' <summary>
    ''' Returns each distinct contact reference once, in sorted order, optionally preceded by the
    ''' same localized caption that Load uses for its select-all entry.
    ''' </summary>
    Public Function GetRiferimenti(Optional ByVal ShowAll As Boolean = False) As StringCollection
        If (Me.dtArchivio Is Nothing OrElse Me.dtArchivio.Rows.Count = 0) Then LoadTable()
        GetRiferimenti = New StringCollection

        If dtArchivio.Rows.Count > 0 Then
            Dim dv As New DataView(dtArchivio, String.Empty, "Riferimento", DataViewRowState.CurrentRows)
            ' Holds the upper-cased, right-trimmed previous value; comparing only with the
            ' previous row removes duplicates because the view is sorted on this column.
            Dim RiferimentoPre As String = String.Empty
            If ShowAll = True Then
                GetRiferimenti.Add(Me.ConfigurazioniSoftware.DescrizioniInLingua(958))
            End If
            For Each r As DataRowView In dv
                ' Because the tracker starts empty, blank and DBNull references, which sort first,
                ' are never added; for "Bianchi", "BIANCHI " and "Verdi" only "Bianchi" and
                ' "Verdi" are added, keeping the first spelling seen.
                If r.Item("Riferimento").ToString.TrimEnd.ToUpper <> RiferimentoPre Then
                    GetRiferimenti.Add(r.Item("Riferimento").ToString.TrimEnd)
                End If
                RiferimentoPre = r.Item("Riferimento").ToString.TrimEnd.ToUpper
            Next
        End If
    End Function

#Region "Gestione degli allegati"

    ''' <summary>
    ''' Builds a fresh attachments table on every call, either from the file or with an empty
    ''' schema, so each caller works on its own copy.
    ''' </summary>
    Private Function LoadAllegatiTable() As DataTable
        Dim ds As New DataSet
        ' Set before the file test so that the no-file branch adds columns to this new, empty
        ' table.
        LoadAllegatiTable = New DataTable
        If FunzioniFiles.File.TestaEsistenza(Me.NomeFileFornitoriAllegati) Then
            With ds
                .ReadXml(Me.NomeFileFornitoriAllegati)
                LoadAllegatiTable = .Tables(0)
            End With
        Else
            ' FornitoreCodice is a Double column; comparisons elsewhere convert with CInt or
            ' compare numerically against the integer code.
            With LoadAllegatiTable.Columns
                .Add("FornitoreCodice", GetType(Double))
                .Add("Descrizione", GetType(String))
                .Add("FileName", GetType(String))
            End With
        End If
        ' Detaches the loaded table before disposing the DataSet so the returned table survives
        ' and can be attached to another DataSet when saving.
        ds.Tables.Clear()
        ds.Dispose()
    End Function

    ''' <summary>
    ''' Returns the attachments of one supplier in file order; a supplier without any gets an empty
    ''' list.
    ''' </summary>
    Public Function LoadAllegati(ByVal FornitoreCodice As Integer) As List(Of AllegatoFornitoreClass)
        LoadAllegati = New List(Of AllegatoFornitoreClass)
        Dim dt As DataTable = LoadAllegatiTable()
        Dim dv As DataView = New DataView
        dv = New DataView(dt, "FornitoreCodice = " & FornitoreCodice, String.Empty, DataViewRowState.CurrentRows)
        ' Only description and file name are copied; the supplier code stays in the table and is
        ' not part of AllegatoFornitoreClass.
        For Each dr As DataRowView In dv
            Dim Allegato As New AllegatoFornitoreClass

            With Allegato
                If dr.Item("Descrizione") IsNot DBNull.Value Then .Descrizione = dr.Item("Descrizione").ToString
                If dr.Item("FileName") IsNot DBNull.Value Then .FileName = dr.Item("FileName").ToString
            End With
            LoadAllegati.Add(Allegato)
        Next
        If dv IsNot Nothing Then dv.Dispose()
        If dt IsNot Nothing Then dt.Dispose()
    End Function

    ''' <summary>
    ''' Replaces the whole attachment set of a supplier with the given list, so an empty list leaves
    ''' that supplier with none. Returns True whenever it completes; failures surface as exceptions.
    ''' </summary>
    Public Function SaveAllegati(ByVal FornitoreCodice As Integer, ByVal Allegati As List(Of AllegatoFornitoreClass)) As Boolean
        ' Runs first and writes the file without this supplier's rows, so the reload below starts
        ' from a table that cannot hold duplicates of them.
        DeleteAllegati(FornitoreCodice)
        ' Reloaded after the delete because DeleteAllegati works on its own copy; reusing an
        ' earlier copy would bring the deleted rows back.
        Dim dt As DataTable = LoadAllegatiTable()
        For Each Allegato As AllegatoFornitoreClass In Allegati
            With dt.Rows.Add
                .Item("FornitoreCodice") = FornitoreCodice
                .Item("Descrizione") = Allegato.Descrizione
                .Item("FileName") = Allegato.FileName
            End With
        Next
        Dim ds As New DataSet
        With ds
            .Tables.Add(dt)
            ' Rewrites the entire attachments file, rows of all suppliers included, with its
            ' schema.
            .WriteXml(Me.NomeFileFornitoriAllegati, XmlWriteMode.WriteSchema)
            .Tables.Clear()
            .Dispose()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Removes every attachment row of one supplier and rewrites the file, even when nothing
    ''' matched.
    ''' </summary>
    Public Function DeleteAllegati(ByVal FornitoreCodice As Integer) As Boolean
        Dim dt As DataTable = LoadAllegatiTable()
        With dt
            ' Walks from the last index down so that removing row i shifts only rows already
            ' visited; for codes 5, 5, 7 it keeps index 2 and then removes indexes 1 and 0.
            For i As Integer = .Rows.Count - 1 To 0 Step -1
                Dim dr As DataRow = .Rows(i)
                If CInt(dr.Item("FornitoreCodice")) = FornitoreCodice Then .Rows.Remove(dr)
            Next
        End With
        Dim ds As New DataSet
        With ds
            .Tables.Add(dt)
            .WriteXml(Me.NomeFileFornitoriAllegati, XmlWriteMode.WriteSchema)
            .Tables.Clear()
            .Dispose()
        End With
        Return True
    End Function

#End Region

End Class

''' <summary>
''' Holds one supplier's data; the defaults of empty string, False and 0 are exactly what the
''' readers leave for DBNull columns, and a Codice of 0 is what Save treats as a new supplier.
''' </summary>
Public Class FornitoreClass


    ''' <summary>
    ''' Real codes come from GetFreeNumber and start at 1; Load uses -1 and 0 only for its selector
    ''' entries.
    ''' </summary>
    Private _Codice As Integer = 0
    Public Property Codice() As Integer
        Get
            Return _Codice
        End Get
        Set(ByVal Value As Integer)
            If Value = _Codice Then Exit Property
            _Codice = Value
        End Set
    End Property

    Private _RagioneSociale As String = String.Empty
    Public Property RagioneSociale() As String
        Get
            Return _RagioneSociale
        End Get
        Set(ByVal Value As String)
            ' VB string equality treats Nothing and "" as equal, so assigning Nothing while the
            ' field is empty leaves it "", and the getters of these text properties never return
            ' Nothing unless Nothing is assigned over a non-empty value.
            If Value = _RagioneSociale Then Exit Property
            _RagioneSociale = Value
        End Set
    End Property


    Private _CodiceFiscale As String = String.Empty
    Public Property CodiceFiscale() As String
        Get
            Return _CodiceFiscale
        End Get
        Set(ByVal Value As String)
            If Value = _CodiceFiscale Then Exit Property
            _CodiceFiscale = Value
        End Set
    End Property

    Private _PartitaIVA As String = String.Empty
    Public Property PartitaIVA() As String
        Get
            Return _PartitaIVA
        End Get
        Set(ByVal Value As String)
            If Value = _PartitaIVA Then Exit Property
            _PartitaIVA = Value
        End Set
    End Property

    Private _Indirizzo As String = String.Empty
    Public Property Indirizzo() As String
        Get
            Return _Indirizzo
        End Get
        Set(ByVal Value As String)
            If Value = _Indirizzo Then Exit Property
            _Indirizzo = Value
        End Set
    End Property

    Private _CAP As String = String.Empty
    Public Property CAP() As String
        Get
            Return _CAP
        End Get
        Set(ByVal Value As String)
            If Value = _CAP Then Exit Property
            _CAP = Value
        End Set
    End Property

    Private _Citta As String = String.Empty
    Public Property Citta() As String
        Get
            Return _Citta
        End Get
        Set(ByVal Value As String)
            If Value = _Citta Then Exit Property
            _Citta = Value
        End Set
    End Property

    Private _Provincia As String = String.Empty
    Public Property Provincia() As String
        Get
            Return _Provincia
        End Get
        Set(ByVal Value As String)
            If Value = _Provincia Then Exit Property
            _Provincia = Value
        End Set
    End Property

    Private _Telefono As String = String.Empty
    Public Property Telefono() As String
        Get
            Return _Telefono
        End Get
        Set(ByVal Value As String)
            If Value = _Telefono Then Exit Property
            _Telefono = Value
        End Set
    End Property

    Private _Fax As String = String.Empty
    Public Property Fax() As String
        Get
            Return _Fax
        End Get
        Set(ByVal Value As String)
            If Value = _Fax Then Exit Property
            _Fax = Value
        End Set
    End Property

    Private _Riferimento As String = String.Empty
    Public Property Riferimento() As String
        Get
            Return _Riferimento
        End Get
        Set(ByVal Value As String)
            If Value = _Riferimento Then Exit Property
            _Riferimento = Value
        End Set
    End Property

    Private _Mail As String = String.Empty

    Public Property Mail() As String
        Get
            Return _Mail
        End Get
        Set(ByVal Value As String)
            If Value = _Mail Then Exit Property
            _Mail = Value
        End Set
    End Property

    Private _HasIvaPersonalizzata As Boolean = False
    Public Property HasIvaPersonalizzata() As Boolean
        Get
            Return _HasIvaPersonalizzata
        End Get
        Set(ByVal Value As Boolean)
            If Value = _HasIvaPersonalizzata Then Exit Property
            _HasIvaPersonalizzata = Value
        End Set
    End Property

    Private _AliquotaIVA As Double = 0
    Public Property AliquotaIVA() As Double
        Get
            Return _AliquotaIVA
        End Get
        Set(ByVal Value As Double)
            If Value = _AliquotaIVA Then Exit Property
            _AliquotaIVA = Value
        End Set
    End Property

    Private _HasRitenuta As Boolean = False
    Public Property HasRitenuta() As Boolean
        Get
            Return _HasRitenuta
        End Get
        Set(ByVal Value As Boolean)
            If Value = _HasRitenuta Then Exit Property
            _HasRitenuta = Value
        End Set
    End Property

    Private _PagamentoDescrizione As String = String.Empty
    Public Property PagamentoDescrizione() As String
        Get
            Return _PagamentoDescrizione
        End Get
        Set(ByVal Value As String)
            If Value = _PagamentoDescrizione Then Exit Property
            _PagamentoDescrizione = Value
        End Set
    End Property

    Private _Note As String = String.Empty
    Public Property Note() As String
        Get
            Return _Note
        End Get
        Set(ByVal Value As String)
            If Value = _Note Then Exit Property
            _Note = Value
        End Set
    End Property

    Private _PagamentoConfigurazione As Integer = 0
    Public Property PagamentoConfigurazione() As Integer
        Get
            Return _PagamentoConfigurazione
        End Get
        Set(ByVal Value As Integer)
            If Value = _PagamentoConfigurazione Then Exit Property
            _PagamentoConfigurazione = Value
        End Set
    End Property


End Class
''' <summary>
''' Carries only a description and a file name; the owning supplier's code is passed separately to
''' LoadAllegati, SaveAllegati and DeleteAllegati.
''' </summary>
Public Class AllegatoFornitoreClass


    Private _Descrizione As String = String.Empty
    Public Property Descrizione() As String
        Get
            Return _Descrizione
        End Get
        Set(ByVal value As String)
            _Descrizione = value
        End Set
    End Property

    Private _FileName As String = String.Empty
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

End Class
