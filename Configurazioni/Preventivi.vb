' Keeps the archive of quotes as a DataTable in memory, read from and written to an XML file in
' the configured database folder. LoadTable defines the columns on first use and fills them from
' the file. Once only, it also turns each quote's free-text Riferimento into a link to an
' administrator record. Load, GetPreventivoRow and GetPreventivo call LoadTable themselves when
' the table has no rows, then map rows to DocumentoClass objects or return the raw row. SaveTable
' writes the whole table with its schema, and GetFreeNumber gives the next ID.
' ConfigurazioniSoftware must be set before any of these runs, since the file path and the options
' come from it.
Imports SystemIO = System.IO
Imports FunzioniComuni


''' <summary>
''' Classe principale di gestione funzionalità Preventivi
''' </summary>
''' <remarks></remarks>
''' 
Public Class Preventivi

#Region "Private"

    '*****************************************************************************************
    '*** Le seguenti variabili vengono settate nel costrutture della classe
    '*** principale e vengno loro inviate al momento della creazione della istanza della classe
    '*****************************************************************************************
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniFiles As New GestioneFiles
    ''' <summary>
    ''' File name that FileArchivio appends to the configured database folder.
    ''' </summary>
    Private ReadOnly NomeXml As String = "Preventivi.xml"

#End Region

#Region "Properties"

    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return Me._ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            Me._ConfigurazioniSoftware = value
        End Set
    End Property
    Public ReadOnly Property FileArchivio As String
        Get
            ' Plain concatenation, so PercorsoFilesDB must already end with a path separator for
            ' the file to land inside that folder.
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & NomeXml
        End Get
    End Property
    ''' <summary>
    ''' Starts as an empty table with no columns; LoadTable uses the column count to tell whether
    ''' the schema still has to be built.
    ''' </summary>
    Public Property dtArchivio As DataTable = New DataTable
#End Region

    '*********************************************************************************************
    '*****************************  PROCEDURE E FUNZIONI  ****************************************
    '*********************************************************************************************


