' Keeps an in-memory log of timestamped operations in a DataTable and writes it to LOG.xml in the
' database folder given by ConfigurazioniSoftware. Open must run before Add, because the new rows
' need the Data and Operazione columns. SaveTable then rewrites the whole file from the table,
' schema included.
Imports FunzioniComuni

Public Class LOG
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    Private FunzioniFiles As New GestioneFiles
    Private ReadOnly NomeXML As String = "LOG.xml"

    Private ReadOnly Property FileArchivio() As String
        Get
            Return ConfigurazioniSoftware.PercorsoFilesDB & NomeXML
        End Get
    End Property

    Private _dtLOG As New DataTable
    Public Property dtLOG() As DataTable
        Get
            Return _dtLOG
        End Get
        Set(ByVal Value As DataTable)
            _dtLOG = Value
        End Set
    End Property

    Public Sub Open()
        ' Columns are added only when the table has none, so a second call to Open does not try to
        ' add duplicate column names.
        With dtLOG.Columns
            If .Count = 0 Then
                .Add("Data", GetType(Date))
                .Add("Operazione", GetType(String))
            End If
        End With
    End Sub

    Public Sub Add(ByVal Operazione As String)
        Dim nRow As DataRow = dtLOG.Rows.Add
        nRow("Data") = Date.Now
        nRow("Operazione") = Operazione
    End Sub

    Public Sub SaveTable()
        Dim ds As New DataSet
        ' A DataTable can belong to only one DataSet. Clearing the tables in Finally detaches
        ' dtLOG so the next save can add it again.
        ds.Tables.Add(dtLOG)
        Try
            ds.WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
        Finally
            ds.Tables.Clear()
            ds.Dispose()
        End Try
    End Sub
End Class
