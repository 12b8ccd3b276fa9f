' Sets up the invoice and quote report before any data is read. The ReportStart handler passes the
' caller's configuration to the report's lookup objects and subreports. It then sizes and places
' the logo and watermark, fills the company header from the current user, and binds invisible
' controls to each document's fields. Last, it positions the detail, materials, totals, payments
' and optional plant/antenna blocks. Several choices read only the first element of
' DocumentiToPrint, so that element decides whether the whole batch is laid out as invoices or as
' quotes. The logo step may set PageHeader1.Visible, and later steps read that flag to shift the
' company lines and the client box, so the order of the steps matters.
Imports System
Imports System.Xml.Serialization

Imports Configurazioni
Imports FunzioniComuni
Imports System.Drawing.Printing
Imports System.Security.Permissions
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports DataDynamics.ActiveReports.Export.Pdf


Partial Public Class Fatture_New
    Inherits DataDynamics.ActiveReports.ActiveReport3

    ''' <summary>
    ''' Runs once when the report starts, before any record is read, so every layout and binding
    ''' choice here holds for all pages. ConfigurazioniSoftware and DocumentiToPrint must be set by
    ''' the caller beforehand, and DocumentiToPrint needs at least one element because element 0 is
    ''' read directly.
    ''' </summary>
    Sub Fatture_New_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        'imposto alcune variabili globali via via con quanto richiesto dal report (che sono quelle impostate sulle configurazioni generali dal chiamante)
        Me.GestioneClienti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        ' The report's own lookup objects (Fatture_New.vb) read the archives of this configuration.
        Me.GestioneAmministratori.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        Me.GestionePagamentiConfigura.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        Me.GestioneCodiciIva.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        Me.GestioneAntenneImpianti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware


        '------------------------------------------------
        'Misure
        '------------------------------------------------
        Me.Document.Printer.PaperKind = Drawing.Printing.PaperKind.A4
        ' Page margins: 1 cm at top and bottom and 0.8 cm at each side, converted through CmToInch
        ' because report coordinates are in inches. PageStdWidth is derived from these margins,
        ' and every horizontal layout below depends on it.
        With Me.PageSettings.Margins
            .Top = CmToInch(1)
            .Bottom = CmToInch(1)
            .Right = CmToInch(0.8)
            .Left = CmToInch(0.8)
        End With

        'larghezza totale dell'area di stampa per il corpo della pagina
        Me.PageStdWidth = Me.PageSettings.PaperWidth - Me.PageSettings.Margins.Right - Me.PageSettings.Margins.Left

        ' Starts with an empty image so the later checks on Logo.Image also work when no branch
        ' below loads a file.
        Dim Logo As New ImageClass(Nothing)
        ' The invoice logo is used for invoices, and for quotes whose Preventivo_Logo holds the
        ' marker "<<FATTURA>>", provided LogoFattura is set. Otherwise a quote loads its own file,
        ' found by appending Preventivo_Logo to the PercorsoFilesLoghi folder.
        If ((Not Me.DocumentiToPrint(0).IsPreventivo) OrElse Me.ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo = "<<FATTURA>>") AndAlso Me.ConfigurazioniSoftware.CurrentOptions.LogoFattura.Length > 0 Then
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'NO PREVENTIVO
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'La Fattura e il Preventivo hanno lo stesso logo come da configurazioni di default
            Logo = New ImageClass(Me.ConfigurazioniSoftware.CurrentOptions.LogoFattura)
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'FINE NO PREVENTIVO
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        ElseIf Me.DocumentiToPrint(0).IsPreventivo AndAlso Me.ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo.Length > 0 Then
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'SI PREVENTIVO
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'Il Preventivo ha un logo diverso da quello utilizzato per le fatture
            Logo = New ImageClass(Me.ConfigurazioniSoftware.PercorsoFilesLoghi & Me.ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo)
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'FINE SI PREVENTIVO
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        End If
        ' For PDF output, a configured PDF logo replaces whatever the previous branch chose, for
        ' quotes as well as invoices.
        If Me.TipoDiStampa = ReportConfig_New.valTipoDiStampa.Pdf AndAlso Me.ConfigurazioniSoftware.CurrentOptions.LogoFatturaPdf.Length > 0 Then
            'Configurato un logo specificatamente per il PDF
            Logo = New ImageClass(Me.ConfigurazioniSoftware.CurrentOptions.LogoFatturaPdf)
        End If
        ' With no image loaded, the whole logo block is skipped: nothing is positioned and
        ' PageHeader1 is left as it is.
        If Logo.Image IsNot Nothing Then
            ' Pixel thresholds for the three size classes. Logos up to 570 px go in the free space
            ' left of the client box. Logos over 960 px span the full width. Logos in between are
            ' scaled against 960 px across the page.
            Dim PictureImageFullWidth As Integer = 570  'Larghezza consigliata di un'immagine (in pixel)
            Dim PictureImageFullWidth_Absolute As Integer = 960  'Larghezza massima di un'immagine (in pixel)
            Dim SpostaLogoSpazioIntestazione As Boolean = True
            Dim pic As DataDynamics.ActiveReports.Picture = Me.picImage
            pic.Top = CmToInch(0.2F)
            pic.SizeMode = SizeModes.Stretch
            pic.Image = Logo.Image
            ' Example: with PageStdWidth 7.6 in and ShapeCliente.Left 4.0 in, a 285 px logo is
            ' (3.6 / 570) × 285 = 1.8 in wide, centred in the 3.6 in strip and pulled 0.2 cm left.
            ' A 720 px logo falls in the middle case: (7.6 / 960) × 720 = 5.7 in, centred on the
            ' page.
            Select Case Logo.Width
                Case Is <= PictureImageFullWidth
                    ' Uses ShapeCliente.Left as it stands at this point in the method. The box is
                    ' moved further down, so the free width measured here is the one from the
                    ' designer layout.
                    pic.Width = ((Me.PageStdWidth - Me.ShapeCliente.Left) / PictureImageFullWidth) * Logo.Width
                    pic.Left = ((Me.PageStdWidth - Me.ShapeCliente.Left - pic.Width) / 2) - CmToInch(0.2F)
                    SpostaLogoSpazioIntestazione = True
                Case Is > PictureImageFullWidth_Absolute
                    pic.Width = Me.PageStdWidth
                    pic.Left = 0
                    SpostaLogoSpazioIntestazione = False
                Case Else
                    ' Linear scale: 960 px maps to the full printable width, so smaller logos get
                    ' a proportional share and are centred.
                    pic.Width = (Me.PageStdWidth / PictureImageFullWidth_Absolute) * Logo.Width
                    pic.Left = (Me.PageStdWidth - pic.Width) / 2
                    SpostaLogoSpazioIntestazione = False
            End Select
            ' Keeps the logo's aspect ratio. Example: a 1.8 in wide picture of a 285×95 px logo
            ' gets a height of 1.8 × 95 / 285 = 0.6 in.
            pic.Height = (pic.Width * Logo.Height) / Logo.Width
            ' Caps the height at one third of PageStd's height. The width is then shrunk in
            ' proportion, and the picture is re-centred in the strip left of the client box. A
            ' capped logo always goes to the group header, whatever class it fell in.
            If pic.Height > (Me.PageStd.Height / 3) Then
                pic.Height = (Me.PageStd.Height / 3)
                pic.Width = (pic.Height * Logo.Width) / Logo.Height
                pic.Left = ((Me.PageStdWidth - Me.ShapeCliente.Left - pic.Width) / 2) - CmToInch(0.2F)
                SpostaLogoSpazioIntestazione = True
            End If
            '------------------------------------------------
            'Logo
            '------------------------------------------------
            Me.picImage.Left += Me.ConfigurazioniSoftware.CurrentOptions.StampaMargineSX
            Me.picImage.Top += Me.ConfigurazioniSoftware.CurrentOptions.StampaMargineTop
            ' Small or capped logos share the group header with the company text. Wide logos get
            ' the page header, which is sized to the picture plus 0.3 cm and made visible. Later
            ' steps read that visibility to decide how to shift the company lines and the client
            ' box.
            If SpostaLogoSpazioIntestazione Then
                Me.GroupHeader1.Controls.Add(Me.picImage)
            Else
                Me.PageHeader1.Controls.Add(Me.picImage)
                Me.PageHeader1.Height = Me.picImage.Height + CmToInch(0.3F)
                Me.PageHeader1.Visible = True
            End If
        End If


        ' Watermark choice follows the same rules as the logo, using SfondoFattura,
        ' Preventivo_Sfondo and the same marker, but with no PDF-specific override.
        Dim Sfondo As New ImageClass(Nothing)
        If ((Not Me.DocumentiToPrint(0).IsPreventivo) OrElse Me.ConfigurazioniSoftware.CurrentOptions.Preventivo_Sfondo = "<<FATTURA>>") AndAlso Me.ConfigurazioniSoftware.CurrentOptions.SfondoFattura.Length > 0 Then
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'NO PREVENTIVO
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'La Fattura e il Preventivo hanno lo stesso sfondo come da configurazioni di default
            Sfondo = New ImageClass(Me.ConfigurazioniSoftware.CurrentOptions.SfondoFattura)
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'FINE NO PREVENTIVO
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        ElseIf Me.DocumentiToPrint(0).IsPreventivo AndAlso Me.ConfigurazioniSoftware.CurrentOptions.Preventivo_Sfondo.Length > 0 Then
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'SI PREVENTIVO
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            Sfondo = New ImageClass(Me.ConfigurazioniSoftware.PercorsoFilesLoghi & Me.ConfigurazioniSoftware.CurrentOptions.Preventivo_Sfondo)
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'FINE SI PREVENTIVO
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        End If
        ' The watermark is drawn zoomed to the page. If no background image loaded, the report's
        ' watermark is left untouched.
        If Sfondo.Image IsNot Nothing Then
            Me.Watermark = Sfondo.Image
            Me.WatermarkSizeMode = SizeModes.Zoom
        End If
        ' The footer picture and label are attached to the page footer so they repeat on every
        ' page.
        Me.PageFooter1.Controls.Add(Me.picPiede)
        Me.PageFooter1.Controls.Add(Me.lblPiede)
        '------------------------------------------------
        'Colore bordi
        '------------------------------------------------
        Me.shapeDocumento.LineColor = Color.FromArgb(ConfigurazioniSoftware.CurrentOptions.Documenti_BordiColore)
        Me.ShapeCliente.LineColor = Me.shapeDocumento.LineColor
        Me.ShapeDettaglio.LineColor = Me.shapeDocumento.LineColor
        Me.LinePagamentoTop.LineColor = Me.shapeDocumento.LineColor
        Me.shapePagamenti.LineColor = Me.shapeDocumento.LineColor
        Me.ShapeChiusura.LineColor = Me.shapeDocumento.LineColor
        '------------------------------------------------
        'Variabili "nascoste"
        '------------------------------------------------
        With Me.chkIsPreventivo
            .DataField = "IsPreventivo"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.chkIsPreventivo)
        With Me.chkIsDdt
            .DataField = "IsDdt"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.chkIsDdt)
        With Me.txtConducente
            ' Uses the font of txtClienteCodice as designed, one point smaller and bold. That font
            ' is replaced further down, so this step must stay before it.
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1410)
            .Font = New Font(Me.txtClienteCodice.Font.FontFamily, Me.txtClienteCodice.Font.Size - 1, FontStyle.Bold)
        End With
        With Me.txtDestinatario
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1411)
            .Font = Me.txtConducente.Font
        End With
        '------------------------------------------------
        'Variabili "nascoste"
        '------------------------------------------------
        With Me.chkIsNotaCredito
            .DataField = "IsNotaAccredito"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.chkIsNotaCredito)
        With Me.chkIsProForma
            .DataField = "IsProForma"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.chkIsProForma)
        With Me.txtID
            .DataField = "ID"
            .Visible = False
        End With
        Me.PageHeader1.Controls.Add(Me.txtID)
        With Me.txtReportPages
            .DataField = "ReportPages"
            .Visible = False
        End With
        Me.PageHeader1.Controls.Add(Me.txtReportPages)
        With Me.txtNumero
            .DataField = "Numero"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtNumero)
        With Me.txtSigla
            .DataField = "Sigla"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtSigla)
        With Me.txtData
            .DataField = "Data"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtData)
        With Me.txtNumeroPreventivo
            .DataField = "NumeroPreventivo"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtNumeroPreventivo)
        With Me.txtClienteCodice
            .DataField = "ClienteCodice"
            ' Replaces the client code's font with the address font. The driver label above has
            ' already copied the earlier font.
            .Font = Me.txtClienteIndirizzo.Font
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClienteCodice)
        With Me.txtClienteCap
            .DataField = "ClienteCap"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClienteCap)
        With Me.txtClienteCitta
            .DataField = "ClienteCitta"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClienteCitta)
        With Me.txtClienteProvincia
            .DataField = "ClienteProvincia"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClienteProvincia)
        With Me.txtClientePartitaIva
            .DataField = "ClientePartitaIva"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClientePartitaIva)
        With Me.txtClienteCodiceFiscale
            .DataField = "ClienteCodiceFiscale"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClienteCodiceFiscale)
        With Me.txtClienteRiferimento
            ' Bound to AmministratoreID, not to a client field, even though the control is named
            ' for the client reference.
            .DataField = "AmministratoreID"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClienteRiferimento)
        With Me.txtClienteTipo
            .DataField = "ClienteTipo"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClienteTipo)
        With Me.txtClienteFatturaElettronicaCodice
            .DataField = "FatturaElettronicaCodice"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClienteFatturaElettronicaCodice)
        With Me.txtClienteFatturaElettronicaPec
            .DataField = "FatturaElettronicaPec"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.txtClienteFatturaElettronicaPec)
        ' Added hidden with no data field set here.
        With Me.chkClienteHasDdtStampaImporti
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.chkClienteHasDdtStampaImporti)
        '------------------------------------------------
        'Intestazione
        '------------------------------------------------
        If (((Not Me.DocumentiToPrint(0).IsPreventivo) OrElse Me.ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo = "<<FATTURA>>") AndAlso Me.ConfigurazioniSoftware.CurrentOptions.StampaIntestazioneInFattura) OrElse (Me.DocumentiToPrint(0).IsPreventivo AndAlso Me.ConfigurazioniSoftware.CurrentOptions.Preventivo_StampaIntestazione) Then
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'NO PREVENTIVO + StampaIntestazioneInFattura
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'La Fattura e il Preventivo hanno la stessa intestazione come da configurazioni di default
            Dim SpostaInAlto As Single = 0
            ' If the logo went into the group header, PageHeader1 stays hidden. Each company line
            ' is then pushed down to 0.2 cm below the logo's bottom edge. Adding to Top moves the
            ' lines down, despite the variable's name.
            If Logo.Image IsNot Nothing Then
                If Not Me.PageHeader1.Visible Then  'Il logo è stato spostato nel groupheader
                    SpostaInAlto = Me.picImage.Top + Me.picImage.Height + CmToInch(0.2F)
                End If
            End If
            Dim Utente As Configurazioni.User = Me.ConfigurazioniSoftware.CurrentUser
            With Me.txtSocietaRagioneSociale  'Nome Ditta
                .Top += SpostaInAlto
                .Text = Utente.RagioneSociale
                .Visible = True
            End With
            With Me.txtSocietaIndirizzo  'Indirizzo + Civico Ditta
                .Top += SpostaInAlto
                .Text = Utente.Indirizzo
                .Visible = True
            End With
            ' Builds "CAP City (Prov) ", skipping empty parts and leaving a trailing space.
            ' Example: CAP "20100", Citta "Milano", Provincia "MI" gives "20100 Milano (MI) ". All
            ' parts empty give an empty line.
            Dim Citta As String = String.Empty
            If Utente.CAP.Length > 0 Then Citta &= Utente.CAP & " "
            If Utente.Citta.Length > 0 Then Citta &= Utente.Citta & " "
            If Utente.Provincia.Length > 0 Then Citta &= "(" & Utente.Provincia & ")" & " "
            With Me.txtSocietaCitta 'CAP Citta (Provincia)
                .Top += SpostaInAlto
                .Text = Citta
                .Visible = True
            End With
            Dim Recapiti As String = String.Empty
            ' Phone and fax share one line, each with its localized label. Three spaces follow the
            ' phone only, so a fax alone has no leading gap.
            If Utente.Telefono.Length > 0 Then Recapiti &= Me.ConfigurazioniSoftware.DescrizioniInLingua(724) & " " & Utente.Telefono & "   "
            If Utente.Fax.Length > 0 Then Recapiti &= Me.ConfigurazioniSoftware.DescrizioniInLingua(725) & " " & Utente.Fax
            With Me.txtSocietaRecapiti  'Telefono Fax
                .Top += SpostaInAlto
                .Text = Recapiti
                .Visible = True
            End With
            ' Optional lines such as VAT number, tax code, email and website are shifted and made
            ' visible only when the user has a value. Empty ones keep their designer position and
            ' visibility.
            If Utente.PartitaIva.Length > 0 Then
                With Me.txtSocietaPartitaIva  'Partita IVA
                    .Top += SpostaInAlto
                    .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(719) & " " & Utente.PartitaIva
                    .Visible = True
                End With
            End If
            If Utente.CodiceFiscale.Length > 0 Then
                With Me.txtSocietaCodiceFiscale  'CodiceFiscale
                    .Top += SpostaInAlto
                    .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(726) & " " & Utente.CodiceFiscale
                    .Visible = True
                End With
            End If
            If Utente.Mail.Length > 0 Then
                With Me.txtSocietaEmail  'Email
                    .Top += SpostaInAlto
                    .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1020) & " " & Utente.Mail
                    ' A certified mail address, when present, is appended to the email line after
                    ' " - " rather than getting a line of its own.
                    If Utente.PEC.Length > 0 Then .Text &= " - " & Utente.PEC  'Aggiunta PEC accanto a email
                    .Visible = True
                End With
            End If
            If Utente.SitoWeb.Length > 0 Then
                With Me.txtSocietaSitoWeb  'SitoWeb
                    .Top += SpostaInAlto
                    .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1034) & " " & Utente.SitoWeb
                    .Visible = True
                End With
            End If 'If Utente.SitoWeb.Length > 0 Then
            Utente = Nothing
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'FINE NO PREVENTIVO + StampaIntestazioneInFattura
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        End If
        '------------------------------------------------
        'Cliente
        '------------------------------------------------
        Me.txtClienteRagioneSociale.DataField = "ClienteRagioneSociale"
        Me.txtClienteIndirizzo.DataField = "ClienteIndirizzo"
        'Riposiziono i margini e il box al cliente
        If Me.PageHeader1.Visible Then
            If Me.ConfigurazioniSoftware.CurrentOptions.DocumentoIntestazionePosizione = "SX" Then
                Me.ShapeCliente.Top = CmToInch(0.3)
            Else
                Me.ShapeCliente.Top = Me.shapeDocumento.Height + CmToInch(1)
                'Il controllo "txtDataDocumento" è posizionato all'inizio del report, se il box del cliente è
                'posizionato prima della fine di tale controllo allore è stato alzato troppo. Posiziono il
                '"txtDataDocumento" a "Me.ShapeCliente.Top" - "CmToInch(0.6)"
                If Me.ShapeCliente.Top < Me.txtDataDocumento.Top + Me.txtDataDocumento.Height Then
                    Me.ShapeCliente.Top = Me.txtDataDocumento.Top + Me.txtDataDocumento.Height + CmToInch(0.6)
                End If
            End If
        End If
        ' Aligns the client box's right edge with the detail box's right edge. Example: detail
        ' Left 0 in and Width 7.6 in, client Width 3.5 in, gives Left 4.1 in.
        Me.ShapeCliente.Left = Me.ShapeDettaglio.Left + Me.ShapeDettaglio.Width - Me.ShapeCliente.Width
        'Se non si stampa l'intestazione non serve uno spazio vuoto
        If Not Me.ConfigurazioniSoftware.CurrentOptions.StampaIntestazioneInFattura Then
            Me.GroupHeader1.Height -= CmToInch(2)
        End If
        '------------------------------------------------
        'Intestazione dettaglio
        '------------------------------------------------
        With Me.lblDescrizione
            ' The header text is chosen by comparing the current user's mail, lower-cased, with
            ' one fixed address. Any other user gets the localized text. The label itself starts
            ' hidden.
            If Me.ConfigurazioniSoftware.CurrentUser.Mail.ToLower = "utente@posta.example" Then
                .Text = "Descrizione dei servizi"
            Else
                .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(720)
            End If
            .Left = Me.ShapeDettaglio.Left
            .Width = Me.ShapeDettaglio.Width
            .Visible = False
        End With
        ' A horizontal line at the top of its section, spanning exactly the detail box width.
        With Me.LinePagamentoTop
            .X1 = Me.ShapeDettaglio.Left
            .X2 = Me.ShapeDettaglio.Left + Me.ShapeDettaglio.Width
            .Y1 = 0
            .Y2 = 0
        End With

        '------------------------------------------------
        'Dettaglio
        '------------------------------------------------
        With Me.txtCorpoDocumentoOLD
            .DataField = "CorpoFattura"
            .Top = Me.ShapeDettaglio.Top + Me.ShapeDettaglio.Height + CmToInch(0.1)
            .Left = Me.ShapeDettaglio.Left + CmToInch(0.1)
            .Width = Me.ShapeDettaglio.Width - CmToInch(0.2)
        End With
        With Me.txtCorpoDocumento
            .DataField = "CorpoFattura"
            .Top = Me.ShapeDettaglio.Top + Me.ShapeDettaglio.Height + CmToInch(0.1)
            .Left = Me.ShapeDettaglio.Left + CmToInch(0.1)
            .Width = Me.ShapeDettaglio.Width - CmToInch(0.2)
            ' A fixed-pitch font, so body text laid out in columns with spaces stays aligned when
            ' printed.
            .Font = New Font("Lucida Console", 11, FontStyle.Regular)  'Ho scelto "Lucida Console" perché a mio avviso è il font più simile a "MS Gothic" (gira anche in Win98SE)
        End With
        'Titoli della tabella dei materiali
        With Me.lblMaterialeDescrizione
            .Top = Me.lblDescrizione.Top
            .Left = Me.lblDescrizione.Left
            .Alignment = TextAlignment.Right
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(768)
            .Visible = False
        End With
        ' Left is set to 0 and then overwritten, so the field ends up aligned with the description
        ' heading's left edge.
        With MaterialiSubReport.txtMaterialeDescrizione
            .Top = 0
            .Left = 0
            .Left = Me.lblMaterialeDescrizione.Left
            .DataField = "MaterialeDescrizione"
        End With
        With Me.lblMaterialeQuantita
            .Top = Me.lblMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(769)
            .Visible = False
        End With
        With MaterialiSubReport.txtMaterialeQuantita
            .Top = Me.MaterialiSubReport.txtMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .DataField = "MaterialeQuantita"
        End With
        With Me.lblMaterialeImportoUnitario
            .Top = Me.lblMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(770)
            .Visible = False
        End With
        With MaterialiSubReport.txtMaterialeImportoUnitario
            .Top = Me.MaterialiSubReport.txtMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .DataField = "MaterialeImportoUnitario"
        End With
        With Me.lblMaterialeSconto
            .Top = Me.lblMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1243)
            .Visible = False
        End With
        With MaterialiSubReport.txtMaterialeSconto
            .Top = Me.MaterialiSubReport.txtMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .DataField = "MaterialeSconto"
        End With
        With Me.lblMaterialeImportoTotale
            .Top = Me.lblMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(771)
            .Visible = False
        End With
        With MaterialiSubReport.txtMaterialeImportoTotale
            .Top = Me.MaterialiSubReport.txtMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .DataField = "MaterialeImportoTotale"
        End With
        With Me.lblMaterialeCodiceIva
            .Top = Me.lblMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1333)
            .Visible = False
        End With
        With MaterialiSubReport.txtMaterialeCodiceIva
            .Top = Me.MaterialiSubReport.txtMaterialeDescrizione.Top
            .Alignment = TextAlignment.Center
            .DataField = "MaterialeCodiceIva"
        End With

        ' The hidden Materiali value travels with each record. The materials subreport occupies
        ' the same rectangle as txtCorpoDocumento, overlapping the free-text body.
        With Me.txtMateriali
            .DataField = "Materiali"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(Me.txtMateriali)
        With Me.SubReportMateriali
            .Report = Me.MaterialiSubReport
            .Top = Me.txtCorpoDocumento.Top
            .Width = Me.txtCorpoDocumento.Width
            .Left = Me.txtCorpoDocumento.Left
        End With
        Me.Detail1.Controls.Add(Me.SubReportMateriali)
        '------------------------------------------------
        'Modalità di pagamento
        '------------------------------------------------
        With Me.txtPagamento
            .DataField = "PagamentoDescrizione"
            .Left = Me.ShapeDettaglio.Left + CmToInch(0.1)
            .Width = Me.ShapeDettaglio.Width - CmToInch(0.2)
            .Font = New Font(Me.ConfigurazioniSoftware.CurrentOptions.DicituraPagamentoStandardFontName, CSng(Me.ConfigurazioniSoftware.CurrentOptions.DicituraPagamentoStandardFontSize), FontStyle.Regular, GraphicsUnit.Point)
        End With

        ' Hidden totals: imponibile, ritenuta, VAT rate and amount, amounts, stamp duty, total and
        ' payment references. They are bound per record and placed in the detail section without
        ' printing.
        With Me.txtInterventiOrdinari
            .DataField = "InterventiOrdinari"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(txtInterventiOrdinari)
        With Me.txtImponibile
            .DataField = "Imponibile"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(txtImponibile)
        With Me.txtRitenuta
            .DataField = "Ritenuta"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(txtRitenuta)
        With Me.txtAliquotaIva
            .DataField = "ClienteIvaAliquota"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(txtAliquotaIva)
        With Me.txtIva
            .DataField = "ImportoIVA"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(txtIva)
        ' The VAT and stamp-duty wording labels are bound to their own fields and added to the
        ' detail section. Their visibility is not changed here.
        Me.lblIvaDicitura.DataField = "IvaDicitura"
        Me.Detail1.Controls.Add(lblIvaDicitura)
        Me.lblImpostaBolloDicitura.DataField = "ImpostaBolloDicitura"
        Me.Detail1.Controls.Add(lblImpostaBolloDicitura)

        With Me.txtImporti
            .DataField = "Importi"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(txtImporti)
        With Me.txtImpostaBollo
            .DataField = "ImpostaBollo"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(txtImpostaBollo)
        With Me.txtTotale
            .DataField = "TotaleFattura"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(txtTotale)
        With Me.txtPagamentiRiferimenti
            .DataField = "PagamentiRiferimenti"
            .Visible = False
        End With
        Me.Detail1.Controls.Add(txtPagamentiRiferimenti)
        ' The totals subreport gets the same configuration before it is attached, so its own
        ' lookups read the same archives.
        Me.TotaliSubReport.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
        With Me.SubReportTotali
            .Report = Me.TotaliSubReport
            .Top = CmToInch(0.1)
        End With
        Me.Detail1.Controls.Add(SubReportTotali)

        With Me.chkHasStampaPagamenti
            .DataField = "HasStampaPagamenti"
            .Visible = False
        End With
        Me.GroupHeader1.Controls.Add(Me.chkHasStampaPagamenti)
        ' The payments subreport shares the totals subreport's top, 0.1 cm down. Their left
        ' positions are not set here.
        With Me.SubReportPagamenti
            .Report = Me.PagamentiSubReport
            .Top = Me.SubReportTotali.Top
        End With
        Me.Detail1.Controls.Add(Me.SubReportPagamenti)

        '***********************************************************************************************************
        'Campi degli IMPIANTI/ANTENNE
        '***********************************************************************************************************
        If ConfigurazioniSoftware.CurrentOptions.HasGestioneImpiantiAntenne Then
            Me.GroupHeader1.Controls.Add(Me.ShapeImpiantoAntenna)
            Me.GroupHeader1.Controls.Add(Me.lblDatiFornitura)
            Me.GroupHeader1.Controls.Add(Me.lblContrattoCodice)
            Me.GroupHeader1.Controls.Add(Me.txtContrattoCodice)
            Me.GroupHeader1.Controls.Add(Me.lblDataAttivazione)
            Me.GroupHeader1.Controls.Add(Me.txtDataAttivazione)
            Me.GroupHeader1.Controls.Add(Me.lblDataScadenza)
            Me.GroupHeader1.Controls.Add(Me.txtDataScadenza)
            Me.GroupHeader1.Controls.Add(Me.lblLineaTipo)
            Me.GroupHeader1.Controls.Add(Me.txtLineaTipo)

            'Porto il box "ShapeImpiantoAntenna" in posizione pagina 2 e 3 (partendo dal presupposto che le pagine 1 e 2 dovrebbero 
            'essere uguali per cui imposto sulla pagina 1 e mi segno la larghezza del box che porto sulla 2 e 3 con la stessa grafica
            '------------------------------------
            'PAGINA 1
            '------------------------------------
            Me.ShapeImpiantoAntenna.RoundingRadius = Me.ShapeCliente.RoundingRadius
            ' The plant box copies the client box's rounding, style and colour. It runs from the
            ' detail box's left edge to 0.5 cm short of the client box. Example: detail Left 0 in
            ' and client Left 4.1 in give a width of about 3.9 in.
            Me.ShapeImpiantoAntenna.Style = Me.ShapeCliente.Style

            Me.ShapeImpiantoAntenna.Left = Me.ShapeDettaglio.Left
            Me.ShapeImpiantoAntenna.LineColor = Me.ShapeCliente.LineColor
            Me.ShapeImpiantoAntenna.Width = Me.ShapeCliente.Left - Me.ShapeImpiantoAntenna.Left - CmToInch(0.5)

            ' All four labels share one left edge, 0.3 cm inside the box.
            Me.lblContrattoCodice.Left = Me.ShapeImpiantoAntenna.Left + CmToInch(0.3)
            Me.lblDataAttivazione.Left = Me.lblContrattoCodice.Left
            Me.lblDataScadenza.Left = Me.lblContrattoCodice.Left
            Me.lblLineaTipo.Left = Me.lblContrattoCodice.Left

            Me.lblDatiFornitura.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1357)
            Me.lblContrattoCodice.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1354) & ": "
            Me.lblDataAttivazione.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1352) & ": "
            Me.lblDataScadenza.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1353) & ": "
            Me.lblLineaTipo.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1355) & ": "

            ' Labels use the client-name font and values the client-code font, so the block
            ' matches the client box visually.
            Me.lblDatiFornitura.Font = Me.txtClienteRagioneSociale.Font
            Me.lblContrattoCodice.Font = Me.txtClienteRagioneSociale.Font
            Me.lblDataAttivazione.Font = Me.lblContrattoCodice.Font
            Me.lblDataScadenza.Font = Me.lblContrattoCodice.Font
            Me.lblLineaTipo.Font = Me.lblContrattoCodice.Font

            Me.txtContrattoCodice.Font = Me.txtClienteCodice.Font
            Me.txtDataAttivazione.Font = Me.txtContrattoCodice.Font
            Me.txtDataScadenza.Font = Me.txtContrattoCodice.Font
            Me.txtLineaTipo.Font = Me.txtContrattoCodice.Font

            ' Each label is sized to its measured text plus 20%. Example: text measured at 1.0 in
            ' gives a 1.2 in label. Localized texts of different lengths therefore do not clip.
            Me.lblContrattoCodice.Width = CSng(PageStd.MeasureText(Me.lblContrattoCodice.Text).Width * 1.2)
            Me.lblDataAttivazione.Width = CSng(PageStd.MeasureText(Me.lblDataAttivazione.Text).Width * 1.2)
            Me.lblDataScadenza.Width = CSng(PageStd.MeasureText(Me.lblDataScadenza.Text).Width * 1.2)
            Me.lblLineaTipo.Width = CSng(PageStd.MeasureText(Me.lblLineaTipo.Text).Width * 1.2)

            ' Widest of the four label widths, used as the common offset for the value column.
            Dim maxWidth As Single = Me.lblContrattoCodice.Width
            maxWidth = Math.Max(maxWidth, lblDataAttivazione.Width)
            maxWidth = Math.Max(maxWidth, lblDataScadenza.Width)
            maxWidth = Math.Max(maxWidth, lblLineaTipo.Width)

            ' All values start at the labels' left edge plus the widest label width, so they line
            ' up in one column whatever the language.
            Me.txtContrattoCodice.Left = Me.lblContrattoCodice.Left + maxWidth
            Me.txtDataAttivazione.Left = Me.txtContrattoCodice.Left
            Me.txtDataScadenza.Left = Me.txtContrattoCodice.Left
            Me.txtLineaTipo.Left = Me.txtContrattoCodice.Left

        End If

        ' Binds the report to the caller's document list. Grouping on Numero starts a new group
        ' header whenever Numero changes between consecutive records, so adjacent records with
        ' equal Numero share one header.
        Me.DataSource = Me.DocumentiToPrint
        Me.GroupHeader1.DataField = "Numero"

    End Sub

End Class
