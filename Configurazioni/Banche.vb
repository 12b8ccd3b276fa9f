Imports FunzioniComuni

Public Class Banche
    ''' <summary>
    ''' Must be set before any other member is used, since the file path and LoadTable read
    ''' PercorsoFilesDB and FastOpenXml from it.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles

    Private ReadOnly NomeXml As String = "Banche.xml"
    ''' <summary>
    ''' The in-memory copy of Banche.xml for this instance; its rows persist between calls until
    ''' SaveTable writes them back.
    ''' </summary>
    Private dtArchivio As New DataTable

    Public ReadOnly Property FileArchivio As String
        Get
            Return ConfigurazioniSoftware.PercorsoFilesDB & NomeXml
        End Get
    End Property

    ''' <summary>
    ''' Adds the three columns only on the first call, then refills the rows from the file when it
    ''' exists. With no file, the table keeps its current rows.
    ''' </summary>
    Private Sub LoadTable()
        With dtArchivio.Columns
            If .Count = 0 Then
                .Add("Codice", GetType(Integer))
                .Add("Descrizione", GetType(String))
                .Add("IBAN", GetType(String))
            End If
        End With

        If FunzioniFiles.File.TestaEsistenza(FileArchivio) Then
            dtArchivio.Rows.Clear()
            Dim dts As New List(Of DataTable)
            dts.Add(dtArchivio)
            ConfigurazioniSoftware.FastOpenXml(dts, FileArchivio)
        End If
    End Sub

    Public Function Load() As List(Of BancaClass)
        ' The file is reloaded only when the table is empty, so an archive with no banks is read
        ' from disk on every call.
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then
            LoadTable()
        End If

        Dim ListaBanche As New List(Of BancaClass)

        For Each ArchivioRow As DataRow In dtArchivio.Rows
            Dim NewBanca As New BancaClass

            NewBanca.Codice = DirectCast(ArchivioRow("Codice"), Integer)
            NewBanca.Descrizione = ArchivioRow("Descrizione").ToString
            NewBanca.IBAN = ArchivioRow("IBAN").ToString

            ListaBanche.Add(NewBanca)
        Next

        Return ListaBanche
    End Function

    Public Function GetBancaRow(ByVal Codice As Integer) As DataRow
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then
            LoadTable()
        End If

        ' Returns the first row with that code, or Nothing when no row has it.
        For Each ArchivioRow As DataRow In dtArchivio.Select("Codice = " & Codice.ToString)
            Return ArchivioRow
        Next

        Return Nothing
    End Function

    Public Sub Save(ByVal Banca As BancaClass)
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then
            LoadTable()
        End If

        Dim BancaRow As DataRow

        ' Code 0 means a new bank: the next free code is written back into the passed object and a
        ' row is appended. Any other code updates the row found by GetBancaRow.
        If Banca.Codice = 0 Then
            Banca.Codice = GetFreeNumber()
            BancaRow = dtArchivio.Rows.Add()
        Else
            BancaRow = GetBancaRow(Banca.Codice)
        End If

        With BancaRow
            .Item("Codice") = Banca.Codice
            .Item("Descrizione") = Banca.Descrizione
            .Item("IBAN") = Banca.IBAN
        End With
        SaveTable()
    End Sub

    Public Sub Delete(ByVal Codice As Integer)
        Dim BancaRow As DataRow = GetBancaRow(Codice)
        ' An unknown code leaves the table as it was, but the file is still rewritten.
        If BancaRow IsNot Nothing Then dtArchivio.Rows.Remove(BancaRow)
        SaveTable()
    End Sub

    ''' <summary>
    ''' Returns one more than the highest code in the loaded rows; for example, codes 1, 4 and 2
    ''' give 5, and an empty table gives 1.
    ''' </summary>
    Public Function GetFreeNumber() As Integer
        If dtArchivio.Rows.Count > 0 Then
            Dim dvArchivio As New DataView(dtArchivio, String.Empty, "Codice DESC", DataViewRowState.CurrentRows)
            Return DirectCast(dvArchivio(0).Row("Codice"), Integer) + 1
        Else
            Return 1
        End If
    End Function

    Public Sub SaveTable()
        Dim ds As New DataSet
        ' A DataTable can belong to only one DataSet at a time, so Finally detaches it after
        ' writing; this lets dtArchivio be saved again later.
        ds.Tables.Add(dtArchivio)
        Try
            ds.WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
        Finally
            ds.Tables.Clear()
            ds.Dispose()
        End Try
    End Sub
End Class
