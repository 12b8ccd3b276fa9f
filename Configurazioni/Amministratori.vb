''' <summary>
''' Archivio degli amministratori (Dati\Amministratori.xml), sullo schema di Fornitori e
''' ClientiArchiviRiferimento. La colonna "Allegati" tiene in memoria una List(Of AllegatoClass);
''' su disco gli allegati stanno in Dati\AmministratoriAllegati.xml.
''' </summary>
Public Class Amministratori

    ''' <summary>
    ''' Must be set before any path is built or any table is loaded, since both file paths and the
    ''' XML reader come from it.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    Private _HasData As Boolean = False

    ''' <summary>
    ''' LoadTable replaces this table with a new instance, so a caller holding the old reference
    ''' keeps a detached table.
    ''' </summary>
    Public Property dtArchivio As New DataTable

    Public ReadOnly Property FileArchivio As String
        Get
            ' The file name is joined with no separator, so PercorsoFilesDB has to end with one.
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & "Amministratori.xml"
        End Get
    End Property

    Private ReadOnly Property FileAllegati As String
        Get
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & "AmministratoriAllegati.xml"
        End Get
    End Property

    Public Sub LoadTable()
        ' A fresh table on every call means calling LoadTable again discards unsaved in-memory
        ' changes instead of adding duplicate columns.
        dtArchivio = New DataTable("Amministratori")
        With dtArchivio.Columns
            .Add("Codice", GetType(Integer))
            For Each Nome As String In {"RagioneSociale", "Cognome", "Nome", "CodiceFiscale", "PartitaIVA", "Indirizzo", "Cap", "Citta", "Provincia", "Telefono", "Fax", "Mail", "Note"}
                .Add(Nome, GetType(String))
            Next
            ' Holds a List(Of AllegatoClass) per row, not text. SaveTable moves these lists into
            ' the side file and never writes this column itself.
            .Add("Allegati", GetType(Object))
        End With
        If FunzioniFiles.File.TestaEsistenza(FileArchivio) Then
            ' The columns are defined before reading so the file fills a typed schema.
            Me.ConfigurazioniSoftware.FastOpenXml(New List(Of DataTable) From {dtArchivio}, FileArchivio)
        End If
        ' The attachments file is read once and then split by AmministratoreCodice. Each row gets
        ' its own list, which is empty when nothing matches.
        Dim dtAllegati As DataTable = LoadAllegatiTable()
        For Each Riga As DataRow In dtArchivio.Rows
            Dim Lista As New List(Of AllegatoClass)
            ' Every loaded row needs a Codice here, since CInt of a null value throws.
            For Each RigaAllegato As DataRow In dtAllegati.Select("AmministratoreCodice = " & CInt(Riga("Codice")))
                Lista.Add(New AllegatoClass With {.Descrizione = RigaAllegato("Descrizione").ToString, .FileName = RigaAllegato("FileName").ToString})
            Next
            Riga("Allegati") = Lista
        Next
        ' Accepting the changes makes the Allegati assignments above count as loaded data, so rows
        ' start Unchanged.
        dtArchivio.AcceptChanges()
        _HasData = True
    End Sub

    Private Function LoadAllegatiTable() As DataTable
        LoadAllegatiTable = New DataTable("AmministratoriAllegati")
        With LoadAllegatiTable.Columns
            .Add("AmministratoreCodice", GetType(Integer))
            .Add("Descrizione", GetType(String))
            .Add("FileName", GetType(String))
        End With
        If FunzioniFiles.File.TestaEsistenza(FileAllegati) Then
            Me.ConfigurazioniSoftware.FastOpenXml(New List(Of DataTable) From {LoadAllegatiTable}, FileAllegati)
        End If
    End Function

    Private Sub CaricaSeVuoto()
        ' Every lookup except GetFreeNumber and SaveTable loads on first use through this.
        If Not _HasData Then LoadTable()
    End Sub

    ''' <summary>
    ''' ShowAll aggiunge in testa la voce "tutti" (Codice -1), ShowAdvancedSearch la voce "ricerca"
    ''' (Codice -2), come Clienti.Load.
    ''' </summary>
    Public Function Load(ByVal ShowAll As Boolean, ByVal ShowAdvancedSearch As Boolean) As List(Of AmministratoreClass)
        CaricaSeVuoto()
        Load = New List(Of AmministratoreClass)
        ' Placeholders are told apart from real administrators only by their negative Codice, -1
        ' then -2, placed before the real rows.
        If ShowAll Then Load.Add(New AmministratoreClass With {.Codice = -1, .RagioneSociale = Me.ConfigurazioniSoftware.DescrizioniInLingua(958)})
        If ShowAdvancedSearch Then Load.Add(New AmministratoreClass With {.Codice = -2, .RagioneSociale = Me.ConfigurazioniSoftware.DescrizioniInLingua(1366)})
        ' CurrentRows leaves out deleted rows, and the sort on Codice gives ascending code order.
        For Each Riga As DataRowView In New DataView(dtArchivio, String.Empty, "Codice", DataViewRowState.CurrentRows)
            Load.Add(CreaAmministratore(Riga.Row))
        Next
    End Function

    Private Function CreaAmministratore(ByVal Riga As DataRow) As AmministratoreClass
        ' Only identity and contact fields are copied. The attachment list stays in the row.
        CreaAmministratore = New AmministratoreClass
        With CreaAmministratore
            .Codice = CInt(Riga("Codice"))
            .RagioneSociale = Riga("RagioneSociale").ToString
            .Cognome = Riga("Cognome").ToString
            .Nome = Riga("Nome").ToString
            .CodiceFiscale = Riga("CodiceFiscale").ToString
            .PartitaIVA = Riga("PartitaIVA").ToString
            .Indirizzo = Riga("Indirizzo").ToString
            .CAP = Riga("Cap").ToString
            .Citta = Riga("Citta").ToString
            .Provincia = Riga("Provincia").ToString
            .Telefono = Riga("Telefono").ToString
            .Fax = Riga("Fax").ToString
            .Mail = Riga("Mail").ToString
            .Note = Riga("Note").ToString
        End With
    End Function

    Public Function GetAmministratoreRow(ByVal Codice As Integer) As DataRow
        CaricaSeVuoto()
        ' When codes are duplicated, the first selected row is returned.
        Dim Righe() As DataRow = dtArchivio.Select("Codice = " & Codice)
        If Righe.Length > 0 Then Return Righe(0)
        Return Nothing
    End Function

    ''' <summary>
    ''' Cerca per codice (ID > 0) oppure per il primo degli altri campi non vuoto; senza
    ''' corrispondenza ritorna un amministratore con Codice 0.
    ''' </summary>
    Public Function GetAmministratore_ByParameter(ByVal ID As Integer, ByVal RagioneSociale As String, ByVal Cognome As String, ByVal Nome As String, ByVal PartitaIva As String, ByVal CodiceFiscale As String) As AmministratoreClass
        CaricaSeVuoto()
        Dim Campi As New List(Of String)
        Dim Valori As New List(Of Object)
        ' Only the first supplied criterion is used, in this order. For example, ID 0, empty
        ' PartitaIva and CodiceFiscale "ABC" search by CodiceFiscale alone, even when
        ' RagioneSociale is also given.
        If ID > 0 Then
            Campi.Add("Codice") : Valori.Add(ID)
        ElseIf Not String.IsNullOrEmpty(PartitaIva) Then
            Campi.Add("PartitaIVA") : Valori.Add(PartitaIva)
        ElseIf Not String.IsNullOrEmpty(CodiceFiscale) Then
            Campi.Add("CodiceFiscale") : Valori.Add(CodiceFiscale)
        ElseIf Not String.IsNullOrEmpty(RagioneSociale) Then
            Campi.Add("RagioneSociale") : Valori.Add(RagioneSociale)
        ElseIf Not String.IsNullOrEmpty(Cognome) OrElse Not String.IsNullOrEmpty(Nome) Then
            ' Both fields must match. A missing one is compared as empty, so a surname given alone
            ' matches only rows whose Nome is empty.
            Campi.Add("Cognome") : Valori.Add(If(Cognome, String.Empty))
            Campi.Add("Nome") : Valori.Add(If(Nome, String.Empty))
        Else
            Return New AmministratoreClass
        End If
        For Each Riga As DataRow In dtArchivio.Rows
            ' Deleted rows are skipped because reading their values throws. Rows without a code
            ' are skipped too.
            If Riga.RowState = DataRowState.Deleted OrElse Riga("Codice") Is DBNull.Value Then Continue For
            Dim Trovato As Boolean = True
            For i As Integer = 0 To Campi.Count - 1
                ' Both sides are trimmed and compared ignoring case, so " abc " matches "ABC". A
                ' null cell reads as "".
                If Not String.Equals(Riga(Campi(i)).ToString.Trim, Valori(i).ToString.Trim, StringComparison.OrdinalIgnoreCase) Then Trovato = False
            Next
            ' On duplicates, the first row in table order wins.
            If Trovato Then Return CreaAmministratore(Riga)
        Next
        Return New AmministratoreClass
    End Function

    ''' <summary>
    ''' Il codice più alto più uno; le righe appena aggiunte con Codice vuoto non contano.
    ''' </summary>
    Public Function GetFreeNumber() As Integer
        ' Starts at 1, so an empty table gives 1. Codes 2 and 7 give 8. This method does not load
        ' the table first.
        GetFreeNumber = 1
        For Each Riga As DataRow In dtArchivio.Rows
            If Riga.RowState <> DataRowState.Deleted AndAlso Riga("Codice") IsNot DBNull.Value AndAlso CInt(Riga("Codice")) >= GetFreeNumber Then GetFreeNumber = CInt(Riga("Codice")) + 1
        Next
    End Function

    Public Sub Save(ByVal Amministratore As AmministratoreClass)
        ' Only an existing code is updated. An unknown code returns silently with nothing written.
        ' Codice and Allegati are left untouched.
        Dim Riga As DataRow = GetAmministratoreRow(Amministratore.Codice)
        If Riga Is Nothing Then Return
        With Amministratore
            Riga("RagioneSociale") = .RagioneSociale
            Riga("Cognome") = .Cognome
            Riga("Nome") = .Nome
            Riga("CodiceFiscale") = .CodiceFiscale
            Riga("PartitaIVA") = .PartitaIVA
            Riga("Indirizzo") = .Indirizzo
            Riga("Cap") = .CAP
            Riga("Citta") = .Citta
            Riga("Provincia") = .Provincia
            Riga("Telefono") = .Telefono
            Riga("Fax") = .Fax
            Riga("Mail") = .Mail
            Riga("Note") = .Note
        End With
        ' Both files are rewritten, so the current attachment lists of every row are saved as
        ' well.
        SaveTable()
    End Sub

    Public Sub SaveTable()
        ' The folder is created first so WriteXml has somewhere to write.
        FunzioniFiles.Directory.Create(Me.ConfigurazioniSoftware.PercorsoFilesDB)
        ' The file is read only for its table shape. Clearing the rows means the side file is
        ' rebuilt entirely from the in-memory lists.
        Dim dtAllegati As DataTable = LoadAllegatiTable()
        dtAllegati.Rows.Clear()
        ' Working on a copy lets the Allegati column be removed for writing while the live table
        ' keeps its lists.
        Dim dtSalva As DataTable = dtArchivio.Copy
        dtSalva.TableName = "Amministratori"
        For Each Riga As DataRow In dtSalva.Rows
            If Riga.RowState = DataRowState.Deleted OrElse Riga("Codice") Is DBNull.Value Then Continue For
            ' Only a cell that actually holds a list adds attachment rows.
            If TypeOf Riga("Allegati") Is List(Of AllegatoClass) Then
                For Each Allegato As AllegatoClass In CType(Riga("Allegati"), List(Of AllegatoClass))
                    dtAllegati.Rows.Add(Riga("Codice"), Allegato.Descrizione, Allegato.FileName)
                Next
            End If
        Next
        ' Dropping the column leaves Amministratori.xml with only the plain fields. Attachments
        ' exist on disk only in the side file.
        dtSalva.Columns.Remove("Allegati")
        For Each Tabella As DataTable In {dtSalva, dtAllegati}
            ' Each table gets its own DataSet with its schema, so column types come back on
            ' reload.
            Using ds As New DataSet
                ds.Tables.Add(Tabella)
                ' The target file is chosen by comparing the table reference.
                ds.WriteXml(If(Tabella Is dtSalva, FileArchivio, FileAllegati), XmlWriteMode.WriteSchema)
                ds.Tables.Clear()
            End Using
        Next
    End Sub

End Class

Public Class AmministratoreClass
    ''' <summary>
    ''' Codice 0 marks the empty result returned when a search finds nothing.
    ''' </summary>
    Public Property Codice As Integer
    ''' <summary>
    ''' The string fields default to empty, so Descrizione can trim them without meeting Nothing.
    ''' </summary>
    Public Property RagioneSociale As String = String.Empty
    Public Property Cognome As String = String.Empty
    Public Property Nome As String = String.Empty
    Public Property CodiceFiscale As String = String.Empty
    Public Property PartitaIVA As String = String.Empty
    Public Property Indirizzo As String = String.Empty
    Public Property CAP As String = String.Empty
    Public Property Citta As String = String.Empty
    Public Property Provincia As String = String.Empty
    Public Property Telefono As String = String.Empty
    Public Property Fax As String = String.Empty
    Public Property Mail As String = String.Empty
    Public Property Note As String = String.Empty

    ''' <summary>
    ''' Il nome da mostrare: la ragione sociale, altrimenti cognome e nome.
    ''' </summary>
    Public ReadOnly Property Descrizione As String
        Get
            If RagioneSociale.Trim.Length > 0 Then Return RagioneSociale
            ' Trimming drops the joining space when a part is empty. For example, Cognome "" and
            ' Nome "X" give "X".
            Return (Cognome & " " & Nome).Trim
        End Get
    End Property
End Class
