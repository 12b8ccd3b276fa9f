' Keeps an in-memory cache of supplier invoice tables, each loaded from and saved to one XML file
' per supplier, and converts their rows to and from FatturaFornitoreClass objects. OpenDataBase
' builds the fixed column schema and fills the table from the file; the Get methods read rows into
' objects; Save replaces rows by ID and SaveTable writes the whole table back.
' ConfigurazioniSoftware must be set before any other call, because every file path starts with
' its PercorsoFilesFornitori. The cache dictionary is the shared state: a table loaded once is
' reused by all methods until a forced reopen. GetFattureForFornitore also moves payment data from
' an older per-invoice file into PagamentiRiferimenti, saving the invoice and deleting that file.
Imports System.IO
Imports FunzioniComuni
Public Class FattureFornitori
    ''' <summary>
    ''' Set only through the ConfigurazioniSoftware property; it is Nothing until a caller assigns
    ''' it, and every file path below goes through it.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles
    ''' <summary>
    ''' Cache keyed by supplier ID. Each table has the schema built in OpenDataBase and is reused
    ''' for the object's lifetime, so changes made by Save stay visible to later reads without
    ''' reloading the file.
    ''' </summary>
    Private dtFattureFornitori As New Dictionary(Of Integer, DataTable)
    Public dtSearchTable As New DataTable

    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' The file name is the supplier ID padded to five digits, so supplier 42 reads "00042.xml".
    ''' Without ForceOpening a cached table is kept as is; with it the cached table is dropped and
    ''' rebuilt from disk. A missing file still caches an empty table, so a later Save creates the
    ''' file.
    ''' </summary>
    Public Sub OpenDataBase(ByVal IDFornitore As Integer, Optional ByVal ForceOpening As Boolean = False)
        Dim strFileToReadFattureFornitori As String = ConfigurazioniSoftware.PercorsoFilesFornitori & IDFornitore.ToString.PadLeft(5, "0"c) & ".xml"
        If ForceOpening OrElse dtFattureFornitori.ContainsKey(IDFornitore) = False Then
            If dtFattureFornitori.ContainsKey(IDFornitore) Then
                dtFattureFornitori.Remove(IDFornitore)
            End If
            Dim dt As New DataTable
            ' SaveTable writes this same table with its schema, so columns added or retyped here
            ' change the stored file format. Materiali and PagamentiRiferimenti hold list objects,
            ' not scalar values.
            With dt.Columns
                .Add("ID", GetType(Integer))
                .Add("Data", GetType(Date))
                .Add("Numero", GetType(String))
                .Add("Descrizione", GetType(String))
                .Add("ImportoFattura", GetType(Double))
                .Add("Materiali", GetType(List(Of FatturaMaterialeClass)))
                .Add("Imponibile", GetType(Double))
                .Add("AliquotaIVA", GetType(Double))
                .Add("ImportoIVA", GetType(Double))
                .Add("AliquotaRitenuta", GetType(Double))
                .Add("Ritenuta", GetType(Double))
                .Add("Totale", GetType(Double))
                .Add("IsNotaCredito", GetType(Boolean))
                .Add("PagamentiRiferimenti", GetType(List(Of String)))
            End With
            If FunzioniFiles.File.TestaEsistenza(strFileToReadFattureFornitori) Then
                Dim lstDTs As New List(Of DataTable)
                lstDTs.Add(dt)
                ' The table is passed inside a list to ConfigurazioniSoftware.FastOpenXml, which
                ' fills it from the supplier file.
                ConfigurazioniSoftware.FastOpenXml(lstDTs, strFileToReadFattureFornitori)

                ' Rows read without ImportoFattura take the Imponibile value. For example, a row
                ' with Imponibile 100 and no ImportoFattura ends up with 100. If Imponibile is
                ' also missing, the field stays DBNull.
                For Each dr As DataRow In dt.Rows
                    If dr("ImportoFattura") Is DBNull.Value Then
                        dr("ImportoFattura") = dr("Imponibile")
                    End If
                Next

            End If

            dtFattureFornitori.Add(IDFornitore, dt)

        End If
    End Sub

    ''' <summary>
    ''' Every file in the supplier folder whose name does not start with "P" is taken as a supplier
    ''' ID: "00042.xml" becomes 42. The payment files named PagamentiFattura_... are skipped by that
    ''' prefix. Any other non-numeric name makes CInt throw. Tables already cached are not reloaded.
    ''' </summary>
    Public Sub LoadAllFattureFornitori()
        Dim filePaths As String() = System.IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesFornitori)
        For Each fName As String In filePaths
            If Path.GetFileNameWithoutExtension(fName).StartsWith("P") = False Then
                OpenDataBase(CInt(Path.GetFileNameWithoutExtension(fName)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads only suppliers already in the cache and opens no files. Both date bounds are
    ''' inclusive. Each table is scanned newest first. Rows after DateTo are skipped, and the scan
    ''' of that supplier ends at the first row in a month before DateFrom's month.
    ''' </summary>
    Public Function GetFattureForPeriod(ByVal DateFrom As Date, ByVal DateTo As Date) As List(Of FatturaFornitoreClass)
        Dim ListToReturn As New List(Of FatturaFornitoreClass)
        For Each IDFornitore As Integer In dtFattureFornitori.Keys
            Dim dt As DataTable = dtFattureFornitori(IDFornitore)
            ' The descending date sort is what makes the early exits below valid. Without it,
            ' older rows could come before newer ones in range and be missed.
            Dim dv As DataView = New DataView(dt, String.Empty, "Data DESC", DataViewRowState.CurrentRows)
            For Each dr As DataRowView In dv
                ' A row with a null Data makes CDate throw.
                Dim DataFattura As Date = CDate(dr("Data"))
                If DataFattura >= DateFrom AndAlso DataFattura <= DateTo Then
                    Dim f As New FatturaFornitoreClass
                    With dr
                        f.ID = DirectCast(.Item("ID"), Integer)
                        f.DataFattura = DataFattura
                        f.NumeroFattura = .Item("Numero").ToString
                        If .Item("Descrizione") IsNot DBNull.Value Then
                            f.Descrizione = .Item("Descrizione").ToString
                        End If

                        f.IDFornitore = IDFornitore

                        If .Item("ImportoFattura") IsNot DBNull.Value Then
                            f.ImportoFattura = DirectCast(.Item("ImportoFattura"), Double)
                        End If

                        If .Item("Materiali") IsNot DBNull.Value Then
                            ' The list object held in the row is assigned directly, so the
                            ' returned invoice and the cached row refer to the same list.
                            f.Materiali = .Item("Materiali")
                        End If

                        If .Item("Imponibile") IsNot DBNull.Value Then
                            f.Imponibile = DirectCast(.Item("Imponibile"), Double)
                        End If

                        If .Item("AliquotaIVA") IsNot DBNull.Value Then
                            f.AliquotaIVA = DirectCast(.Item("AliquotaIVA"), Double)
                        End If

                        If .Item("ImportoIVA") IsNot DBNull.Value Then
                            f.ImportoIVA = DirectCast(.Item("ImportoIVA"), Double)
                        End If

                        If .Item("AliquotaRitenuta") IsNot DBNull.Value Then
                            f.AliquotaRitenuta = DirectCast(.Item("AliquotaRitenuta"), Double)
                        End If

                        If .Item("Ritenuta") IsNot DBNull.Value Then
                            f.Ritenuta = DirectCast(.Item("Ritenuta"), Double)
                        End If

                        If .Item("IsNotaCredito") IsNot DBNull.Value Then
                            f.IsNotaCredito = DirectCast(.Item("IsNotaCredito"), Boolean)
                        End If

                        ' Totale is read without a DBNull check, so a row missing it makes
                        ' DirectCast throw.
                        f.TotaleFattura = DirectCast(.Item("Totale"), Double)

                        If .Item("PagamentiRiferimenti") IsNot DBNull.Value Then
                            f.PagamentiRiferimenti = .Item("PagamentiRiferimenti")
                        End If

                    End With
                    ListToReturn.Add(f)

                ElseIf DataFattura.Year < DateFrom.Year Then
                    Exit For
                ElseIf DataFattura.Year = DateFrom.Year AndAlso DataFattura.Month < DateFrom.Month Then
                    Exit For
                End If
            Next
            dv.Dispose()
        Next

        Return ListToReturn
    End Function

    ''' <summary>
    ''' Loads the supplier's table if it is not cached yet, and returns its invoices newest first.
    ''' DataFatturaMax left at Nothing is Date.MinValue and means no limit; any other value keeps
    ''' only invoices dated strictly before it.
    ''' </summary>
    Public Function GetFattureForFornitore(ByVal IDFornitore As Integer, Optional ByVal DataFatturaMax As Date = Nothing) As List(Of FatturaFornitoreClass)
        OpenDataBase(IDFornitore)
        Dim ListToReturn As New List(Of FatturaFornitoreClass)
        If dtFattureFornitori.ContainsKey(IDFornitore) Then
            Dim dv As DataView = New DataView(dtFattureFornitori(IDFornitore), String.Empty, "Data DESC", DataViewRowState.CurrentRows)
            For Each dr As DataRowView In dv
                Dim DataFattura As Date = CDate(dr("Data"))
                If DataFatturaMax = Nothing OrElse DataFattura < DataFatturaMax Then
                    Dim f As New FatturaFornitoreClass
                    With dr
                        f.ID = CInt(.Item("ID"))
                        f.DataFattura = DataFattura
                        f.NumeroFattura = .Item("Numero").ToString
                        If .Item("Descrizione") IsNot DBNull.Value Then
                            f.Descrizione = .Item("Descrizione").ToString
                        End If

                        f.IDFornitore = IDFornitore

                        If .Item("ImportoFattura") IsNot DBNull.Value Then
                            f.ImportoFattura = DirectCast(.Item("ImportoFattura"), Double)
                        End If

                        If .Item("Materiali") IsNot DBNull.Value Then
                            f.Materiali = .Item("Materiali")
                        End If

                        If .Item("Imponibile") IsNot DBNull.Value Then
                            f.Imponibile = DirectCast(.Item("Imponibile"), Double)
                        End If

                        If .Item("AliquotaIVA") IsNot DBNull.Value Then
                            f.AliquotaIVA = DirectCast(.Item("AliquotaIVA"), Double)
                        End If

                        If .Item("ImportoIVA") IsNot DBNull.Value Then
                            f.ImportoIVA = DirectCast(.Item("ImportoIVA"), Double)
                        End If

                        If .Item("AliquotaRitenuta") IsNot DBNull.Value Then
                            f.AliquotaRitenuta = DirectCast(.Item("AliquotaRitenuta"), Double)
                        End If

                        If .Item("Ritenuta") IsNot DBNull.Value Then
                            f.Ritenuta = DirectCast(.Item("Ritenuta"), Double)
                        End If

                        If .Item("IsNotaCredito") IsNot DBNull.Value Then
                            f.IsNotaCredito = DirectCast(.Item("IsNotaCredito"), Boolean)
                        End If

                        f.TotaleFattura = DirectCast(.Item("Totale"), Double)

                        If .Item("PagamentiRiferimenti") IsNot DBNull.Value Then
                            f.PagamentiRiferimenti = .Item("PagamentiRiferimenti")
                        End If

                    End With

                    ' Older data kept an invoice's payments in a separate file named with unpadded
                    ' IDs, for example PagamentiFattura_Fornitore_42_7.xml for supplier 42 and
                    ' invoice 7. When such a file exists, its contents replace
                    ' PagamentiRiferimenti.
                    Dim NameTableOldPagRif As String = "PagamentiFattura_Fornitore"
                    Dim fNameTableOldPagRif As String = ConfigurazioniSoftware.PercorsoFilesFornitori & NameTableOldPagRif & "_" & IDFornitore.ToString & "_" & CInt(dr("ID")).ToString & ".xml"
                    If FunzioniFiles.File.TestaEsistenza(fNameTableOldPagRif) Then
                        Dim ds As New DataSet
                        Dim dt As New DataTable
                        ' Only the first table of the file is used. Tables are cleared from the
                        ' DataSet before disposing it, so dt stays usable on its own.
                        ds.ReadXml(fNameTableOldPagRif)
                        dt = ds.Tables(0)
                        ds.Tables.Clear()
                        ds.Dispose()

                        Dim lstString As New List(Of String)
                        For Each dtr As DataRow In dt.Rows
                            ' Each row becomes "Anno-Mese" with trailing spaces trimmed. For
                            ' example, Anno "2023" and Mese "5" give "2023-5".
                            lstString.Add(dtr("Anno").ToString.TrimEnd() & "-" & dtr("Mese").ToString.TrimEnd())
                        Next

                        dt.Dispose()
                        f.PagamentiRiferimenti = lstString

                        Dim lst As New List(Of FatturaFornitoreClass)
                        lst.Add(f)
                        ' Save rewrites the supplier's whole file with the moved data. Deleting
                        ' the old file afterwards means the move happens only once per invoice.
                        Save(lst)
                        FunzioniFiles.File.Delete(fNameTableOldPagRif)

                    End If

                    ListToReturn.Add(f)
                End If
            Next
            dv.Dispose()
        End If

        Return ListToReturn
    End Function

    ''' <summary>
    ''' Loads the supplier's table if needed, then filters on "ID = n". When no row matches, the
    ''' result is a new FatturaFornitoreClass with ID 0 and default values. Data is cast without a
    ''' null check here.
    ''' </summary>
    Public Function GetFatturaByID(ByVal FornitoreID As Integer, ByVal ID As Integer) As FatturaFornitoreClass
        If dtFattureFornitori.ContainsKey(FornitoreID) = False Then
            GetFattureForFornitore(FornitoreID)
        End If
        Dim ToReturn As New FatturaFornitoreClass
        Dim dv As New DataView(dtFattureFornitori(FornitoreID), "ID = " & ID, String.Empty, DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            With dv(0)
                ToReturn.ID = DirectCast(.Item("ID"), Integer)
                ToReturn.DataFattura = DirectCast(.Item("Data"), Date)
                ToReturn.NumeroFattura = .Item("Numero").ToString
                If .Item("Descrizione") IsNot DBNull.Value Then
                    ToReturn.Descrizione = .Item("Descrizione").ToString
                End If

                ToReturn.IDFornitore = FornitoreID

                If .Item("ImportoFattura") IsNot DBNull.Value Then
                    ToReturn.ImportoFattura = DirectCast(.Item("ImportoFattura"), Double)
                End If

                If .Item("Materiali") IsNot DBNull.Value Then
                    ToReturn.Materiali = .Item("Materiali")
                End If

                If .Item("Imponibile") IsNot DBNull.Value Then
                    ToReturn.Imponibile = DirectCast(.Item("Imponibile"), Double)
                End If

                If .Item("AliquotaIVA") IsNot DBNull.Value Then
                    ToReturn.AliquotaIVA = DirectCast(.Item("AliquotaIVA"), Double)
                End If

                If .Item("ImportoIVA") IsNot DBNull.Value Then
                    ToReturn.ImportoIVA = DirectCast(.Item("ImportoIVA"), Double)
                End If

                If .Item("AliquotaRitenuta") IsNot DBNull.Value Then
                    ToReturn.AliquotaRitenuta = DirectCast(.Item("AliquotaRitenuta"), Double)
                End If

                If .Item("Ritenuta") IsNot DBNull.Value Then
                    ToReturn.Ritenuta = DirectCast(.Item("Ritenuta"), Double)
                End If

                If .Item("IsNotaCredito") IsNot DBNull.Value Then
                    ToReturn.IsNotaCredito = DirectCast(.Item("IsNotaCredito"), Boolean)
                End If

                ToReturn.TotaleFattura = DirectCast(.Item("Totale"), Double)

                If .Item("PagamentiRiferimenti") IsNot DBNull.Value Then
                    ToReturn.PagamentiRiferimenti = .Item("PagamentiRiferimenti")
                End If

            End With
        End If

        dv.Dispose()

        Return ToReturn
    End Function

    ''' <summary>
    ''' Each invoice replaces the cached row with the same ID, or removes it when Elimina is set,
    ''' and the supplier file is rewritten after every invoice. Saving five invoices of one supplier
    ''' therefore writes its file five times.
    ''' </summary>
    Public Sub Save(ByVal FattureFornitoriToSave As List(Of FatturaFornitoreClass))
        For Each fatt As FatturaFornitoreClass In FattureFornitoriToSave
            If dtFattureFornitori.ContainsKey(fatt.IDFornitore) = False Then
                OpenDataBase(fatt.IDFornitore)
            End If
            With dtFattureFornitori(fatt.IDFornitore)
                ' IDs of 0 or below skip the removal, so each such save adds another row with that
                ' ID.
                If .Rows.Count > 0 AndAlso fatt.ID > 0 Then
                    ' The scan runs from the last row back and stops at the first match, so only
                    ' one row per ID is removed even if duplicates exist.
                    For i As Integer = .Rows.Count - 1 To 0 Step -1
                        Dim dr As DataRow = .Rows(i)
                        If CInt(dr("ID")) = fatt.ID Then
                            .Rows.Remove(dr)
                            Exit For
                        End If
                    Next
                End If
            End With

            If fatt.Elimina = False Then
                ' Rows.Add() with no arguments appends a row with default values and returns it,
                ' so it can be filled field by field.
                Dim dr As DataRow = dtFattureFornitori(fatt.IDFornitore).Rows.Add()
                dr("ID") = fatt.ID
                dr("Data") = fatt.DataFattura
                dr("Numero") = fatt.NumeroFattura
                dr("Descrizione") = fatt.Descrizione
                dr("ImportoFattura") = fatt.ImportoFattura
                dr("Materiali") = fatt.Materiali
                dr("Imponibile") = fatt.Imponibile
                dr("AliquotaIVA") = fatt.AliquotaIVA
                dr("ImportoIVA") = fatt.ImportoIVA
                dr("AliquotaRitenuta") = fatt.AliquotaRitenuta
                dr("Ritenuta") = fatt.Ritenuta
                dr("Totale") = fatt.TotaleFattura
                dr("IsNotaCredito") = fatt.IsNotaCredito
                dr("PagamentiRiferimenti") = fatt.PagamentiRiferimenti
            End If

            ' The table must already be cached under this ID; the code above ensures this by
            ' calling OpenDataBase.
            SaveTable(fatt.IDFornitore)
        Next
    End Sub

    ''' <summary>
    ''' WriteXml belongs to DataSet, so the cached table is attached to a temporary DataSet. The
    ''' Finally block detaches it because a DataTable can belong to only one DataSet; otherwise the
    ''' next SaveTable could not add it again. WriteSchema stores the column types along with the
    ''' data.
    ''' </summary>
    Public Sub SaveTable(ByVal IDFornitore As Integer)
        Dim ds As New DataSet
        ds.Tables.Add(dtFattureFornitori(IDFornitore))
        Try
            ds.WriteXml(ConfigurazioniSoftware.PercorsoFilesFornitori & IDFornitore.ToString.PadLeft(5, "0"c) & ".xml", XmlWriteMode.WriteSchema)
        Finally
            ds.Tables.Clear()
            ds.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Loads every invoice of the supplier, marks each one for deletion and saves, which empties
    ''' the table one row at a time. It then disposes the cached table and deletes the file. The
    ''' dictionary entry for the supplier is not removed.
    ''' </summary>
    Public Sub DeleteForFornitore(ByVal IDFornitore As Integer)
        Dim lst As List(Of FatturaFornitoreClass) = GetFattureForFornitore(IDFornitore)
        For Each f As FatturaFornitoreClass In lst
            f.Elimina = True
        Next
        Save(lst)
        If dtFattureFornitori.ContainsKey(IDFornitore) Then
            dtFattureFornitori(IDFornitore).Dispose()
        End If
        FunzioniFiles.File.Delete(ConfigurazioniSoftware.PercorsoFilesFornitori & IDFornitore.ToString.PadLeft(5, "0"c) & ".xml")
    End Sub

    ''' <summary>
    ''' Returns the highest cached ID plus one: with IDs 3, 7 and 5 it returns 8. Gaps are never
    ''' reused. A supplier that is not cached gets 1 even if its file has rows, because this method
    ''' opens no file.
    ''' </summary>
    Public Function FindFreeCode(ByVal IDFornitore As Integer) As Integer
        If dtFattureFornitori.ContainsKey(IDFornitore) AndAlso dtFattureFornitori(IDFornitore).Rows.Count > 0 Then
            Dim dv As New DataView(dtFattureFornitori(IDFornitore), String.Empty, "ID DESC", DataViewRowState.CurrentRows)
            Return CInt(dv(0).Row("ID")) + 1
        Else
            Return 1
        End If
    End Function

End Class

''' <summary>
''' Plain data holder for one supplier invoice, moved between the cache rows and callers. Numbers
''' default to 0, strings to empty and lists to new empty lists, so a fresh object is valid input
''' for Save.
''' </summary>
Public Class FatturaFornitoreClass
    Private _IDFornitore As Integer = 0
    Private _ID As Integer = 0
    ''' <summary>
    ''' Nothing here is Date.MinValue, the same value GetFattureForFornitore treats as no date
    ''' limit.
    ''' </summary>
    Private _DataFattura As Date = Nothing
    Private _NumeroFattura As String = String.Empty
    Private _Descrizione As String = String.Empty
    Private _ImportoFattura As Double = 0
    Private _Materiali As List(Of FatturaMaterialeClass) = New List(Of FatturaMaterialeClass)
    Private _Imponibile As Double = 0
    Private _AliquotaIVA As Double = 0
    Private _ImportoIVA As Double = 0
    Private _AliquotaRitenuta As Double = 0
    Private _Ritenuta As Double = 0
    Private _TotaleFattura As Double = 0
    Private _IsNotaCredito As Boolean = False
    ''' <summary>
    ''' Read only by Save to drop the row. It has no column in the table, so it is never stored.
    ''' </summary>
    Private _Elimina As Boolean = False
    ''' <summary>
    ''' Filled by the migration in GetFattureForFornitore with "Anno-Mese" strings, such as
    ''' "2023-5".
    ''' </summary>
    Private _PagamentiRiferimenti As New List(Of String)

    Public Property IDFornitore As Integer
        Get
            Return _IDFornitore
        End Get
        Set(value As Integer)
            If value <> _IDFornitore Then
                _IDFornitore = value
            End If
        End Set
    End Property

    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            If value <> _ID Then
                _ID = value
            End If
        End Set
    End Property

    Public Property DataFattura As Date
        Get
            Return _DataFattura
        End Get
        Set(value As Date)
            _DataFattura = value
        End Set
    End Property

    Public Property NumeroFattura As String
        Get
            Return _NumeroFattura
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so setting Nothing while the
            ' value is "" leaves "" in place.
            If value <> _NumeroFattura Then
                _NumeroFattura = value
            End If
        End Set
    End Property

    Public Property Descrizione As String
        Get
            Return _Descrizione
        End Get
        Set(ByVal value As String)
            ' For the same reason, Nothing does not replace an empty description.
            If value <> _Descrizione Then
                _Descrizione = value
            End If
        End Set
    End Property

    Public Property ImportoFattura As Double
        Get
            Return _ImportoFattura
        End Get
        Set(ByVal value As Double)
            If value <> _ImportoFattura Then
                _ImportoFattura = value
            End If
        End Set
    End Property

    Public Property Materiali As List(Of FatturaMaterialeClass)
        Get
            Return _Materiali
        End Get
        Set(ByVal value As List(Of FatturaMaterialeClass))
            ' Accepts Nothing without a check, and Save would then write Nothing into the row's
            ' Materiali column.
            _Materiali = value
        End Set
    End Property

    Public Property Imponibile As Double
        Get
            Return _Imponibile
        End Get
        Set(ByVal value As Double)
            If value <> _Imponibile Then
                _Imponibile = value
            End If
        End Set
    End Property

    Public Property AliquotaIVA As Double
        Get
            Return _AliquotaIVA
        End Get
        Set(ByVal value As Double)
            If value <> _AliquotaIVA Then
                _AliquotaIVA = value
            End If
        End Set
    End Property

    Public Property ImportoIVA As Double
        Get
            Return _ImportoIVA
        End Get
        Set(ByVal value As Double)
            If value <> _ImportoIVA Then
                _ImportoIVA = value
            End If
        End Set
    End Property

    Public Property AliquotaRitenuta As Double
        Get
            Return _AliquotaRitenuta
        End Get
        Set(value As Double)
            If value <> _AliquotaRitenuta Then
                _AliquotaRitenuta = value
            End If
        End Set
    End Property

    Public Property Ritenuta As Double
        Get
            Return _Ritenuta
        End Get
        Set(ByVal value As Double)
            If value <> _Ritenuta Then
                _Ritenuta = value
            End If
        End Set
    End Property

    Public Property TotaleFattura As Double
        Get
            Return _TotaleFattura
        End Get
        Set(ByVal value As Double)
            If value <> _TotaleFattura Then
                _TotaleFattura = value
            End If
        End Set
    End Property

    Public Property IsNotaCredito As Boolean
        Get
            Return _IsNotaCredito
        End Get
        Set(ByVal value As Boolean)
            If value <> _IsNotaCredito Then
                _IsNotaCredito = value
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

    Public Property PagamentiRiferimenti As List(Of String)
        Get
            Return _PagamentiRiferimenti
        End Get
        Set(ByVal value As List(Of String))
            _PagamentiRiferimenti = value
        End Set
    End Property

End Class
