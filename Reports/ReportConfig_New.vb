' Hosts a hidden form that builds one of several ActiveReports layouts chosen by ReportName, feeds
' it the data the caller placed in the public properties, and then prints it, exports it to PDF or
' shows it in an embedded viewer, depending on TipoDiStampa. All the work happens in the Load
' handler, so callers must set ConfigurazioniSoftware, ReportName, TipoDiStampa and the data
' properties for the chosen report before the form loads. In Video mode the form is sized around
' the viewer, gets a PDF export button on the viewer toolbar and becomes visible. In printer and
' PDF modes it stays hidden and the Shown handler closes it. Invoices take a second report pass
' that appends pages for documents the first pass flags for reprinting.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports DataDynamics.ActiveReports.Export.Pdf
Imports DataDynamics.ActiveReports.Viewer
Imports FunzioniComuni
Imports Configurazioni

Public Class ReportConfig_New

    Inherits MyForm
    ''' <summary>
    ''' Has three distinct values, Video (0), Stampante (1) and Pdf (2), and every other member is
    ''' an alias of one of them. Code that compares against the three base members therefore also
    ''' matches the aliases; for example, STAMPA_PDF and Stampa_da_Foglio_Bianco both take the Pdf
    ''' branch.
    ''' </summary>
    Public Enum valTipoDiStampa
        Video
        Stampante
        Pdf
        STAMPA_VIDEO = Video
        STAMPA_PDF = Pdf
        STAMPA_VERA = Stampante
        Preview = Video
        PrintToPdf = Pdf
        PrintToPrinter = Stampante
        SoloPDF = Pdf
        Stampa_da_Foglio_Bianco = Pdf
        VISUALIZZA = Video
        STAMPA = Stampante
        APERTURA = Video
    End Enum
    ''' <summary>
    ''' Supplies localized descriptions, constants, options and the standard image list. Load
    ''' dereferences it from its first steps, so it must be set before the form loads.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware

    Private _ReportName As String
    ''' <summary>
    ''' Target path for the PDF written in Load; only the FATTURE report in Pdf mode uses it.
    ''' </summary>
    Private _FileName As String
    ''' <summary>
    ''' Field layout handed only to the DIPENDENTI report.
    ''' </summary>
    Private _CampiReport As New List(Of clsCampoReport)
    ''' <summary>
    ''' Used only by the DIPENDENTI report.
    ''' </summary>
    Private _PathImages As String = String.Empty
    ''' <summary>
    ''' Defaults to Video, the enum's zero value, so a caller that never sets it gets the on-screen
    ''' viewer.
    ''' </summary>
    Public TipoDiStampa As valTipoDiStampa
    ''' <summary>
    ''' Row source for the DIPENDENTI and RUBRICA CLIENTI reports.
    ''' </summary>
    Private _dtDetails As New DataTable
    ''' <summary>
    ''' Invoice documents for FATTURE. In Printer mode the first entry decides the copy count, so
    ''' the list must not be empty then.
    ''' </summary>
    Private _DocumentiToPrint As New List(Of DocumentoClass)
    ''' <summary>
    ''' This field and the three that follow are passed unchanged to both Fatture_New passes in
    ''' FATTURE.
    ''' </summary>
    Private _GestionePagamenti As Pagamenti
    Private _VisualizzaPagamenti As Boolean = False
    Private _PagamentiSituazioneList As New Dictionary(Of Integer, Integer)
    Private _PagamentiScadutiList As New Dictionary(Of Integer, List(Of PagamentoClass))
    ''' <summary>
    ''' Data source for the CLIENTI report.
    ''' </summary>
    Private _ClientiToPrint As New List(Of ClienteClass)
    ''' <summary>
    ''' Forwarded only to the PAGAMENTI report.
    ''' </summary>
    Private _VisualizzaClienteOnRow As Boolean = False
    ''' <summary>
    ''' Data source shared by GESTIONE VISITE, FATTURATO CLIENTI, PAGAMENTI and SALDO IVA.
    ''' </summary>
    Private _dvDetails As New DataView
    Private _lblTitoloMore As String = String.Empty
    ''' <summary>
    ''' Created with each form instance and added to its controls in Load. It holds the document the
    ''' chosen report produced, which the PDF toolbar button exports.
    ''' </summary>
    Private ReadOnly rptViewer As New Viewer

