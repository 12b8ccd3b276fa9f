' Manages an employee archive kept as XML files in the folder given by ConfigurazioniSoftware.
' Dipendenti caches the main table in dtArchivio, fills it lazily through LoadTable, maps its rows
' to DipendenteClass objects and writes it back through SaveTable. A second file of per-employee
' attachments is rebuilt from disk on every call and is never cached. ConfigurazioniSoftware must
' be assigned before any method runs, because both file paths and the XML import go through it.
Option Explicit On
Imports System.Data
Imports System.Collections
Imports FunzioniComuni
Imports System.Data.Odbc
Imports System.Collections.Generic

Public Class Dipendenti


#Region "Variabili"

    ''' <summary>
    ''' Must be set before any other member is used: the file paths and FastOpenXml are both reached
    ''' through it.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    Private ReadOnly NomeXml As String = "Dipendenti.xml"
    ''' <summary>
    ''' In-memory copy of the employee archive, shared by every reading method and written by
    ''' SaveTable. It starts with no columns, and LoadTable checks for that to decide whether to
    ''' build the schema.
    ''' </summary>
    Private _dtArchivio As New DataTable

#End Region

#Region "Proprietà"

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return Me._ConfigurazioniSoftware
        End Get
        Set(value As ConfigurazioniSoftware)
            Me._ConfigurazioniSoftware = value
        End Set
    End Property

#Region "Files che gestisce la classe"

    Public ReadOnly Property FileArchivio As String
        Get
            ' PercorsoFilesDB is joined to the file name without a separator, so the folder value
            ' must already end with one for the file to sit inside that folder.
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & NomeXml
        End Get
    End Property

    Private ReadOnly Property NomeFileDipendentiAllegati As String
        Get
            Return Me.ConfigurazioniSoftware.PercorsoFilesDB & "DipendentiAllegati.xml"
        End Get
    End Property

#End Region


#Region "Dati"

    Public Property dtArchivio As DataTable
        Get
            Return _dtArchivio
        End Get
        Set(value As DataTable)
            _dtArchivio = value
        End Set
    End Property

#End Region


#End Region

