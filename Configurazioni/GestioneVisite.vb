' Stores customer visits in one XML file per month under a year folder, with a parallel per-month
' file for the employees linked to each visit, and turns them into VisitaClass lists. Load walks a
' range of months. A month whose table has rows returns those rows; a month with no rows is filled
' with visits generated from each customer's standard plans by GetVisiteStandard_ForCliente,
' numbered with negative IDs. Month tables are cached per file path in dtArchiviList, so LoadTable
' hands back the same DataTable that SaveOne and Save then edit and write through SaveTable; Save
' clears the cache afterwards. Employee tables are never cached: each load, delete or save reads
' the file afresh and rewrites it whole.
Imports System.Globalization
Imports FunzioniComuni

Public Class Visite
    ''' <summary>
    ''' Must be assigned before any other member is used, because every file path is built from its
    ''' PercorsoFilesDB and every XML file is read through its FastOpenXml.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Private ReadOnly FunzioniFiles As New GestioneFiles
    ''' <summary>
    ''' Month tables keyed by full file path. Once a month is loaded, later calls get the same
    ''' instance until Save clears the dictionary. A missing file is cached too, as an empty table.
    ''' </summary>
    Private dtArchiviList As New Dictionary(Of String, DataTable)


    ''' <summary>
    ''' Returns the visit table for one month, with columns ID, Cliente, Giorno, OraDa, OraA and
    ''' Promemoria. The month is padded to two digits, so March 2024 maps to PercorsoFilesDB
    ''' followed by 2024\GestioneVisite 03.xml. When the path is already cached, the freshly built
    ''' empty table is discarded.
    ''' </summary>
    Private Function LoadTable(Mese As Integer, Anno As Integer) As DataTable
        Dim PathFile As String = ConfigurazioniSoftware.PercorsoFilesDB & Anno & "\" & "GestioneVisite " & Mese.ToString.PadLeft(2, "0") & ".xml"

        Dim dtArchivio As New DataTable()
        Dim clm = dtArchivio.Columns
        clm.Add("ID", GetType(Integer))
        clm.Add("Cliente", GetType(Integer))
        clm.Add("Giorno", GetType(Integer))
        clm.Add("OraDa", GetType(String))
        clm.Add("OraA", GetType(String))
        clm.Add("Promemoria", GetType(String))

        If dtArchiviList.ContainsKey(PathFile) Then
            dtArchivio = dtArchiviList(PathFile)
        Else
            ' When the file exists, the schema table is passed to FastOpenXml in a list together
            ' with the path. When it does not, the empty table is still cached, and Load treats
            ' such a month as having no saved visits.
            If FunzioniFiles.File.TestaEsistenza(PathFile) Then
                Dim lsttbl As New List(Of DataTable)
                lsttbl.Add(dtArchivio)
                ConfigurazioniSoftware.FastOpenXml(lsttbl, PathFile)
            End If
            dtArchiviList.Add(PathFile, dtArchivio)
        End If

        Return dtArchivio
    End Function

    ''' <summary>
    ''' Returns visits from month MeseDa of AnnoDa through month MeseA of AnnoA inclusive, with
    ''' saved ones in Giorno, OraDa, OraA order within each month. With GetVisiteDipendenti, each
    ''' visit's employee list is also filled: from the employee file for saved visits, or from the
    ''' plan for generated ones.
    ''' </summary>
    Public Function Load(MeseDa As Integer, AnnoDa As Integer, MeseA As Integer, AnnoA As Integer,
                         Optional GetVisiteDipendenti As Boolean = False) As List(Of VisitaClass)
        Dim lst As New List(Of VisitaClass)
        Dim clienti As New Clienti
        clienti.ConfigurazioniSoftware = ConfigurazioniSoftware

        For annoCorrente = AnnoDa To AnnoA
            Dim meseDaApplicare = MeseDa
            Dim meseAApplicare = MeseA

            ' Chooses the month span for each year. A year before AnnoA runs to 12 and starts at 1
            ' unless it is AnnoDa; AnnoA starts at 1 only when the range spans years. November
            ' 2023 to February 2024 gives 11-12 for 2023 and 1-2 for 2024, while a single year
            ' simply runs from MeseDa to MeseA.
            If annoCorrente <> AnnoA Then
                If annoCorrente > AnnoDa Then
                    meseDaApplicare = 1
                End If
                meseAApplicare = 12
            ElseIf AnnoDa <> AnnoA Then
                meseDaApplicare = 1
            End If

            For meseCorrente = meseDaApplicare To meseAApplicare
                Dim dtArchivio = LoadTable(meseCorrente, annoCorrente)
                If dtArchivio.Rows.Count > 0 Then
                    Dim dvVisite As New DataView(dtArchivio, String.Empty, "Giorno, OraDa, OraA", DataViewRowState.CurrentRows)
                    For Each drv As DataRowView In dvVisite
                        ' The scan of a month stops entirely at the first row with a null or zero
                        ' Giorno, so rows after it in the sort order are not returned.
                        If drv("Giorno") Is DBNull.Value Then Exit For
                        If drv("Giorno") = 0 Then Exit For

                        Dim mese = meseCorrente
                        Dim classe As New VisitaClass
                        With classe
                            .ID = drv("ID")
                            ' Only the day is stored in the row; year and month come from the file
                            ' being read. A Giorno beyond the month's length makes the Date
                            ' constructor throw.
                            .Data = New Date(annoCorrente, mese, drv("Giorno"), New GregorianCalendar)
                            .ClienteID = drv("Cliente")
                            .ClienteRagioneSociale = clienti.GetCliente_ByCodice(.ClienteID).RagioneSociale
                            .OraDa = drv("OraDa").ToString
                            .OraA = drv("OraA").ToString
                            ' Promemoria is copied only when it is not null; otherwise the
                            ' String.Empty default stays.
                            If TypeOf drv("Promemoria") IsNot DBNull Then .Promemoria = drv("Promemoria").ToString

                            If GetVisiteDipendenti Then
                                .VisiteDipendenti = LoadVisiteDipendenti(.Data, .ID)
                            End If
                        End With

                        lst.Add(classe)
                    Next
                Else
                    'Visite standard
                    Dim IDVisita As Integer = 1
                    ' A month with no saved rows gets visits generated from every customer's
                    ' standard plans. The range passed below covers only meseCorrente.
                    For Each cliente As ClienteClass In clienti.Load("", False, False, False, 0, False)
                        Dim Codice = cliente.Codice
                        Dim RagSoc = cliente.RagioneSociale

                        ' Each call covers the first through the last day of meseCorrente and uses
                        ' the plans that LoadVisiteStandard returns for this customer's Codice.
                        For Each VisitaStandard As VisitaClass In GetVisiteStandard_ForCliente(New Date(annoCorrente, meseCorrente, 1, New GregorianCalendar),
                                                                                               New Date(annoCorrente, meseCorrente, Date.DaysInMonth(annoCorrente, meseCorrente), New GregorianCalendar),
                                                                                               clienti.LoadVisiteStandard(Codice), GetVisiteDipendenti)
                            ' Generated visits get IDs -1, -2 and so on in the order produced,
                            ' restarting each month. Because these IDs are not positive, SaveOne
                            ' and Save assign a fresh ID when such a visit is stored.
                            VisitaStandard.ID = -IDVisita
                            VisitaStandard.ClienteID = Codice
                            VisitaStandard.ClienteRagioneSociale = RagSoc
                            lst.Add(VisitaStandard)
                            IDVisita += 1
                        Next
                    Next
                End If
            Next
        Next
        Return lst
    End Function
    ''' <summary>
    ''' Looks up one saved visit by ID in the month of DataVisita. If no row matches, the result is
    ''' a fresh VisitaClass with ID 0 and default Data. ClienteRagioneSociale and the employee list
    ''' are never filled here.
    ''' </summary>
    Public Function GetVisita_ByID(DataVisita As Date, IDVisita As Integer) As VisitaClass
        Dim dtArchivio = LoadTable(DataVisita.Month, DataVisita.Year)

        Dim classe As New VisitaClass
        Dim dv As New DataView(dtArchivio, "ID = " & IDVisita, String.Empty, DataViewRowState.CurrentRows)
        If dv.Count > 0 Then
            Dim drv = dv(0)
            classe.ID = drv("ID")
            classe.ClienteID = drv("Cliente")
            classe.Data = DataVisita
            classe.OraDa = drv("OraDa").ToString
            classe.OraA = drv("OraA").ToString
            If TypeOf drv("Promemoria") IsNot DBNull Then classe.Promemoria = drv("Promemoria").ToString
        End If
        dv.Dispose()
        Return classe
    End Function
    ''' <summary>
    ''' Expands a customer's standard plans into dated visits between DataDa and DataA inclusive.
    ''' Giorno is compared with DayOfWeek + 1, so 1 is Sunday and 7 is Saturday. Periodicita 0
    ''' repeats weekly, 1 every 14 days, and 2 to 5 pick a single date in DataDa's month. Each
    ''' candidate must also fall inside the plan's own date window and, when PeriodicitaMesi lists
    ''' months, in one of those months.
    ''' </summary>
    Private Function GetVisiteStandard_ForCliente(DataDa As Date, DataA As Date, GiorniVisita As List(Of VisitaStandardClass), Optional GetVisiteDipendenti As Boolean = False) As List(Of VisitaClass)
        Dim lstVisite As New List(Of VisitaClass)

        For Each cliente As VisitaStandardClass In GiorniVisita
            Dim mesiPerCalcolo As New List(Of Integer)

            ' PeriodicitaMesi is a comma list of month numbers such as 1,4,7,10; blank entries are
            ' skipped and a non-numeric entry makes Integer.Parse throw. An empty list means every
            ' month qualifies.
            If cliente.PeriodicitaMesi.Length > 0 Then
                For Each mese In cliente.PeriodicitaMesi.Split(",")
                    If mese.TrimEnd.Length = 0 Then Continue For
                    mesiPerCalcolo.Add(Integer.Parse(mese))
                Next
            End If

            Dim dtStart = cliente.DataDa
            ' An unset plan start defaults to January 1 of DataDa's year and an unset end to
            ' DataA, so an open-ended plan does not narrow the range.
            If dtStart = Nothing Then dtStart = New Date(DataDa.Year, 1, 1)
            Dim dtEnd = cliente.DataA
            If dtEnd = Nothing Then dtEnd = DataA

            ' Plans whose window does not overlap the requested range produce nothing.
            If dtEnd >= DataDa AndAlso dtStart <= DataA Then
                Dim dtData = DataDa
                ' Moves dtData to the first date in range whose weekday matches Giorno. If none
                ' matches, for example when Giorno is outside 1 to 7, dtData ends past DataA and
                ' the weekly and fortnightly loops add nothing.
                While dtData <= DataA
                    If cliente.Giorno = dtData.DayOfWeek + 1 Then Exit While
                    dtData = DateAdd(DateInterval.Day, 1, dtData)
                End While

                Select Case cliente.Periodicita
                    Case 0  'Sett.
                        Do While dtData <= DataA
                            If dtData >= dtStart AndAlso dtData <= dtEnd Then
                                If mesiPerCalcolo.Count = 0 OrElse mesiPerCalcolo.Contains(dtData.Month) Then

                                    Dim classe As New VisitaClass With {
                                        .Data = dtData,
                                        .OraDa = cliente.OraDa,
                                        .OraA = cliente.OraA,
                                        .VisitaStandardID = cliente.ID}

                                    ' The plan's employees come from DipendentiStandard, a comma
                                    ' list of employee IDs. Each entry becomes a
                                    ' VisitaDipendenteClass with HasRichiamo false and an empty
                                    ' MotivoRichiamo; blanks are skipped and non-numeric entries
                                    ' throw.
                                    If GetVisiteDipendenti Then
                                        For Each Disp In cliente.DipendentiStandard.Split(",")
                                            If Disp.TrimEnd.Length = 0 Then Continue For
                                            Dim dip As New VisitaDipendenteClass With {.IDDipendente = Integer.Parse(Disp)}
                                            classe.VisiteDipendenti.Add(dip)
                                        Next
                                    End If

                                    lstVisite.Add(classe)
                                End If
                            End If
                            ' Weekly dates fall every 7 days from the first matching weekday, and
                            ' each one is checked against the plan window and the month list.
                            dtData = DateAdd(DateInterval.Day, 7, dtData)
                        Loop
                    Case 1  'Quind. 
                        Do While dtData < DataA
                            If cliente.Giorno = dtData.DayOfWeek + 1 Then Exit Do
                            dtData = DateAdd(DateInterval.Day, 1, dtData)
                        Loop

                        Do While dtData <= DataA
                            If dtData >= dtStart AndAlso dtData <= dtEnd Then
                                If mesiPerCalcolo.Count = 0 OrElse mesiPerCalcolo.Contains(dtData.Month) Then

                                    Dim classe As New VisitaClass With {
                                        .Data = dtData,
                                        .OraDa = cliente.OraDa,
                                        .OraA = cliente.OraA,
                                        .VisitaStandardID = cliente.ID}

                                    If GetVisiteDipendenti Then
                                        For Each Disp In cliente.DipendentiStandard.Split(",")
                                            If Disp.TrimEnd.Length = 0 Then Continue For
                                            Dim dip As New VisitaDipendenteClass With {.IDDipendente = Integer.Parse(Disp)}
                                            classe.VisiteDipendenti.Add(dip)
                                        Next
                                    End If

                                    lstVisite.Add(classe)
                                End If
                            End If
                            ' Fortnightly dates step 14 days from the first matching weekday of
                            ' the given range. When Load calls this one month at a time, the cycle
                            ' therefore restarts in each month instead of continuing from the
                            ' previous one.
                            dtData = DateAdd(DateInterval.Day, 14, dtData)
                        Loop

                    Case 2, 3, 4, 5 'Mensile
                        ' Monthly plans restart from the first of DataDa's month and count weeks
                        ' by Mondays: Conteggio starts at 1 and rises on each Monday after day 2.
                        ' The scan stops at the first day matching Giorno whose Conteggio is at
                        ' most 2 for Periodicita 2, or exactly 2, 3 or 4 for Periodicita 3, 4 and
                        ' 5.
                        dtData = New Date(DataDa.Year, DataDa.Month, 1)
                        Dim Conteggio As Integer = 1
                        While dtData <= DataA
                            If dtData.Day > 2 Then
                                If dtData.DayOfWeek + 1 = 2 Then
                                    Conteggio = Conteggio + 1
                                End If
                            End If
                            ' In a month beginning on a Monday, day 1 is not counted and Mondays
                            ' 8, 15 and 22 raise Conteggio to 2, 3 and 4. With Giorno 4
                            ' (Wednesday), Periodicita 2 stops on day 3, 3 on day 10, 4 on day 17
                            ' and 5 on day 24.
                            If cliente.Giorno = dtData.DayOfWeek + 1 Then
                                Select Case cliente.Periodicita
                                    Case 2
                                        If Conteggio <= 2 Then
                                            Exit While
                                        End If

                                    Case 3
                                        If Conteggio = 2 Then
                                            Exit While
                                        End If
                                    Case 4
                                        If Conteggio = 3 Then
                                            Exit While
                                        End If
                                    Case Else
                                        If Conteggio = 4 Then
                                            Exit While
                                        End If
                                End Select
                            End If
                            dtData = DateAdd(DateInterval.Day, 1, dtData)
                        End While

                        ' If the scan ran past DataA without a match, dtData lies beyond the range
                        ' and this test drops the visit, so a monthly plan yields at most one
                        ' visit per call.
                        If dtData >= DataDa AndAlso dtData <= DataA AndAlso dtData >= dtStart AndAlso dtData <= dtEnd Then
                            If mesiPerCalcolo.Count = 0 OrElse mesiPerCalcolo.Contains(dtData.Month) Then

                                Dim classe As New VisitaClass With {
                                    .Data = dtData,
                                .OraDa = cliente.OraDa,
                                .OraA = cliente.OraA,
                                .VisitaStandardID = cliente.ID}

                                If GetVisiteDipendenti Then
                                    For Each Disp In cliente.DipendentiStandard.Split(",")
                                        If Disp.TrimEnd.Length = 0 Then Continue For
                                        Dim dip As New VisitaDipendenteClass With {.IDDipendente = Integer.Parse(Disp)}
                                        classe.VisiteDipendenti.Add(dip)
                                    Next
                                End If

                                lstVisite.Add(classe)
                            End If
                        End If

                End Select
            End If
        Next

        Return lstVisite
    End Function


    ''' <summary>
    ''' Stores one visit in its month's table and immediately rewrites that month's file. The row is
    ''' edited inside the cached table returned by LoadTable, and a newly assigned ID is written
    ''' back to Visita.ID, so the caller sees the stored ID.
    ''' </summary>
    Public Sub SaveOne(Visita As VisitaClass)
        Dim dtArchivio = LoadTable(Visita.Data.Month, Visita.Data.Year)

        Dim drVisita As DataRow
        ' A zero or negative ID gets a new ID here; an unknown positive ID is stored as a new row
        ' with that same ID. Employees are not saved by this method.
        If Visita.ID <= 0 Then
            Visita.ID = GetFreeID(dtArchivio)
            drVisita = dtArchivio.Rows.Add
        Else
            Dim dv As New DataView(dtArchivio, "ID = " & Visita.ID.ToString, String.Empty, DataViewRowState.CurrentRows)
            If dv.Count > 0 Then
                drVisita = dv(0).Row
            Else
                drVisita = dtArchivio.Rows.Add
            End If
            dv.Dispose()
        End If

        With drVisita
            .Item("ID") = Visita.ID
            .Item("Cliente") = Visita.ClienteID
            With drVisita
                .Item("Giorno") = Visita.Data.Day
                .Item("OraDa") = Visita.OraDa
                .Item("OraA") = Visita.OraA
                .Item("Promemoria") = Visita.Promemoria
            End With
        End With

        SaveTable(dtArchivio, Visita.Data.Month, Visita.Data.Year)
    End Sub
    ''' <summary>
    ''' Returns one more than the highest ID among current rows, or 1 for an empty table; with IDs 3
    ''' and 7 present it returns 8. IDs freed by deletions below the maximum are not reused.
    ''' </summary>
    Private Function GetFreeID(dtArchivio As DataTable) As Integer
        Dim IDVisita As Integer
        If dtArchivio.Rows.Count > 0 Then
            Dim dv As New DataView(dtArchivio, String.Empty, "ID DESC", DataViewRowState.CurrentRows)
            IDVisita = dv(0).Row("ID") + 1
        Else
            IDVisita = 1
        End If
        Return IDVisita
    End Function
    ''' <summary>
    ''' Applies a batch of inserts, updates and deletions that may span several months. Each month's
    ''' table is loaded once and kept in dict, and its key, such as 2024_3, is recorded in
    ''' lstStringheDate so that month is written exactly once at the end.
    ''' </summary>
    Public Sub Save(VisiteLista As List(Of VisitaClass))
        Dim lstStringheDate As New Specialized.StringCollection
        Dim dict As New Dictionary(Of String, DataTable)
        For Each classe As VisitaClass In VisiteLista
            Dim chiave = classe.Data.Year.ToString & "_" & classe.Data.Month.ToString
            Dim dtArchivio As DataTable
            If Not dict.ContainsKey(chiave) Then
                lstStringheDate.Add(chiave)
                dtArchivio = LoadTable(classe.Data.Month, classe.Data.Year)
                dict.Add(chiave, dtArchivio)
            Else
                dtArchivio = dict(chiave)
            End If

            ' A row flagged Elimina is removed by ID when present; an unknown ID is ignored.
            If classe.Elimina Then
                Dim dv As New DataView(dtArchivio, "ID = " & classe.ID, String.Empty, DataViewRowState.CurrentRows)
                If dv.Count > 0 Then dtArchivio.Rows.Remove(dv(0).Row)
            Else
                Dim drVisita As DataRow
                Dim IDVisita As Integer
                ' A positive ID updates the matching row or adds a new row with that ID; any other
                ' ID gets GetFreeID. The ID is written to the row before the next visit is
                ' handled, so with an existing maximum of 5, two new visits in one month get 6 and
                ' 7. classe.ID itself is left unchanged.
                If classe.ID <= 0 Then
                    IDVisita = GetFreeID(dtArchivio)
                    drVisita = dtArchivio.Rows.Add
                Else
                    IDVisita = classe.ID
                    Dim dv As New DataView(dtArchivio, "ID = " & IDVisita, String.Empty, DataViewRowState.CurrentRows)
                    If dv.Count > 0 Then
                        drVisita = dv(0).Row
                    Else
                        drVisita = dtArchivio.Rows.Add
                    End If
                End If

                With drVisita
                    .Item("ID") = IDVisita
                    .Item("Cliente") = classe.ClienteID
                    With drVisita
                        .Item("Giorno") = classe.Data.Day
                        .Item("OraDa") = classe.OraDa
                        .Item("OraA") = classe.OraA
                        .Item("Promemoria") = classe.Promemoria
                    End With

                    ' Employee records are written immediately, visit by visit, before the month
                    ' tables at the end of Save. A non-empty list replaces the visit's entries, an
                    ' empty list deletes them for an already stored visit, and a new visit with no
                    ' employees writes nothing.
                    If classe.VisiteDipendenti.Count > 0 Then
                        SaveVisiteDipendenti(classe.Data, IDVisita, classe.VisiteDipendenti)
                    Else
                        If classe.ID > 0 Then
                            DeleteVisiteDipendenti(classe.Data, IDVisita)
                        End If
                    End If

                End With
            End If
        Next

        For Each str As String In lstStringheDate
            ' The key splits back into the year at index 0 and the month at index 1.
            SaveTable(dict(str), Integer.Parse(str.Split("_")(1)), Integer.Parse(str.Split("_")(0)))
        Next
        ' Emptying the cache makes the next LoadTable read each month from disk again.
        dtArchiviList.Clear()
    End Sub
    ''' <summary>
    ''' Creates the year folder, then writes the whole month table with its schema. WriteXml is
    ''' called on a temporary DataSet. Clearing its tables in Finally detaches dtArchivio, which may
    ''' still be the cached instance, so the next save can add it to a new DataSet.
    ''' </summary>
    Public Sub SaveTable(dtArchivio As DataTable, Mese As Integer, Anno As Integer)
        FunzioniFiles.Directory.Create(ConfigurazioniSoftware.PercorsoFilesDB & Anno.ToString)

        Dim PathFile As String = ConfigurazioniSoftware.PercorsoFilesDB & Anno & "\" & "GestioneVisite " & Mese.ToString.PadLeft(2, "0") & ".xml"
        Dim dsArchivio As New DataSet
        dsArchivio.Tables.Add(dtArchivio)
        Try
            dsArchivio.WriteXml(PathFile, XmlWriteMode.WriteSchema)
        Finally
            dsArchivio.Tables.Clear()
            dsArchivio.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh employee table for the visit's month, filled from that month's
    ''' GestioneVisite_Dipendenti file when it exists. The file holds rows for all visits of the
    ''' month, keyed by IDVisita, and nothing is cached, so each caller gets its own copy read from
    ''' disk.
    ''' </summary>
    Private Function LoadVisiteDipendentiTable(DataVisita As Date) As DataTable
        Dim dtDipendenti As New DataTable
        With dtDipendenti.Columns
            .Add("IDVisita", GetType(Integer))
            .Add("IDDipendente", GetType(Integer))
            .Add("HasRichiamo", GetType(Boolean))
            .Add("MotivoRichiamo", GetType(String))
        End With

        Dim PathFile As String = ConfigurazioniSoftware.PercorsoFilesDB & DataVisita.Year & "\" & "GestioneVisite_Dipendenti " & DataVisita.Month.ToString.PadLeft(2, "0") & ".xml"
        If FunzioniFiles.File.TestaEsistenza(PathFile) Then
            Dim lst As New List(Of DataTable)
            lst.Add(dtDipendenti)
            ConfigurazioniSoftware.FastOpenXml(lst, PathFile)
        End If

        Return dtDipendenti
    End Function
    ''' <summary>
    ''' Returns the employees linked to IDVisita in that month's employee file, reading the file on
    ''' every call. A null HasRichiamo or MotivoRichiamo keeps the class default.
    ''' </summary>
    Public Function LoadVisiteDipendenti(DataVisita As Date, IDVisita As Integer) As List(Of VisitaDipendenteClass)
        Dim lst As New List(Of VisitaDipendenteClass)

        Dim dtDipendenti As DataTable = LoadVisiteDipendentiTable(DataVisita)
        Dim dv As New DataView
        dv = New DataView(dtDipendenti, "IDVisita = " & IDVisita, String.Empty, DataViewRowState.CurrentRows)
        For Each drv As DataRowView In dv

            Dim Visita As New VisitaDipendenteClass With {
                .IDDipendente = drv("IDDipendente")}

            If TypeOf drv("HasRichiamo") IsNot DBNull Then Visita.HasRichiamo = drv("HasRichiamo")
            If TypeOf drv("MotivoRichiamo") IsNot DBNull Then Visita.MotivoRichiamo = drv("MotivoRichiamo").ToString

            lst.Add(Visita)
        Next

        If dv IsNot Nothing Then dv.Dispose()
        If dtDipendenti IsNot Nothing Then dtDipendenti.Dispose()

        Return lst
    End Function
    ''' <summary>
    ''' Removes every employee row of the visit and rewrites the month's employee file, even when no
    ''' row matched. Indices run from last to first so that removing a row does not shift rows that
    ''' are still to be checked.
    ''' </summary>
    Public Sub DeleteVisiteDipendenti(DataVisita As Date, IDVisita As Integer)
        Dim dtDipendenti As DataTable = LoadVisiteDipendentiTable(DataVisita)
        For i = dtDipendenti.Rows.Count - 1 To 0 Step -1
            If dtDipendenti.Rows(i)("IDVisita") = IDVisita Then
                dtDipendenti.Rows.Remove(dtDipendenti.Rows(i))
            End If
        Next
        SaveTableVisiteDipendenti(dtDipendenti, DataVisita)
    End Sub
    ''' <summary>
    ''' Replaces rather than merges: the old rows are deleted and saved first, then the file is read
    ''' again and the new rows are appended. The table used here therefore no longer contains the
    ''' visit's old entries.
    ''' </summary>
    Public Sub SaveVisiteDipendenti(DataVisita As Date, IDVisita As Integer, VisiteDipendentiToSave As List(Of VisitaDipendenteClass))
        DeleteVisiteDipendenti(DataVisita, IDVisita)

        Dim dtDipendenti As DataTable = LoadVisiteDipendentiTable(DataVisita)
        For Each Visita As VisitaDipendenteClass In VisiteDipendentiToSave
            With dtDipendenti.Rows.Add
                .Item("IDVisita") = IDVisita
                .Item("IDDipendente") = Visita.IDDipendente
                .Item("HasRichiamo") = Visita.HasRichiamo
                .Item("MotivoRichiamo") = Visita.MotivoRichiamo
            End With
        Next

        SaveTableVisiteDipendenti(dtDipendenti, DataVisita)
    End Sub
    ''' <summary>
    ''' Performs the same write as SaveTable for the employee file and detaches the table from the
    ''' DataSet after writing.
    ''' </summary>
    Public Sub SaveTableVisiteDipendenti(dtArchivio As DataTable, DataVisita As Date)
        FunzioniFiles.Directory.Create(ConfigurazioniSoftware.PercorsoFilesDB & DataVisita.Year.ToString)

        Dim PathFile As String = ConfigurazioniSoftware.PercorsoFilesDB & DataVisita.Year & "\" & "GestioneVisite_Dipendenti " & DataVisita.Month.ToString.PadLeft(2, "0") & ".xml"

        Dim dsArchivio As New DataSet
        dsArchivio.Tables.Add(dtArchivio)
        dsArchivio.WriteXml(PathFile, XmlWriteMode.WriteSchema)
        dsArchivio.Tables.Clear()
        dsArchivio.Dispose()
    End Sub


