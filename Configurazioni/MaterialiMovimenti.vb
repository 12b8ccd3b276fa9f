' Keeps each material's stock movements in memory as one DataTable per material. Each table is
' loaded from, and written back to, its own XML file in the configured warehouse folder, named
' after the zero-padded material ID. OpenDataBase fills the dictionary cache, either from the file
' or with an empty table that has the same six columns; the query methods read that cache, and
' some force a reload first. Save edits a row by removing the old row with the same ID and adding
' it back, then SaveTable rewrites the whole file. MaterialeMovimentoClass carries one row between
' callers and this cache, plus a delete flag.
Imports FunzioniComuni

Public Class MaterialiMovimenti
    ''' <summary>
    ''' Must be set before any other member is used, because every path is built by appending the
    ''' file name straight onto PercorsoFilesMagazzino, which therefore needs a trailing separator.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles
    ''' <summary>
    ''' Cache from material ID to that material's movements table; OpenDataBase replaces entries,
    ''' and the other methods read or edit the cached table in place.
    ''' </summary>
    Private dtMaterialiMovimenti As New Dictionary(Of Integer, DataTable)

    ''' <summary>
    ''' Loads one material unless it is already cached and ForceOpening is False. The path is the
    ''' folder plus the ID padded to five digits, so ID 42 maps to 00042.xml. When forced and the
    ''' file is missing, any cached table is replaced by an empty one.
    ''' </summary>
    Public Sub OpenDataBase(ByVal MaterialeID As Integer, Optional ByVal ForceOpening As Boolean = False)
        Dim Percorso As String = Me.ConfigurazioniSoftware.PercorsoFilesMagazzino & MaterialeID.ToString.PadLeft(5, "0"c) & ".xml"
        If ForceOpening OrElse Not dtMaterialiMovimenti.ContainsKey(MaterialeID) Then
            If FunzioniFiles.File.TestaEsistenza(Percorso) Then
                Dim DS As New DataSet() : With DS
                    .ReadXml(Percorso)
                    If dtMaterialiMovimenti.ContainsKey(MaterialeID) Then
                        dtMaterialiMovimenti.Remove(MaterialeID)
                    End If
                    dtMaterialiMovimenti.Add(MaterialeID, .Tables(0))
                    ' Detaching the table before disposing the DataSet keeps the table usable, and
                    ' lets SaveTable add it to another DataSet, since a DataTable belongs to only
                    ' one DataSet at a time.
                    .Tables.Clear()
                    .Dispose()
                End With
            Else
                ' No file yet: start an empty table with the same columns a saved file has, so
                ' Save can add rows and SaveTable can create the file.
                dtMaterialiMovimenti(MaterialeID) = New DataTable
                With dtMaterialiMovimenti(MaterialeID).Columns
                    .Add("ID", Type.GetType("System.Int32"))
                    .Add("MovimentoTipo", Type.GetType("System.Int32"))
                    .Add("MovimentoDescrizione", Type.GetType("System.String"))
                    .Add("MovimentoData", Type.GetType("System.DateTime"))
                    .Add("Quantita", Type.GetType("System.Double"))
                    .Add("DipendenteCodice", Type.GetType("System.Int32"))
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks movements newest first, with same-date ties taking the higher ID first. Type 2 adds,
    ''' type 3 subtracts, and the first type 1 adds its quantity and ends the walk, so it acts as a
    ''' base and anything older is ignored. Example, newest first: type 3 of 2, type 2 of 5, type 1
    ''' of 10, type 2 of 7 gives -2 + 5 + 10 = 13. Other types are skipped, and an empty table gives
    ''' 0.
    ''' </summary>
    Public Function GetMaterialeQuantitaAMagazzino(MaterialeID As Integer) As Double
        Dim Quantita As Double = 0
        OpenDataBase(MaterialeID)
        If dtMaterialiMovimenti.ContainsKey(MaterialeID) Then
            Dim DV As New DataView(dtMaterialiMovimenti(MaterialeID), String.Empty, "MovimentoData DESC, ID DESC", DataViewRowState.CurrentRows)
            For Each DW As DataRowView In DV
                With DW
                    Select Case CInt(.Item("MovimentoTipo"))
                        Case 1 : Quantita += CDbl(.Item("Quantita"))
                            Exit For
                        Case 2
                            Quantita += CDbl(.Item("Quantita"))
                        Case 3
                            Quantita -= CDbl(.Item("Quantita"))
                    End Select
                End With
            Next
            DV.Dispose()
        End If
        Return Quantita
    End Function

    ''' <summary>
    ''' Forces a reload of every file in the warehouse folder, replacing cached tables with the disk
    ''' contents; each file name without its extension must parse as an integer, or CInt throws.
    ''' </summary>
    Public Sub LoadAllMaterialiMovimenti()
        For Each FileName As String In IO.Directory.GetFiles(Me.ConfigurazioniSoftware.PercorsoFilesMagazzino)
            OpenDataBase(CInt(IO.Path.GetFileNameWithoutExtension(FileName)), True)
        Next
    End Sub

    ''' <summary>
    ''' Reads only materials already in the cache, without opening files, so a material never opened
    ''' contributes nothing. Rows inside DateFrom..DateTo inclusive are collected, and newer rows
    ''' are skipped.
    ''' </summary>
    Public Function GetMovimentiForPeriod(ByVal DateFrom As Date, ByVal DateTo As Date) As List(Of MaterialeMovimentoClass)
        Dim ListaMaterialeMovimento As New List(Of MaterialeMovimentoClass)
        For Each MaterialeID As Integer In dtMaterialiMovimenti.Keys
            Dim DT As DataTable = dtMaterialiMovimenti(MaterialeID)
            Dim DV As New DataView(DT, String.Empty, "MovimentoData DESC", DataViewRowState.CurrentRows)
            For Each DW As DataRowView In DV
                With DW
                    Dim MovimentoData As Date = CDate(.Item("MovimentoData"))
                    If MovimentoData >= DateFrom AndAlso MovimentoData <= DateTo Then
                        Dim Movimento As New MaterialeMovimentoClass
                        With Movimento
                            .ID = CInt(DW.Item("ID"))
                            .MovimentoTipo = CInt(DW.Item("MovimentoTipo"))
                            .MaterialeCodice = MaterialeID
                            If DW.Item("MovimentoDescrizione") IsNot DBNull.Value Then
                                .MovimentoDescrizione = DW.Item("MovimentoDescrizione").ToString
                            End If
                            .Quantita = CDbl(DW.Item("Quantita"))
                            .MovimentoData = MovimentoData
                            .DipendenteCodice = CInt(DW.Item("DipendenteCodice"))
                        End With
                        ListaMaterialeMovimento.Add(Movimento)
                    ElseIf MovimentoData.Year < DateFrom.Year Then
                        ' The view is sorted newest first, so once a row falls in a month before
                        ' DateFrom's month, every remaining row is older too and this material's
                        ' scan stops; earlier rows in DateFrom's own month are only skipped.
                        Exit For
                    ElseIf MovimentoData.Year = DateFrom.Year AndAlso MovimentoData.Month < DateFrom.Month Then
                        Exit For
                    End If
                End With
            Next
            DV.Dispose()
        Next
        Return ListaMaterialeMovimento
    End Function

    ''' <summary>
    ''' Searches from the last row backwards. When the ID is not positive or is not found, the
    ''' result is a fresh object with ID 0 and default values, not Nothing.
    ''' </summary>
    Public Function GetMovimentoForID(ByVal MaterialeID As Integer, ByVal MovimentoID As Integer) As MaterialeMovimentoClass
        OpenDataBase(MaterialeID)
        Dim Movimento As New MaterialeMovimentoClass
        With dtMaterialiMovimenti(MaterialeID)
            If .Rows.Count > 0 AndAlso MovimentoID > 0 Then
                For i As Integer = .Rows.Count - 1 To 0 Step -1
                    Dim DR As DataRow = .Rows(i)
                    If CInt(DR.Item("ID")) = MovimentoID Then
                        With Movimento
                            .ID = CInt(DR.Item("ID"))
                            .MovimentoTipo = CInt(DR.Item("MovimentoTipo"))
                            .MaterialeCodice = MaterialeID
                            If DR.Item("MovimentoDescrizione") IsNot DBNull.Value Then
                                .MovimentoDescrizione = DR.Item("MovimentoDescrizione").ToString
                            End If
                            .Quantita = CDbl(DR.Item("Quantita"))
                            .MovimentoData = CDate(DR.Item("MovimentoData"))
                            .DipendenteCodice = CInt(DR.Item("DipendenteCodice"))
                            Exit For
                        End With
                    End If
                Next
            End If
        End With
        Return Movimento
    End Function


    ''' <summary>
    ''' Always rereads the file, then returns rows in ascending date and ID order. A bound left as
    ''' Nothing equals Date.MinValue and means no limit on that side; the bounds are inclusive.
    ''' </summary>
    Public Function GetMovimentiForMateriale(ByVal MaterialeID As Integer, Optional DataMovimentoMin As Date = Nothing, Optional DataMovimentoMax As Date = Nothing) As List(Of MaterialeMovimentoClass)
        OpenDataBase(MaterialeID, True)
        Dim ListaMaterialeMovimento As New List(Of MaterialeMovimentoClass)
        If dtMaterialiMovimenti.ContainsKey(MaterialeID) Then
            Dim DV As New DataView(dtMaterialiMovimenti(MaterialeID), String.Empty, "MovimentoData, ID", DataViewRowState.CurrentRows)
            For Each DW As DataRowView In DV
                With DW
                    Dim MovimentoData As Date = CDate(.Item("MovimentoData"))
                    If (DataMovimentoMin = Nothing OrElse MovimentoData >= DataMovimentoMin) AndAlso (DataMovimentoMax = Nothing OrElse MovimentoData <= DataMovimentoMax) Then
                        Dim Movimento As New MaterialeMovimentoClass
                        With Movimento
                            .ID = CInt(DW.Item("ID"))
                            .MovimentoTipo = CInt(DW.Item("MovimentoTipo"))
                            .MaterialeCodice = MaterialeID
                            If DW.Item("MovimentoDescrizione") IsNot DBNull.Value Then
                                .MovimentoDescrizione = DW.Item("MovimentoDescrizione").ToString
                            End If
                            .Quantita = CDbl(DW.Item("Quantita"))
                            .MovimentoData = MovimentoData
                            .DipendenteCodice = CInt(DW.Item("DipendenteCodice"))
                        End With
                        ListaMaterialeMovimento.Add(Movimento)
                    End If
                End With
            Next
            DV.Dispose()
        End If
        Return ListaMaterialeMovimento
    End Function

    ''' <summary>
    ''' Reloads every file, then gathers this employee code's movements across all cached materials,
    ''' each material in ascending date and ID order, with the same inclusive optional bounds.
    ''' </summary>
    Public Function GetMovimentiForDipendente(ByVal DipendenteID As Integer, Optional DataMovimentoMin As Date = Nothing, Optional DataMovimentoMax As Date = Nothing) As List(Of MaterialeMovimentoClass)
        LoadAllMaterialiMovimenti()
        Dim ListaMaterialeMovimento As New List(Of MaterialeMovimentoClass)
        For Each MaterialeID As Integer In dtMaterialiMovimenti.Keys
            Dim DV As New DataView(dtMaterialiMovimenti(MaterialeID), String.Empty, "MovimentoData, ID", DataViewRowState.CurrentRows)
            For Each DW As DataRowView In DV
                With DW
                    Dim MovimentoData As Date = CDate(.Item("MovimentoData"))
                    If CInt(.Item("DipendenteCodice")) = DipendenteID Then
                        If (DataMovimentoMin = Nothing OrElse MovimentoData >= DataMovimentoMin) AndAlso (DataMovimentoMax = Nothing OrElse MovimentoData <= DataMovimentoMax) Then
                            Dim Movimento As New MaterialeMovimentoClass
                            With Movimento
                                .ID = CInt(DW.Item("ID"))
                                .MovimentoTipo = CInt(DW.Item("MovimentoTipo"))
                                .MaterialeCodice = MaterialeID
                                If DW.Item("MovimentoDescrizione") IsNot DBNull.Value Then
                                    .MovimentoDescrizione = DW.Item("MovimentoDescrizione").ToString
                                End If
                                .Quantita = CDbl(DW.Item("Quantita"))
                                .MovimentoData = MovimentoData
                                .DipendenteCodice = CInt(DW.Item("DipendenteCodice"))
                            End With
                            ListaMaterialeMovimento.Add(Movimento)
                        End If
                    End If
                End With
            Next
            DV.Dispose()
        Next
        Return ListaMaterialeMovimento
    End Function

    ''' <summary>
    ''' For each movement, any row with the same positive ID is removed, and unless Elimina is set a
    ''' row is added back with the new values. An edit therefore moves the row to the end of the
    ''' table, and a delete is just the removal. The file is rewritten after every movement, so N
    ''' movements cause N writes.
    ''' </summary>
    Public Sub Save(ByVal MovimentiToSave As List(Of MaterialeMovimentoClass))
        For Each Movimento As MaterialeMovimentoClass In MovimentiToSave
            If Not dtMaterialiMovimenti.ContainsKey(Movimento.MaterialeCodice) Then
                OpenDataBase(Movimento.MaterialeCodice)
            End If
            With dtMaterialiMovimenti(Movimento.MaterialeCodice)
                If .Rows.Count > 0 AndAlso Movimento.ID > 0 Then
                    'Elimino le vecchie informazioni dalla tabella
                    For i As Integer = .Rows.Count - 1 To 0 Step -1
                        Dim DR As DataRow = .Rows(i)
                        If CInt(DR.Item("ID")) = Movimento.ID Then
                            .Rows.Remove(DR)
                            Exit For
                        End If
                    Next
                End If
            End With
            If Not Movimento.Elimina Then
                'Inserisco i nuovi valori
                Dim MovimentoID As Integer = 0
                ' ID 0 means a new movement, which gets the highest existing ID plus one: existing
                ' IDs 1, 2 and 5 give 6. A nonzero ID is kept as given.
                If Movimento.ID = 0 Then
                    MovimentoID = FindFreeCode(Movimento.MaterialeCodice)

                Else
                    MovimentoID = Movimento.ID

                End If
                With dtMaterialiMovimenti(Movimento.MaterialeCodice).Rows.Add()
                    .Item("ID") = MovimentoID
                    .Item("MovimentoTipo") = Movimento.MovimentoTipo
                    .Item("MovimentoDescrizione") = Movimento.MovimentoDescrizione
                    .Item("Quantita") = Movimento.Quantita
                    .Item("MovimentoData") = Movimento.MovimentoData
                    .Item("DipendenteCodice") = Movimento.DipendenteCodice
                End With
            End If
            'Aggiorno tabella materiali movimenti
            SaveTable(Movimento.MaterialeCodice)
        Next

    End Sub

    ''' <summary>
    ''' Embeds the schema so OpenDataBase reads typed columns back. The cached table joins a
    ''' throwaway DataSet only for the write and is detached in Finally even if WriteXml throws, so
    ''' it can be attached again later. An uncached ID raises KeyNotFoundException.
    ''' </summary>
    Public Sub SaveTable(ByVal MaterialeID As Integer)
        Dim DS As New DataSet
        DS.Tables.Add(dtMaterialiMovimenti(MaterialeID))
        Try
            DS.WriteXml(Me.ConfigurazioniSoftware.PercorsoFilesMagazzino & MaterialeID.ToString.PadLeft(5, "0"c) & ".xml", XmlWriteMode.WriteSchema)
        Finally
            DS.Tables.Clear()
            DS.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Marks every movement for deletion, so Save reloads nothing extra but rewrites the file once
    ''' per movement; then the cached table is disposed and the file deleted.
    ''' </summary>
    Public Sub DeleteForMateriale(ByVal MaterialeID As Integer)
        'Elimino informazioni nella tabella relazione
        Dim ListaMovimenti As List(Of MaterialeMovimentoClass) = GetMovimentiForMateriale(MaterialeID)
        For Each Movimento As MaterialeMovimentoClass In ListaMovimenti
            Movimento.Elimina = True
        Next
        Save(ListaMovimenti)
        'Elimino xml col materiale
        If dtMaterialiMovimenti.ContainsKey(MaterialeID) Then
            dtMaterialiMovimenti(MaterialeID).Dispose()
        End If
        FunzioniFiles.File.Delete(Me.ConfigurazioniSoftware.PercorsoFilesMagazzino & MaterialeID.ToString.PadLeft(5, "0"c) & ".xml")
    End Sub

    ''' <summary>
    ''' The highest ID plus one, read from a view sorted by ID descending, or 1 when the material is
    ''' uncached or empty. Only the cache is read, so the material must already be opened, as Save
    ''' ensures.
    ''' </summary>
    Public Function FindFreeCode(ByVal MaterialeID As Integer) As Integer
        If dtMaterialiMovimenti.ContainsKey(MaterialeID) AndAlso dtMaterialiMovimenti(MaterialeID).Rows.Count > 0 Then
            Dim DVT As New DataView(dtMaterialiMovimenti(MaterialeID), String.Empty, "ID DESC", DataViewRowState.CurrentRows)
            Return CInt(DVT(0).Row("ID")) + 1
        Else
            Return 1
        End If
    End Function
End Class

''' <summary>
''' One movement row passed to and from MaterialiMovimenti; MaterialeCodice picks the material table
''' and file it belongs to.
''' </summary>
Public Class MaterialeMovimentoClass
    Private _ID As Integer = 0
    Public Property ID As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            If value <> Me._ID Then
                Me._ID = value
            End If
        End Set
    End Property

    Public Property MovimentoTipo As Integer = 0

    Public Property MaterialeCodice As Integer = 0

    Public Property MovimentoDescrizione As String = String.Empty

    Public Property MovimentoData As Date = Nothing

    Public Property Quantita As Double = 0

    Public Property DipendenteCodice As Integer = 0

    ''' <summary>
    ''' When True, Save removes the row with this ID and does not add it back.
    ''' </summary>
    Private _Elimina As Boolean = False
    Public Property Elimina As Boolean
        Get
            Return Me._Elimina
        End Get
        Set(ByVal value As Boolean)
            If value <> Me._Elimina Then
                Me._Elimina = value
            End If
        End Set
    End Property

End Class