#Region "Load data"

    ''' <summary>
    ''' Builds the schema only when the table has no columns. If the file exists, it then passes
    ''' this same table object to FastOpenXml with the archive path; a missing file leaves a table
    ''' with columns and no rows.
    ''' </summary>
    Private Sub LoadTable()
        ' struttura della tabella
        Dim colonne As DataColumnCollection = dtArchivio.Columns
        If colonne.Count = 0 Then
            colonne.Add("Codice", GetType(Integer))
            colonne.Add("Cognome", GetType(String))
            colonne.Add("Nome", GetType(String))
            colonne.Add("Indirizzo", GetType(String))
            colonne.Add("Cap", GetType(String))
            colonne.Add("Citta", GetType(String))
            colonne.Add("Provincia", GetType(String))
            colonne.Add("Telefono", GetType(String))
            colonne.Add("Cellulare", GetType(String))
            colonne.Add("Mail", GetType(String))
            colonne.Add("Foto", GetType(String))
            colonne.Add("DataAssunzione", GetType(Date))
            colonne.Add("DataLicenziamento", GetType(Date))
            colonne.Add("DataNascita", GetType(Date))
            colonne.Add("TipoAssunzione", GetType(Integer))
            colonne.Add("Matricola", GetType(String))
            colonne.Add("Livello", GetType(String))
            colonne.Add("Qualifica", GetType(String))
            colonne.Add("AutorizzazioneSubAppalto", GetType(String))
            colonne.Add("GeneralitaCommittente", GetType(String))
            'Contratti cpl
            colonne.Add("ContrattoDescrizione", GetType(String))
            colonne.Add("ContrattoNote", GetType(String))

            colonne.Add("Note", GetType(String))
        End If
        colonne = Nothing
        If FunzioniFiles.File.TestaEsistenza(FileArchivio) Then
            Dim listImport As New List(Of DataTable)
            listImport.Add(dtArchivio)
            ConfigurazioniSoftware.FastOpenXml(listImport, FileArchivio)
        End If
    End Sub

    ''' <summary>
    ''' Maps each current row to a DipendenteClass, sorted by the OrderBy expression, or by Codice
    ''' when none is given. OrderBy is a DataView sort string such as "Cognome, Nome" or "Codice
    ''' DESC". DipendenteClass has no members for the address, contact, contract and Note columns,
    ''' so those are not copied. An empty archive gives an empty list.
    ''' </summary>
    Public Function Load(Optional ByVal OrderBy As String = "") As List(Of DipendenteClass)
        ' An archive with no rows calls LoadTable again on every call, so an empty or missing file
        ' is re-read each time; on those calls LoadTable skips the schema step because the columns
        ' already exist.
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then
            LoadTable()
        End If
        Dim lista As New List(Of DipendenteClass)
        If dtArchivio.Rows.Count > 0 Then
            If OrderBy.Length = 0 Then OrderBy = "Codice"
            Dim View As New DataView(dtArchivio, String.Empty, OrderBy, DataViewRowState.CurrentRows)
            For Each Riga As DataRowView In View
                Dim Dipendente As New DipendenteClass
                ' Codice is converted without a DBNull check, so every row must carry a code.
                ' Other fields keep their DipendenteClass defaults when the cell is null.
                Dipendente.Codice = CInt(Riga("Codice"))
                If Not Riga("Cognome") Is DBNull.Value Then Dipendente.Cognome = Riga("Cognome").ToString
                If Not Riga("Nome") Is DBNull.Value Then Dipendente.Nome = Riga("Nome").ToString
                If Not Riga("Foto") Is DBNull.Value Then Dipendente.Foto = Riga("Foto").ToString

                If Not Riga("DataAssunzione") Is DBNull.Value Then Dipendente.DataAssunzione = CDate(Riga("DataAssunzione"))
                If Not Riga("DataLicenziamento") Is DBNull.Value Then Dipendente.DataLicenziamento = CDate(Riga("DataLicenziamento"))
                If Not Riga("DataNascita") Is DBNull.Value Then Dipendente.DataNascita = CDate(Riga("DataNascita"))


                If Not Riga("TipoAssunzione") Is DBNull.Value Then Dipendente.TipoAssunzione = CInt(Riga("TipoAssunzione"))
                If Not Riga("Matricola") Is DBNull.Value Then Dipendente.Matricola = Riga("Matricola").ToString
                If Not Riga("Livello") Is DBNull.Value Then Dipendente.Livello = Riga("Livello").ToString
                If Not Riga("Qualifica") Is DBNull.Value Then Dipendente.Qualifica = Riga("Qualifica").ToString
                If Not Riga("AutorizzazioneSubAppalto") Is DBNull.Value Then Dipendente.AutorizzazioneSubAppalto = Riga("AutorizzazioneSubAppalto").ToString
                If Not Riga("GeneralitaCommittente") Is DBNull.Value Then Dipendente.GeneralitaCommittente = Riga("GeneralitaCommittente").ToString

                lista.Add(Dipendente)
            Next
            View.Dispose()
        End If
        Return lista
    End Function

    Public Function GetDipendenteRow(ByVal CodiceDipendente As Integer) As DataRow
        ' Loads only when the table is Nothing or has no columns yet. A structured table with
        ' no rows is searched as it is.
        If dtArchivio Is Nothing OrElse dtArchivio.Columns.Count = 0 Then LoadTable()
        Dim VistaRuolo As New DataView(dtArchivio, "Codice = " & CodiceDipendente.ToString, String.Empty, DataViewRowState.CurrentRows)
        Dim ritorno As DataRow
        ' The returned row is the live row inside dtArchivio, not a copy, so edits to it change
        ' the cached archive and are saved by the next SaveTable. Nothing means no row has that
        ' Codice.
        If VistaRuolo.Count > 0 Then
            ritorno = VistaRuolo.Item(0).Row
        Else
            VistaRuolo.Dispose()
            ritorno = Nothing
        End If
        Return ritorno
    End Function

    ''' <summary>
    ''' WriteXml with WriteSchema runs on a temporary DataSet so the file carries the column types.
    ''' The table is removed from that DataSet in Finally, even if writing fails, because a
    ''' DataTable can belong to only one DataSet and the next save would otherwise be unable to add
    ''' it.
    ''' </summary>
    Public Sub SaveTable()
        Dim ds As New DataSet
        ds.Tables.Add(dtArchivio)
        Try
            ds.WriteXml(FileArchivio, XmlWriteMode.WriteSchema)
        Finally
            ds.Tables.Clear()
            ds.Dispose()
        End Try
    End Sub

#End Region

#Region "Getdati"

    ''' <summary>
    ''' ID 0 returns a blank DipendenteClass at once, without touching the archive. An ID with no
    ''' matching row returns the same blank object, so callers detect a miss by Codice = 0.
    ''' </summary>
    Public Function GetDipendente_ByID(ByVal ID As Integer) As DipendenteClass
        Dim ritorno As New DipendenteClass
        If ID = 0 Then
            Return ritorno
        End If
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then
            LoadTable()
        End If
        Dim View As New DataView(dtArchivio, "Codice = " & ID, String.Empty, DataViewRowState.CurrentRows)
        If View.Count > 0 Then

            ritorno.Codice = CInt(View.Item(0).Item("Codice"))
            If Not View.Item(0).Item("Cognome") Is DBNull.Value Then ritorno.Cognome = View.Item(0).Item("Cognome").ToString
            If Not View.Item(0).Item("Nome") Is DBNull.Value Then ritorno.Nome = View.Item(0).Item("Nome").ToString
            If Not View.Item(0).Item("Foto") Is DBNull.Value Then ritorno.Foto = View.Item(0).Item("Foto").ToString

            If Not View.Item(0).Item("DataAssunzione") Is DBNull.Value Then ritorno.DataAssunzione = CDate(View.Item(0).Item("DataAssunzione"))
            If Not View.Item(0).Item("DataLicenziamento") Is DBNull.Value Then ritorno.DataLicenziamento = CDate(View.Item(0).Item("DataLicenziamento"))
            If Not View.Item(0).Item("DataNascita") Is DBNull.Value Then ritorno.DataNascita = CDate(View.Item(0).Item("DataNascita"))


            If Not View.Item(0).Item("TipoAssunzione") Is DBNull.Value Then ritorno.TipoAssunzione = CInt(View.Item(0).Item("TipoAssunzione"))
            If Not View.Item(0).Item("Matricola") Is DBNull.Value Then ritorno.Matricola = View.Item(0).Item("Matricola").ToString
            If Not View.Item(0).Item("Livello") Is DBNull.Value Then ritorno.Livello = View.Item(0).Item("Livello").ToString
            If Not View.Item(0).Item("Qualifica") Is DBNull.Value Then ritorno.Qualifica = View.Item(0).Item("Qualifica").ToString
            If Not View.Item(0).Item("AutorizzazioneSubAppalto") Is DBNull.Value Then ritorno.AutorizzazioneSubAppalto = View.Item(0).Item("AutorizzazioneSubAppalto").ToString
            If Not View.Item(0).Item("GeneralitaCommittente") Is DBNull.Value Then ritorno.GeneralitaCommittente = View.Item(0).Item("GeneralitaCommittente").ToString
        End If
        View.Dispose()
        Return ritorno
    End Function

    ''' <summary>
    ''' Looks for an exact whole-value match on both surname and first name, and fills only Codice,
    ''' Cognome and Nome. Unlike Load, it reloads only when the table has no columns.
    ''' </summary>
    Public Function GetDipendente_ByCognomeNome(ByVal Cognome As String, ByVal Nome As String) As DipendenteClass
        If dtArchivio Is Nothing OrElse dtArchivio.Columns.Count = 0 Then LoadTable()
        Dim ritorno As New DipendenteClass
        ' Single quotes are doubled for the RowFilter literal, so a surname like D'Amico becomes
        ' 'D''Amico' and does not end the string early.
        Dim View As New DataView(dtArchivio, "Cognome = '" & Cognome.Replace("'", "''") & "' AND Nome = '" & Nome.Replace("'", "''") & "'", String.Empty, DataViewRowState.CurrentRows)
        If View.Count > 0 Then
            With ritorno
                .Codice = CInt(View.Item(0).Item("Codice"))
                If Not View.Item(0).Item("Cognome") Is DBNull.Value Then .Cognome = View.Item(0).Item("Cognome").ToString
                If Not View.Item(0).Item("Nome") Is DBNull.Value Then .Nome = View.Item(0).Item("Nome").ToString
            End With
        End If
        View.Dispose()
        Return ritorno
    End Function


    ''' <summary>
    ''' Returns the highest Codice plus one, found by sorting descending: codes 1, 2 and 5 give 6,
    ''' so gaps are never reused and an empty table gives 1. It reads dtArchivio without calling
    ''' LoadTable, so if the archive is not loaded yet the result is 1 even when the file holds
    ''' employees.
    ''' </summary>
    Public Function GetFreeNumber() As Integer
        If dtArchivio.Rows.Count > 0 Then
            Dim View As New DataView(dtArchivio, String.Empty, "Codice DESC", DataViewRowState.CurrentRows)
            Return CInt(View.Item(0).Row("Codice")) + 1
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Lists the distinct contract descriptions in sorted order. Each row is compared only with the
    ''' previous one, which works because the view is sorted on this column. The comparison ignores
    ''' case and surrounding spaces, and the first spelling met is the one kept: "Base", "BASE " and
    ''' "Full" give two entries.
    ''' </summary>
    Public Function GetContrattiDescrizioni(Optional ByVal ShowAll As Boolean = False) As Specialized.StringCollection
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then
            LoadTable()
        End If

        Dim Lista As New Specialized.StringCollection
        Dim View As New DataView(dtArchivio, String.Empty, "ContrattoDescrizione", DataViewRowState.CurrentRows)
        ' Precedente starts empty, so null or blank descriptions at the head of the sorted view
        ' match it and are never added.
        Dim Precedente As String = String.Empty

        For Each Riga As DataRowView In View
            If Not Riga.Item("ContrattoDescrizione").ToString.Trim.ToUpper = Precedente Then
                Lista.Add(Riga.Item("ContrattoDescrizione").ToString.Trim)
            End If
            Precedente = Riga.Item("ContrattoDescrizione").ToString.Trim.ToUpper
        Next
        Return Lista
    End Function
#End Region

#Region "AllegatiDipendente"

    ''' <summary>
    ''' Creates a new table on every call, so the column check always passes and the attachments
    ''' file is re-read each time; the caller owns the returned table.
    ''' </summary>
    Private Function LoadAllegatiTable() As DataTable
        Dim Tabella As New DataTable
        Dim Colonne As DataColumnCollection = Tabella.Columns
        If Colonne.Count = 0 Then
            Colonne.Add("DipendenteCodice", GetType(Integer))
            Colonne.Add("Descrizione", GetType(String))
            Colonne.Add("FileName", GetType(String))
        End If
        Colonne = Nothing

        If FunzioniFiles.File.TestaEsistenza(NomeFileDipendentiAllegati) Then
            Dim listImport As New List(Of DataTable)
            listImport.Add(Tabella)
            ConfigurazioniSoftware.FastOpenXml(listImport, NomeFileDipendentiAllegati)
        End If
        Return Tabella
    End Function

    ''' <summary>
    ''' Returns the attachments whose DipendenteCodice equals the given code. Each item carries only
    ''' Descrizione and FileName, not the employee code. A missing file gives an empty list.
    ''' </summary>
    Public Function LoadAllegati(ByVal DipendenteCodice As Double) As List(Of AllegatoDipendenteClass)
        Dim Lista As New List(Of AllegatoDipendenteClass)
        Dim TabellaAllegati As DataTable = LoadAllegatiTable()
        Dim View As New DataView
        View = New DataView(TabellaAllegati, "DipendenteCodice = " & DipendenteCodice, String.Empty, DataViewRowState.CurrentRows)

        For Each Riga As DataRowView In View
            Dim Allegato As New AllegatoDipendenteClass
            With Allegato
                If Not Riga("Descrizione") Is DBNull.Value Then .Descrizione = Riga("Descrizione").ToString
                If Not Riga("FileName") Is DBNull.Value Then .FileName = Riga("FileName").ToString
            End With
            Lista.Add(Allegato)
        Next

        If Not View Is Nothing Then View.Dispose()
        If Not TabellaAllegati Is Nothing Then TabellaAllegati.Dispose()

        Return Lista
    End Function

    ''' <summary>
    ''' Replaces the employee's attachments rather than appending to them. DeleteAllegati first
    ''' rewrites the file without this employee's rows; only then is the file reloaded and the new
    ''' rows added, so calling this twice with the same list does not duplicate rows. An empty list
    ''' leaves the employee with no attachments. It returns True whenever no exception is raised.
    ''' </summary>
    Public Function SaveAllegati(ByVal DipendenteCodice As Double, ByVal Allegati As List(Of AllegatoDipendenteClass)) As Boolean
        DeleteAllegati(DipendenteCodice)
        Dim Ritorno As Boolean
        Dim TabellaAllegati As DataTable = LoadAllegatiTable()
        For Each Allegato As AllegatoDipendenteClass In Allegati
            Dim Riga As DataRow = TabellaAllegati.Rows.Add()
            Riga.Item("DipendenteCodice") = DipendenteCodice
            Riga.Item("Descrizione") = Allegato.Descrizione
            Riga.Item("FileName") = Allegato.FileName
        Next

        Dim ds As New DataSet
        ds.Tables.Add(TabellaAllegati)
        ds.WriteXml(NomeFileDipendentiAllegati, XmlWriteMode.WriteSchema)
        Ritorno = True
        ds.Tables.Clear()
        ds.Dispose()

        Return Ritorno
    End Function

    ''' <summary>
    ''' Loads the whole file, drops this employee's rows and rewrites the file even when nothing
    ''' matched. It always returns True.
    ''' </summary>
    Public Function DeleteAllegati(ByVal DipendenteCodice As Double) As Boolean
        Dim TabellaAllegati As DataTable = LoadAllegatiTable()

        With TabellaAllegati
            ' Runs from the last index down so that removing a row does not shift the indexes
            ' still to be visited.
            For I As Integer = .Rows.Count - 1 To 0 Step -1
                Dim Riga As DataRow = .Rows(I)
                ' The stored Integer code is widened to Double for the comparison with the
                ' parameter.
                If DirectCast(Riga.Item("DipendenteCodice"), Integer) = DipendenteCodice Then
                    .Rows.Remove(Riga)
                End If
            Next
        End With

        Dim ds As New DataSet
        ds.Tables.Add(TabellaAllegati)
        ds.WriteXml(NomeFileDipendentiAllegati, XmlWriteMode.WriteSchema)
        ds.Tables.Clear()
        ds.Dispose()

        Return True
    End Function

#End Region


End Class

''' <summary>
''' Plain data for one employee as mapped by Dipendenti. Dates use Date.MinValue for not set, and
''' IsAttivo reads that value as an open bound.
''' </summary>
Public Class DipendenteClass

#Region "Proprietà"

    Private _Codice As Integer = 0
    Public Property Codice As Integer
        Get
            Return Me._Codice
        End Get
        Set(ByVal value As Integer)
            If Not value = Me._Codice Then
                Me._Codice = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Unlike the other strings, Cognome and Nome have no initializer, so they start as Nothing
    ''' until assigned.
    ''' </summary>
    Private _Cognome As String
    Public Property Cognome As String
        Get
            Return Me._Cognome
        End Get
        Set(ByVal value As String)
            If Not value = Me._Cognome Then
                Me._Cognome = value
            End If
        End Set
    End Property

    Private _Nome As String
    Public Property Nome As String
        Get
            Return Me._Nome
        End Get
        Set(ByVal value As String)
            If Not value = Me._Nome Then
                Me._Nome = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Surname, one space, then first name. A Nothing part concatenates as empty, so a record with
    ''' only a surname yields the surname followed by a space.
    ''' </summary>
    Public ReadOnly Property NomeCompleto As String
        Get
            Return Me._Cognome & " " & Me._Nome
        End Get
    End Property

    Private _Foto As String = String.Empty
    Public Property Foto As String
        Get
            Return Me._Foto
        End Get
        Set(ByVal value As String)
            If Not value = Me._Foto Then
                Me._Foto = value
            End If
        End Set
    End Property

    Private _DataAssunzione As Date = Date.MinValue
    Public Property DataAssunzione As Date
        Get
            Return Me._DataAssunzione
        End Get
        Set(ByVal value As Date)
            Me._DataAssunzione = value
        End Set
    End Property

    Private _DataLicenziamento As Date = Date.MinValue
    Public Property DataLicenziamento As Date
        Get
            Return Me._DataLicenziamento
        End Get
        Set(ByVal value As Date)
            Me._DataLicenziamento = value
        End Set
    End Property

    Private _DataNascita As Date = Date.MinValue
    Public Property DataNascita As Date
        Get
            Return Me._DataNascita
        End Get
        Set(ByVal value As Date)
            Me._DataNascita = value
        End Set
    End Property

    Private _TipoAssunzione As Integer = 0
    Public Property TipoAssunzione As Integer
        Get
            Return Me._TipoAssunzione
        End Get
        Set(ByVal value As Integer)
            If Not value = Me._TipoAssunzione Then
                Me._TipoAssunzione = value
            End If
        End Set
    End Property

    Private _Matricola As String = String.Empty
    Public Property Matricola As String
        Get
            Return Me._Matricola
        End Get
        Set(ByVal value As String)
            If Not value = Me._Matricola Then
                Me._Matricola = value
            End If
        End Set
    End Property

    Private _Livello As String = String.Empty
    Public Property Livello As String
        Get
            Return Me._Livello
        End Get
        Set(ByVal value As String)
            If Not value = Me._Livello Then
                Me._Livello = value
            End If
        End Set
    End Property

    Private _Qualifica As String = String.Empty
    Public Property Qualifica As String
        Get
            Return Me._Qualifica
        End Get
        Set(ByVal value As String)
            If Not value = Me._Qualifica Then
                Me._Qualifica = value
            End If
        End Set
    End Property

    Private _AutorizzazioneSubAppalto As String = String.Empty
    Public Property AutorizzazioneSubAppalto As String
        Get
            Return Me._AutorizzazioneSubAppalto
        End Get
        Set(ByVal value As String)
            If Not value = Me._AutorizzazioneSubAppalto Then
                Me._AutorizzazioneSubAppalto = value
            End If
        End Set
    End Property

    Private _GeneralitaCommittente As String = String.Empty
    Public Property GeneralitaCommittente As String
        Get
            Return Me._GeneralitaCommittente
        End Get
        Set(ByVal value As String)
            If Not value = Me._GeneralitaCommittente Then
                Me._GeneralitaCommittente = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' True when DataConsiderata lies within the employment period, with both ends inclusive and
    ''' Date.MinValue on either side meaning no limit. Hired before the date with no dismissal date
    ''' gives True; dismissed the day before gives False. When the hiring and dismissal dates are
    ''' equal the result is True for any date, which also covers a record with neither date set.
    ''' </summary>
    Public ReadOnly Property IsAttivo(ByVal DataConsiderata As Date) As Boolean
        Get
            If ((Me.DataAssunzione = Date.MinValue OrElse Me.DataAssunzione <= DataConsiderata) AndAlso (Me.DataLicenziamento = Date.MinValue OrElse Me.DataLicenziamento >= DataConsiderata)) OrElse Me.DataAssunzione = Me.DataLicenziamento Then
                Return True
            End If
            Return False
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Describes one attachment by text and file name; the owning employee is known only from the table
''' row it was loaded from or saved to.
''' </summary>
Public Class AllegatoDipendenteClass
#Region "Proprietà"

    Private _Descrizione As String = String.Empty
    Public Property Descrizione As String
        Get
            Return Me._Descrizione
        End Get
        Set(ByVal value As String)
            Me._Descrizione = value
        End Set
    End Property

    Private _FileName As String = String.Empty
    Public Property FileName As String
        Get
            Return Me._FileName
        End Get
        Set(ByVal value As String)
            Me._FileName = value
        End Set
    End Property


#End Region
End Class
