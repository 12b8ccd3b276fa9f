''' <summary>
''' Keeps a small table of reference archives (integer Codice, Descrizione, TestoInFattura) in an
''' XML file in the configured database folder. The table is loaded lazily: lookups and Save call
''' LoadTable first whenever the _HasData flag is unset. LoadTable creates the columns once, then
''' passes the table to FastOpenXml when the file exists. Save either numbers a new record through
''' GetFreeNumber or edits the row found by its code, then SaveTable rewrites the whole file.
''' ConfigurazioniSoftware must be assigned before any load or save, because FileArchivio reads its
''' path. ClienteArchivioRiferimentoClass carries one record between callers and the table.
''' </summary>
Public Class ClientiArchiviRiferimento

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    Private ReadOnly NomeXml As String = "ClientiArchiviRiferimento.xml"

    ReadOnly Property FileArchivio As String
        Get
            ' No separator is inserted, so PercorsoFilesDB has to end with one for the name to
            ' land inside the folder.
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & NomeXml
        End Get
    End Property

    Private _dtArchivio As New DataTable
    Property dtArchivio As DataTable
        Get
            Return _dtArchivio
        End Get
        Set(value As DataTable)
            _dtArchivio = value
        End Set
    End Property

    ''' <summary>
    ''' Becomes True after the first LoadTable even when no file exists, so a missing file gives an
    ''' empty table and the file is not read again.
    ''' </summary>
    Private _HasData As Boolean = False
    Sub LoadTable()
        With Me.dtArchivio.Columns
            ' Columns are added only when none exist, because adding an existing column name a
            ' second time would throw.
            If .Count = 0 Then
                .Add("Codice", GetType(Integer))
                .Add("Descrizione", GetType(String))
                .Add("TestoInFattura", GetType(String))
            End If
        End With

        If FunzioniFiles.[File].TestaEsistenza(FileArchivio) Then
            Dim ListOfTables As New List(Of DataTable)
            ListOfTables.Add(dtArchivio)
            Me.ConfigurazioniSoftware.FastOpenXml(ListOfTables, FileArchivio)

        End If

        _HasData = True
    End Sub

    Function GetArchivioRiferimentoRow(CodiceArchivio As Integer) As DataRow

        If _HasData = False Then
            LoadTable()
        End If

        ' The filter is built from the integer text, e.g. code 5 gives "Codice = 5". The live row
        ' of the first match is returned, so edits to it change the table directly. Nothing is
        ' returned when there is no match.
        Dim ArchivioRiferimentoView As New DataView(dtArchivio, "Codice = " & CodiceArchivio.ToString, String.Empty, DataViewRowState.CurrentRows)

        If ArchivioRiferimentoView.Count > 0 Then
            GetArchivioRiferimentoRow = ArchivioRiferimentoView(0).Row
        Else
            ArchivioRiferimentoView.Dispose()
            GetArchivioRiferimentoRow = Nothing
        End If

    End Function

    Function GetArchivioRiferimento_ByDescrizione(Descrizione As String) As ClienteArchivioRiferimentoClass

        If _HasData = False Then
            LoadTable()
        End If

        Dim Risultato As New ClienteArchivioRiferimentoClass
        ' Quotes are doubled so that "l'ufficio" becomes 'l''ufficio' in the filter. With no
        ' match, the result is an empty object whose Codice is 0 rather than Nothing.
        Dim ArchivioRiferimentoView As New DataView(dtArchivio, "Descrizione = '" & Descrizione.Replace("'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)

        If ArchivioRiferimentoView.Count > 0 Then
            With Risultato
                .Codice = ArchivioRiferimentoView(0).Item("Codice")
                If ArchivioRiferimentoView(0).Item("Descrizione") IsNot DBNull.Value Then
                    .Descrizione = ArchivioRiferimentoView(0).Item("Descrizione").ToString
                End If
                If ArchivioRiferimentoView(0).Item("TestoInFattura") IsNot DBNull.Value Then
                    .TestoInFattura = ArchivioRiferimentoView(0).Item("TestoInFattura").ToString
                End If
            End With
        End If

        ArchivioRiferimentoView.Dispose()

        Return Risultato
    End Function

    Function GetFreeNumber() As Integer

        ' Returns the highest code plus one. For example, codes 3 and 7 give 8, gaps are not
        ' reused, and an empty table gives 1. This method does not call LoadTable itself.
        If dtArchivio.Rows.Count > 0 Then
            Dim ArchivioRiferimentoView As New DataView(dtArchivio, String.Empty, "Codice DESC", DataViewRowState.CurrentRows)
            GetFreeNumber = CInt(ArchivioRiferimentoView(0).Row("Codice")) + 1
        Else
            GetFreeNumber = 1
        End If

    End Function

    Sub Save(ArchivioRiferimento As ClienteArchivioRiferimentoClass)
        If _HasData = False Then
            LoadTable()
        End If
        Dim CurrentRow As DataRow
        ' A Codice of 0 marks an unsaved record, which receives the next free code and a new empty
        ' row.
        If ArchivioRiferimento.Codice = 0 Then
            ArchivioRiferimento.Codice = GetFreeNumber()
            CurrentRow = dtArchivio.Rows.Add()
        Else
            CurrentRow = GetArchivioRiferimentoRow(ArchivioRiferimento.Codice)
        End If
        With CurrentRow
            .Item("Codice") = ArchivioRiferimento.Codice
            .Item("Descrizione") = ArchivioRiferimento.Descrizione
            .Item("TestoInFattura") = ArchivioRiferimento.TestoInFattura
        End With
        SaveTable()

    End Sub
    Sub SaveTable()
        Dim tsXml As New DataSet
        ' A DataTable can belong to only one DataSet. Clearing the tables in Finally releases the
        ' table so the next save can add it again.
        tsXml.Tables.Add(dtArchivio)
        Try
            ' Writing the schema keeps the column types, so Codice reloads as an Integer.
            tsXml.WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
        Finally
            tsXml.Tables.Clear()
            tsXml.Dispose()
        End Try
    End Sub

End Class

''' <summary>
''' Codice 0 is the default and tells Save to treat the record as new.
''' </summary>
Public Class ClienteArchivioRiferimentoClass
    Private _Codice As Integer = 0
    Public Property Codice As Integer
        Get
            Return _Codice
        End Get
        Set(value As Integer)
            If value <> _Codice Then
                _Codice = value
            End If
        End Set
    End Property

    Private _Descrizione As String = String.Empty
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

    Private _TestoInFattura As String = String.Empty
    Public Property TestoInFattura As String
        Get
            Return _TestoInFattura
        End Get
        Set(value As String)
            If value <> _TestoInFattura Then
                _TestoInFattura = value
            End If
        End Set
    End Property
End Class
