' Fills Word templates containing <<Name>> placeholders from the program's data, producing quotes,
' per-client account statements, an invoice register, withholding certifications, sworn
' declarations and employee badges as .doc or .pdf files. Most routines load records through the
' Configurazioni classes, flatten them into a DataTable and walk a DataView sorted by a reference
' column, one row at a time. A new document is opened when the reference changes, a template table
' row is cloned for each further row, and the file is saved when the next row's reference differs.
' Spire.Doc does the document work except in AttoNotorietaRun and DipendentiTesserinoRun, which
' drive Word itself through NetOffice. Every run reports progress through the three events, and
' ConfigurazioniSoftware must be set first because every method reads it.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Imports NetOffice
Imports Spire.Doc
Imports FunzioniComuni
Imports Configurazioni
Imports Reports
Imports Ricerca
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports Spire.Doc.Fields
Imports Spire.Doc.Documents

''' <summary>
''' Keeps only the shared configuration, a file helper and a default output format between calls.
''' The public Run methods share no other state, so they can be called in any order and more than
''' once.
''' </summary>
Public Class ExportToWord

    ''' <summary>
    ''' Raised once per run, before the per-item work, with the number of steps to expect. The
    ''' number differs by method: the IDs passed to PreventivoRun, the distinct clients in
    ''' EstrattoContoRun, the view rows in the register and certification runs, and the employee IDs
    ''' for badges.
    ''' </summary>
    Public Event IniziaElaborazione(MaxRecord As Integer)
    ''' <summary>
    ''' Raised once per processed item with a label for the user: a client name, a lowercased
    ''' reference, an invoice number and date, or an employee name.
    ''' </summary>
    Public Event ContinuaElaborazione(ExecuteRecord As String)
    ''' <summary>
    ''' Raised from each run's Finally block, so listeners get it after a caught error as well as
    ''' after success. A run that fails while loading data, before its Try, never raises it.
    ''' </summary>
    Public Event ElaborazioneTerminata()

    ''' <summary>
    ''' Has no default and stays Nothing until the caller sets the property. Every method reads
    ''' paths, options, the current user, localized texts and the log from it.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Supplies GetValidName for the output file names and TestaEsistenza for the cached logo in
    ''' StampaIntestazioneAzienda_Complete.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New GestioneFiles

    Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Word. Only AttoNotorietaRun and DipendentiTesserinoRun read this property. The
    ''' other runs take an ExportFormat parameter that hides it inside their bodies, and
    ''' PreventivoRun always writes .doc.
    ''' </summary>
    Private _ExportFormat As constExportFormat = constExportFormat.Word
    Property ExportFormat As constExportFormat
        Get
            Return _ExportFormat
        End Get
        Set(value As constExportFormat)
            _ExportFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Builds one .doc per quote ID from the quote template: company header and logo, number and
    ''' place/date, client block, the quote's HTML body and the stamp. Each file is saved in
    ''' SavingPath under the client's sanitized company name and then opened with the program
    ''' associated with .doc. Two quotes for the same client name use the same file path.
    ''' </summary>
    Sub PreventivoRun(IDs As List(Of GenericListClass), SavingPath As String)


        Dim ObjPreventivi As New Configurazioni.Preventivi
        ObjPreventivi.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' Raised before the Try, so the progress count is IDs.Count even if a quote later fails
        ' and stops the loop.
        RaiseEvent IniziaElaborazione(IDs.Count)
        Try
            ConfigurazioniSoftware.GestioneLog.Add("PreventivoRun Start")

            ' The folder and the option's file name are joined without a separator, so
            ' PercorsoFilesDoc must end with one. SavingPath follows the same rule wherever it is
            ' used below.
            Dim TemplatePath As String = ConfigurazioniSoftware.PercorsoFilesDoc & ConfigurazioniSoftware.CurrentOptions.Preventivo_Template
            ConfigurazioniSoftware.GestioneLog.Add("OpenFile " & TemplatePath)

            For Each item As GenericListClass In IDs


                Dim PreventivoItem As DocumentoClass = ObjPreventivi.GetPreventivo(item.ID)

                RaiseEvent ContinuaElaborazione(PreventivoItem.ClienteRagioneSociale)

                ' Each quote starts from a new empty document and inserts the template file into
                ' it. Every quote therefore gets untouched placeholders, whatever was replaced in
                ' the previous quote.
                Dim ObjDoc As Spire.Doc.Document = New Spire.Doc.Document
                ObjDoc.InsertTextFromFile(TemplatePath, FileFormat.Auto)

                ' The template must contain <<Societa_LogoBig>> and <<Societa_LogoSmall>>. The
                ' header routine calls GetAsOneRange on their search results, so a missing
                ' placeholder raises an exception that ends the whole run in the Catch below.
                StampaIntestazioneAzienda_Complete(ObjDoc)

                ' The two flags passed to Spire's Replace are case-insensitive and whole-word
                ' matching. Replace acts on every occurrence in the document, so a placeholder
                ' repeated in the template is filled everywhere.
                ObjDoc.Replace("<<Preventivo_Numero>>", PreventivoItem.NumeroPreventivo, False, True)
                ' The date uses the current culture's full month name: a two-digit day, the month
                ' name and a four-digit year, preceded by the user's city and a space.
                ObjDoc.Replace("<<Preventivo_Data>>", ConfigurazioniSoftware.CurrentUser.Citta & " " & PreventivoItem.Data.ToString("dd MMMM yyyy"), False, True)

                ObjDoc.Replace("<<Cliente_RagioneSociale>>", PreventivoItem.ClienteRagioneSociale, False, True)
                ObjDoc.Replace("<<Cliente_Indirizzo>>", PreventivoItem.ClienteIndirizzo, False, True)

                ' Assembles "CAP City (Province) ", adding each part only when it is non-empty and
                ' keeping the trailing space. For example, CAP "12345", an empty city and province
                ' "XX" give "12345 (XX) ". The three fields must not be Nothing, because Length is
                ' read directly.
                Dim ClienteCitta = String.Empty
                If PreventivoItem.ClienteCAP.Length > 0 Then ClienteCitta = ClienteCitta & PreventivoItem.ClienteCAP & " "
                If PreventivoItem.ClienteCitta.Length > 0 Then ClienteCitta = ClienteCitta & PreventivoItem.ClienteCitta & " "
                If PreventivoItem.ClienteProvincia.Length > 0 Then ClienteCitta = ClienteCitta & "(" & PreventivoItem.ClienteProvincia & ") "

                ObjDoc.Replace("<<Cliente_Citta>>", ClienteCitta, False, True)

                ObjDoc.Replace("<<Cliente_PartitaIva>>", PreventivoItem.ClientePartitaIVA, False, True)
                ObjDoc.Replace("<<Cliente_CodiceFiscale>>", PreventivoItem.ClienteCodiceFiscale, False, True)

                ' The template must contain <<Documento_Descrizione>>. Its range is taken before
                ' the text is removed, because the range is needed to reach the owning paragraph.
                Dim TestoFind As TextRange = ObjDoc.FindString("<<Documento_Descrizione>>", False, True).GetAsOneRange

                ' The placeholder is cleared first and the HTML body is then appended at the end
                ' of the same paragraph. Any other text in that paragraph therefore comes before
                ' the body.
                TestoFind.OwnerParagraph.Replace("<<Documento_Descrizione>>", String.Empty, False, True)
                TestoFind.OwnerParagraph.AppendHTML(PreventivoItem.CorpoFattura)

                ' The stamp is placed last, after the body, and needs the <<Societa_TimbroFirma>>
                ' placeholder in the template.
                StampaTimbroFirma(ObjDoc)

                Dim PreventivoFileName As String = FunzioniFiles.File.GetValidName(PreventivoItem.ClienteRagioneSociale)

                ObjDoc.SaveToFile(SavingPath & PreventivoFileName & ".doc", FileFormat.Doc)

                ' The document is closed before Process.Start, so the shell opens the saved file
                ' rather than the in-memory copy. This opens one viewer window per quote.
                ObjDoc.Close()
                Process.Start(SavingPath & PreventivoFileName & ".doc")

            Next

            ConfigurazioniSoftware.GestioneLog.Add("PreventivoRun End")

        Catch ex As Exception

            ' Any exception ends the loop. Files saved for earlier quotes stay on disk and the
            ' rest are not produced.
            MessageBox.Show(ex.ToString, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            ConfigurazioniSoftware.GestioneLog.Add(ex.ToString)

        Finally
            ' This block runs after success and after a caught error. It forces a collection and
            ' waits for finalizers, then saves the log table and signals the end.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ConfigurazioniSoftware.GestioneLog.SaveTable()
            RaiseEvent ElaborazioneTerminata()
        End Try

    End Sub

    ''' <summary>
    ''' Lists instalments due from FromDate's month up to the current month, one document per
    ''' reference. The reference is the client, or the client's administrator when the client has
    ''' one and the Cliente template is not chosen. Each document gets a row per instalment and a
    ''' total. Data gathering happens before the Try, so errors there reach the caller without the
    ''' message box.
    ''' </summary>
    Sub EstrattoContoRun(ByVal FromDate As Date, ByVal SavingPath As String, ByVal ExportFormat As constExportFormat, ByVal ExportTemplate As constExportTemplate)

        Dim ObjPagamenti As New Pagamenti
        ObjPagamenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        Dim ObjClienti As New Configurazioni.Clienti
        ObjClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        Dim ObjFatture As New Configurazioni.Fatture
        ObjFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        Dim ObjAmministratori As New Configurazioni.Amministratori
        ObjAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' Only FromDate's month and year are used. The end of the range is always the current
        ' month and year.
        Dim InizioMese As Integer = FromDate.Month
        Dim InizioAnno As Integer = FromDate.Year

        Dim Pagamenti As List(Of PagamentoClass) = ObjPagamenti.Load(InizioMese, InizioAnno, Now.Date.Month, Now.Date.Year, False, 0)

        Dim ScadenzeTbl As New DataTable
        With ScadenzeTbl.Columns
            .Add("Cliente", GetType(System.String))
            .Add("Riferimento", GetType(System.String))
            .Add("Indirizzo", GetType(System.String))
            .Add("Citta", GetType(System.String))
            .Add("DataFattura", GetType(System.DateTime))
            .Add("NumeroFattura", GetType(System.Int64))
            .Add("DataScadenza", GetType(System.DateTime))
            .Add("ImportoScadenza", GetType(System.Double))
        End With

        Dim clientiFiltrati As New List(Of Integer)
        ' Blank entries are skipped and the rest are converted to Integer implicitly when added.
        ' For example, "3,,7" yields 3 and 7. A non-numeric entry throws before the Try, so the
        ' caller receives the exception.
        Dim clientiArr() As String = ConfigurazioniSoftware.CurrentOptions.EstrattoContoClienti_ClientiID.Split(",")
        For Each c As String In clientiArr
            If c.Trim.Length > 0 Then clientiFiltrati.Add(c)
        Next


        ' Caches client records by ID, so GetCliente_ByCodice runs once per client. Its final
        ' count is also the progress maximum.
        Dim ClientiKeyValue As New Dictionary(Of Integer, ClienteClass)

        Dim SelezionatoCheckClienti As Boolean = False

        For Each riga As PagamentoClass In Pagamenti

            ' An empty filter selects every payment. Otherwise the payment's client ID must appear
            ' in the list, found by a linear search.
            If clientiFiltrati.Count = 0 Then SelezionatoCheckClienti = True Else SelezionatoCheckClienti = False
            If SelezionatoCheckClienti = False Then
                For Each ID As Integer In clientiFiltrati
                    If ID = riga.ClienteID Then
                        SelezionatoCheckClienti = True
                        Exit For
                    End If
                Next
            End If

            If SelezionatoCheckClienti = True Then

                If ClientiKeyValue.ContainsKey(riga.ClienteID) = False Then
                    ClientiKeyValue.Add(riga.ClienteID, ObjClienti.GetCliente_ByCodice(riga.ClienteID))
                End If

                Dim row As DataRow = ScadenzeTbl.Rows.Add()
                row("Cliente") = riga.Cliente
                ' The reference decides grouping. With no administrator (ID 0), or with the
                ' Cliente template, it is the client's name. Otherwise it is the administrator's
                ' description. For example, two clients with the same nonzero administrator ID
                ' both get that description and land in one document.
                If ClientiKeyValue(riga.ClienteID).AmministratoreID = 0 OrElse ExportTemplate = constExportTemplate.EstrattoConto_Cliente Then
                    row("Riferimento") = riga.Cliente
                Else
                    ' The administrator is looked up again for every row of such a client, not
                    ' cached.
                    row("Riferimento") = ObjAmministratori.GetAmministratore_ByParameter(ClientiKeyValue(riga.ClienteID).AmministratoreID, "", "", "", "", "").Descrizione
                End If
                row("Indirizzo") = ClientiKeyValue(riga.ClienteID).Indirizzo
                ' The city column always includes the parentheses. Unlike the quote's client
                ' block, an empty province still prints "()".
                row("Citta") = ClientiKeyValue(riga.ClienteID).CAP & " " & ClientiKeyValue(riga.ClienteID).Citta & " (" & ClientiKeyValue(riga.ClienteID).Provincia & ")"
                row("DataFattura") = riga.DataFattura
                ' The invoice number is not on the payment, so each row fetches its invoice by
                ' date and document ID.
                row("NumeroFattura") = ObjFatture.GetByID(riga.DataFattura, riga.DocumentoID).Numero
                row("DataScadenza") = riga.DataScadenza
                row("ImportoScadenza") = riga.Importo
            End If
        Next


        ' Sorting by Riferimento then Cliente puts each group's rows next to each other. The loop
        ' below depends on this, because it starts a new document only when the reference changes.
        Dim ScadenzeDV As DataView = New DataView(ScadenzeTbl, String.Empty, "Riferimento, Cliente", DataViewRowState.CurrentRows)

        ' The count is distinct clients, so it can differ from the number of documents produced
        ' when clients are grouped under an administrator.
        RaiseEvent IniziaElaborazione(ClientiKeyValue.Count)
        Try
            ConfigurazioniSoftware.GestioneLog.Add("EstrattoContoRun Start")

            Dim TemplatePath As String = ConfigurazioniSoftware.PercorsoFilesDoc & ConfigurazioniSoftware.CurrentOptions.EstrattoContoClienti_Template
            ConfigurazioniSoftware.GestioneLog.Add("OpenFile " & TemplatePath)

            ' Opened once and only read: its row 1 of table 1 is the source cloned for every
            ' instalment after the first in each document.
            Dim DocumentoBase As New Spire.Doc.Document(TemplatePath)
            Dim ObjdocNew As Spire.Doc.Document

            ' The starting value only has to differ from the first row's trimmed, lowercased
            ' reference, so the first iteration always opens a document.
            Dim LastRif As String = "@#@#@#@"
            Dim Totale As Double = 0

            For Index As Integer = 0 To ScadenzeDV.Count - 1

                Dim objRow As DataRowView = ScadenzeDV(Index)
                ' References are compared trimmed and lowercased, so references differing only in
                ' case or outer spaces count as the same group.
                If objRow("Riferimento").ToString.Trim.ToLower <> LastRif Then
                    LastRif = objRow("Riferimento").ToString.Trim.ToLower
                    RaiseEvent ContinuaElaborazione(LastRif)

                    ' Reassigned for each group. The Else branch writes into whichever document
                    ' the group's first row created.
                    ObjdocNew = New Spire.Doc.Document
                    ObjdocNew.InsertTextFromFile(TemplatePath, FileFormat.Auto)

                    StampaIntestazioneAzienda_Complete(ObjdocNew)

                    ObjdocNew.Replace("<<Azienda_Nome>>", objRow("Riferimento").ToString, False, True)
                    ObjdocNew.Replace("<<Azienda_Indirizzo>>", objRow("Indirizzo").ToString, False, True)
                    ObjdocNew.Replace("<<Azienda_Citta>>", objRow("Citta").ToString, False, True)
                    ObjdocNew.Replace("<<Data_Oggi>>", Now.Date.ToShortDateString, False, True)
                Else
                    ' The cloned row still holds the <<Ft_...>> placeholders, while earlier rows
                    ' were already filled, so the replacements below reach only this new row. For
                    ' example, a group of three instalments uses the template row for the first
                    ' and two clones for the others.
                    ObjdocNew.Sections(0).Tables(1).Rows.Add(DocumentoBase.Sections(0).Tables(1).Rows(1).Clone())
                End If

                ObjdocNew.Replace("<<Ft_num>>", objRow("NumeroFattura").ToString, False, True)
                ObjdocNew.Replace("<<Ft_data>>", CDate(objRow("DataFattura")).ToShortDateString, False, True)
                ObjdocNew.Replace("<<Ft_scad>>", CDate(objRow("DataScadenza")).ToShortDateString, False, True)
                ' Amounts are formatted with the program's number format string. The unformatted
                ' value is added to the group total two lines below.
                ObjdocNew.Replace("<<Ft_importo>>", CDbl(objRow("ImportoScadenza")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                ObjdocNew.Replace("<<Ft_cliente>>", objRow("Cliente").ToString, False, True)
                Totale += CDbl(objRow("ImportoScadenza"))

                ' The current row is the group's last when it is the view's final row or the next
                ' row's reference differs. This is where the total is written and the file saved.
                If Index = ScadenzeDV.Count - 1 OrElse ScadenzeDV(Index + 1)("Riferimento").ToString.Trim.ToLower <> objRow("Riferimento").ToString.Trim.ToLower Then

                    ' Writes the group's sum and resets it for the next group. For example,
                    ' instalments of 100.5 and 49.5 print 150 in the program's number format.
                    ObjdocNew.Replace("<<Importo_Totale>>", Totale.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                    Totale = 0

                    ' The name comes from the lowercased reference, so statement files have
                    ' lowercase names.
                    Dim FileNamePath As String = SavingPath & FunzioniFiles.File.GetValidName(LastRif)
                    ConfigurazioniSoftware.GestioneLog.Add("SaveFile " & FileNamePath)
                    ' Here ExportFormat is the method's parameter, not the class property.
                    If ExportFormat = constExportFormat.Pdf Then
                        FileNamePath = FileNamePath & ".pdf"
                        ObjdocNew.SaveToFile(FileNamePath, FileFormat.PDF)
                    Else
                        FileNamePath = FileNamePath & ".doc"
                        ObjdocNew.SaveToFile(FileNamePath, FileFormat.Doc)
                    End If
                    ObjdocNew.Close()
                End If

            Next

            ' These disposals and the template's Close run only when the loop finishes without an
            ' exception.
            ScadenzeDV.Dispose()
            ScadenzeTbl.Dispose()

            DocumentoBase.Close()
            DocumentoBase.Dispose()
            DocumentoBase = Nothing

            ConfigurazioniSoftware.GestioneLog.Add("EstrattoContoRun End")

        Catch ex As Exception

            MessageBox.Show(ex.ToString, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            ConfigurazioniSoftware.GestioneLog.Add(ex.ToString)

        Finally
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ConfigurazioniSoftware.GestioneLog.SaveTable()
            RaiseEvent ElaborazioneTerminata()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one landscape register of non-pro-forma invoices in the period. It has a line per
    ''' invoice and VAT rate, overall totals, and a summary table per rate sorted by taxable amount.
    ''' The result is saved as RegistroFatture in the chosen format and opened.
    ''' </summary>
    Sub RegistroFattureRun(ByVal FromDate As Date, ByVal ToDate As Date, ByVal SavingPath As String, ByVal ExportFormat As constExportFormat)

        Dim ObjFatture As New Configurazioni.Fatture
        ObjFatture.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' The period is widened to whole months: from day 1 of FromDate's month to the last day of
        ' ToDate's month, which DaysInMonth gives as 28 to 31. The header still prints FromDate
        ' and ToDate as passed.
        Dim Fatture As List(Of DocumentoClass) = ObjFatture.Load(New Date(FromDate.Year, FromDate.Month, 1), New Date(ToDate.Year, ToDate.Month, Date.DaysInMonth(ToDate.Year, ToDate.Month)))
        ' Holds one row per invoice per entry in its Importi list. Invoice-level fields (date,
        ' number, client, stamp duty, invoice total) repeat on each of that invoice's rows.
        Dim fattureTable As New DataTable
        With fattureTable.Columns
            .Add("DataFattura", GetType(System.DateTime))
            .Add("NumeroFattura", GetType(System.Int64))
            .Add("ClienteRagioneSociale", GetType(System.String))
            .Add("ClienteCodiceFiscale", GetType(System.String))
            .Add("ClientePartitaIva", GetType(System.String))
            .Add("DicituraIva", GetType(System.String))
            .Add("Imponibile", GetType(System.Double))
            .Add("Iva", GetType(System.Double))
            .Add("Ritenuta", GetType(System.Double))
            .Add("Bollo", GetType(System.Double))
            .Add("TotaleFattura", GetType(System.Double))
        End With

        ' Accumulates totals per VAT wording during the output loop. IvaDv, sorted by Imponibile
        ' descending, serves both to find a rate's row through RowFilter and to order the final
        ' summary.
        Dim IvaTb0l As New DataTable
        With IvaTb0l.Columns
            .Add("DicituraIva", GetType(System.String))
            .Add("Imponibile", GetType(System.Double))
            .Add("Iva", GetType(System.Double))
            .Add("Ritenuta", GetType(System.Double))
            .Add("TotaleFattura", GetType(System.Double))
        End With
        Dim IvaDv As DataView = New DataView(IvaTb0l, String.Empty, "Imponibile DESC", DataViewRowState.CurrentRows)
        ' Summed per invoice in the loading loop below and printed as <<TOT_Ft_totale>>. The other
        ' register totals are instead summed row by row in the output loop.
        Dim FattureTotale As Double

        For Each riga As DocumentoClass In Fatture

            ' Pro forma invoices are left out of both the rows and the grand total.
            If riga.IsProForma = False Then
                ' Each invoice's total enters the grand total once.
                FattureTotale += riga.TotaleFattura

                For Each iva As DocumentoImportoClass In riga.Importi

                    Dim row As DataRow = fattureTable.Rows.Add()
                    row("DataFattura") = riga.Data
                    row("NumeroFattura") = riga.Numero
                    row("ClienteRagioneSociale") = riga.ClienteRagioneSociale
                    row("ClienteCodiceFiscale") = riga.ClienteCodiceFiscale
                    row("ClientePartitaIva") = riga.ClientePartitaIVA
                    row("DicituraIva") = iva.IvaDicitura
                    row("Imponibile") = iva.Imponibile
                    row("Iva") = iva.ImportoIVA
                    row("Ritenuta") = iva.ImportoRitenuta
                    row("Bollo") = riga.ImpostaBollo
                    row("TotaleFattura") = riga.TotaleFattura

                Next
            End If
        Next

        ' Rows come out by invoice date, then number, then the largest taxable amount first within
        ' an invoice.
        Dim FatturedV As DataView = New DataView(fattureTable, String.Empty, "DataFattura, NumeroFattura, Imponibile DESC", DataViewRowState.CurrentRows)
        RaiseEvent IniziaElaborazione(FatturedV.Count)
        Try
            ConfigurazioniSoftware.GestioneLog.Add("RegistroFattureRun Start")

            Dim TemplatePath As String = ConfigurazioniSoftware.PercorsoFilesDoc & ConfigurazioniSoftware.CurrentOptions.RegistroFatture_Template
            ConfigurazioniSoftware.GestioneLog.Add("OpenFile " & TemplatePath)

            ' The template stays open as a source of tables. Its first section must hold at least
            ' five tables: header, first detail row, repeat row, totals, and per-rate summary.
            Dim DocumentoBase As New Spire.Doc.Document(TemplatePath)
            ' The target starts empty, gets one landscape section and receives cloned tables in
            ' the order they must appear.
            Dim DocumentoTarget As New Spire.Doc.Document
            DocumentoTarget.AddSection()
            DocumentoTarget.Sections(0).PageSetup.Orientation = PageOrientation.Landscape

            DocumentoTarget.Sections(0).Tables.Add(DocumentoBase.Sections(0).Tables(0).Clone())
            ' The period placeholders sit in the header table, which is the only one present at
            ' this point.
            DocumentoTarget.Replace("<<Data_Da>>", FromDate.ToShortDateString, False, True)
            DocumentoTarget.Replace("<<Data_A>>", ToDate.ToShortDateString, False, True)

            DocumentoTarget.Sections(0).Tables.Add(DocumentoBase.Sections(0).Tables(1).Clone())

            Dim TotIvaRow As DataRow
            Dim IvaTotale, RitenutaTotale, BolloTotale, ImportoTotale As Double
            Dim FtLastCliente As String


            For Index As Integer = 0 To FatturedV.Count - 1

                Dim objRow As DataRowView = FatturedV(Index)

                RaiseEvent ContinuaElaborazione(ConfigurazioniSoftware.DescrizioniInLingua(716) & ": " & objRow("NumeroFattura").ToString & " " & ConfigurazioniSoftware.DescrizioniInLingua(717) & ": " & CDate(objRow("DataFattura")).ToShortDateString)

                ' For every row after the first, row 0 of template table 2 is cloned into the
                ' target's second table. The previous row's placeholders are already replaced, so
                ' the Replace calls below fill only the new row.
                If Index > 0 Then DocumentoTarget.Sections(0).Tables(1).Rows.Add(DocumentoBase.Sections(0).Tables(2).Rows(0).Clone())

                DocumentoTarget.Replace("<<Ft_data>>", CDate(objRow("DataFattura")).ToShortDateString, False, True)
                DocumentoTarget.Replace("<<Ft_num>>", objRow("NumeroFattura").ToString, False, True)

                ' Builds the client label: the name, then " - VAT number" when present, then " -
                ' fiscal code" when present and different from the VAT number. For example, equal
                ' codes "A1" give "Name - A1", and codes "A1" and "B2" give "Name - A1 - B2".
                FtLastCliente = String.Empty
                FtLastCliente = FtLastCliente & objRow("ClienteRagioneSociale").ToString
                Dim ivaCliente As String = String.Empty
                If objRow("ClientePartitaIva") IsNot DBNull.Value AndAlso objRow("ClientePartitaIva").ToString.Length > 0 Then
                    ivaCliente = objRow("ClientePartitaIva").ToString
                    FtLastCliente = FtLastCliente & " - " & ivaCliente
                End If
                If objRow("ClienteCodiceFiscale") IsNot DBNull.Value AndAlso objRow("ClienteCodiceFiscale").ToString.Length > 0 AndAlso objRow("ClienteCodiceFiscale").ToString <> ivaCliente Then
                    FtLastCliente = FtLastCliente & " - " & objRow("ClienteCodiceFiscale").ToString
                End If
                DocumentoTarget.Replace("<<Ft_cliente>>", FtLastCliente, False, True)

                ' The taxable amount is printed even when zero, while zero VAT, withholding or
                ' stamp duty leave their cells blank.
                DocumentoTarget.Replace("<<Ft_imponibile>>", CDbl(objRow("Imponibile")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                ImportoTotale += CDbl(objRow("Imponibile"))

                If CDbl(objRow("Iva")) <> 0 Then
                    DocumentoTarget.Replace("<<Ft_iva>>", CDbl(objRow("Iva")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                Else
                    DocumentoTarget.Replace("<<Ft_iva>>", String.Empty, False, True)
                End If
                IvaTotale += CDbl(objRow("Iva"))

                If CDbl(objRow("Ritenuta")) <> 0 Then
                    DocumentoTarget.Replace("<<Ft_rit>>", CDbl(objRow("Ritenuta")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                Else
                    DocumentoTarget.Replace("<<Ft_rit>>", String.Empty, False, True)
                End If
                RitenutaTotale += CDbl(objRow("Ritenuta"))

                BolloTotale += CDbl(objRow("Bollo"))
                If CDbl(objRow("Bollo")) <> 0 Then
                    DocumentoTarget.Replace("<<Ft_bollo>>", CDbl(objRow("Bollo")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                Else
                    DocumentoTarget.Replace("<<Ft_bollo>>", String.Empty, False, True)
                End If

                DocumentoTarget.Replace("<<Ft_totale>>", CDbl(objRow("TotaleFattura")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)

                DocumentoTarget.Replace("<<Ft_ivadescr>>", objRow("DicituraIva").ToString, False, True)
                ' Doubling single quotes escapes the wording for the RowFilter expression. A
                ' wording with an apostrophe therefore still matches its own row.
                IvaDv.RowFilter = "DicituraIva = '" & objRow("DicituraIva").ToString.Replace("'", "''") & "'"
                ' Accumulator rows are only created when none matches, so the filtered view holds
                ' at most one row. A new rate starts from zeros before the additions below.
                If IvaDv.Count = 0 Then
                    TotIvaRow = IvaTb0l.Rows.Add()
                    TotIvaRow("DicituraIva") = objRow("DicituraIva").ToString
                    TotIvaRow("Imponibile") = 0
                    TotIvaRow("Iva") = 0
                    TotIvaRow("Ritenuta") = 0
                    TotIvaRow("TotaleFattura") = 0
                Else
                    TotIvaRow = IvaDv(0).Row
                End If
                TotIvaRow("Imponibile") = CDbl(TotIvaRow("Imponibile")) + CDbl(objRow("Imponibile"))
                TotIvaRow("Iva") = CDbl(TotIvaRow("Iva")) + CDbl(objRow("Iva"))
                TotIvaRow("Ritenuta") = CDbl(TotIvaRow("Ritenuta")) + CDbl(objRow("Ritenuta"))
                ' A rate's total is its own taxable plus its own VAT.
                TotIvaRow("TotaleFattura") = CDbl(TotIvaRow("TotaleFattura")) + CDbl(objRow("Imponibile")) + CDbl(objRow("Iva"))

            Next

            ' The totals table is appended after all detail rows, so it follows the register in
            ' the document.
            DocumentoTarget.Sections(0).Tables.Add(DocumentoBase.Sections(0).Tables(3).Clone())
            DocumentoTarget.Replace("<<TOT_Ft_imponibile>>", ImportoTotale.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
            DocumentoTarget.Replace("<<TOT_Ft_iva>>", IvaTotale.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
            DocumentoTarget.Replace("<<TOT_Ft_rit>>", RitenutaTotale.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
            DocumentoTarget.Replace("<<TOT_Ft_bollo>>", BolloTotale.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
            DocumentoTarget.Replace("<<TOT_Ft_totale>>", FattureTotale.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)

            ' Clearing the filter exposes every rate's row. The view's sort lists them from the
            ' largest accumulated taxable amount down.
            IvaDv.RowFilter = String.Empty
            For Each objIvaRow As DataRowView In IvaDv
                ' Each rate gets its own fresh clone of template table 4. The previous clone's
                ' placeholders are already replaced, so each set of Replace calls fills only the
                ' newest copy.
                DocumentoTarget.Sections(0).Tables.Add(DocumentoBase.Sections(0).Tables(4).Clone())
                DocumentoTarget.Replace("<<Aliquota_Descr>>", objIvaRow("DicituraIva").ToString, False, True)
                DocumentoTarget.Replace("<<Aliquota_Ft_imponibile>>", CDbl(objIvaRow("Imponibile")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                DocumentoTarget.Replace("<<Aliquota_Ft_iva>>", CDbl(objIvaRow("Iva")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                DocumentoTarget.Replace("<<Aliquota_Ft_rit>>", CDbl(objIvaRow("Ritenuta")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                DocumentoTarget.Replace("<<Aliquota_Ft_totale>>", CDbl(objIvaRow("TotaleFattura")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
            Next

            FatturedV.Dispose()
            fattureTable.Dispose()

            DocumentoBase.Close()
            DocumentoBase.Dispose()
            DocumentoBase = Nothing

            ConfigurazioniSoftware.GestioneLog.Add("RegistroFattureRun End")

            ' The file name is fixed, so each run writes to the same RegistroFatture path inside
            ' SavingPath.
            Dim FileNamePath As String = SavingPath & "RegistroFatture"
            ConfigurazioniSoftware.GestioneLog.Add("SaveFile " & FileNamePath)
            If ExportFormat = constExportFormat.Pdf Then
                FileNamePath = FileNamePath & ".pdf"
                DocumentoTarget.SaveToFile(FileNamePath, FileFormat.PDF)
            Else
                FileNamePath = FileNamePath & ".doc"
                DocumentoTarget.SaveToFile(FileNamePath, FileFormat.Doc)
            End If

            ' The target is closed before the saved file is opened with its associated program.
            DocumentoTarget.Close()
            Process.Start(FileNamePath)

        Catch ex As Exception

            MessageBox.Show(ex.ToString, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            ConfigurazioniSoftware.GestioneLog.Add(ex.ToString)

        Finally
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ConfigurazioniSoftware.GestioneLog.SaveTable()
            RaiseEvent ElaborazioneTerminata()
        End Try

    End Sub


    ''' <summary>
    ''' Removes both logo placeholders, then places the company logo. A scaled copy is cached in
    ''' PercorsoFilesPdf and the logo goes into the small or big paragraph depending on its scaled
    ''' width. The header text placeholder is filled or cleared according to the
    ''' StampaIntestazioneInFattura option.
    ''' </summary>
    Private Sub StampaIntestazioneAzienda_Complete(ByVal objDoc As Spire.Doc.Document)

        ConfigurazioniSoftware.GestioneLog.Add("StampaIntestazioneAzienda_Complete")

        ' The LogoFattura option is used as a full path here. The stamp logo in StampaTimbroFirma
        ' is instead prefixed with PercorsoFilesLoghi.
        Dim ObjLogo As New Reports.ImageClass(ConfigurazioniSoftware.CurrentOptions.LogoFattura)

        ' Both paragraphs are located and both placeholders cleared even when no logo loads. A
        ' template that uses only one of them would stop at GetAsOneRange on the missing one.
        Dim TestoFindBig As TextRange = objDoc.FindString("<<Societa_LogoBig>>", False, True).GetAsOneRange
        TestoFindBig.OwnerParagraph.Replace("<<Societa_LogoBig>>", String.Empty, False, True)

        Dim TestoFindSmall As TextRange = objDoc.FindString("<<Societa_LogoSmall>>", False, True).GetAsOneRange
        TestoFindSmall.OwnerParagraph.Replace("<<Societa_LogoSmall>>", String.Empty, False, True)

        If ObjLogo.Image IsNot Nothing Then

            ' The cache file keeps the original's file name. Any file already at this path is
            ' reused as is, without being scaled again.
            Dim pathLogo As String = ConfigurazioniSoftware.PercorsoFilesPdf & System.IO.Path.GetFileName(ConfigurazioniSoftware.CurrentOptions.LogoFattura)
            Dim WidthCritical As Integer = 520

            If FunzioniFiles.File.TestaEsistenza(pathLogo) = False Then

                Dim newImage As Bitmap
                ' Logos up to 520 pixels wide are scaled to 280 wide, wider ones to 700, with the
                ' height scaled proportionally. For example, 400×200 becomes 280×140 and 1000×300
                ' becomes 700×210.
                If ObjLogo.Width <= WidthCritical Then newImage = New Bitmap(280, CType(ObjLogo.Height / ObjLogo.Width * 280, Integer), PixelFormat.Format32bppRgb) Else newImage = New Bitmap(700, CType(ObjLogo.Height / ObjLogo.Width * 700, Integer), PixelFormat.Format32bppRgb)
                Dim canvas As Graphics = Graphics.FromImage(newImage)
                ' SourceCopy overwrites pixels instead of blending them. The remaining settings
                ' choose high-quality resampling for the resize.
                canvas.CompositingMode = CompositingMode.SourceCopy
                canvas.CompositingQuality = CompositingQuality.HighQuality
                canvas.InterpolationMode = InterpolationMode.HighQualityBicubic
                canvas.SmoothingMode = SmoothingMode.HighQuality
                canvas.PixelOffsetMode = PixelOffsetMode.HighQuality
                canvas.DrawImage(ObjLogo.Image, 0, 0, newImage.Width, newImage.Height)

                ' Backslashes are turned into the platform's separator before saving, so the
                ' cached path works on either separator convention.
                newImage.Save(pathLogo.Replace("\"c, IO.Path.DirectorySeparatorChar))

            End If


            ' Reloading the cached copy makes the placement test use the scaled width: 280 is at
            ' most 520 and goes to the small paragraph, while 700 exceeds it and goes to the big
            ' one.
            ObjLogo = New Reports.ImageClass(pathLogo)

            If ObjLogo.Width <= WidthCritical Then
                TestoFindSmall.OwnerParagraph.AppendPicture(ObjLogo.Image)
            Else
                TestoFindBig.OwnerParagraph.AppendPicture(ObjLogo.Image)
            End If


        End If

        If ConfigurazioniSoftware.CurrentOptions.StampaIntestazioneInFattura = True Then

            ' Lines in order: company name, a blank line, address, the CAP/city/province line, the
            ' phone and fax line, then optional VAT number, fiscal code, mail and website lines.
            Dim Intestazione = ConfigurazioniSoftware.CurrentUser.RagioneSociale & Environment.NewLine & Environment.NewLine & ConfigurazioniSoftware.CurrentUser.Indirizzo

            Dim Row As String = String.Empty
            ' Same CAP/city/province rule as the client block in PreventivoRun, with a trailing
            ' space and parts only when non-empty.
            If ConfigurazioniSoftware.CurrentUser.CAP.Length > 0 Then Row = Row & ConfigurazioniSoftware.CurrentUser.CAP & " "
            If ConfigurazioniSoftware.CurrentUser.Citta.Length > 0 Then Row = Row & ConfigurazioniSoftware.CurrentUser.Citta & " "
            If ConfigurazioniSoftware.CurrentUser.Provincia.Length > 0 Then Row = Row & "(" & ConfigurazioniSoftware.CurrentUser.Provincia & ") "

            Intestazione = Intestazione & Environment.NewLine & Row

            Dim Row2 As String = String.Empty
            ' Phone and fax share one line separated by three spaces. When both are empty, an
            ' empty line is still added.
            If ConfigurazioniSoftware.CurrentUser.Telefono.Length > 0 Then Row2 = Row2 & ConfigurazioniSoftware.DescrizioniInLingua(724) & " " & ConfigurazioniSoftware.CurrentUser.Telefono & "   "
            If ConfigurazioniSoftware.CurrentUser.Fax.Length > 0 Then Row2 = Row2 & ConfigurazioniSoftware.DescrizioniInLingua(725) & " " & ConfigurazioniSoftware.CurrentUser.Fax
            Intestazione = Intestazione & Environment.NewLine & Row2

            If ConfigurazioniSoftware.CurrentUser.PartitaIva.Length > 0 Then Intestazione = Intestazione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(719) & " " & ConfigurazioniSoftware.CurrentUser.PartitaIva
            ' The fiscal code line is prefixed by two localized texts, 719 and 726. The VAT line
            ' above uses only 719.
            If ConfigurazioniSoftware.CurrentUser.CodiceFiscale.Length > 0 Then Intestazione = Intestazione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(719) & " " & ConfigurazioniSoftware.DescrizioniInLingua(726) & " " & ConfigurazioniSoftware.CurrentUser.CodiceFiscale

            If ConfigurazioniSoftware.CurrentUser.Mail.Length > 0 Then Intestazione = Intestazione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(1020) & " " & ConfigurazioniSoftware.CurrentUser.Mail
            If ConfigurazioniSoftware.CurrentUser.SitoWeb.Length > 0 Then Intestazione = Intestazione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(1034) & " " & ConfigurazioniSoftware.CurrentUser.SitoWeb

            objDoc.Replace("<<Societa_Intestazione>>", Intestazione, False, True)

        Else
            ' With the option off, the placeholder is removed so it does not show in the output.
            objDoc.Replace("<<Societa_Intestazione>>", String.Empty, False, True)
        End If


    End Sub


    ''' <summary>
    ''' Builds a text-only header without logo, mail or website. It replaces the placeholder only
    ''' within the paragraph where it was found, so &lt;&lt;Societa_Intestazione&gt;&gt; must exist
    ''' or GetAsOneRange fails.
    ''' </summary>
    Private Sub StampaIntestazioneAzienda_Simple(ByVal objDoc As Spire.Doc.Document)

        ConfigurazioniSoftware.GestioneLog.Add("StampaIntestazioneAzienda_Simple")

        Dim TestoFind As TextRange = objDoc.FindString("<<Societa_Intestazione>>", False, True).GetAsOneRange

        Dim Intestazione = String.Empty

        Intestazione = Intestazione & ConfigurazioniSoftware.CurrentUser.RagioneSociale & Environment.NewLine & Environment.NewLine & ConfigurazioniSoftware.CurrentUser.Indirizzo

        Dim Row As String = String.Empty
        If ConfigurazioniSoftware.CurrentUser.CAP.Length > 0 Then Row = Row & ConfigurazioniSoftware.CurrentUser.CAP & " "
        If ConfigurazioniSoftware.CurrentUser.Citta.Length > 0 Then Row = Row & ConfigurazioniSoftware.CurrentUser.Citta & " "
        If ConfigurazioniSoftware.CurrentUser.Provincia.Length > 0 Then Row = Row & "(" & ConfigurazioniSoftware.CurrentUser.Provincia & ") "
        Intestazione = Intestazione & Environment.NewLine & Row

        Dim Row2 As String = String.Empty
        If ConfigurazioniSoftware.CurrentUser.Telefono.Length > 0 Then Row2 = Row2 & ConfigurazioniSoftware.DescrizioniInLingua(724) & " " & ConfigurazioniSoftware.CurrentUser.Telefono & "   "
        If ConfigurazioniSoftware.CurrentUser.Fax.Length > 0 Then Row2 = Row2 & ConfigurazioniSoftware.DescrizioniInLingua(725) & " " & ConfigurazioniSoftware.CurrentUser.Fax
        Intestazione = Intestazione & Environment.NewLine & Row2

        If ConfigurazioniSoftware.CurrentUser.PartitaIva.Length > 0 Then Intestazione = Intestazione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(719) & " " & ConfigurazioniSoftware.CurrentUser.PartitaIva
        ' Unlike the Complete variant, the fiscal code line here uses only localized text 726 as
        ' its label.
        If ConfigurazioniSoftware.CurrentUser.CodiceFiscale.Length > 0 Then Intestazione = Intestazione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(726) & " " & ConfigurazioniSoftware.CurrentUser.CodiceFiscale

        TestoFind.OwnerParagraph.Replace("<<Societa_Intestazione>>", Intestazione, False, True)

    End Sub

    ''' <summary>
    ''' Puts the stamp/signature image where &lt;&lt;Societa_TimbroFirma&gt;&gt; was, or just
    ''' removes the placeholder when the image cannot be loaded.
    ''' </summary>
    Private Sub StampaTimbroFirma(ByVal objDoc As Spire.Doc.Document)

        ConfigurazioniSoftware.GestioneLog.Add("StampaTimbroFirma")

        Dim ObjLogo As New Reports.ImageClass(ConfigurazioniSoftware.PercorsoFilesLoghi & ConfigurazioniSoftware.CurrentOptions.TimbroFirmaLogo)

        ' The range must be found before the Replace below. Once the text is gone, the paragraph
        ' can no longer be located.
        Dim TestoFind As TextRange = objDoc.FindString("<<Societa_TimbroFirma>>", False, True).GetAsOneRange
        objDoc.Replace("<<Societa_TimbroFirma>>", String.Empty, False, True)
        If ObjLogo.Image IsNot Nothing Then TestoFind.OwnerParagraph.AppendPicture(ObjLogo.Image)

    End Sub

    ''' <summary>
    ''' Writes one withholding certification per client name for FromDate's calendar year. Its
    ''' source is invoices when TipoArchivio is 1 or payments when it is 0. Only items with a
    ''' positive withholding are listed, credit notes are negated and the group totals are written
    ''' in each file. Any other TipoArchivio leaves dati as a bare Object that For Each cannot walk,
    ''' which throws before the Try.
    ''' </summary>
    Sub CertificazioniRun(ByVal FromDate As Date, ByVal TipoArchivio As Integer, ByVal SavingPath As String, ByVal ExportFormat As constExportFormat)

        Dim ObjClienti As New Configurazioni.Clienti
        ObjClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        Dim dati As Object = New Object
        Dim ObjFatture As New Configurazioni.Fatture
        ObjFatture.ConfigurazioniSoftware = ConfigurazioniSoftware

        If TipoArchivio = 1 Then
            ' Invoices are taken from the first to the last day of FromDate's year. Month and day
            ' of FromDate are ignored.
            dati = ObjFatture.Load(New Date(FromDate.Year, 1, 1), New Date(FromDate.Year, 12, 31))
        ElseIf TipoArchivio = 0 Then
            dati = (New Pagamenti With {.ConfigurazioniSoftware = ConfigurazioniSoftware}).LoadForCertificazioni(FromDate.Year)
        End If

        Dim certificazioneTable As New DataTable
        With certificazioneTable.Columns
            .Add("Cliente", GetType(System.String))
            .Add("Riferimento", GetType(System.String))
            .Add("Indirizzo", GetType(System.String))
            .Add("Citta", GetType(System.String))
            .Add("CodiceFiscale", GetType(System.String))
            .Add("DataFattura", GetType(System.DateTime))
            .Add("NumeroFattura", GetType(System.Int64))
            .Add("Imponibile", GetType(System.Double))
            .Add("Iva", GetType(System.Double))
            .Add("Ritenuta", GetType(System.Double))
            .Add("Totale", GetType(System.Double))
        End With

        Dim clientiFiltrati As New List(Of Integer)

        ' Parsed with Integer.Parse, so blank entries are skipped but a non-numeric entry throws a
        ' FormatException before the Try.
        Dim clientiArr() As String = ConfigurazioniSoftware.CurrentOptions.Certificazioni_ClientiID.Split(",")
        For Each c As String In clientiArr
            If c.Trim.Length > 0 Then clientiFiltrati.Add(Integer.Parse(c))
        Next

        Dim ClientiKeyValue As New Dictionary(Of Integer, ClienteClass)

        Dim SelezionatoCheck As Boolean = False
        ' Remembers which invoices were already listed, keyed by the invoice date's text, an
        ' underscore and the document ID.
        Dim FattureElencate As New HashSet(Of String)

        For Each riga As Object In dati

            If clientiFiltrati.Count = 0 Then SelezionatoCheck = True Else SelezionatoCheck = False
            Dim ClienteID As Integer = 0
            ' A row is either a payment or an invoice, and the client ID comes from the matching
            ' property. Other types keep 0.
            If TypeOf riga Is PagamentoClass Then ClienteID = DirectCast(riga, PagamentoClass).ClienteID
            If TypeOf riga Is DocumentoClass Then ClienteID = DirectCast(riga, DocumentoClass).ClienteCodice

            ' For a payment, the invoice is read to test whether it is pro forma. An invoice paid
            ' in several instalments is listed once, on its first payment.
            Dim Pagamento As PagamentoClass = TryCast(riga, PagamentoClass)
            ' The pro forma test comes first. When it is true, OrElse skips the Add, so a pro
            ' forma invoice is never recorded in the set.
            If Pagamento IsNot Nothing AndAlso (ObjFatture.GetByID(Pagamento.DataFattura, Pagamento.DocumentoID).IsProForma = True OrElse FattureElencate.Add(Pagamento.DataFattura & "_" & Pagamento.DocumentoID) = False) Then
                SelezionatoCheck = False
            ElseIf TypeOf riga Is DocumentoClass AndAlso DirectCast(riga, DocumentoClass).IsProForma = True Then
                SelezionatoCheck = False
            ElseIf SelezionatoCheck = False Then

                For Each ID As Integer In clientiFiltrati
                    If ID = ClienteID Then
                        SelezionatoCheck = True
                        Exit For
                    End If
                Next
            End If

            ' A client is cached even when none of its rows pass the withholding test below, so it
            ' may produce no rows.
            If SelezionatoCheck = True Then
                If ClientiKeyValue.ContainsKey(ClienteID) = False Then
                    ClientiKeyValue.Add(ClienteID, ObjClienti.GetCliente_ByCodice(ClienteID))

                End If
                ' AndAlso binds tighter than OrElse, so this reads as (payment with
                ' FatturaRitenuta > 0) or (invoice with Ritenuta > 0).
                If TypeOf riga Is PagamentoClass AndAlso DirectCast(riga, PagamentoClass).FatturaRitenuta > 0 OrElse TypeOf riga Is DocumentoClass AndAlso DirectCast(riga, DocumentoClass).Ritenuta > 0 Then
                    Dim row As DataRow = certificazioneTable.Rows.Add()
                    If TypeOf riga Is PagamentoClass Then
                        ' The invoice is fetched again for its number and its credit-note flag,
                        ' which the payment row does not carry.
                        Dim FatturaItem As DocumentoClass = ObjFatture.GetByID(DirectCast(riga, PagamentoClass).DataFattura, DirectCast(riga, PagamentoClass).DocumentoID)
                        With DirectCast(riga, PagamentoClass)
                            row("Cliente") = .Cliente
                            row("Riferimento") = .Cliente
                            row("Indirizzo") = ClientiKeyValue(ClienteID).Indirizzo
                            row("CodiceFiscale") = ClientiKeyValue(ClienteID).CodiceFiscale
                            row("Citta") = ClientiKeyValue(ClienteID).CAP & " " & ClientiKeyValue(ClienteID).Citta & " (" & ClientiKeyValue(ClienteID).Provincia & ")"
                            row("DataFattura") = .DataFattura
                            row("NumeroFattura") = FatturaItem.Numero
                            ' Credit notes are written negated so they subtract in the group
                            ' totals. For example, a credit note with 20 withheld is stored as
                            ' -20. It passed the test above because the test reads the positive
                            ' value.
                            If FatturaItem.IsNotaAccredito = False Then
                                row("Imponibile") = .FatturaImponibile
                                row("Iva") = .FatturaIva
                                row("Ritenuta") = .FatturaRitenuta
                                row("Totale") = .TotaleFattura
                            Else
                                row("Imponibile") = -.FatturaImponibile
                                row("Iva") = -.FatturaIva
                                row("Ritenuta") = -.FatturaRitenuta
                                row("Totale") = -.TotaleFattura
                            End If
                        End With
                    ElseIf TypeOf riga Is DocumentoClass Then

                        With DirectCast(riga, DocumentoClass)
                            row("Cliente") = .ClienteRagioneSociale
                            row("Riferimento") = .ClienteRagioneSociale
                            row("Indirizzo") = ClientiKeyValue(ClienteID).Indirizzo
                            row("CodiceFiscale") = ClientiKeyValue(ClienteID).CodiceFiscale
                            row("Citta") = ClientiKeyValue(ClienteID).CAP & " " & ClientiKeyValue(ClienteID).Citta & " (" & ClientiKeyValue(ClienteID).Provincia & ")"
                            row("DataFattura") = .Data
                            row("NumeroFattura") = .Numero
                            If .IsNotaAccredito = False Then
                                row("Imponibile") = .Imponibile
                                row("Iva") = .ImportoIVA
                                row("Ritenuta") = .Ritenuta
                                row("Totale") = .TotaleFattura
                            Else
                                row("Imponibile") = -.Imponibile
                                row("Iva") = -.ImportoIVA
                                row("Ritenuta") = -.Ritenuta
                                row("Totale") = -.TotaleFattura
                            End If
                        End With

                    End If

                End If
            End If
        Next

        ' Riferimento equals Cliente here, so there is one document per client name, and rows of
        ' one client are adjacent as the grouping requires.
        Dim CertificazioneDV As DataView = New DataView(certificazioneTable, String.Empty, "Riferimento, Cliente", DataViewRowState.CurrentRows)

        RaiseEvent IniziaElaborazione(CertificazioneDV.Count)
        Try
            ConfigurazioniSoftware.GestioneLog.Add("CertificazioniRun Start")

            Dim TemplatePath As String = ConfigurazioniSoftware.PercorsoFilesDoc & ConfigurazioniSoftware.CurrentOptions.Certificazioni_Template
            ConfigurazioniSoftware.GestioneLog.Add("OpenFile " & TemplatePath)

            Dim DocumentoBase As New Spire.Doc.Document(TemplatePath)
            Dim ObjdocNew As Spire.Doc.Document

            Dim LastRif As String = "@#@#@#@"
            ' These accumulate across a group's rows and are reset when the group's file is saved.
            Dim importoTot, ivaTot, ritenutaTot, attivoTot As Double

            For Index As Integer = 0 To CertificazioneDV.Count - 1

                Dim objRow As DataRowView = CertificazioneDV(Index)
                RaiseEvent ContinuaElaborazione(objRow("Riferimento").ToString.Trim.ToLower)

                With objRow
                    If .Item("Riferimento").ToString.Trim.ToLower <> LastRif Then
                        LastRif = .Item("Riferimento").ToString.Trim.ToLower
                        ConfigurazioniSoftware.GestioneLog.Add("Elaborazione per: " & LastRif)
                        ' No header or logo routine is called here. The payer fields come from the
                        ' row and the recipient fields from the current user.
                        ObjdocNew = New Spire.Doc.Document
                        ObjdocNew.InsertTextFromFile(TemplatePath, FileFormat.Auto)

                        ObjdocNew.Replace("<<Azienda_Nome>>", .Item("Riferimento").ToString, False, True)
                        ObjdocNew.Replace("<<Azienda_Indirizzo>>", .Item("Indirizzo").ToString, False, True)
                        ObjdocNew.Replace("<<Azienda_Citta>>", .Item("Citta").ToString, False, True)
                        ObjdocNew.Replace("<<Azienda_CodiceFiscale>>", .Item("CodiceFiscale").ToString, False, True)
                        ObjdocNew.Replace("<<Percipiente_Nome>>", ConfigurazioniSoftware.CurrentUser.RagioneSociale, False, True)
                        ObjdocNew.Replace("<<Percipiente_Indirizzo>>", ConfigurazioniSoftware.CurrentUser.Indirizzo, False, True)
                        ObjdocNew.Replace("<<Percipiente_Citta>>", ConfigurazioniSoftware.CurrentUser.CAP & " " & ConfigurazioniSoftware.CurrentUser.Citta & " (" & ConfigurazioniSoftware.CurrentUser.Provincia & ")", False, True)
                        ObjdocNew.Replace("<<Percipiente_PartitaIva>>", ConfigurazioniSoftware.CurrentUser.PartitaIva, False, True)
                        ObjdocNew.Replace("<<Anno_Certificazione>>", FromDate.Year.ToString, False, True)
                        ObjdocNew.Replace("<<Percipiente_Luogo>>", ConfigurazioniSoftware.CurrentUser.Citta, False, True)
                        ' Fills the date with the last day of February of the current year:
                        ' DaysInMonth gives 28, or 29 in a leap year.
                        ObjdocNew.Replace("<<Data_Oggi>>", New Date(Now.Year, 2, Date.DaysInMonth(Now.Year, 2), New System.Globalization.GregorianCalendar).ToShortDateString, False, True)
                    End If

                    ' Fills the table's single placeholder row with this invoice. It is either the
                    ' template's row for a group's first item or the clone added at the end of the
                    ' previous iteration.
                    ObjdocNew.Replace("<<num>>", .Item("NumeroFattura").ToString, False, True)
                    ObjdocNew.Replace("<<data>>", CDate(.Item("DataFattura")).ToShortDateString, False, True)

                    ObjdocNew.Replace("<<imp>>", CDbl(.Item("Imponibile")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                    importoTot += CDbl(.Item("Imponibile"))

                    ObjdocNew.Replace("<<iva>>", CDbl(.Item("Iva")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                    ivaTot += CDbl(.Item("Iva"))

                    ObjdocNew.Replace("<<rit>>", CDbl(.Item("Ritenuta")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                    ritenutaTot += CDbl(.Item("Ritenuta"))

                    ObjdocNew.Replace("<<tot>>", CDbl(.Item("Totale")).ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                    attivoTot += CDbl(.Item("Totale"))

                    ObjdocNew.Replace("<<Ft_cliente>>", .Item("Cliente").ToString, False, True)

                    ' At a group's end the totals are written and the file saved. Otherwise a
                    ' fresh placeholder row is appended for the next item.
                    If Index = CertificazioneDV.Count - 1 OrElse CertificazioneDV(Index + 1)("Riferimento").ToString.Trim.ToLower <> .Item("Riferimento").ToString.Trim.ToLower Then

                        ObjdocNew.Replace("<<TImp>>", importoTot.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                        ObjdocNew.Replace("<<TIva>>", ivaTot.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                        ObjdocNew.Replace("<<TRit>>", ritenutaTot.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)
                        ObjdocNew.Replace("<<TFatt>>", attivoTot.ToString(ConfigurazioniSoftware.GetFormatoNumeri), False, True)

                        importoTot = 0
                        ivaTot = 0
                        ritenutaTot = 0
                        attivoTot = 0

                        Dim FileNamePath As String = SavingPath & FunzioniFiles.File.GetValidName(LastRif)
                        ConfigurazioniSoftware.GestioneLog.Add("SaveFile " & FileNamePath)
                        If ExportFormat = constExportFormat.Pdf Then
                            FileNamePath = FileNamePath & ".pdf"
                            ObjdocNew.SaveToFile(FileNamePath, FileFormat.PDF)
                        Else
                            FileNamePath = FileNamePath & ".doc"
                            ObjdocNew.SaveToFile(FileNamePath, FileFormat.Doc)
                        End If
                        ObjdocNew.Close()
                    Else
                        ' Unlike EstrattoContoRun, the row is added after filling and only when
                        ' the group continues, so no placeholder row is left over. For example, a
                        ' two-row group fills the template row, adds one clone, fills it and
                        ' saves.
                        ObjdocNew.Sections(0).Tables(0).Rows.Add(DocumentoBase.Sections(0).Tables(0).Rows(1).Clone())
                    End If
                End With

            Next

            CertificazioneDV.Dispose()
            certificazioneTable.Dispose()

            ConfigurazioniSoftware.GestioneLog.Add("CertificazioniRun End")


        Catch ex As Exception

            MessageBox.Show(ex.ToString, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            ConfigurazioniSoftware.GestioneLog.Add(ex.ToString)

        Finally
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ConfigurazioniSoftware.GestioneLog.SaveTable()
            RaiseEvent ElaborazioneTerminata()
        End Try


    End Sub

    ''' <summary>
    ''' Writes one sworn declaration per client through Word automation, for invoices in the
    ''' month-widened period. Clients are selected by code, name or administrator, or all when the
    ''' three lists are empty. On success, IDs is rewritten to pair each client or administrator key
    ''' with its generated file paths.
    ''' </summary>
    Sub AttoNotorietaRun(ByVal FromDate As Date, ByVal ToDate As Date, ByVal DataVersamentoIva As Date, ByVal DataVersamentoDipendenti As Date, ByVal DataCertificazione As Date, ByVal SavingPath As String, ByRef IDs As List(Of GenericListClass), ByRef KeysClienti As List(Of GenericListClass), ByRef KeysAmministratori As List(Of GenericListClass), ByVal TipoElaborazione As SelezioniMultiple.tTipoSelezione)


        ' Loaded only to test whether the stamp image exists. The picture itself is inserted later
        ' from the same path.
        Dim ObjLogo As New Reports.ImageClass(ConfigurazioniSoftware.PercorsoFilesLoghi & ConfigurazioniSoftware.CurrentOptions.TimbroFirmaLogo)

        Dim ObjFatture As New Configurazioni.Fatture
        ObjFatture.ConfigurazioniSoftware = ConfigurazioniSoftware
        Dim ObjClienti As New Configurazioni.Clienti
        ObjClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        Dim ObjAmministratori As New Configurazioni.Amministratori
        ObjAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' Same month widening as RegistroFattureRun: day 1 of FromDate's month to the last day of
        ' ToDate's month.
        Dim Fatture As List(Of DocumentoClass) = ObjFatture.Load(New Date(FromDate.Year, FromDate.Month, 1), New Date(ToDate.Year, ToDate.Month, Date.DaysInMonth(ToDate.Year, ToDate.Month)))
        Dim CertificazioneTable As New DataTable
        With CertificazioneTable.Columns
            .Add("ClienteCodice", GetType(System.Int32))
            .Add("Cliente", GetType(System.String))
            .Add("Riferimento", GetType(System.String))
            .Add("Amministratore", GetType(System.String))
            .Add("Indirizzo", GetType(System.String))
            .Add("Citta", GetType(System.String))
            .Add("CodiceFiscale", GetType(System.String))
            .Add("DataFattura", GetType(System.DateTime))
            .Add("NumeroFattura", GetType(System.Int64))
            .Add("Imponibile", GetType(System.Double))
            .Add("Iva", GetType(System.Double))
            .Add("Ritenuta", GetType(System.Double))
            .Add("Totale", GetType(System.Double))
        End With


        Dim ClientiKeyValue As New Dictionary(Of Integer, ClienteClass)
        Dim ClientiAmmKeyValue As New Dictionary(Of String, String)

        Dim SelezionatoCheck As Boolean = False
        For Each riga As DocumentoClass In Fatture

            ' With all three selection lists empty, every non-pro-forma invoice is selected.
            ' Otherwise it must match a client code, a client name or an administrator
            ' description.
            If IDs.Count = 0 AndAlso KeysClienti.Count = 0 AndAlso KeysAmministratori.Count = 0 Then SelezionatoCheck = True Else SelezionatoCheck = False

            If riga.IsProForma = True Then
                SelezionatoCheck = False
            ElseIf SelezionatoCheck = False Then

                For Each item As GenericListClass In IDs
                    If item.ID = riga.ClienteCodice Then
                        SelezionatoCheck = True
                        Exit For
                    End If
                Next

                If SelezionatoCheck = False Then

                    For Each item As GenericListClass In KeysClienti
                        If item.Key = riga.ClienteRagioneSociale Then
                            SelezionatoCheck = True
                            Exit For
                        End If
                    Next
                End If

                If SelezionatoCheck = False Then

                    For Each item As GenericListClass In KeysAmministratori
                        ' The invoice's administrator description is looked up again for each key
                        ' compared. The Amministratore column below instead comes from the client
                        ' record's AmministratoreID.
                        If item.Key = ObjAmministratori.GetAmministratore_ByParameter(riga.AmministratoreID, "", "", "", "", "").Descrizione Then
                            SelezionatoCheck = True
                            Exit For
                        End If
                    Next
                End If

            End If

            If SelezionatoCheck = True Then

                If ClientiKeyValue.ContainsKey(riga.ClienteCodice) = False Then
                    ClientiKeyValue.Add(riga.ClienteCodice, ObjClienti.GetCliente_ByCodice(riga.ClienteCodice))
                End If


                Dim row As DataRow = CertificazioneTable.Rows.Add()
                row("ClienteCodice") = riga.ClienteCodice
                row("Cliente") = riga.ClienteRagioneSociale
                row("Riferimento") = riga.ClienteRagioneSociale
                row("Amministratore") = ObjAmministratori.GetAmministratore_ByParameter(ClientiKeyValue(riga.ClienteCodice).AmministratoreID, "", "", "", "", "").Descrizione
                row("Indirizzo") = ClientiKeyValue(riga.ClienteCodice).Indirizzo
                row("CodiceFiscale") = ClientiKeyValue(riga.ClienteCodice).CodiceFiscale
                row("Citta") = ClientiKeyValue(riga.ClienteCodice).CAP & " " & ClientiKeyValue(riga.ClienteCodice).Citta & " (" & ClientiKeyValue(riga.ClienteCodice).Provincia & ")"
                row("DataFattura") = riga.Data
                row("NumeroFattura") = riga.Numero

                ' Credit notes are stored with all four amounts negated so they subtract in the
                ' per-client totals.
                If riga.IsNotaAccredito = False Then row("Imponibile") = riga.Imponibile Else row("Imponibile") = -riga.Imponibile
                If riga.IsNotaAccredito = False Then row("Iva") = riga.ImportoIVA Else row("Iva") = -riga.ImportoIVA
                If riga.IsNotaAccredito = False Then row("Ritenuta") = riga.Ritenuta Else row("Ritenuta") = -riga.Ritenuta
                If riga.IsNotaAccredito = False Then row("Totale") = riga.TotaleFattura Else row("Totale") = -riga.TotaleFattura

            End If
        Next

        Dim CertificazioneDV As DataView = New DataView(CertificazioneTable, String.Empty, "Riferimento, Cliente", DataViewRowState.CurrentRows)

        RaiseEvent IniziaElaborazione(CertificazioneDV.Count)
        Try
            ConfigurazioniSoftware.GestioneLog.Add("AttoNotorietaRun Start")

            Dim ObjWord As NetOffice.WordApi.Application
            ObjWord = New NetOffice.WordApi.Application
            ObjWord = CreateObject("Word.Application")

            Dim TemplatePath As String = ConfigurazioniSoftware.PercorsoFilesDoc & ConfigurazioniSoftware.CurrentOptions.Certificazioni_AttoNotorieta_Template
            ConfigurazioniSoftware.GestioneLog.Add("OpenFile " & TemplatePath)

            ' The template stays open in Word as the source copied into each new document.
            Dim DocumentoBase As NetOffice.WordApi.Document = ObjWord.Documents.Open(TemplatePath)
            Dim ObjdocNew As NetOffice.WordApi.Document

            Dim LastRif As String = "@#@#@#@"
            Dim importoTot, ivaTot, ritenutaTot, attivoTot As Double

            For Index As Integer = 0 To CertificazioneDV.Count - 1

                Dim objRow As DataRowView = CertificazioneDV(Index)
                RaiseEvent ContinuaElaborazione(objRow("Riferimento").ToString.Trim.ToLower)

                If objRow("Riferimento").ToString.Trim.ToLower <> LastRif Then

                    ' A new Word document is created per group and the whole template is copied
                    ' into it through the clipboard, which replaces the clipboard's contents
                    ' during the run.
                    ObjdocNew = ObjWord.Documents.Add
                    LastRif = objRow("Riferimento").ToString.Trim.ToLower

                    DocumentoBase.Activate()
                    ObjWord.Selection.WholeStory()
                    ObjWord.Selection.Copy()

                    ObjdocNew.Activate()
                    ObjWord.Selection.PasteAndFormat(NetOffice.WordApi.Enums.WdRecoveryType.wdPasteDefault)

                    With ObjWord.Selection

                        ' Before each search the selection is moved back with GoTo. A successful
                        ' Find selects the placeholder, so assigning .Text overwrites it.
                        ' Assigning .Text happens whether or not the text was found, so each of
                        ' these placeholders must exist in the template.
                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Titolare_CognomeNome>>"
                            .Execute()
                        End With
                        .Text = ConfigurazioniSoftware.CurrentUser.TitolareCognomeNome

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Titolare_LuogoNascita>>"
                            .Execute()
                        End With
                        .Text = ConfigurazioniSoftware.CurrentUser.TitolareLuogoNascita

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Titolare_DataNascita>>"
                            .Execute()
                        End With
                        .Text = ConfigurazioniSoftware.CurrentUser.TitolareDataNascita.ToShortDateString

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Titolare_Residenza>>"
                            .Execute()
                        End With
                        .Text = ConfigurazioniSoftware.CurrentUser.TitolareResidenza

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Titolare_CodiceFiscale>>"
                            .Execute()
                        End With
                        .Text = ConfigurazioniSoftware.CurrentUser.TitolareCodiceFiscale

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Societa_PartitaIva>>"
                            .Execute()
                        End With
                        .Text = ConfigurazioniSoftware.CurrentUser.PartitaIva

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Societa_RagioneSociale>>"
                            .Execute()
                        End With
                        .Text = ConfigurazioniSoftware.CurrentUser.RagioneSociale

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Cliente_RagioneSociale>>"
                            .Execute()
                        End With
                        .Text = objRow("Riferimento").ToString


                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Cliente_CodiceFiscale>>"
                            .Execute()
                        End With
                        .Text = objRow("CodiceFiscale").ToString

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Fatturazione_Periodo>>"
                            .Execute()
                        End With

                        ' Same month and year give text 1129 and a single "month - year". Every
                        ' other case uses text 1128 with a range. For example, months 3 and 5 of
                        ' one year give "month3 / month5 - year", and different years repeat the
                        ' year after each month.
                        If FromDate.Month = ToDate.Month Then
                            If FromDate.Year = ToDate.Year Then
                                .Text = ConfigurazioniSoftware.DescrizioniInLingua(1129) & " " & ConfigurazioniSoftware.FindMonthName(FromDate.Month) & " - " & FromDate.Year
                            Else
                                .Text = ConfigurazioniSoftware.DescrizioniInLingua(1128) & " " & ConfigurazioniSoftware.FindMonthName(FromDate.Month) & " - " & FromDate.Year & " / " & ConfigurazioniSoftware.FindMonthName(ToDate.Month) & " - " & ToDate.Year
                            End If
                        Else
                            If FromDate.Year = ToDate.Year Then
                                .Text = ConfigurazioniSoftware.DescrizioniInLingua(1128) & " " & ConfigurazioniSoftware.FindMonthName(FromDate.Month) & " / " & ConfigurazioniSoftware.FindMonthName(ToDate.Month) & " - " & FromDate.Year
                            Else
                                .Text = ConfigurazioniSoftware.DescrizioniInLingua(1128) & " " & ConfigurazioniSoftware.FindMonthName(FromDate.Month) & " - " & FromDate.Year & " / " & ConfigurazioniSoftware.FindMonthName(ToDate.Month) & " - " & ToDate.Year
                            End If
                        End If

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<DataVersamento_IVA>>"
                            .Execute()
                        End With
                        .Text = DataVersamentoIva.ToShortDateString

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<DataVersamento_Dipendenti>>"
                            .Execute()
                        End With
                        .Text = DataVersamentoDipendenti.ToShortDateString

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<LuogoData_Certificazione>>"
                            .Execute()
                        End With
                        .Text = ConfigurazioniSoftware.CurrentUser.Citta & ", " & DataCertificazione.ToShortDateString


                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<Societa_TimbroFirma>>"
                            .Execute()
                        End With
                        ' When the stamp placeholder is found, the picture is inserted at the
                        ' selection. With no image, the selection is extended to the line end and
                        ' deleted, removing the placeholder.
                        If .Find.Found = True Then
                            If ObjLogo.Image IsNot Nothing Then
                                .InlineShapes.AddPicture(ConfigurazioniSoftware.PercorsoFilesLoghi & ConfigurazioniSoftware.CurrentOptions.TimbroFirmaLogo, False, True)
                            Else
                                .EndKey(NetOffice.WordApi.Enums.WdUnits.wdLine, NetOffice.WordApi.Enums.WdMovementType.wdExtend)
                                .Delete(NetOffice.WordApi.Enums.WdUnits.wdCharacter, 1)
                            End If
                        End If


                    End With

                End If

                ' Finds the row holding <<num>>, selects that whole table row (home, down one line
                ' extending, back one character), copies it and appends the copy below. This
                ' always leaves one untouched placeholder row for the next invoice, while the
                ' upper copy is filled next.
                With ObjWord.Selection

                    .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                    With .Find
                        .Text = "<<num>>"
                        .Execute()
                    End With
                    .HomeKey()
                    .MoveDown(NetOffice.WordApi.Enums.WdUnits.wdLine, 1, 1)
                    .MoveLeft(NetOffice.WordApi.Enums.WdUnits.wdCharacter, 1, NetOffice.WordApi.Enums.WdMovementType.wdExtend)
                    .Copy()
                    .MoveRight(NetOffice.WordApi.Enums.WdUnits.wdCharacter, 1)
                    .PasteAppendTable()

                    ' The search is repeated because the copy moved the selection. This finds the
                    ' upper of the two placeholder rows, the one to fill now.
                    .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                    With .Find
                        .Text = "<<num>>"
                        .Execute()
                    End With
                    .Text = objRow("NumeroFattura").ToString


                    .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                    With .Find
                        .Text = "<<data>>"
                        .Execute()
                    End With
                    .Text = CDate(objRow("DataFattura")).ToShortDateString

                    .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                    With .Find
                        .Text = "<<imp>>"
                        .Execute()
                    End With
                    .Text = CDbl(objRow("Imponibile")).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
                    importoTot += CDbl(objRow("Imponibile"))

                    .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                    With .Find
                        .Text = "<<iva>>"
                        .Execute()
                    End With
                    .Text = CDbl(objRow("Iva")).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
                    ivaTot += CDbl(objRow("Iva"))

                    .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                    With .Find
                        .Text = "<<rit>>"
                        .Execute()
                    End With
                    .Text = CDbl(objRow("Ritenuta")).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
                    ritenutaTot += CDbl(objRow("Ritenuta"))

                    .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                    With .Find
                        .Text = "<<tot>>"
                        .Execute()
                    End With

                    .Text = CDbl(objRow("Totale")).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
                    attivoTot += CDbl(objRow("Totale"))

                    ' At the group's end the spare placeholder row is selected the same way and
                    ' removed with a backspace. For example, two invoices make three rows, and
                    ' deleting the spare leaves two.
                    If Index = CertificazioneDV.Count - 1 OrElse CertificazioneDV(Index + 1)("Riferimento").ToString.Trim.ToLower <> objRow("Riferimento").ToString.Trim.ToLower Then

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<num>>"
                            .Execute()
                        End With
                        .HomeKey()
                        .MoveDown(NetOffice.WordApi.Enums.WdUnits.wdLine, 1, 1)
                        .MoveLeft(NetOffice.WordApi.Enums.WdUnits.wdCharacter, 1, NetOffice.WordApi.Enums.WdMovementType.wdExtend)
                        .TypeBackspace()

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<TImp>>"
                            .Execute()
                        End With
                        .Text = importoTot.ToString(ConfigurazioniSoftware.GetFormatoNumeri)

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<TIva>>"
                            .Execute()
                        End With
                        .Text = ivaTot.ToString(ConfigurazioniSoftware.GetFormatoNumeri)

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<TRit>>"
                            .Execute()
                        End With
                        .Text = ritenutaTot.ToString(ConfigurazioniSoftware.GetFormatoNumeri)

                        .GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)
                        With .Find
                            .Text = "<<TFatt>>"
                            .Execute()
                        End With
                        .Text = attivoTot.ToString(ConfigurazioniSoftware.GetFormatoNumeri)

                        ' The name is the lowercased, sanitized client name cut to 40 characters,
                        ' then " (Atto Notorieta)" and the extension are added. ExportFormat here
                        ' is the class property, since this method has no such parameter.
                        Dim NomeFile As String = FunzioniFiles.File.GetValidName(objRow("Riferimento").ToString.ToLower)
                        If NomeFile.Length > 40 Then NomeFile = NomeFile.Substring(0, 40)

                        If ExportFormat = constExportFormat.Pdf Then
                            NomeFile = NomeFile & " (Atto Notorieta).pdf"
                            ObjdocNew.ExportAsFixedFormat(SavingPath & NomeFile, NetOffice.WordApi.Enums.WdExportFormat.wdExportFormatPDF)
                            ObjdocNew.Close(0)
                            ObjdocNew.Dispose()
                        Else
                            NomeFile = NomeFile & " (Atto Notorieta).doc"
                            ObjdocNew.SaveAs(SavingPath & NomeFile)
                            ObjdocNew.Close(0)
                            ObjdocNew.Dispose()
                        End If

                        ' The result key is the client name or the administrator. Any other
                        ' selection type leaves it empty, which collects every file under the
                        ' empty key.
                        Dim KeyValue As String = String.Empty
                        Select Case TipoElaborazione
                            Case SelezioniMultiple.tTipoSelezione.SelezionatoRagioneSociale
                                KeyValue = objRow("Cliente").ToString
                            Case SelezioniMultiple.tTipoSelezione.SelezionatoAmministratore
                                KeyValue = objRow("Amministratore").ToString
                        End Select

                        ' An existing entry is removed and re-added with the new path appended
                        ' after ", ". For example, two files for one administrator give "path1,
                        ' path2".
                        Dim ValoreArchivio As String = String.Empty
                        If ClientiAmmKeyValue.ContainsKey(KeyValue) = True Then
                            ValoreArchivio = ClientiAmmKeyValue(KeyValue)
                            ClientiAmmKeyValue.Remove(KeyValue)
                        End If
                        If ValoreArchivio.Length > 0 Then ValoreArchivio = ValoreArchivio & ", "
                        ValoreArchivio = ValoreArchivio & SavingPath & NomeFile
                        ClientiAmmKeyValue.Add(KeyValue, ValoreArchivio)

                        importoTot = 0
                        ivaTot = 0
                        ritenutaTot = 0
                        attivoTot = 0

                    End If
                End With

            Next

            CertificazioneDV.Dispose()
            CertificazioneTable.Dispose()

            DocumentoBase.Close()
            DocumentoBase.Dispose()
            DocumentoBase = Nothing

            ' IDs is ByRef and was used above as a selection filter. Here it is replaced with one
            ' item per key, the key in Key and the comma-separated file paths in Descrizione. This
            ' happens only when the loop finishes without an exception.
            IDs.Clear()
            For Each item As String In ClientiAmmKeyValue.Keys
                Dim itemAdd As New GenericListClass
                itemAdd.Key = item
                itemAdd.Descrizione = ClientiAmmKeyValue(item)
                IDs.Add(itemAdd)
            Next

            ConfigurazioniSoftware.GestioneLog.Add("AttoNotorietaRun End")

            ' Word is closed only on the success path inside the Try.
            ObjWord.Quit()
            ObjWord.Dispose()


        Catch ex As Exception

            MessageBox.Show(ex.ToString, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            ConfigurazioniSoftware.GestioneLog.Add(ex.ToString)

        Finally
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ConfigurazioniSoftware.GestioneLog.SaveTable()
            RaiseEvent ElaborazioneTerminata()
        End Try

    End Sub

    ''' <summary>
    ''' Produces one Word badge per employee, as .doc or .pdf by ExportFormat, named after the employee.
    ''' </summary>
    Sub DipendentiTesserinoRun(ByVal IDDipendenti As List(Of GenericListClass), SavingPath As String)

        Dim ObjDipendenti As New Configurazioni.Dipendenti
        ObjDipendenti.ConfigurazioniSoftware = ConfigurazioniSoftware

        RaiseEvent IniziaElaborazione(IDDipendenti.Count)
        Try
            ConfigurazioniSoftware.GestioneLog.Add("DipendentiTesserinoRun Start")

            Dim TemplatePath As String = ConfigurazioniSoftware.PercorsoFilesDoc & ConfigurazioniSoftware.CurrentOptions.DipendentiTesserino_Template
            ConfigurazioniSoftware.GestioneLog.Add("OpenFile " & TemplatePath)


            Dim ObjWord As New NetOffice.WordApi.Application
            Dim DocumentoBase As NetOffice.WordApi.Document = ObjWord.Documents.Open(TemplatePath)
            Dim ObjdocNew As NetOffice.WordApi.Document


            For Each item As GenericListClass In IDDipendenti

                ' Each ID is fetched and announced, but only employees with Codice greater than 0
                ' get a badge file.
                Dim DipendenteItem = ObjDipendenti.GetDipendente_ByID(item.ID)

                RaiseEvent ContinuaElaborazione(DipendenteItem.NomeCompleto)

                If DipendenteItem.Codice > 0 Then

                    ' Same clipboard copy of the whole template into a new document as in
                    ' AttoNotorietaRun.
                    ObjdocNew = ObjWord.Documents.Add
                    DocumentoBase.Activate()
                    ObjWord.Selection.WholeStory()
                    ObjWord.Selection.Copy()
                    ObjdocNew.Activate()
                    ObjWord.Selection.PasteAndFormat(NetOffice.WordApi.Enums.WdRecoveryType.wdPasteDefault)

                    Dim ReplaceList As New List(Of GenericListClass)
                    Dim RItem As GenericListClass

                    RItem = New GenericListClass()
                    RItem.Key = "<<Dipendente_Nome>>"
                    RItem.Descrizione = DipendenteItem.NomeCompleto
                    ReplaceList.Add(RItem)

                    RItem = New GenericListClass()
                    RItem.Key = "<<Societa_RagioneSociale>>"
                    RItem.Descrizione = ConfigurazioniSoftware.CurrentUser.RagioneSociale
                    ReplaceList.Add(RItem)

                    RItem = New GenericListClass()
                    RItem.Key = "<<Societa_RagioneSociale>>"
                    RItem.Descrizione = ConfigurazioniSoftware.CurrentUser.RagioneSociale
                    ReplaceList.Add(RItem)

                    RItem = New GenericListClass()
                    RItem.Key = "<<Data_Oggi>>"
                    RItem.Descrizione = Now.Date.ToShortDateString
                    ReplaceList.Add(RItem)

                    RItem = New GenericListClass()
                    RItem.Key = "<<Societa_Indirizzo>>"
                    RItem.Descrizione = ConfigurazioniSoftware.CurrentUser.Indirizzo
                    ReplaceList.Add(RItem)

                    RItem = New GenericListClass()
                    RItem.Key = "<<Societa_Citta>>"
                    RItem.Descrizione = ConfigurazioniSoftware.CurrentUser.CAP & " " & ConfigurazioniSoftware.CurrentUser.Citta & " (" & ConfigurazioniSoftware.CurrentUser.Provincia & ")"
                    ReplaceList.Add(RItem)

                    ' Replaces every occurrence in the document body through Find with
                    ' replace-all.
                    ReplaceTemplateText(ReplaceList, ObjWord)

                    ObjWord.Selection.GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)

                    ' Each shape is selected and the replacements run again from that selection,
                    ' so the placeholders inside the shapes are handled too. These include the
                    ' ones only a badge shows: matricola, dates of birth and hiring.
                    If ObjWord.ActiveDocument.Shapes.Count > 0 Then
                        For Each Shape As NetOffice.WordApi.Shape In ObjWord.ActiveDocument.Shapes
                            Shape.Select()

                            Dim ReplaceList2 As New List(Of GenericListClass)
                            Dim RItem2 As GenericListClass

                            RItem2 = New GenericListClass()
                            RItem2.Key = "<<Societa_RagioneSociale>>"
                            RItem2.Descrizione = ConfigurazioniSoftware.CurrentUser.RagioneSociale
                            ReplaceList2.Add(RItem2)

                            RItem2 = New GenericListClass()
                            RItem2.Key = "<<Societa_Indirizzo>>"
                            RItem2.Descrizione = ConfigurazioniSoftware.CurrentUser.Indirizzo
                            ReplaceList2.Add(RItem2)

                            RItem2 = New GenericListClass()
                            RItem2.Key = "<<Societa_Citta>>"
                            RItem2.Descrizione = ConfigurazioniSoftware.CurrentUser.CAP & " " & ConfigurazioniSoftware.CurrentUser.Citta & " (" & ConfigurazioniSoftware.CurrentUser.Provincia & ")"
                            ReplaceList2.Add(RItem2)

                            RItem2 = New GenericListClass()
                            RItem2.Key = "<<Societa_Piva>>"
                            RItem2.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(11) & ": " & ConfigurazioniSoftware.CurrentUser.PartitaIva
                            ReplaceList2.Add(RItem2)

                            RItem2 = New GenericListClass()
                            RItem2.Key = "<<Tes_Dip>>"
                            RItem2.Descrizione = DipendenteItem.NomeCompleto
                            ReplaceList2.Add(RItem2)

                            RItem2 = New GenericListClass()
                            RItem2.Key = "<<Tes_DataNascita>>"
                            RItem2.Descrizione = DipendenteItem.DataNascita.ToShortDateString
                            ReplaceList2.Add(RItem2)

                            RItem2 = New GenericListClass()
                            RItem2.Key = "<<Tes_DataAss>>"
                            RItem2.Descrizione = DipendenteItem.DataAssunzione.ToShortDateString
                            ReplaceList2.Add(RItem2)

                            RItem2 = New GenericListClass()
                            RItem2.Key = "<<Tes_Matricola>>"
                            RItem2.Descrizione = DipendenteItem.Matricola
                            ReplaceList2.Add(RItem2)

                            ReplaceTemplateText(ReplaceList2, ObjWord)

                            ' A shape that holds the "Tes_Foto" bookmark gets the employee's photo
                            ' at the bookmark. The bookmark text is cleared when the photo file
                            ' does not load.
                            If ObjWord.Selection.Bookmarks.Count > 0 Then
                                If ObjWord.Selection.Bookmarks.Exists("Tes_Foto") Then
                                    Dim bk As New NetOffice.WordApi.Bookmark
                                    ObjWord.Selection.Bookmarks("Tes_Foto").Select()
                                    Dim Foto As New Reports.ImageClass(ConfigurazioniSoftware.PercorsoFilesFoto & DipendenteItem.Foto)
                                    If Foto.Image IsNot Nothing Then ObjWord.Selection.InlineShapes.AddPicture(ConfigurazioniSoftware.PercorsoFilesFoto & DipendenteItem.Foto, False, True) Else ObjWord.Selection.Text = String.Empty
                                End If
                            End If
                        Next
                    End If

                    ObjWord.Selection.GoTo(NetOffice.WordApi.Enums.WdGoToItem.wdGoToPage, NetOffice.WordApi.Enums.WdGoToDirection.wdGoToPrevious, 0)

                    ' The name is lowercased, sanitized and cut to 40 characters before ".doc".
                    ' For PDF, ChangeExtension swaps the extension. For example, a 45-character
                    ' name keeps its first 40 characters.
                    Dim NomeFile As String = FunzioniFiles.File.GetValidName(DipendenteItem.NomeCompleto.ToLower)
                    If NomeFile.Length > 40 Then
                        NomeFile = NomeFile.Substring(0, 40) & ".doc"
                    Else
                        NomeFile = NomeFile & ".doc"
                    End If

                    ' ExportFormat here is the class property. Both branches close and dispose the
                    ' document afterwards without saving changes.
                    If ExportFormat = constExportFormat.Pdf Then ObjdocNew.ExportAsFixedFormat(SavingPath & IO.Path.ChangeExtension(NomeFile, ".pdf"), NetOffice.WordApi.Enums.WdExportFormat.wdExportFormatPDF) Else ObjdocNew.SaveAs(SavingPath & NomeFile)
                    ObjdocNew.Close(0)
                    ObjdocNew.Dispose()
                End If

            Next

            DocumentoBase.Close()
            DocumentoBase.Dispose()
            DocumentoBase = Nothing

            ConfigurazioniSoftware.GestioneLog.Add("DipendentiTesserinoRun End")

            ObjWord.Quit()
            ObjWord.Dispose()

        Catch ex As Exception

            MessageBox.Show(ex.ToString, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            ConfigurazioniSoftware.GestioneLog.Add(ex.ToString)

        Finally
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ConfigurazioniSoftware.GestioneLog.SaveTable()
            RaiseEvent ElaborazioneTerminata()
        End Try

    End Sub


    ''' <summary>
    ''' For each pair, runs a Word replace-all of Key with Descrizione, using a Nothing description
    ''' as empty. Matching is plain and case-insensitive, with no formatting or wildcards. Wrap
    ''' continue lets the search cover the story around the current selection. Pairs run in list
    ''' order, so a replacement containing a later key would be replaced too.
    ''' </summary>
    Private Sub ReplaceTemplateText(ByVal ElementsList As List(Of GenericListClass), ByVal objWord As NetOffice.WordApi.Application)

        Dim objSel = objWord.Selection

        For Each item In ElementsList
            With objSel.Find
                .ClearFormatting()
                .Replacement.ClearFormatting()
                .Forward = True
                .Wrap = NetOffice.WordApi.Enums.WdFindWrap.wdFindContinue
                .Format = False
                .MatchCase = False
                .MatchWholeWord = False
                .MatchWildcards = False
                .MatchSoundsLike = False
                .MatchAllWordForms = False
                .Text = item.Key
                If item.Descrizione IsNot Nothing Then
                    .Replacement.Text = item.Descrizione
                Else
                    .Replacement.Text = String.Empty
                End If
                .Execute(Replace:=NetOffice.WordApi.Enums.WdReplace.wdReplaceAll)
            End With
        Next

        objSel = Nothing

    End Sub



End Class