#Region "Proprieta"
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property
    Public Property CampiReport() As List(Of clsCampoReport)
        Get
            Return _CampiReport
        End Get
        Set(ByVal value As List(Of clsCampoReport))
            _CampiReport = value
        End Set
    End Property
    Public Property PathImages() As String
        Get
            Return _PathImages
        End Get
        Set(ByVal value As String)
            _PathImages = value
        End Set
    End Property
    Public Property dtDetails() As DataTable
        Get
            Return _dtDetails
        End Get
        Set(ByVal value As DataTable)
            _dtDetails = value
        End Set
    End Property
    Public Property DocumentiToPrint() As List(Of DocumentoClass)
        Get
            Return _DocumentiToPrint
        End Get
        Set(ByVal value As List(Of DocumentoClass))
            _DocumentiToPrint = value
        End Set
    End Property
    Public Property GestionePagamenti() As Pagamenti
        Get
            Return _GestionePagamenti
        End Get
        Set(ByVal value As Pagamenti)
            _GestionePagamenti = value
        End Set
    End Property

    Public Property VisualizzaPagamenti() As Boolean
        Get
            Return _VisualizzaPagamenti
        End Get
        Set(ByVal value As Boolean)
            _VisualizzaPagamenti = value
        End Set
    End Property

    Public Property PagamentiSituazioneList() As Dictionary(Of Integer, Integer)
        Get
            Return _PagamentiSituazioneList
        End Get
        Set(ByVal value As Dictionary(Of Integer, Integer))
            _PagamentiSituazioneList = value
        End Set
    End Property

    Public Property PagamentiScadutiList() As Dictionary(Of Integer, List(Of PagamentoClass))
        Get
            Return _PagamentiScadutiList
        End Get
        Set(ByVal value As Dictionary(Of Integer, List(Of PagamentoClass)))
            _PagamentiScadutiList = value
        End Set
    End Property
    Public Property ClientiToPrint() As List(Of ClienteClass)
        Get
            Return _ClientiToPrint
        End Get
        Set(ByVal value As List(Of ClienteClass))
            _ClientiToPrint = value
        End Set
    End Property
    Public Property VisualizzaClienteOnRow() As Boolean
        Get
            Return _VisualizzaClienteOnRow
        End Get
        Set(ByVal value As Boolean)
            _VisualizzaClienteOnRow = value
        End Set
    End Property
    Public Property dvDetails() As DataView
        Get
            Return _dvDetails
        End Get
        Set(ByVal value As DataView)
            _dvDetails = value
        End Set
    End Property

    Public Property lblTitoloMore As String
        Get
            Return _lblTitoloMore
        End Get
        Set(ByVal value As String)
            _lblTitoloMore = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Keeps the form hidden while the report runs, so nothing appears on screen in printer or PDF
    ''' mode; only the Video block at the end makes it visible.
    ''' </summary>
    Private Sub ReportConfig_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Visible = False
        Me.Controls.Add(rptViewer)
        rptViewer.Visible = False
        ' The viewer takes 70% of the screen working area; for example, a 1920x1040 working area
        ' gives 1344x728. The form size is later derived from these values.
        rptViewer.Width = CInt(My.Computer.Screen.WorkingArea.Width * 0.7)
        rptViewer.Height = CInt(My.Computer.Screen.WorkingArea.Height * 0.7)

        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        ' ReportName is matched case-insensitively by upper-casing it, so it must not be Nothing.
        ' A name that matches no case builds no report, and in Video mode the viewer is then shown
        ' empty.
        Select Case ReportName.ToUpper
            Case "DIPENDENTI"
                With ConfigurazioniSoftware
                    ' The window title is a localized description followed, in parentheses, by the
                    ' localized word for version and the application version. Every case follows
                    ' this pattern with its own description index.
                    Me.Text = .DescrizioniInLingua(892) + " " + "(" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
                End With

                ' Every branch follows the same order: pass the configuration and data, set the
                ' license, call Run(False) to generate the pages, then either print or hand the
                ' document to the viewer.
                With New rptStandard
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .SetLicense("LICENSEE_NAME,LICENSEE_COMPANY,SERIAL_PLACEHOLDER,LICENSE_KEY_PLACEHOLDER")

                    .dtDetails = Me.dtDetails
                    .PathImages = Me.PathImages
                    .CampiReport = Me.CampiReport
                    .Run(False)
                    If TipoDiStampa = valTipoDiStampa.Stampante Then
                        ' Copies is forced to 1 for every report except FATTURE. The cast exposes
                        ' the System.Drawing.Printing settings of the report's printer.
                        CType(.Document.Printer, PrintDocument).PrinterSettings.Copies = 1
                        .Document.Print(False, False)
                    Else
                        ' In both Video and Pdf modes the document only goes to the viewer; unlike
                        ' FATTURE, no file is written here.
                        rptViewer.Document = .Document
                    End If
                End With
            Case "CLIENTI"
                With ConfigurazioniSoftware
                    Me.Text = .DescrizioniInLingua(128) + " " + "(" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
                End With

                With New Clienti_New
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .DataSource = Me.ClientiToPrint
                    .SetLicense("LICENSEE_NAME,LICENSEE_COMPANY,SERIAL_PLACEHOLDER,LICENSE_KEY_PLACEHOLDER")
                    .Run(False)
                    If TipoDiStampa = valTipoDiStampa.Stampante Then
                        CType(.Document.Printer, PrintDocument).PrinterSettings.Copies = 1
                        .Document.Print(False, False)
                    Else
                        rptViewer.Document = .Document
                    End If
                End With
            Case "RUBRICA CLIENTI"
                With ConfigurazioniSoftware
                    Me.Text = .DescrizioniInLingua(161) + " " + "(" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
                End With

                With New RubricaClienti_New
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .DataSource = Me.dtDetails
                    .SetLicense("LICENSEE_NAME,LICENSEE_COMPANY,SERIAL_PLACEHOLDER,LICENSE_KEY_PLACEHOLDER")
                    .Run(False)
                    If TipoDiStampa = valTipoDiStampa.Stampante Then
                        CType(.Document.Printer, PrintDocument).PrinterSettings.Copies = 1
                        .Document.Print(False, False)
                    Else
                        rptViewer.Document = .Document
                    End If
                End With
            Case "GESTIONE VISITE"
                With ConfigurazioniSoftware
                    Me.Text = .DescrizioniInLingua(92) + " " + "(" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
                End With

                With New Visite_New
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .DataSource = Me.dvDetails
                    .SetLicense("LICENSEE_NAME,LICENSEE_COMPANY,SERIAL_PLACEHOLDER,LICENSE_KEY_PLACEHOLDER")
                    .Run(False)
                    If TipoDiStampa = valTipoDiStampa.Stampante Then
                        CType(.Document.Printer, PrintDocument).PrinterSettings.Copies = 1
                        .Document.Print(False, False)
                    Else
                        rptViewer.Document = .Document
                    End If
                End With
            Case "FATTURATO CLIENTI"
                With ConfigurazioniSoftware
                    Me.Text = .DescrizioniInLingua(800) + " " + "(" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
                End With

                With New FatturatoClienti_New
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .DataSource = Me.dvDetails
                    .SetLicense("LICENSEE_NAME,LICENSEE_COMPANY,SERIAL_PLACEHOLDER,LICENSE_KEY_PLACEHOLDER")
                    .Run(False)
                    If TipoDiStampa = valTipoDiStampa.Stampante Then
                        CType(.Document.Printer, PrintDocument).PrinterSettings.Copies = 1
                        .Document.Print(False, False)
                    Else
                        rptViewer.Document = .Document
                    End If
                End With
            Case "PAGAMENTI"
                With ConfigurazioniSoftware
                    Me.Text = .DescrizioniInLingua(828) + " " + "(" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
                End With

                With New Pagamenti_New
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .DataSource = Me.dvDetails
                    .VisualizzaClienteOnRow = Me.VisualizzaClienteOnRow
                    .SetLicense("LICENSEE_NAME,LICENSEE_COMPANY,SERIAL_PLACEHOLDER,LICENSE_KEY_PLACEHOLDER")
                    .Run(False)
                    If TipoDiStampa = valTipoDiStampa.Stampante Then
                        CType(.Document.Printer, PrintDocument).PrinterSettings.Copies = 1
                        .Document.Print(False, False)
                    Else
                        rptViewer.Document = .Document
                    End If
                End With

            Case "FATTURE"
                With ConfigurazioniSoftware
                    Me.Text = .DescrizioniInLingua(131) + " " + "(" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
                End With

                ' Collects the invoices that the first pass reports as needing a reprint, for a
                ' second pass.
                Dim oListDocDuplicate As New List(Of DocumentoClass)
                With New Fatture_New
                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .SetLicense("LICENSEE_NAME,LICENSEE_COMPANY,SERIAL_PLACEHOLDER,LICENSE_KEY_PLACEHOLDER")
                    .VisualizzaPagamenti = Me.VisualizzaPagamenti
                    .GestionePagamenti = Me.GestionePagamenti
                    .DocumentiToPrint = Me.DocumentiToPrint
                    .PagamentiScadutiList = Me.PagamentiScadutiList
                    .PagamentiSituazioneList = Me.PagamentiSituazioneList

                    .TipoDiStampa = Me.TipoDiStampa
                    ' First pass over all documents. It fills DocumentsToReprint, keyed by
                    ' document ID, and those values are then copied into each matching document's
                    ' ReportPages.
                    .Run(False)

                    ' For example, with documents 5, 8 and 12 to print and keys 8 and 12 in
                    ' DocumentsToReprint, documents 8 and 12 get their ReportPages set and go to
                    ' the second pass in DocumentiToPrint order. Keys that match no document are
                    ' ignored.
                    If .DocumentsToReprint.Count > 0 Then
                        For Each oDoc In Me.DocumentiToPrint
                            If .DocumentsToReprint.ContainsKey(oDoc.ID) Then
                                oDoc.ReportPages = .DocumentsToReprint(oDoc.ID)
                                oListDocDuplicate.Add(oDoc)
                            End If
                        Next
                    End If

                    If oListDocDuplicate.Count > 0 Then
                        Dim FattureDuplicate = New Fatture_New
                        With FattureDuplicate
                            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                            .SetLicense("LICENSEE_NAME,LICENSEE_COMPANY,SERIAL_PLACEHOLDER,LICENSE_KEY_PLACEHOLDER")
                            .VisualizzaPagamenti = Me.VisualizzaPagamenti
                            .GestionePagamenti = Me.GestionePagamenti
                            .DocumentiToPrint = oListDocDuplicate
                            .PagamentiScadutiList = Me.PagamentiScadutiList
                            .PagamentiSituazioneList = Me.PagamentiSituazioneList
                            .TipoDiStampa = Me.TipoDiStampa
                            ' The second pass sets RemoveMultiPages to False, while the first pass
                            ' leaves it at the report's own default.
                            .RemoveMultiPages = False

                            .Run(False)
                        End With

                        ' The second pass's pages are appended after the first pass's pages, so
                        ' the printed or exported document ends with the reprinted invoices.
                        .Document.Pages.AddRange(FattureDuplicate.Document.Pages)
                    End If

                    If TipoDiStampa = valTipoDiStampa.Stampante Then
                        ' The copy count comes from the pro forma or regular invoice option and is
                        ' decided by the first document alone, so a mixed batch prints every
                        ' invoice with the first document's count. DocumentiToPrint must hold at
                        ' least one entry here.
                        If DocumentiToPrint(0).IsProForma Then
                            CType(.Document.Printer, PrintDocument).PrinterSettings.Copies = CShort(ConfigurazioniSoftware.CurrentOptions.CopieProforma)
                        Else
                            CType(.Document.Printer, PrintDocument).PrinterSettings.Copies = CShort(ConfigurazioniSoftware.CurrentOptions.CopieFattura)
                        End If
                        .Document.Print(False, False)
                    ElseIf TipoDiStampa = valTipoDiStampa.Pdf Then
                        ' The document is also given to the hidden viewer, and PdfExport then
                        ' writes the viewer's document to FileName.
                        rptViewer.Document = .Document
                        Dim pdfDocument As New PdfExport()
                        pdfDocument.Export(rptViewer.Document, Me.FileName)
                    Else
                        rptViewer.Document = .Document
                    End If

                End With

            Case "SALDO IVA"
                With ConfigurazioniSoftware
                    Me.Text = .DescrizioniInLingua(1162) + " " + "(" + .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
                End With

                With New SaldoIva

                    .ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                    .SetLicense("LICENSEE_NAME,LICENSEE_COMPANY,SERIAL_PLACEHOLDER,LICENSE_KEY_PLACEHOLDER")
                    ' This report takes the same DataView as the other dvDetails reports, but
                    ' through SaldoIvaTable rather than DataSource.
                    .SaldoIvaTable = Me.dvDetails
                    .Run(False)

                    If TipoDiStampa = valTipoDiStampa.Stampante Then
                        CType(.Document.Printer, PrintDocument).PrinterSettings.Copies = 1
                        .Document.Print(False, False)
                    Else
                        rptViewer.Document = .Document
                    End If

                End With

        End Select
        ' Only Video mode sizes and shows the form; printer and PDF modes leave it hidden for the
        ' Shown handler to close.
        If TipoDiStampa = valTipoDiStampa.Video Then
            ' The form wraps the viewer with a margin equal to its offset on both sides plus a
            ' scaled border allowance. For example, Left 0, viewer width 1344 and factor 1 give
            ' 0*2 + 1344 + 15 = 1359; the height uses 35 in the same way.
            Me.Width = CInt(rptViewer.Left * 2 + rptViewer.Width + 15 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            Me.Height = CInt(rptViewer.Top * 2 + rptViewer.Height + 35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

            Me.CenterToScreen()

            ConfigurazioniSoftware.DefinizioneObjStd(rptViewer, "")
            With rptViewer
                ' The PDF icon is appended last to the toolbar image list, so Count - 1 below is
                ' its index.
                .Toolbar.Images.Images.Add(ConfigurazioniSoftware.imlStandard.Images("PDF"))
                Dim Pdf As New DataDynamics.ActiveReports.Toolbar.Button
                With Pdf
                    .Caption = "PDF Export"
                    .ButtonStyle = DataDynamics.ActiveReports.Toolbar.ButtonStyle.Image
                    ' Id 999 is the value Viewer_ToolClick checks to recognise this button.
                    .Id = 999
                    .ImageIndex = rptViewer.Toolbar.Images.Images.Count - 1
                End With
                .Toolbar.Tools.Add(New DataDynamics.ActiveReports.Toolbar.Separator)
                .Toolbar.Tools.Add(Pdf)
                ' The handler is attached once per Load, on a viewer that belongs to this form
                ' instance.
                AddHandler rptViewer.ToolClick, AddressOf Viewer_ToolClick
            End With
            rptViewer.Visible = True
            Me.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Printer and PDF output is finished inside Load, so in those modes the dialog ends itself
    ''' once shown (under Mono, Activated needs a window manager and a Dispose or Close inside a
    ''' nested ShowDialog is lost or fails; the callers dispose it). Video forms stay open until
    ''' closed.
    ''' </summary>
    Private Sub ReportConfig_Activated(sender As Object, e As EventArgs) Handles Me.Shown
        If TipoDiStampa = valTipoDiStampa.Stampante OrElse TipoDiStampa = valTipoDiStampa.Pdf Then
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Runs for every toolbar click, but only the custom button with Id 999 is handled here; the
    ''' built-in tools are left to the viewer.
    ''' </summary>
    Private Sub Viewer_ToolClick(sender As Object, e As DataDynamics.ActiveReports.Toolbar.ToolClickEventArgs)
        If e.Tool.Id = 999 Then
            Dim SaveFile As New SaveFileDialog
            With SaveFile
                .Title = ConfigurazioniSoftware.DescrizioniInLingua(920)
                ' The save dialog starts at the root of the application's main directory.
                .InitialDirectory = IO.Path.GetPathRoot(ConfigurazioniSoftware.MainDirectory)
                .Filter = "Pdf File (.pdf)|*.pdf"
                If .ShowDialog = DialogResult.OK Then
                    ' Exports the document the viewer currently holds, then confirms with a
                    ' localized information message. Cancelling, or an empty name, writes nothing.
                    If .FileName.Length <> 0 Then
                        Dim pdfDocument As New PdfExport()
                        pdfDocument.Export(rptViewer.Document, .FileName)
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(231), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If

            End With
            ' The dialog is created on each click, so it is disposed here each time.
            SaveFile.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Must be set before Load, because its upper-cased value selects the report.
    ''' </summary>
    Public Property ReportName() As String
        Get
            Return _ReportName
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so assigning "" to
            ' an unset name leaves it Nothing, and Load then cannot upper-case it.
            If _ReportName <> value Then
                _ReportName = value
            End If
        End Set
    End Property
End Class
