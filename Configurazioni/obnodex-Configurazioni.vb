' Holds application-wide constants grouped into small classes reached through ConstantsClass, plus
' AntenneImpianti, which keeps per-client installation records in an XML file. AntenneImpianti
' reads the file into the shared dtArchivio table through LoadTable. It answers lookups through
' the shared dvArchivio view or through fresh sorted views, and rewrites the whole file through
' SaveTable after each Save. Each public data method except GetFreeNumber calls LoadTable whenever
' the table is empty, so callers need no explicit load. ConfigurazioniSoftware must be set before
' any of them runs, because the file path comes from it.
Imports FunzioniComuni
Imports SpreadsheetGear

''' <summary>
''' Each property is initialised once when a ConstantsClass is created, so repeated reads of, say,
''' Key on the same instance return the same KeyClass object.
''' </summary>
Public Class ConstantsClass
    Public ReadOnly Property Application As ApplicationClass = New ApplicationClass
    Public ReadOnly Property Site As SiteClass = New SiteClass
    Public ReadOnly Property Messages As MessagesClass = New MessagesClass
    Public ReadOnly Property Key As KeyClass = New KeyClass
    Public ReadOnly Property StandardDescriptions As StandardDescriptionsClass = New StandardDescriptionsClass
    Public ReadOnly Property Screen As ScreenClass = New ScreenClass
    Public ReadOnly Property RegimiFiscali As RegimiFiscaliClass = New RegimiFiscaliClass
    Public ReadOnly Property DescrizioniInLingua As DescrizioniInLinguaClass = New DescrizioniInLinguaClass
End Class
''' <summary>
''' Indici dei testi in Lingue.xml usati per nome (Constants.DescrizioniInLingua.*).
''' </summary>
Public Class DescrizioniInLinguaClass
    Public ReadOnly Property Anno As Integer = 66
    Public ReadOnly Property Annulla As Integer = 6
    Public ReadOnly Property Attenzione_a_partire_da_questo_numero_esistono_delle_fatture As Integer = 1486
    Public ReadOnly Property Attenzione_esistono_fatture_pi_recenti_di_questa_data As Integer = 1487
    Public ReadOnly Property Campi_Speciali As Integer = 134
    Public ReadOnly Property Continuare As Integer = 113
    Public ReadOnly Property Corpo_Fattura As Integer = 89
    Public ReadOnly Property Data As Integer = 97
    Public ReadOnly Property Documento_Fattura As Integer = 1488
    Public ReadOnly Property Documento_PreFattura As Integer = 1489
    Public ReadOnly Property Documento_generato As Integer = 1490
    Public ReadOnly Property E_corretto As Integer = 1491
    Public ReadOnly Property Fattura_Definitiva As Integer = 1492
    Public ReadOnly Property Fattura_Solo_IVA As Integer = 1493
    Public ReadOnly Property Fatture_Automatiche As Integer = 136
    Public ReadOnly Property Fatture_CodiceCliente As Integer = 1494
    Public ReadOnly Property Fatture_Ordine_CodiceCliente As Integer = 1495
    Public ReadOnly Property Fatture_Ordine_RagioneSocialeCliente As Integer = 1496
    Public ReadOnly Property Fatture_RagioneSocialeCliente As Integer = 1497
    Public ReadOnly Property Generazione_di_file_PDF_completata As Integer = 1498
    Public ReadOnly Property Impossibile_continuare As Integer = 139
    Public ReadOnly Property Inserisci As Integer = 135
    Public ReadOnly Property Legenda As Integer = 1499
    Public ReadOnly Property Numero_della_prima_fattura_del_mese As Integer = 1500
    Public ReadOnly Property Opzioni As Integer = 54
    Public ReadOnly Property Ordine_generazione_fatture_periodiche As Integer = 1501
    Public ReadOnly Property ProForma_gia_generata As Integer = 1502
    Public ReadOnly Property Stampa As Integer = 46
    Public ReadOnly Property Stampa_su_PDF As Integer = 928
    Public ReadOnly Property Stampa_su_video As Integer = 93
    Public ReadOnly Property aiuto As Integer = 146
    Public ReadOnly Property archivio As Integer = 1503
    Public ReadOnly Property mese As Integer = 67
    Public ReadOnly Property numero_FATTURA As Integer = 740
End Class
''' <summary>
''' Valori di Opzioni.RegimeFiscale.
''' </summary>
Public Class RegimiFiscaliClass
    ''' <summary>
    ''' Ordinario takes its value from Opzioni.RegimeFiscaleEnum.Normale converted to Integer, so it
    ''' follows any renumbering of that enum member rather than holding a literal of its own.
    ''' </summary>
    Public ReadOnly Property Ordinario As Integer = Opzioni.RegimeFiscaleEnum.Normale