#Region "Public"

    ''' <summary>
    ''' Carica il database in memoria
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadTable()


        Dim dtcolls As DataColumnCollection = Me.dtArchivio.Columns

        '*** Test aggiunta colonne
        If dtcolls.Count = 0 Then
            ' Columns are defined only while the table has none, so a second LoadTable call reuses
            ' the existing schema and just reads the file again.
            dtcolls.Add("ID", GetType(System.Int32))
            dtcolls.Add("ClienteCodice", GetType(System.Int32))
            dtcolls.Add("Data", GetType(System.DateTime))
            dtcolls.Add("Numero", GetType(System.String))
            dtcolls.Add("RagioneSociale", GetType(System.String))
            dtcolls.Add("CodiceFiscale", GetType(System.String))
            dtcolls.Add("PartitaIVA", GetType(System.String))
            dtcolls.Add("Indirizzo", GetType(System.String))
            dtcolls.Add("CAP", GetType(System.String))
            dtcolls.Add("Citta", GetType(System.String))
            dtcolls.Add("Provincia", GetType(System.String))
            dtcolls.Add("Telefono", GetType(System.String))
            dtcolls.Add("Fax", GetType(System.String))
            dtcolls.Add("Mail", GetType(System.String))
            dtcolls.Add("TestoPreventivo", GetType(System.String))

            dtcolls.Add("AmministratoreID", GetType(System.Int32))
            ' Riferimento exists only in archives not yet converted; it is added here so the old
            ' file's values are read into it, and the conversion below drops it again.
            If Not Me.ConfigurazioniSoftware.CurrentOptions.HasDoneAggiornamentoArchivioPreventiviToRel_9_7 Then
                dtcolls.Add("Riferimento", GetType(System.String))
            End If

            ' Each row carries its attachments as a list object in this column.
            dtcolls.Add("Allegati", GetType(List(Of AllegatoClass)))
        End If
        dtcolls = Nothing

        ' When the file does not exist yet, the table stays empty with its columns defined, and no
        ' conversion runs.
        If FunzioniFiles.File.TestaEsistenza(Me.FileArchivio) Then
            Dim listar As New List(Of DataTable)
            listar.Add(Me.dtArchivio)
            Me.ConfigurazioniSoftware.FastOpenXml(listar, Me.FileArchivio)

            ' One-time conversion: every quote with a non-blank Riferimento is linked through
            ' AmministratoreID to the administrator whose RagioneSociale matches that text, and
            ' the administrator is created when none matches.
            If Not Me.ConfigurazioniSoftware.CurrentOptions.HasDoneAggiornamentoArchivioPreventiviToRel_9_7 Then

                Dim Amms As New Configurazioni.Amministratori
                With Amms
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .LoadTable()
                End With
                ' Empty filter and sort at first; the filter is set again for each quote. The view
                ' also shows rows added to Amms.dtArchivio during the loop, so two quotes both
                ' referring to Rossi share one administrator: the first adds it, the second finds
                ' it.
                Dim ammsview As New DataView(Amms.dtArchivio, String.Empty, String.Empty, DataViewRowState.CurrentRows)
                Dim rowamm As DataRow
                For Each prevrow As DataRow In Me.dtArchivio.Rows
                    If prevrow.Item("Riferimento") IsNot DBNull.Value AndAlso prevrow.Item("Riferimento").ToString.Trim.Length > 0 Then
                        ' Single quotes are doubled for the filter expression syntax, so D'Amico
                        ' becomes D''Amico and is matched literally; the comparison uses the
                        ' trimmed text.
                        ammsview.RowFilter = "RagioneSociale = '" & prevrow.Item("Riferimento").ToString.Trim.Replace("'", "''") & "'"
                        If ammsview.Count = 0 Then
                            ' A new administrator gets a code from Amms.GetFreeNumber and only the
                            ' business name.
                            rowamm = Amms.dtArchivio.Rows.Add()
                            rowamm.Item("Codice") = Amms.GetFreeNumber
                            rowamm.Item("RagioneSociale") = prevrow.Item("Riferimento").ToString.Trim
                        Else
                            rowamm = ammsview.Item(0).Row
                        End If
                        prevrow.Item("AmministratoreID") = rowamm.Item("Codice")
                    End If
                Next

                ' The column is removed before saving, so the rewritten file no longer contains
                ' it.
                dtArchivio.Columns.Remove("Riferimento")

                ' Both archives are written before the flag is set and saved, so if a write
                ' throws, the flag stays unset and the conversion runs again on the next load.
                SaveTable()
                Amms.SaveTable()

                Me.ConfigurazioniSoftware.CurrentOptions.HasDoneAggiornamentoArchivioPreventiviToRel_9_7 = True
                Me.ConfigurazioniSoftware.CurrentOptions.Save()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Popola una lista di documenti per l'attribuzione al datagrid
    ''' di elenco clienti della FRMAggiornamentoDatabase
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Load() As List(Of DocumentoClass)
        '*** Carica l'archivio in memoria se non lo è già
        If Me.dtArchivio Is Nothing OrElse Me.dtArchivio.Rows.Count = 0 Then
            ' The table is reloaded only when it has no rows, so an empty archive reaches
            ' LoadTable on every call.
            Me.LoadTable()
        End If
        Dim lst As New List(Of DocumentoClass)
        ' Sorting by ID descending puts the newest quote first in the returned list.
        Dim dvArchivio As New DataView(Me.dtArchivio, String.Empty, "ID Desc", DataViewRowState.CurrentRows)
        Dim doc As DocumentoClass
        For Each prev As DataRowView In dvArchivio
            doc = New DocumentoClass
            doc.ID = CType(prev("ID"), Integer)
            doc.Data = CType(prev.Item("Data"), Date)
            doc.ClienteRagioneSociale = prev.Item("RagioneSociale").ToString
            doc.ClienteCitta = prev.Item("RagioneSociale").ToString
            doc.ClienteCitta = prev.Item("Citta").ToString
            doc.ClienteIndirizzo = prev.Item("Indirizzo").ToString
            doc.ClienteTelefono = prev.Item("Telefono").ToString
            ' When the row has no administrator, AmministratoreID keeps its DocumentoClass
            ' default.
            If prev.Item("AmministratoreID") IsNot DBNull.Value Then
                doc.AmministratoreID = CType(prev.Item("AmministratoreID"), Integer)
            End If
            doc.IsPreventivo = True
            lst.Add(doc)
        Next
        dvArchivio.Dispose()
        Return lst
    End Function

    Public Function GetPreventivoRow(IDPreventivo As Integer) As DataRow
        '*** Carica l'archivio in memoria se non lo è già
        If Me.dtArchivio Is Nothing OrElse Me.dtArchivio.Rows.Count = 0 Then
            Me.LoadTable()
        End If

        ' The filter is built from an integer, so it needs no quoting. If several rows shared an
        ' ID, only the first in view order would be returned.
        Dim dvArchivio As New DataView(Me.dtArchivio, "ID = " & IDPreventivo.ToString, String.Empty, DataViewRowState.CurrentRows)
        If dvArchivio.Count > 0 Then
            Return dvArchivio.Item(0).Row
        Else
            dvArchivio.Dispose()
            ' Nothing when no current row has that ID.
            Return Nothing
        End If
    End Function


    Public Function GetPreventivo(IDPreventivo As Integer) As DocumentoClass
        Dim mDocumento As New DocumentoClass

        Dim prev As DataRow = GetPreventivoRow(IDPreventivo)
        With mDocumento
            .IsPreventivo = True
            .Data = CType(prev("Data"), Date)
            If prev("Numero") IsNot DBNull.Value Then .NumeroPreventivo = prev("Numero").ToString
            If prev("RagioneSociale") IsNot DBNull.Value Then .ClienteRagioneSociale = prev("RagioneSociale").ToString
            If prev("CodiceFiscale") IsNot DBNull.Value Then .ClienteCodiceFiscale = prev("CodiceFiscale").ToString
            If prev("PartitaIVA") IsNot DBNull.Value Then .ClientePartitaIVA = prev("PartitaIVA").ToString
            If prev("Indirizzo") IsNot DBNull.Value Then .ClienteIndirizzo = prev("Indirizzo").ToString
            If prev("CAP") IsNot DBNull.Value Then .ClienteCAP = prev("CAP").ToString
            If prev("Citta") IsNot DBNull.Value Then .ClienteCitta = prev("Citta").ToString
            If prev("Provincia") IsNot DBNull.Value Then .ClienteProvincia = prev("Provincia").ToString
            If prev("AmministratoreID") IsNot DBNull.Value Then .AmministratoreID = CType(prev("AmministratoreID"), Integer)
            ' The quote text goes into the document's CorpoFattura field.
            If prev("TestoPreventivo") IsNot DBNull.Value Then .CorpoFattura = prev("TestoPreventivo").ToString
        End With

        Return mDocumento
    End Function


    ''' <summary>
    ''' Salva il database su disco
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveTable()
        Dim dsXML As New DataSet
        ' A DataTable can belong to only one DataSet at a time. It is attached just for the write
        ' and detached in Finally, even when WriteXml throws, so the next SaveTable call can
        ' attach it again.
        dsXML.Tables.Add(Me.dtArchivio)
        Try
            ' WriteSchema stores the column definitions along with the data, so reading the file
            ' brings the column types back.
            dsXML.WriteXml(Me.FileArchivio, XmlWriteMode.WriteSchema)
        Finally
            dsXML.Tables.Clear()
            dsXML.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Ritorna un numero libero per il database dei clientio su cui staccare un preventivo
    ''' (ricavato dal numero ID del preventivo con ID maggiore maggiorato di 1)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFreeNumber() As Integer
        Dim LibID As Integer
        ' Highest ID plus one: with IDs 3, 7 and 5 the descending view puts 7 first and the result
        ' is 8. Rows marked deleted fall outside CurrentRows and are not counted, and an empty
        ' table gives 1. Only rows already in memory are considered, because LoadTable is not
        ' called here.
        If Me.dtArchivio.Rows.Count > 0 Then
            Dim dvArchivio As New DataView(Me.dtArchivio, String.Empty, "ID DESC", DataViewRowState.CurrentRows)
            LibID = CType(dvArchivio(0).Row.Item("ID"), Integer) + 1
        Else
            LibID = 1
        End If
        Return LibID
    End Function

#End Region

End Class
