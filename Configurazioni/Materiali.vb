' Manages the materials archive in MaterialiArchivio.xml, held in the dtArchivio DataTable. The
' lookup methods and GetFreeNumber call LoadTable once, guarded by _HasLoaded, before reading the
' table. Delete and SaveTable work on the table as it stands. Lookups use filtered DataViews and
' copy the matching rows into MaterialeClass objects. Delete removes a row and rewrites the file
' at once through SaveTable.
Imports FunzioniComuni

Public Class Materiali
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    Private ReadOnly FunzioniFiles As New GestioneFiles
    Private ReadOnly NomeXml As String = "MaterialiArchivio.xml"

    Public ReadOnly Property FileArchivio() As String
        Get
            Return ConfigurazioniSoftware.PercorsoFilesDB & NomeXml
        End Get
    End Property

    Private _dtArchivio As New DataTable
    Public Property dtArchivio() As DataTable
        Get
            Return _dtArchivio
        End Get
        Set(ByVal Value As DataTable)
            _dtArchivio = Value
        End Set
    End Property

    ''' <summary>
    ''' LoadTable sets this flag even when the file is missing, so an absent archive is not searched
    ''' for again on each lookup.
    ''' </summary>
    Private _HasLoaded As Boolean = False

    Public Sub LoadTable()
        With dtArchivio.Columns
            ' Columns are created only on the first call, so LoadTable can run again without
            ' adding duplicate columns.
            If .Count = 0 Then
                .Add("Codice", GetType(Integer))
                .Add("Descrizione", GetType(String))
                .Add("ImportoUnitario", GetType(Double))
                .Add("CodiceIva", GetType(Integer))
                .Add("IDClienti", GetType(String))
            End If
        End With

        If FunzioniFiles.File.TestaEsistenza(FileArchivio) Then
            Dim ListaTabelle As New List(Of DataTable)
            ListaTabelle.Add(dtArchivio)
            ConfigurazioniSoftware.FastOpenXml(ListaTabelle, FileArchivio)

            For Each oMateriale As DataRow In dtArchivio.Rows
                ' Rows saved without a VAT code get 1, so the later DirectCast of CodiceIva to
                ' Integer does not meet DBNull.
                If oMateriale("CodiceIva") Is DBNull.Value Then
                    oMateriale("CodiceIva") = 1
                End If
            Next
        End If
        _HasLoaded = True

    End Sub

    Public Function Load(ByVal IDCliente As Integer) As List(Of MaterialeClass)
        If Not _HasLoaded Then LoadTable()

        Dim Lista As New List(Of MaterialeClass)
        Dim StrSQL As String

        If dtArchivio.Rows.Count > 0 Then
            StrSQL = String.Empty
            ' An IDCliente of -1 keeps only materials with no client list. A value of 0 or another
            ' negative value applies no filter. A positive ID is checked row by row below, and the
            ' results are sorted by Descrizione.
            If IDCliente = -1 Then
                StrSQL &= "IDClienti IS Null OR IDClienti = '' "
            End If
            Dim dv As New DataView(dtArchivio, StrSQL, "Descrizione", DataViewRowState.CurrentRows)

            For Each dr As DataRowView In dv
                Dim blnAggiungi As Boolean = False
                If IDCliente <= 0 OrElse dr("IDClienti") Is DBNull.Value OrElse dr("IDClienti").ToString.Length = 0 Then
                    blnAggiungi = True
                Else
                    ' Contains is a quick test that needs a comma after the ID, and the split then
                    ' compares whole values. With IDClienti "4,12," and IDCliente 2, "2," is found
                    ' inside "12," but no element equals 2, so the row is skipped. With "4,12" and
                    ' IDCliente 12, "12," is absent, so that row is skipped as well.
                    If dr("IDClienti").ToString.Contains(IDCliente.ToString & ",") Then
                        Dim IDClienti() As String = dr("IDClienti").ToString.Split(CChar(","))
                        For Each element As String In IDClienti
                            ' Empty elements come from a trailing comma. A non-numeric element
                            ' makes CInt throw.
                            If element.Trim.Length > 0 Then
                                If CInt(element) = IDCliente Then
                                    blnAggiungi = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

                If blnAggiungi Then
                    Dim X As New MaterialeClass
                    With X
                        .Codice = CInt(dr("Codice"))
                        .Descrizione = dr("Descrizione").ToString
                        .ImportoUnitario = CDbl(dr("ImportoUnitario"))
                        If Not dr("CodiceIva") Is DBNull.Value Then .CodiceIva = DirectCast(dr("CodiceIva"), Integer)
                        If Not dr("IDClienti") Is DBNull.Value Then .IDClienti = dr("IDClienti").ToString
                    End With
                    Lista.Add(X)
                End If
            Next
            dv.Dispose()
        End If
        Return Lista
    End Function

    Public Function GetMaterialeRow(ByVal Descrizione As String) As DataRow
        If Not _HasLoaded Then LoadTable()

        Dim nRow As DataRow
        If dtArchivio.Rows.Count = 0 Then
            nRow = Nothing
        Else
            ' Trailing spaces are trimmed and each apostrophe is doubled to build the filter
            ' literal, so "Dell'olio " becomes 'Dell''olio'. The returned row is the live row of
            ' dtArchivio.
            Dim dv As New DataView(dtArchivio, "Descrizione = '" & Descrizione.TrimEnd.Replace("'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)
            If dv.Count > 0 Then
                nRow = dv.Item(0).Row
            Else
                dv.Dispose()
                nRow = Nothing
            End If
        End If
        Return nRow
    End Function

    Public Function GetMateriale(ByVal Descrizione As String) As MaterialeClass
        Dim X As New MaterialeClass
        Dim oRow As DataRow = GetMaterialeRow(Descrizione)
        ' When nothing matches, the caller gets a new MaterialeClass with its defaults, Codice 0
        ' and CodiceIva 1.
        If Not oRow Is Nothing Then
            X.Codice = CInt(oRow("Codice"))
            X.Descrizione = oRow("Descrizione").ToString
            X.ImportoUnitario = CDbl(oRow("ImportoUnitario"))
            X.CodiceIva = DirectCast(oRow("CodiceIva"), Integer)
        End If
        Return X
    End Function

    Public Function GetMateriale_ByID(ByVal ID As Integer) As MaterialeClass
        If Not _HasLoaded Then LoadTable()
        Dim X As New MaterialeClass

        If dtArchivio.Rows.Count > 0 Then
            ' Codice is compared as a number. When there is no match, X keeps its defaults.
            Dim dv As New DataView(dtArchivio, "Codice = " & ID, String.Empty, DataViewRowState.CurrentRows)

            If dv.Count > 0 Then
                With X
                    .Codice = CInt(dv(0)("Codice"))
                    If Not dv(0)("Descrizione") Is DBNull.Value Then .Descrizione = dv(0)("Descrizione").ToString
                    .ImportoUnitario = CDbl(dv(0)("ImportoUnitario"))
                    .CodiceIva = DirectCast(dv(0)("CodiceIva"), Integer)
                End With
            End If
            dv.Dispose()
        End If
        Return X
    End Function

    Public Sub SaveTable()
        Dim ds As New DataSet
        ds.Tables.Add(dtArchivio)
        Try
            ' WriteSchema stores the column types together with the data, so LoadTable gets the
            ' same types back. Clearing the tables afterwards lets dtArchivio join a new DataSet
            ' on the next save.
            ds.WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
        Finally
            ds.Tables.Clear()
        End Try
        ds.Dispose()
    End Sub

    Public Sub Delete(ByVal Codice As Integer)
        Dim SaveIt As Boolean = False
        Dim dv As New DataView(dtArchivio, "Codice = " & Codice.ToString, String.Empty, DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            ' Only the first row with this code is removed. Rows.Remove drops the row outright
            ' instead of marking it deleted, so the rewritten file no longer contains it.
            dtArchivio.Rows.Remove(dv.Item(0).Row)
            SaveIt = True
        End If
        dv.Dispose()
        If SaveIt Then SaveTable()
    End Sub

    Public Function GetFreeNumber() As Integer
        If Not _HasLoaded Then LoadTable()
        Dim NewCodice As Integer
        If dtArchivio.Rows.Count > 0 Then
            ' Sorting by Codice in descending order puts the highest code first. With codes 3, 7
            ' and 5 the result is 8, and an empty archive gives 1.
            Dim dv As New DataView(dtArchivio, String.Empty, "Codice DESC", DataViewRowState.CurrentRows)
            NewCodice = CInt(dv.Item(0).Row("Codice")) + 1
        Else
            NewCodice = 1
        End If
        Return NewCodice
    End Function
End Class