End Class
Public Class ApplicationClass
    Public ReadOnly Property GiorniValiditaTrial As Integer = 30
    ''' <summary>
    ''' NomeSoftware is the one member of these constant classes with a setter, so other code can
    ''' change it at run time; every other value in them is fixed once the object is built.
    ''' </summary>
    Public Property NomeSoftware As String = "obnodex4clean"
    Public ReadOnly Property Versione As String = "2006-2021"
    Public ReadOnly Property Release As String = "10.8"
End Class
Public Class SiteClass
    Public ReadOnly Property WebUrl As String = "www.softwarehouse.example"
    Public ReadOnly Property WebSupport As String = "support@softwarehouse.example"
    Public ReadOnly Property LicenzePath As String = "u3slst"
    Public ReadOnly Property AssistenzePath As String = "u3slst/u3a"
    Public ReadOnly Property ArchiviPath As String = "obnodex4clean"
End Class
Public Class MessagesClass
    Public ReadOnly Property Attenzione As Integer = 101
    Public ReadOnly Property Ricerca As Integer = 129

    Public ReadOnly Property EliminaRigaGrid As Integer = 189

    Public ReadOnly Property Connessione As Integer = 167

    Public ReadOnly Property AllegatiSearch As Integer = 1150
    Public ReadOnly Property AllegatiScan As Integer = 1151
    Public ReadOnly Property AllegatiOpen As Integer = 1152
End Class
''' <summary>
''' Values 6, 46, 93 and 146 also appear in DescrizioniInLinguaClass, under Annulla, Stampa,
''' Stampa_su_video and aiuto.
''' </summary>
Public Class StandardDescriptionsClass
    Public ReadOnly Property Versione As Integer = 1
    Public ReadOnly Property OK As Integer = 47
    Public ReadOnly Property Annulla As Integer = 6

    Public ReadOnly Property VisualizzaFotoForm As Integer = 890

    Public ReadOnly Property Elaborazione As Integer = 1173

    Public ReadOnly Property ExportExcelForm As Integer = 846

    Public ReadOnly Property Help As Integer = 146

    Public ReadOnly Property Nuovo As Integer = 41
    Public ReadOnly Property Salva As Integer = 42
    Public ReadOnly Property Abbandona As Integer = 43
    Public ReadOnly Property Elimina As Integer = 44
    Public ReadOnly Property Trova As Integer = 45
    Public ReadOnly Property Primo As Integer = 774
    Public ReadOnly Property Precedente As Integer = 775
    Public ReadOnly Property Successivo As Integer = 776
    Public ReadOnly Property Ultimo As Integer = 777
    Public ReadOnly Property Excel As Integer = 847
    Public ReadOnly Property Video As Integer = 93
    Public ReadOnly Property Stampa As Integer = 46
End Class
''' <summary>
''' Function-key bindings as Windows Forms Keys values; F2 and F7 are not assigned by this class.
''' </summary>
Public Class KeyClass
    Public ReadOnly Property Help As Keys = Keys.F1
    Public ReadOnly Property Ricerca As Keys = Keys.F3
    Public ReadOnly Property Nuovo As Keys = Keys.F4
    Public ReadOnly Property Clona As Keys = Keys.F6
    Public ReadOnly Property Salva As Keys = Keys.F5
    Public ReadOnly Property Abbandona As Keys = Keys.F8
    Public ReadOnly Property Elimina As Keys = Keys.F9
End Class
''' <summary>
''' Scale factors against a 1024 by 768 reference layout. They are read from My.Computer.Screen, the
''' primary screen, on every access, so a resolution change shows at the next read. Example: a 1920
''' by 1080 screen gives 1920 / 1024 = 1.875 and 1080 / 768 = 1.40625.
''' </summary>
Public Class ScreenClass
    Public ReadOnly Property Width_FattoreMoltiplicativo As Double
        Get
            ' In Visual Basic the / operator on two integers yields a Double, so the factor keeps
            ' its fractional part instead of being truncated.
            Return My.Computer.Screen.Bounds.Width / 1024
        End Get
    End Property
    Public ReadOnly Property Height_FattoreMoltiplicativo As Double
        Get
            Return My.Computer.Screen.Bounds.Height / 768
        End Get
    End Property
