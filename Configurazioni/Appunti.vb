Imports FunzioniComuni

Public Class Appunti
    ''' <summary>
    ''' Must be assigned before Load or Save. Both methods build every file path from its
    ''' PercorsoFilesDB, and Load also reads through its FastOpenXml.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles

    ''' <summary>
    ''' Returns the notes of one year for months MeseDa through MeseA inclusive. Each month's notes
    ''' come in day order, and the months follow each other in the list. A month whose file does not
    ''' exist is skipped, so a range with no files, or MeseDa greater than MeseA, gives an empty
    ''' list.
    ''' </summary>
    Public Function Load(ByVal MeseDa As Integer,
                         ByVal MeseA As Integer,
                         ByVal Anno As Integer,
                         ByVal VisualizzaSegnalati As Boolean) As List(Of AppuntoClass)
        Dim AppuntiLista As New List(Of AppuntoClass)

        For i As Integer = MeseDa To MeseA
            ' Each month has its own file in a folder named after the year. The path is
            ' PercorsoFilesDB, then the year, then "\GestioneAppunti " and the month string ending
            ' in ".xml", so PercorsoFilesDB itself must end with a separator.
            Dim FileArchivio As String = ConfigurazioniSoftware.PercorsoFilesDB & Anno & "\" & "GestioneAppunti " & FunzioniStringhe.Stringa_Destra("0" & i, 2) & ".xml"

            If FunzioniFiles.File.TestaEsistenza(FileArchivio) Then
                ' The typed schema is built before reading so FastOpenXml fills typed columns. The
                ' key column is named "Id" here while Save writes "ID"; DataTable column lookup
                ' ignores case, so drw("ID") below still finds it.
                Dim Appuntidt As DataTable = New DataTable
                With Appuntidt.Columns
                    .Add("Id", GetType(Integer))
                    .Add("Giorno", GetType(Integer))
                    .Add("Nota", GetType(String))
                    .Add("DaSegnalare", GetType(Boolean))
                End With

                Dim dts As New List(Of DataTable)
                dts.Add(Appuntidt)

                ConfigurazioniSoftware.FastOpenXml(dts, FileArchivio)

                ' An empty filter with the "Giorno" sort returns every current row ordered by day,
                ' which gives the ascending order within each month.
                Dim Datavw As New DataView(Appuntidt, String.Empty, "Giorno", DataViewRowState.CurrentRows)

                For Each drw As DataRowView In Datavw
                    ' When VisualizzaSegnalati is True every row is taken; when False only rows
                    ' whose DaSegnalare is True are returned.
                    If VisualizzaSegnalati OrElse CBool(drw("DaSegnalare")) Then
                        Dim NewAppunto As New AppuntoClass
                        NewAppunto.ID = DirectCast(drw("ID"), Integer)
                        ' The date is rebuilt from the loop's year and month plus the stored day.
                        ' A stored day that does not exist in that month, for example 31 in month
                        ' 4, makes the Date constructor throw.
                        NewAppunto.DataSegnalazione = New Date(Anno, i, DirectCast(drw("Giorno"), Integer), New Globalization.GregorianCalendar())
                        NewAppunto.Nota = drw("Nota").ToString
                        NewAppunto.DaSegnalare = DirectCast(drw("DaSegnalare"), Boolean)

                        AppuntiLista.Add(NewAppunto)
                    End If
                Next
                ' A new view and table are created for each month, so both are disposed before the
                ' next month is read.
                Datavw.Dispose()
                Appuntidt.Dispose()
            End If
        Next

        Return AppuntiLista
    End Function

    ''' <summary>
    ''' Writes the changes in AppuntiLista back to the monthly files. Each note goes to the table
    ''' for the year and month of its DataSegnalazione. A note marked Elimina, or whose
    ''' DataSegnalazioneOld falls in another month, is first removed from its old month's table.
    ''' Each month is loaded at most once per call and cached by key, and every month loaded here is
    ''' rewritten at the end, including months touched only for a removal.
    ''' </summary>
    Public Sub Save(ByVal AppuntiLista As List(Of AppuntoClass))
        ' Keeps each month key loaded during this call in load order; the final loop rewrites
        ' exactly these months.
        Dim ListaAnniMesiCaricati As New Specialized.StringCollection
        ' Both caches use the key year & "_" & month, with the month not padded (month 3 gives a
        ' key ending "_3"). They hold the DataSet that is written and the table inside it that is
        ' edited.
        Dim AppuntiDataSets As New Dictionary(Of String, DataSet)
        Dim AppuntiDataTables As New Dictionary(Of String, DataTable)

        Dim CrrAppuntidt As DataTable
        Dim CrrOldAppuntidt As DataTable

        Dim CrrAppuntiDs As DataSet
        Dim CrrOldAppuntiDs As DataSet

        Dim CrrFileName As String = String.Empty
        Dim CrrOldFileName As String = String.Empty
        Dim CrrChiaveMese As String
        Dim CrrOldChiaveMese As String

        Dim Add As Boolean = True
        ' Recomputed for every note from its target month's table, so values from earlier notes do
        ' not carry over to another month.
        Dim NewID As Integer = 1

        For Each CrrAppunto As AppuntoClass In AppuntiLista
            'recupero il nome del file 
            CrrFileName = ConfigurazioniSoftware.PercorsoFilesDB & CrrAppunto.DataSegnalazione.Year.ToString & "\" & "GestioneAppunti " & FunzioniStringhe.Stringa_Destra("0" & CrrAppunto.DataSegnalazione.Month.ToString, 2) & ".xml"
            ' The old file name and key are built for every note, but they are only used in the
            ' removal branch.
            CrrOldFileName = ConfigurazioniSoftware.PercorsoFilesDB & CrrAppunto.DataSegnalazioneOld.Year.ToString & "\" & "GestioneAppunti " & FunzioniStringhe.Stringa_Destra("0" & CrrAppunto.DataSegnalazioneOld.Month.ToString, 2) & ".xml"

            CrrChiaveMese = CrrAppunto.DataSegnalazione.Year.ToString & "_" & CrrAppunto.DataSegnalazione.Month.ToString
            CrrOldChiaveMese = CrrAppunto.DataSegnalazioneOld.Year.ToString & "_" & CrrAppunto.DataSegnalazioneOld.Month.ToString

            ' New empty objects are made on each pass. They are kept only when their month is
            ' loaded for the first time; otherwise the cached ones replace them.
            CrrAppuntidt = New DataTable
            CrrOldAppuntidt = New DataTable

            CrrAppuntiDs = New DataSet
            CrrOldAppuntiDs = New DataSet

            ' On the first visit to a month, its file is read into the DataSet and its first table
            ' is used. When the file is missing, an empty table with the same four columns is
            ' built instead. Both are then cached under the key.
            If Not AppuntiDataTables.ContainsKey(CrrChiaveMese) Then
                'se la chiave non esiste nella collection allora aggiungo la chiave altrimenti recupero il dataset associato con quella chiave
                ListaAnniMesiCaricati.Add(CrrChiaveMese)

                'recupero il dataset del file corrente
                If FunzioniFiles.File.TestaEsistenza(CrrFileName) Then
                    ' Save writes its files with WriteSchema, so ReadXml on a new DataSet restores
                    ' the column types.
                    With CrrAppuntiDs
                        .ReadXml(CrrFileName)
                        CrrAppuntidt = .Tables(0)
                    End With
                Else
                    'se non esiste creo il nuovo dataset
                    With CrrAppuntidt.Columns
                        .Add("ID", GetType(Integer))
                        .Add("Giorno", GetType(Integer))
                        .Add("Nota", GetType(String))
                        .Add("DaSegnalare", GetType(Boolean))
                    End With

                    ' The new table must belong to the DataSet, because the DataSet is what
                    ' WriteXml saves at the end.
                    CrrAppuntiDs.Tables.Add(CrrAppuntidt)
                End If

                'associo la chiave al nome del file
                AppuntiDataTables.Add(CrrChiaveMese, CrrAppuntidt)
                'associo la chiave al DataSet corrente
                AppuntiDataSets.Add(CrrChiaveMese, CrrAppuntiDs)
            Else
                'recupero il dataset associato alla chiave
                CrrAppuntiDs = AppuntiDataSets.Item(CrrChiaveMese)
                'recupero il datatable associato alla chiave
                CrrAppuntidt = AppuntiDataTables.Item(CrrChiaveMese)
            End If

            'recupero il maggiore id per poter gestire gli id dei nuovi record
            If CrrAppuntidt.Rows.Count > 0 Then
                ' Sorting by ID descending puts the highest ID first; for example, IDs 2, 7 and 5
                ' give NewID 8.
                Dim dvAppunti As New DataView(CrrAppuntidt, String.Empty, "ID Desc", DataViewRowState.CurrentRows)
                NewID = CInt(dvAppunti(0).Row("ID")) + 1
            Else
                NewID = 1
            End If

            'se voglio elimare un appunto oppure se ho modificato la data di segnalazione 
            If CrrAppunto.Elimina OrElse (CrrAppunto.DataSegnalazioneOld <> Date.MinValue AndAlso CrrOldChiaveMese <> CrrChiaveMese) Then

                'recupero il dataTable al quale era originariamente associato 
                If Not AppuntiDataTables.ContainsKey(CrrOldChiaveMese) Then
                    ' The old month is loaded and cached the same way as the target month, so the
                    ' removal is also written out by the final loop.
                    ListaAnniMesiCaricati.Add(CrrOldChiaveMese)

                    'recupero il dataset del file corrente
                    If FunzioniFiles.File.TestaEsistenza(CrrOldFileName) Then
                        With CrrOldAppuntiDs
                            .ReadXml(CrrOldFileName)
                            CrrOldAppuntidt = .Tables(0)
                        End With
                    Else
                        'se non esiste creo il nuovo dataset
                        With CrrOldAppuntidt.Columns
                            .Add("ID", GetType(Integer))
                            .Add("Giorno", GetType(Integer))
                            .Add("Nota", GetType(String))
                            .Add("DaSegnalare", GetType(Boolean))
                        End With
                        CrrOldAppuntiDs.Tables.Add(CrrOldAppuntidt)
                    End If

                    'associo la chiave al nome del file
                    AppuntiDataTables.Add(CrrOldChiaveMese, CrrOldAppuntidt)
                    'associo la chiave al DataSet corrente
                    AppuntiDataSets.Add(CrrOldChiaveMese, CrrOldAppuntiDs)
                Else
                    'recupero il dataset associato alla chiave
                    CrrOldAppuntiDs = AppuntiDataSets.Item(CrrOldChiaveMese)
                    'recupero il datatable associato alla chiave
                    CrrOldAppuntidt = AppuntiDataTables.Item(CrrOldChiaveMese)
                End If

                'cancello la riga vecchia del record che ho modificato
                For RowIndex As Integer = CrrOldAppuntidt.Rows.Count - 1 To 0 Step -1
                    ' Scans backwards and removes only the first row whose ID matches the note. If
                    ' no row matches, the old table is left unchanged.
                    Dim AppuntiRow As DataRow = CrrOldAppuntidt.Rows(RowIndex)
                    If CrrAppunto.ID = CInt(AppuntiRow("ID")) Then
                        CrrOldAppuntidt.Rows.Remove(AppuntiRow)
                        Exit For
                    End If
                Next

                ' A moved note is added to its new month under a fresh ID taken from NewID, so its
                ' ID changes. A note marked Elimina is only removed.
                If Not CrrAppunto.Elimina Then
                    'e se non lo devo eliminare creo un nuovo record 
                    With CrrAppuntidt.Rows.Add()
                        .Item("ID") = NewID
                        .Item("Giorno") = CrrAppunto.DataSegnalazione.Day
                        .Item("Nota") = CrrAppunto.Nota
                        .Item("DaSegnalare") = CrrAppunto.DaSegnalare

                        NewID += 1
                    End With
                End If
            Else
                Dim SelectedRow As DataRow

                ' ID 0 marks a note never saved, and it always gets a new row. Any other ID is
                ' looked up in the target table; when it is not found, a row is appended that
                ' keeps the note's own ID.
                If CrrAppunto.ID = 0 Then
                    SelectedRow = CrrAppuntidt.Rows.Add()
                Else
                    Add = True
                    For Each AppuntoRow As DataRow In CrrAppuntidt.Rows
                        If CrrAppunto.ID = CInt(AppuntoRow("ID")) Then
                            SelectedRow = AppuntoRow
                            Add = False

                            Exit For
                        End If
                    Next

                    If Add Then SelectedRow = CrrAppuntidt.Rows.Add()
                End If

                With SelectedRow
                    If CrrAppunto.ID = 0 Then
                        .Item("ID") = NewID
                        NewID += 1
                    Else
                        ' An existing note keeps its ID, so updating it overwrites its day, text
                        ' and flag on the same row.
                        .Item("ID") = CrrAppunto.ID
                    End If
                    .Item("Giorno") = CrrAppunto.DataSegnalazione.Day
                    .Item("Nota") = CrrAppunto.Nota
                    .Item("DaSegnalare") = CrrAppunto.DaSegnalare
                End With
            End If
        Next

        ' Runs only after every note is processed, so each touched month is written once, with its
        ' schema.
        For Each ChiaveMese As String In ListaAnniMesiCaricati
            'recupero il dataset associato al file 
            CrrAppuntiDs = AppuntiDataSets.Item(ChiaveMese)

            ' The file name is rebuilt from the key by splitting on "_": part 0 is the year and
            ' part 1 is the month. The month is padded the same way as in Load, so the path
            ' matches the one Load reads.
            CrrFileName = ConfigurazioniSoftware.PercorsoFilesDB & ChiaveMese.Split("_"c)(0).ToString & "\" & "GestioneAppunti " & FunzioniStringhe.Stringa_Destra("0" & ChiaveMese.Split("_"c)(1).ToString, 2) & ".xml"
            ' The year folder is created before writing, so a note moved into a year that has no
            ' folder yet can still be saved.
            FunzioniFiles.Directory.Create(ConfigurazioniSoftware.PercorsoFilesDB & ChiaveMese.Split("_"c)(0).ToString)
            CrrAppuntiDs.WriteXml(CrrFileName, XmlWriteMode.WriteSchema)
        Next
    End Sub
End Class
