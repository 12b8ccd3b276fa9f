''' <summary>
''' Keeps a list of codes in an in-memory DataTable that is backed by an XML file, and converts its
''' rows to and from CodiceIvaClass objects. On first use, LoadTable creates the columns and reads
''' the file, then sets a flag that Load, GetCodiceRow and GetCodiceIva_ByID check. Save always
''' rewrites the whole file through SaveTable after changing the table. Delete rewrites the file
''' only when a row was removed. ConfigurazioniSoftware must be set before any file access, because
''' it supplies both the folder and the XML reader.
''' </summary>
Public Class CodiciIva
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Private ReadOnly FunzioniFiles As _
        New FunzioniComuni.GestioneFiles
    Public ReadOnly NomeXml As String = _
        "CodiciIva.xml"
    ''' <summary>
    ''' The folder and file name are joined with no separator added, so PercorsoFilesDB must already
    ''' end with one: for example "Dati\" gives "Dati\CodiciIva.xml".
    ''' </summary>
    Public ReadOnly Property FileArchivio As String
        Get
            Return ConfigurazioniSoftware.PercorsoFilesDB & _
                NomeXml
        End Get
    End Property

    ''' <summary>
    ''' Every method here works on this one table. A table assigned through the setter gets its
    ''' columns from LoadTable only if it has none.
    ''' </summary>
    Private _dtArchivio As New System.Data.DataTable
    Public Property dtArchivio() As System.Data.DataTable
        Get
            Return _dtArchivio
        End Get
        Set(ByVal value As System.Data.DataTable)
            _dtArchivio = value
        End Set
    End Property

    ''' <summary>
    ''' Once set, this flag is never cleared, so the file is read at most once for each instance.
    ''' </summary>
    Private _HasLoaded As Boolean = False
    ''' <summary>
    ''' Columns are added only when the table has none, so calling this again does not duplicate
    ''' them.
    ''' </summary>
    Sub LoadTable()
        With dtArchivio.Columns
            If .Count = 0 Then
                .Add("Codice", GetType(Int32))
                .Add("Descrizione", GetType(String))
                .Add("Sigla", GetType(String))
                .Add("DescrizioneStampa", GetType(String))

                .Add("HasAliquotaStandard", GetType(Boolean))
                .Add("AliquotaIva", GetType(Double))
                .Add("HasRitenuta", GetType(Boolean))

                .Add("FatturaElettronicaIvaCodice", GetType(String))
            End If
        End With
        ' A missing file leaves an empty table that still counts as loaded. The first Save then
        ' creates the file.
        If FunzioniFiles.File.TestaEsistenza(FileArchivio) = True Then
            Dim ListaTabelle _
                As New List(Of System.Data.DataTable)
            ListaTabelle.Add(dtArchivio)
            Me.ConfigurazioniSoftware.FastOpenXml(ListaTabelle, _
                                                  FileArchivio)
        End If
        _HasLoaded = True
    End Sub

    ''' <summary>
    ''' Returns every current row as a new object, sorted by Descrizione in ascending order. When
    ''' the table has no rows it returns an empty list, not Nothing.
    ''' </summary>
    Function Load() As _
        List(Of CodiceIvaClass)

        If _HasLoaded = False Then LoadTable()

        Dim _list As _
            New List(Of CodiceIvaClass)
        If dtArchivio.Rows.Count > 0 Then
            ' The empty filter keeps all rows, and CurrentRows leaves out rows marked as deleted.
            Dim wDataView As New System.Data.DataView(dtArchivio, _
                                       String.Empty, "Descrizione", _
                                       System.Data.DataViewRowState.CurrentRows)
            For Each wRowView As System.Data.DataRowView In wDataView
                Dim oRow As _
                    New CodiceIvaClass
                With oRow

                    ' DirectCast needs the stored value to be exactly that type. A DBNull here, or
                    ' in the Boolean and Double columns below, throws InvalidCastException.
                    .Codice = DirectCast(wRowView.Item("Codice"), Int32)
                    .Descrizione = _
                        wRowView.Item("Descrizione").ToString
                    .Sigla = _
                        wRowView.Item("Sigla").ToString
                    .DescrizioneStampa = _
                        wRowView.Item("DescrizioneStampa").ToString


                    .HasAliquotaStandard = _
                        DirectCast(wRowView.Item("HasAliquotaStandard"), Boolean)
                    .AliquotaIva = _
                        DirectCast(wRowView.Item("AliquotaIva"), Double)
                    .HasRitenuta = _
                        DirectCast(wRowView.Item("HasRitenuta"), Boolean)

                    ' This is the only column checked for DBNull. When the column is null, the
                    ' object keeps its default empty string.
                    If wRowView.Item("FatturaElettronicaIvaCodice") _
                        IsNot DBNull.Value Then
                        .FatturaElettronicaIvaCodice = _
                            wRowView.Item("FatturaElettronicaIvaCodice").ToString
                    End If

                End With
                _list.Add(oRow)
            Next
            wDataView.Dispose()
        End If

        Return _list
    End Function

    ''' <summary>
    ''' Updates the row with a matching Codice, or inserts a new row when Codice is 0 or matches
    ''' nothing. On insert, the assigned number goes only into the row, so the caller's object still
    ''' has Codice 0 afterwards.
    ''' </summary>
    Sub Save( _
        ByVal CodiceIva As CodiceIvaClass)
        Dim newRow As System.Data.DataRow = Nothing

        If CodiceIva.Codice > 0 Then
            With New System.Data.DataView(dtArchivio, _
                                      "Codice = " & CodiceIva.Codice.ToString, _
                                      String.Empty, _
                                      System.Data.DataViewRowState.CurrentRows)
                ' A code that is not found is reset to 0, so it falls into the insert branch
                ' below. For example, a missing code 7 is saved under the next free number, not
                ' under 7.
                If .Count = 0 Then CodiceIva.Codice = 0 Else newRow = .Item(0).Row
            End With
        End If

        If CodiceIva.Codice = 0 Then
            ' Numbering comes from the rows currently in memory, taken before the new row is added.
            Dim Numero As Integer = GetFreeNumber()
            ' Rows.Add() with no arguments adds an empty row, and its number is set immediately
            ' after.
            newRow = dtArchivio.Rows.Add()
            newRow.Item("Codice") = Numero
        End If

        With CodiceIva
            newRow.Item("Descrizione") = .Descrizione
            newRow.Item("Sigla") = .Sigla
            newRow.Item("DescrizioneStampa") = .DescrizioneStampa

            newRow.Item("HasAliquotaStandard") = .HasAliquotaStandard
            newRow.Item("AliquotaIva") = .AliquotaIva
            newRow.Item("HasRitenuta") = .HasRitenuta

            newRow.Item("FatturaElettronicaIvaCodice") = .FatturaElettronicaIvaCodice
        End With
        Me.SaveTable()
    End Sub

    ''' <summary>
    ''' Searches for an exact Descrizione match after trimming trailing spaces from the argument.
    ''' Single quotes are doubled for the filter syntax, so L'x becomes 'L''x'. The DataTable's
    ''' default CaseSensitive is False, so case is ignored. A Nothing argument throws on TrimEnd.
    ''' </summary>
    Function GetCodiceRow( _
            ByVal Descrizione As String) As System.Data.DataRow
        If _HasLoaded = False Then LoadTable()

        If dtArchivio.Rows.Count = 0 Then Return Nothing
        With New System.Data.DataView(dtArchivio, _
                                      "Descrizione = '" & Descrizione.TrimEnd.Replace("'", "''") & "'", _
                                      String.Empty, _
                                      System.Data.DataViewRowState.CurrentRows)
            If .Count > 0 Then
                ' When several rows share a description, only the first in the view is returned.
                Return .Item(0).Row
            Else
                .Dispose()
                Return Nothing
            End If
        End With
    End Function

    ''' <summary>
    ''' Never returns Nothing. When no row matches, it returns a blank object with Codice 0, so
    ''' callers can test Codice to detect a miss.
    ''' </summary>
    Function GetCodice( _
        ByVal Descrizione As String) As CodiceIvaClass

        Dim oRow As New CodiceIvaClass

        Dim rowArchivio As _
            System.Data.DataRow = _
            GetCodiceRow(Descrizione)

        If rowArchivio IsNot Nothing Then
            oRow = GetCodiceIva_ByRow( _
                    rowArchivio)
        Else
            oRow = New CodiceIvaClass
        End If

        Return oRow
    End Function

    ''' <summary>
    ''' Works like GetCodice but looks up by number. An ID of 0 or an unknown ID returns a blank
    ''' object with Codice 0.
    ''' </summary>
    Function GetCodiceIva_ByID( _
            ByVal ID As Integer) As _
        CodiceIvaClass

        If _HasLoaded = False Then LoadTable()

        Dim rowArchivio As System.Data.DataRow

        If dtArchivio.Rows.Count > 0 Then
            With New System.Data.DataView(dtArchivio, _
                                          "Codice = " & ID, _
                                          String.Empty, _
                                          System.Data.DataViewRowState.CurrentRows)
                If .Count > 0 Then
                    rowArchivio = .Item(0).Row
                    Return GetCodiceIva_ByRow(rowArchivio)
                Else
                    .Dispose()
                End If
            End With
        End If

        Return New CodiceIvaClass
    End Function

    ''' <summary>
    ''' Repeats the row-to-object mapping used in Load, so a new column must be added in both
    ''' places.
    ''' </summary>
    Private Function GetCodiceIva_ByRow( _
            ByVal rowArchivio As System.Data.DataRow) As _
        CodiceIvaClass
        Dim CodiceIva As New CodiceIvaClass
        With CodiceIva
            .Codice = DirectCast(rowArchivio.Item("Codice"), Int32)
            .Descrizione = rowArchivio.Item("Descrizione").ToString
            .Sigla = rowArchivio.Item("Sigla").ToString
            .DescrizioneStampa = rowArchivio.Item("DescrizioneStampa").ToString

            .HasAliquotaStandard = DirectCast(rowArchivio.Item("HasAliquotaStandard"), Boolean)
            .AliquotaIva = DirectCast(rowArchivio.Item("AliquotaIva"), Double)
            .HasRitenuta = DirectCast(rowArchivio.Item("HasRitenuta"), Boolean)

            If rowArchivio.Item("FatturaElettronicaIvaCodice") _
                IsNot DBNull.Value Then
                .FatturaElettronicaIvaCodice = rowArchivio.Item("FatturaElettronicaIvaCodice").ToString
            End If
        End With
        Return CodiceIva
    End Function

    ''' <summary>
    ''' A DataTable can belong to only one DataSet at a time, so it is attached just for the write.
    ''' It is detached in the Finally block so the next call can attach it again and the table
    ''' survives the Dispose. WriteSchema stores the column types, so the Int32, Boolean and Double
    ''' columns read back with the same types.
    ''' </summary>
    Sub SaveTable()

        Dim wDataSet As _
                    New System.Data.DataSet
        With wDataSet
            .Tables.Add(Me.dtArchivio)
            Try
                .WriteXml( _
                    FileArchivio, _
                    System.Data.XmlWriteMode.WriteSchema)
            Finally
                .Tables.Clear()
                .Dispose()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Removes the first row with that number outright rather than marking it deleted. An unknown
    ''' number leaves the file untouched.
    ''' </summary>
    Sub Delete( _
        ByVal Codice As Integer)
        Dim Deleted As Boolean = False

        With New System.Data.DataView(dtArchivio, _
                                      "Codice = " & Codice.ToString, _
                                      String.Empty, _
                                      System.Data.DataViewRowState.CurrentRows)
            If .Count > 0 Then
                dtArchivio.Rows.Remove(.Item(0).Row)
                Deleted = True
            End If
            .Dispose()
        End With

        If Deleted = True Then Me.SaveTable()
    End Sub
    ''' <summary>
    ''' Returns the highest current Codice plus one, so gaps are never filled. Codes 1, 2 and 5 give
    ''' 6. Deleting the top code lets that number be given out again. An empty table gives 1.
    ''' </summary>
    Function GetFreeNumber() As Int32

        If Me.dtArchivio.Rows.Count > 0 Then
            With New System.Data.DataView(dtArchivio, _
                                          String.Empty, _
                                          "Codice DESC", _
                                          System.Data.DataViewRowState.CurrentRows)

                Return CInt(.Item(0).Row.Item("Codice")) + 1
            End With
        Else
            Return 1
        End If
    End Function

End Class

''' <summary>
''' Holds one code's values. The defaults are Codice 0, empty strings, False and 0, which is exactly
''' what the lookups return when nothing matches.
''' </summary>
Public Class CodiceIvaClass
    Private _Codice As Int32 = 0
    Public Property Codice() As Int32
        Get
            Return _Codice
        End Get
        Set(ByVal value As Int32)
            _Codice = value
        End Set
    End Property

    Private _Descrizione As String = _
        String.Empty
    Private _Sigla As String = String.Empty
    Private _DescrizioneStampa As String = String.Empty

    Private _HasAliquotaStandard As Boolean = False
    Private _AliquotaIva As Double = 0
    Private _HasRitenuta As Boolean = False

    Private _FatturaElettronicaIvaCodice As String = String.Empty

    Public Property Descrizione() As String
        Get
            Return _Descrizione
        End Get
        Set(ByVal value As String)
            _Descrizione = value
        End Set
    End Property
    Public Property Sigla() As String
        Get
            Return _Sigla
        End Get
        Set(ByVal value As String)
            _Sigla = value
        End Set
    End Property
    Public Property DescrizioneStampa() As String
        Get
            Return _DescrizioneStampa
        End Get
        Set(ByVal value As String)
            _DescrizioneStampa = value
        End Set
    End Property
    ''' <summary>
    ''' Sigla "A" and Descrizione "B" give "A - B". An empty Sigla gives a result that starts with "
    ''' - ".
    ''' </summary>
    Public ReadOnly Property DescrizioneCompleta() As String
        Get
            Return Me.Sigla &
                " - " &
                Me.Descrizione
        End Get
    End Property
    Public Property HasAliquotaStandard() As Boolean
        Get
            Return _HasAliquotaStandard
        End Get
        Set(ByVal value As Boolean)
            If value = _HasAliquotaStandard Then Exit Property
            _HasAliquotaStandard = value
        End Set
    End Property

    Public Property AliquotaIva() As Double
        Get
            Return _AliquotaIva
        End Get
        Set(ByVal value As Double)
            _AliquotaIva = value
        End Set
    End Property

    Public Property HasRitenuta() As Boolean
        Get
            Return _HasRitenuta
        End Get
        Set(ByVal value As Boolean)
            If value = _HasRitenuta Then Exit Property
            _HasRitenuta = value
        End Set
    End Property

    Public Property FatturaElettronicaIvaCodice() As String
        Get
            Return _FatturaElettronicaIvaCodice
        End Get
        Set(ByVal value As String)
            ' In Visual Basic, comparing strings with = treats Nothing as equal to an empty
            ' string. So assigning Nothing while the value is empty keeps the empty string.
            If value = _FatturaElettronicaIvaCodice Then Exit Property
            _FatturaElettronicaIvaCodice = value
        End Set
    End Property


End Class