End Class

''' <summary>
''' One visit: either a saved row with a positive ID and VisitaStandardID 0, or a visit generated
''' from a plan with a negative ID and VisitaStandardID set. OraDa and OraA are text times that
''' default to the whole day, 00:00 to 23:30.
''' </summary>
Public Class VisitaClass
    Public Property ID As Integer = 0
    Public Property Data As Date
    Public Property ClienteID As Integer = 0
    Public Property ClienteRagioneSociale As String = String.Empty
    Public Property OraDa As String = "00:00"
    Public Property OraA As String = "23:30"
    Public Property Promemoria As String = String.Empty
    Private _Elimina As Boolean = False
    ''' <summary>
    ''' Marks the visit for removal; among the shown methods, only Save acts on it.
    ''' </summary>
    Public Property Elimina As Boolean
        Get
            Return _Elimina
        End Get
        Set(value As Boolean)
            If value = _Elimina Then Exit Property
            _Elimina = value
        End Set
    End Property


    ''' <summary>
    ''' Visit length in hours, parsed from OraDa and OraA written as H:MM or H.MM, with minutes
    ''' converted to a fraction. For example, 08:30 to 12:15 gives 12.25 - 8.5 = 3.75, and 8.30
    ''' means 8 hours 30 minutes, not 8.3 hours. The defaults give 23.5. An empty time or one
    ''' without either separator counts as 0, and a non-numeric part makes CInt throw.
    ''' </summary>
    Public ReadOnly Property OreVisita As Double
        Get
            Dim OraFine As Double
            If OraA.Length > 0 Then
                If OraA.Contains(":") Then
                    OraFine = CInt(OraA.Split(":".ToCharArray)(0)) + CInt(OraA.Split(":".ToCharArray)(1)) / 60
                ElseIf OraA.Contains(".") Then
                    OraFine = CInt(OraA.Split(".".ToCharArray)(0)) + CInt(OraA.Split(".".ToCharArray)(1)) / 60
                End If
            End If
            Dim OraInizio As Double
            If OraDa.Length > 0 Then
                If OraDa.Contains(":") Then
                    OraInizio = CInt(OraDa.Split(":".ToCharArray)(0)) + CInt(OraDa.Split(":".ToCharArray)(1)) / 60
                ElseIf OraDa.Contains(".") Then
                    OraInizio = CInt(OraDa.Split(".".ToCharArray)(0)) + CInt(OraDa.Split(".".ToCharArray)(1)) / 60
                End If
            End If

            OreVisita = OraFine - OraInizio
        End Get
    End Property
    Public Property VisitaStandardID As Integer = 0
    Public Property VisiteDipendenti As List(Of VisitaDipendenteClass) = New List(Of VisitaDipendenteClass)
End Class
''' <summary>
''' One employee's part in a visit, stored in the per-month employee file against the visit's ID,
''' with the HasRichiamo flag and MotivoRichiamo text kept alongside.
''' </summary>
Public Class VisitaDipendenteClass
    Public Property IDDipendente As Integer = 0
    Public Property HasRichiamo As Boolean = False
    Public Property MotivoRichiamo As String = String.Empty
End Class