End Class

''' <summary>
''' Keeps installation records in dtArchivio, one row per record. Rows are keyed by the ID column
''' and tied to a client through ClienteCodice.
''' </summary>
Public Class AntenneImpianti
    ''' <summary>
    ''' Must be assigned before LoadTable, SaveTable or any method that reaches them, since
    ''' FileArchivio reads PercorsoFilesDB from it.
    ''' </summary>
    Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ReadOnly FunzioniStringhe As New FormattaStringhe
    ReadOnly FunzioniFiles As New GestioneFiles
    ReadOnly NomeXml As String = "ClientiAntenneImpianti.xml"
    ReadOnly Property FileArchivio As String
        Get
            ' The folder path and NomeXml are joined with no separator added, so PercorsoFilesDB
            ' must already end with a path separator or the file name is glued onto the last
            ' folder name.
            Return ConfigurazioniSoftware.PercorsoFilesDB & NomeXml
        End Get
    End Property
    ''' <summary>
    ''' The other methods assume this table carries the columns LoadTable defines; a table assigned
    ''' from outside without them breaks every lookup and Save.
    ''' </summary>
    Property dtArchivio As DataTable = New DataTable
    ''' <summary>
    ''' Created by LoadTable. GetAntennaImpiantoRow and GetAntennaImpianto_ByParameter overwrite its
    ''' RowFilter on each call, so the filter from the last lookup stays on it until the next one.
    ''' </summary>
    Dim dvArchivio As DataView

    ''' <summary>
    ''' Defines the schema once, reloads the rows from FileArchivio when the file exists, then
    ''' rebuilds dvArchivio over the table. It can be called again safely, because the column step
    ''' is skipped once columns exist.
    ''' </summary>
    Sub LoadTable()
        With dtArchivio.Columns
            ' Columns are added only while none exist, since adding a column name already present
            ' throws. The names and types here must match the schema SaveTable writes into the
            ' file.
            If .Count = 0 Then
                .Add("ID", GetType(Integer))
                .Add("ClienteCodice", GetType(Integer))

                .Add("Indirizzo", GetType(String))
                .Add("Cap", GetType(String))
                .Add("Citta", GetType(String))
                .Add("Provincia", GetType(String))

                .Add("AntennaModello", GetType(String))
                .Add("AntennaMac", GetType(String))
                .Add("AntennaSeriale", GetType(String))
                .Add("AntennaBts", GetType(String))

                .Add("RouterModello", GetType(String))
                .Add("RouterMac", GetType(String))
                .Add("RouterSeriale", GetType(String))
                .Add("RouterSeriale2", GetType(String))
                .Add("RouterCella", GetType(String))

                .Add("DataInstallazione", GetType(Date))
                .Add("DataAttivazione", GetType(Date))
                .Add("DataScadenza", GetType(Date))
                .Add("DataContratto", GetType(Date))
                .Add("ContrattoCodice", GetType(String))

                .Add("LineaTipo", GetType(String))
                .Add("IpStatico", GetType(String))
                .Add("HasIpTv", GetType(Boolean))
                .Add("IpTvDataAttivazione", GetType(Date))
                .Add("IpTvDataScadenza", GetType(Date))
                .Add("IpTvSeriale", GetType(String))


                .Add("VoipNumeroProvenienza", GetType(String))
                .Add("VoipOperatoreProvenienza", GetType(String))
                .Add("VoipCodiceMigrazione", GetType(String))
                .Add("VoipUserID", GetType(String))
                .Add("VoipPassword", GetType(String))
                .Add("VoipDataAttivazione", GetType(Date))
                .Add("VoipTipoApparecchio", GetType(String))

                .Add("Note", GetType(String))
            End If
        End With

        ' With no file the table keeps its columns and no rows.
        If FunzioniFiles.File.TestaEsistenza(FileArchivio) = True Then
            'Vuoto il DataTable
            dtArchivio.Rows.Clear()

            ' FastOpenXml receives the table inside a list together with the file path. dtArchivio
            ' itself is never reassigned, so references to it held elsewhere still point at the
            ' loaded table.
            Dim ResultTables As New List(Of DataTable)
            ResultTables.Add(dtArchivio)
            ConfigurazioniSoftware.FastOpenXml(ResultTables, FileArchivio)
        End If

        ' The view is rebuilt after each load with no filter and no sort, so lookups start from
        ' plain table order. CurrentRows leaves deleted rows out.
        dvArchivio = New DataView(dtArchivio, String.Empty, String.Empty, DataViewRowState.CurrentRows)
    End Sub
    ''' <summary>
    ''' Returns the live DataRow for ID, so writing to it changes dtArchivio directly; it returns
    ''' Nothing when no current row has that ID.
    ''' </summary>
    Private Function GetAntennaImpiantoRow(ID As Integer) As DataRow
        ' This load condition recurs in the data methods. An empty table is treated as not yet
        ' loaded, so a file with no rows is read again on every call.
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then LoadTable()

        ' ID is an Integer, so the concatenation always forms a valid filter expression, e.g. "ID
        ' = 42".
        dvArchivio.RowFilter = "ID = " & ID.ToString

        If dvArchivio.Count > 0 Then
            Return dvArchivio(0).Row
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Builds a filter from the non-zero parameters joined with AND and copies the first matching
    ''' row into a new AntennaImpiantoClass. ID 0 and ClienteCodice 12 give "ClienteCodice = 12" and
    ''' return that client's first row in table order. ID 5 and ClienteCodice 12 give "ID = 5 AND
    ''' ClienteCodice = 12". With both at 0 the filter is empty and the table's first row comes
    ''' back. With no match the object is returned as constructed.
    ''' </summary>
    Public Function GetAntennaImpianto_ByParameter(Optional ID As Integer = 0, Optional ClienteCodice As Integer = 0) As AntennaImpiantoClass
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then LoadTable()

        Dim rAntennaImpianto As New AntennaImpiantoClass

        If dtArchivio.Rows.Count > 0 Then
            Dim Filter As String = String.Empty
            If ID > 0 Then Filter &= "ID = " & ID.ToString
            If ClienteCodice > 0 Then
                If Filter.Length > 0 Then
                    Filter &= " AND "
                End If
                Filter &= "ClienteCodice = " & ClienteCodice.ToString
            End If

            dvArchivio.RowFilter = Filter
            If dvArchivio.Count > 0 Then
                ' Columns holding DBNull are skipped, so those properties keep whatever
                ' AntennaImpiantoClass gives them on construction. ID and ClienteCodice are copied
                ' with no DBNull check.
                With rAntennaImpianto
                    .ID = dvArchivio(0)("ID")
                    .ClienteID = dvArchivio(0)("ClienteCodice")

                    If dvArchivio(0)("Indirizzo") IsNot DBNull.Value Then .Indirizzo = dvArchivio(0)("Indirizzo").ToString
                    If dvArchivio(0)("Cap") IsNot DBNull.Value Then .Cap = dvArchivio(0)("Cap").ToString
                    If dvArchivio(0)("Citta") IsNot DBNull.Value Then .Citta = dvArchivio(0)("Citta").ToString
                    If dvArchivio(0)("Provincia") IsNot DBNull.Value Then .Provincia = dvArchivio(0)("Provincia").ToString

                    If dvArchivio(0)("AntennaModello") IsNot DBNull.Value Then .AntennaModello = dvArchivio(0)("AntennaModello").ToString
                    If dvArchivio(0)("AntennaMac") IsNot DBNull.Value Then .AntennaMac = dvArchivio(0)("AntennaMac").ToString
                    If dvArchivio(0)("AntennaSeriale") IsNot DBNull.Value Then .AntennaSeriale = dvArchivio(0)("AntennaSeriale").ToString
                    If dvArchivio(0)("AntennaBts") IsNot DBNull.Value Then .AntennaBts = dvArchivio(0)("AntennaBts").ToString

                    If dvArchivio(0)("RouterModello") IsNot DBNull.Value Then .RouterModello = dvArchivio(0)("RouterModello").ToString
                    If dvArchivio(0)("RouterMac") IsNot DBNull.Value Then .RouterMac = dvArchivio(0)("RouterMac").ToString
                    If dvArchivio(0)("RouterSeriale") IsNot DBNull.Value Then .RouterSeriale = dvArchivio(0)("RouterSeriale").ToString
                    If dvArchivio(0)("RouterSeriale2") IsNot DBNull.Value Then .RouterSeriale2 = dvArchivio(0)("RouterSeriale2").ToString
                    If dvArchivio(0)("RouterCella") IsNot DBNull.Value Then .RouterCella = dvArchivio(0)("RouterCella").ToString

                    If dvArchivio(0)("DataInstallazione") IsNot DBNull.Value Then .DataInstallazione = dvArchivio(0)("DataInstallazione")
                    If dvArchivio(0)("DataAttivazione") IsNot DBNull.Value Then .DataAttivazione = dvArchivio(0)("DataAttivazione")
                    If dvArchivio(0)("DataScadenza") IsNot DBNull.Value Then .DataScadenza = dvArchivio(0)("DataScadenza")
                    If dvArchivio(0)("DataContratto") IsNot DBNull.Value Then .DataContratto = dvArchivio(0)("DataContratto")
                    If dvArchivio(0)("ContrattoCodice") IsNot DBNull.Value Then .ContrattoCodice = dvArchivio(0)("ContrattoCodice").ToString

                    If dvArchivio(0)("LineaTipo") IsNot DBNull.Value Then .LineaTipo = dvArchivio(0)("LineaTipo").ToString
                    If dvArchivio(0)("IpStatico") IsNot DBNull.Value Then .IpStatico = dvArchivio(0)("IpStatico").ToString
                    If dvArchivio(0)("HasIpTv") IsNot DBNull.Value Then .HasIpTv = dvArchivio(0)("HasIpTv")

                    If dvArchivio(0)("IpTvDataAttivazione") IsNot DBNull.Value Then .IpTvDataAttivazione = dvArchivio(0)("IpTvDataAttivazione")
                    If dvArchivio(0)("IpTvDataScadenza") IsNot DBNull.Value Then .IpTvDataScadenza = dvArchivio(0)("IpTvDataScadenza")
                    If dvArchivio(0)("IpTvSeriale") IsNot DBNull.Value Then .IpTvSeriale = dvArchivio(0)("IpTvSeriale").ToString

                    If dvArchivio(0)("VoipNumeroProvenienza") IsNot DBNull.Value Then .VoipNumeroProvenienza = dvArchivio(0)("VoipNumeroProvenienza").ToString
                    If dvArchivio(0)("VoipOperatoreProvenienza") IsNot DBNull.Value Then .VoipOperatoreProvenienza = dvArchivio(0)("VoipOperatoreProvenienza").ToString
                    If dvArchivio(0)("VoipCodiceMigrazione") IsNot DBNull.Value Then .VoipCodiceMigrazione = dvArchivio(0)("VoipCodiceMigrazione").ToString
                    If dvArchivio(0)("VoipUserID") IsNot DBNull.Value Then .VoipUserID = dvArchivio(0)("VoipUserID").ToString
                    If dvArchivio(0)("VoipPassword") IsNot DBNull.Value Then .VoipPassword = dvArchivio(0)("VoipPassword").ToString
                    If dvArchivio(0)("VoipDataAttivazione") IsNot DBNull.Value Then .VoipDataAttivazione = dvArchivio(0)("VoipDataAttivazione")
                    If dvArchivio(0)("VoipTipoApparecchio") IsNot DBNull.Value Then .VoipTipoApparecchio = dvArchivio(0)("VoipTipoApparecchio").ToString

                    If dvArchivio(0)("Note") IsNot DBNull.Value Then .Note = dvArchivio(0)("Note").ToString
                End With
            End If
        End If
        Return rAntennaImpianto
    End Function
    ''' <summary>
    ''' Returns one more than the highest ID: IDs 3, 7 and 5 give 8, and an empty table gives 1.
    ''' Gaps left below the maximum are not reused. It does not call LoadTable, so it reads whatever
    ''' dtArchivio holds at that moment; Save loads before calling it.
    ''' </summary>
    Public Function GetFreeNumber() As Integer
        Dim NumeroLibero As Integer

        If dtArchivio.Rows.Count > 0 Then
            ' Sorting descending by ID puts the highest ID at index 0.
            Dim dvPrelevi As New DataView(dtArchivio, String.Empty, "ID DESC", DataViewRowState.CurrentRows)
            NumeroLibero = CInt(dvPrelevi(0).Row("ID")) + 1
        Else
            NumeroLibero = 1
        End If
        Return NumeroLibero
    End Function

    ''' <summary>
    ''' Returns the distinct non-blank values of column Campo in sorted order. Campo must name an
    ''' existing column, because it is used as the view's sort expression.
    ''' </summary>
    Public Function GetValoriPresenti(Campo As String) As Specialized.StringCollection
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then LoadTable()

        Dim ValoriPresenti As System.Collections.Specialized.StringCollection = New System.Collections.Specialized.StringCollection
        Dim dv As DataView = New DataView(dtArchivio, String.Empty, Campo, DataViewRowState.CurrentRows)
        Dim ValorePrecedente As String = String.Empty
        For Each riga As DataRowView In dv
            ' Blank values are skipped. Values are compared lowercased with trailing spaces
            ' removed, and only against the previous one, which works because the sort places
            ' equal values next to each other. Example: "Roma", "roma " and "Milano" sort as
            ' Milano, Roma, roma, since DataTable comparison ignores case by default, and they
            ' yield Milano and Roma. The first spelling in each run is kept, along with any
            ' leading spaces.
            If riga(Campo) IsNot DBNull.Value AndAlso riga(Campo).ToString.Trim.Length > 0 Then
                If riga(Campo).ToString.TrimEnd.ToLower <> ValorePrecedente Then
                    ValoriPresenti.Add(riga(Campo).ToString.TrimEnd)
                End If
                ' Updated only for non-blank rows, so a blank row between two equal values does
                ' not split their run.
                ValorePrecedente = riga(Campo).ToString.TrimEnd.ToLower
            End If
        Next
        Return ValoriPresenti
    End Function

    ''' <summary>
    ''' Converts every current row into a new AntennaImpiantoClass, ordered by ClienteCodice and
    ''' then ID, so one client's records come together in ascending ID. The objects are copies;
    ''' changing them does not touch dtArchivio until one is passed to Save.
    ''' </summary>
    Public Function Load() As List(Of AntennaImpiantoClass)
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then LoadTable()

        Dim Impianti As New List(Of AntennaImpiantoClass)

        Dim dvImpianti As New DataView(dtArchivio, String.Empty, "ClienteCodice, ID", DataViewRowState.CurrentRows)
        For Each riga As DataRowView In dvImpianti
            Dim rAntennaImpianto As New AntennaImpiantoClass
            ' Same column-to-property mapping as GetAntennaImpianto_ByParameter. A column added in
            ' LoadTable needs handling here, there and in Save.
            With riga
                rAntennaImpianto.ID = .Item("ID")
                rAntennaImpianto.ClienteID = .Item("ClienteCodice")

                If .Item("Indirizzo") IsNot DBNull.Value Then rAntennaImpianto.Indirizzo = .Item("Indirizzo").ToString
                If .Item("Cap") IsNot DBNull.Value Then rAntennaImpianto.Cap = .Item("Cap").ToString
                If .Item("Citta") IsNot DBNull.Value Then rAntennaImpianto.Citta = .Item("Citta").ToString
                If .Item("Provincia") IsNot DBNull.Value Then rAntennaImpianto.Provincia = .Item("Provincia").ToString

                If .Item("AntennaModello") IsNot DBNull.Value Then rAntennaImpianto.AntennaModello = .Item("AntennaModello").ToString
                If .Item("AntennaMac") IsNot DBNull.Value Then rAntennaImpianto.AntennaMac = .Item("AntennaMac").ToString
                If .Item("AntennaSeriale") IsNot DBNull.Value Then rAntennaImpianto.AntennaSeriale = .Item("AntennaSeriale").ToString
                If .Item("AntennaBts") IsNot DBNull.Value Then rAntennaImpianto.AntennaBts = .Item("AntennaBts").ToString

                If .Item("RouterModello") IsNot DBNull.Value Then rAntennaImpianto.RouterModello = .Item("RouterModello").ToString
                If .Item("RouterMac") IsNot DBNull.Value Then rAntennaImpianto.RouterMac = .Item("RouterMac").ToString
                If .Item("RouterSeriale") IsNot DBNull.Value Then rAntennaImpianto.RouterSeriale = .Item("RouterSeriale").ToString
                If .Item("RouterSeriale2") IsNot DBNull.Value Then rAntennaImpianto.RouterSeriale2 = .Item("RouterSeriale2").ToString
                If .Item("RouterCella") IsNot DBNull.Value Then rAntennaImpianto.RouterCella = .Item("RouterCella").ToString

                If .Item("DataInstallazione") IsNot DBNull.Value Then rAntennaImpianto.DataInstallazione = .Item("DataInstallazione")
                If .Item("DataAttivazione") IsNot DBNull.Value Then rAntennaImpianto.DataAttivazione = .Item("DataAttivazione")
                If .Item("DataScadenza") IsNot DBNull.Value Then rAntennaImpianto.DataScadenza = .Item("DataScadenza")
                If .Item("DataContratto") IsNot DBNull.Value Then rAntennaImpianto.DataContratto = .Item("DataContratto")
                If .Item("ContrattoCodice") IsNot DBNull.Value Then rAntennaImpianto.ContrattoCodice = .Item("ContrattoCodice").ToString

                If .Item("LineaTipo") IsNot DBNull.Value Then rAntennaImpianto.LineaTipo = .Item("LineaTipo").ToString
                If .Item("IpStatico") IsNot DBNull.Value Then rAntennaImpianto.IpStatico = .Item("IpStatico").ToString
                If .Item("HasIpTv") IsNot DBNull.Value Then rAntennaImpianto.HasIpTv = .Item("HasIpTv")

                If .Item("IpTvDataAttivazione") IsNot DBNull.Value Then rAntennaImpianto.IpTvDataAttivazione = .Item("IpTvDataAttivazione")
                If .Item("IpTvDataScadenza") IsNot DBNull.Value Then rAntennaImpianto.IpTvDataScadenza = .Item("IpTvDataScadenza")
                If .Item("IpTvSeriale") IsNot DBNull.Value Then rAntennaImpianto.IpTvSeriale = .Item("IpTvSeriale").ToString

                If .Item("VoipNumeroProvenienza") IsNot DBNull.Value Then rAntennaImpianto.VoipNumeroProvenienza = .Item("VoipNumeroProvenienza").ToString
                If .Item("VoipOperatoreProvenienza") IsNot DBNull.Value Then rAntennaImpianto.VoipOperatoreProvenienza = .Item("VoipOperatoreProvenienza").ToString
                If .Item("VoipCodiceMigrazione") IsNot DBNull.Value Then rAntennaImpianto.VoipCodiceMigrazione = .Item("VoipCodiceMigrazione").ToString
                If .Item("VoipUserID") IsNot DBNull.Value Then rAntennaImpianto.VoipUserID = .Item("VoipUserID").ToString
                If .Item("VoipPassword") IsNot DBNull.Value Then rAntennaImpianto.VoipPassword = .Item("VoipPassword").ToString
                If .Item("VoipDataAttivazione") IsNot DBNull.Value Then rAntennaImpianto.VoipDataAttivazione = .Item("VoipDataAttivazione")
                If .Item("VoipTipoApparecchio") IsNot DBNull.Value Then rAntennaImpianto.VoipTipoApparecchio = .Item("VoipTipoApparecchio").ToString

                If .Item("Note") IsNot DBNull.Value Then rAntennaImpianto.Note = .Item("Note").ToString
            End With
            Impianti.Add(rAntennaImpianto)
        Next
        Return Impianti
    End Function

    ''' <summary>
    ''' ID 0 marks a new record: it gets GetFreeNumber and a new appended row, and the number is
    ''' written back into the passed object so the caller sees it. Any other ID selects the existing
    ''' row with that ID, which is overwritten. All columns are then assigned from the object, and
    ''' the whole table is written to the file.
    ''' </summary>
    Sub Save(AntennaImpianto As AntennaImpiantoClass)
        If dtArchivio Is Nothing OrElse dtArchivio.Rows.Count = 0 Then LoadTable()

        Dim NewRecord As DataRow
        If AntennaImpianto.ID = 0 Then
            ' The number is chosen while the table still holds only complete rows; the row added
            ' next starts empty and gets its ID from the assignments below.
            AntennaImpianto.ID = GetFreeNumber()
            ' Rows.Add with no arguments appends a row of default values to the table at once, so
            ' it is already part of dtArchivio when its fields are set.
            NewRecord = dtArchivio.Rows.Add()
        Else
            NewRecord = GetAntennaImpiantoRow(AntennaImpianto.ID)
        End If

        With AntennaImpianto
            NewRecord.Item("ID") = .ID
            NewRecord.Item("ClienteCodice") = .ClienteID

            NewRecord.Item("Indirizzo") = .Indirizzo
            NewRecord.Item("Cap") = .Cap
            NewRecord.Item("Citta") = .Citta
            NewRecord.Item("Provincia") = .Provincia

            NewRecord.Item("AntennaModello") = .AntennaModello
            NewRecord.Item("AntennaMac") = .AntennaMac
            NewRecord.Item("AntennaSeriale") = .AntennaSeriale
            NewRecord.Item("AntennaBts") = .AntennaBts

            NewRecord.Item("RouterModello") = .RouterModello
            NewRecord.Item("RouterMac") = .RouterMac
            NewRecord.Item("RouterSeriale") = .RouterSeriale
            NewRecord.Item("RouterSeriale2") = .RouterSeriale2
            NewRecord.Item("RouterCella") = .RouterCella

            NewRecord.Item("DataInstallazione") = .DataInstallazione
            NewRecord.Item("DataAttivazione") = .DataAttivazione
            NewRecord.Item("DataScadenza") = .DataScadenza
            NewRecord.Item("DataContratto") = .DataContratto
            NewRecord.Item("ContrattoCodice") = .ContrattoCodice

            NewRecord.Item("LineaTipo") = .LineaTipo
            NewRecord.Item("IpStatico") = .IpStatico
            NewRecord.Item("HasIpTv") = .HasIpTv
            NewRecord.Item("IpTvDataAttivazione") = .IpTvDataAttivazione
            NewRecord.Item("IpTvDataScadenza") = .IpTvDataScadenza
            NewRecord.Item("IpTvSeriale") = .IpTvSeriale

            NewRecord.Item("VoipNumeroProvenienza") = .VoipNumeroProvenienza
            NewRecord.Item("VoipOperatoreProvenienza") = .VoipOperatoreProvenienza
            NewRecord.Item("VoipCodiceMigrazione") = .VoipCodiceMigrazione
            NewRecord.Item("VoipUserID") = .VoipUserID
            NewRecord.Item("VoipPassword") = .VoipPassword
            NewRecord.Item("VoipDataAttivazione") = .VoipDataAttivazione
            NewRecord.Item("VoipTipoApparecchio") = .VoipTipoApparecchio

            NewRecord.Item("Note") = .Note
        End With

        ' Every Save rewrites the full file, not just the changed row, so the file always mirrors
        ' the whole in-memory table.
        SaveTable()
    End Sub
    ''' <summary>
    ''' Writes dtArchivio with its schema into FileArchivio, replacing the file's content. Writing
    ''' the schema lets Date, Boolean and Integer columns read back with their types.
    ''' </summary>
    Sub SaveTable()
        Dim dsClienti As New DataSet
        With dsClienti
            ' A DataTable can belong to only one DataSet at a time. Tables.Clear removes it before
            ' the DataSet is disposed, so the next SaveTable can add it again. dtArchivio must not
            ' already sit in another DataSet when this runs.
            .Tables.Add(dtArchivio)
            .WriteXml(FileArchivio, System.Data.XmlWriteMode.WriteSchema)
            .Tables.Clear()
            .Dispose()
        End With
    End Sub

End Class
