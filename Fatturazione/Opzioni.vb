' Builds, fills and saves an options dialog for invoicing settings entirely in code: fiscal
' regime, stamp duty, logos and background, print margins and copies, payment printouts, VAT and
' withholding, and the footers of invoices, proformas, DDTs and invoice PDFs. Form_Load attaches
' the event handlers and creates each row panel below the previous one. It then copies
' ConfigurazioniSoftware.CurrentOptions into the controls and calls ConfiguraOggetti, which sizes,
' aligns and centres the form. While the dialog is open, handlers toggle which controls are
' visible and copy chosen images into the logo folder; btnOK_Click converts every control back
' into CurrentOptions, calls Save and disposes the form. ConfigurazioniSoftware and
' VisualizzaPagamenti must be set before the form loads, and the paired dictionaries filled in
' Form_Load are the shared state that turns stored codes into shown text and back.
Imports Configurazioni
Imports Configurazioni.Opzioni

Partial Public Class Opzioni
    Inherits MyForm


    ''' <summary>
    ''' Must be assigned before the form loads. Form_Load reads translated texts, folders, constants
    ''' and CurrentOptions through it from its first lines, and btnOK_Click writes the edited values
    ''' back into that same CurrentOptions object before calling its Save.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Used only in btnOK_Click, where Stringa_Destra with a length of 1 keeps the last character
    ''' of the 'K'-prefixed rounding and withholding keys before they are stored.
    ''' </summary>
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe
    ''' <summary>
    ''' Used by the image picker handlers: File.TestaEsistenza decides whether a chosen image still
    ''' has to be copied into PercorsoFilesLoghi or whether a file of that name is already there.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles

    'Riga 1
    Private ReadOnly panelRow1 As New MyPanel
    Private ReadOnly panelRow2 As New MyPanel
    Private ReadOnly panelRow3 As New MyPanel

    Private ReadOnly lblLogoFattura As New MyLabel
    Private ReadOnly lblSfondoFattura As New MyLabel

    ''' <summary>
    ''' The logo, background and PDF logo combos list bare file names from PercorsoFilesLoghi after
    ''' a leading empty entry. The stored options hold the folder joined to the name, and an empty
    ''' combo text stores an empty option on OK.
    ''' </summary>
    Private ReadOnly cmbLogoFattura As New MyComboBox
    Private ReadOnly cmbSfondoFattura As New MyComboBox

    ''' <summary>
    ''' btnLogoFattura, btnSfondoFattura and btnLogoFatturaPdf share one Click handler,
    ''' btnLogoFattura_Click, which picks the combo to update by comparing sender with the buttons.
    ''' </summary>
    Private ReadOnly btnLogoFattura As New MyButton
    Private ReadOnly btnSfondoFattura As New MyButton

    Private ReadOnly lblCopieFattura As New MyLabel
    Private ReadOnly txtCopieFattura As New MyNumericBox

    Private ReadOnly lblLogoFatturaPdf As New MyLabel
    Private ReadOnly cmbLogoFatturaPdf As New MyComboBox
    Private ReadOnly btnLogoFatturaPdf As New MyButton

    Private ReadOnly lblFatture_Path As New MyLabel
    ''' <summary>
    ''' Disabled in Form_Load, so its text changes only through the folder dialog behind
    ''' btnFatture_Path. It starts as PercorsoFilesPdf and is replaced by the stored PathFatture
    ''' when that is not empty; OK saves whatever it holds.
    ''' </summary>
    Private ReadOnly txtFatture_Path As New MyTextBox
    Private ReadOnly btnFatture_Path As New MyButton

    Private ReadOnly lblStampaPagamenti As New MyLabel
    Private ReadOnly lblStampaSituazionePagamenti As New MyLabel
    Private ReadOnly lblIntestazioneFattura As New MyLabel
    Private ReadOnly chkStampaPagamenti As New MyCheckBox
    Private ReadOnly chkStampaSituazionePagamenti As New MyCheckBox
    Private ReadOnly chkIntestazioneFattura As New MyCheckBox

    Private ReadOnly lblPagamenti_DicituraSituazioneOK As New MyLabel
    Private ReadOnly lblPagamenti_DicituraSituazioneInsoluti As New MyLabel
    Private ReadOnly txtPagamenti_DicituraSituazioneOK As New MyTextBox
    Private ReadOnly txtPagamenti_DicituraSituazioneInsoluti As New MyTextBox

    Private ReadOnly lblPagamenti_GiorniSituazioneInsoluti As New MyLabel

    Private ReadOnly txtPagamenti_GiorniSituazioneInsoluti As New MyNumericBox


    Private ReadOnly lblStampaMargineSX As New MyLabel
    Private ReadOnly lblStampaMargineTop As New MyLabel
    ''' <summary>
    ''' The margin boxes hold only the magnitude of each margin; the matching combo's selected index
    ''' carries the sign, as the loading and saving code read it.
    ''' </summary>
    Private ReadOnly txtStampaMargineSX As New MyNumericBox
    Private ReadOnly txtStampaMargineTop As New MyNumericBox
    Private ReadOnly cmbStampaMargineSX As New MyComboBox
    Private ReadOnly cmbStampaMargineTop As New MyComboBox


    Private ReadOnly panelPagamenti_Row1 As New MyPanel
    Private ReadOnly panelPagamenti_Row2 As New MyPanel

    Private ReadOnly lblRegimeFiscale As New MyLabel
    Private ReadOnly cmbRegimeFiscale As New MyComboBox
    ''' <summary>
    ''' Data source of cmbRegimeFiscale, filled in Form_Load with FORFETTARIO, MINIMI and
    ''' OCCASIONALI in that order. SelectedValue reads back the Chiave of the chosen entry, and
    ''' Descrizione is the translated text shown.
    ''' </summary>
    Private ReadOnly RegimiFiscaliList As New List(Of RegimeFiscaleClass)

    'Riga 2
    Private ReadOnly panelIva As New MyPanel
    Private ReadOnly lblAliquotaIVA As New MyLabel
    Private ReadOnly lblImportiConIVA As New MyLabel
    Private ReadOnly txtAliquotaIVA As New MyNumericBox
    ''' <summary>
    ''' Never placed where the user can see it: Form_Load adds it hidden and without a position. Its
    ''' Checked state is still loaded from ImportiConIVA and written back on OK, so the stored value
    ''' round-trips unchanged.
    ''' </summary>
    Private ReadOnly chkImportiConIVA As New MyCheckBox
    Private ReadOnly lblDecimaliArrotondamentoIVA As New MyLabel
    Private ReadOnly lblTipoArrotondamentoIVA As New MyLabel
    Private ReadOnly cmbDecimaliArrotondamentoIVA As New MyComboBox
    Private ReadOnly cmbTipoArrotondamentoIVA As New MyComboBox
    Private ReadOnly lblAliquotaIVA_Applicazione As New MyLabel
    Private ReadOnly cmbAliquotaIVA_Applicazione As New MyComboBox

    ''' <summary>
    ''' Two-way lookup. Element 0 maps the text shown in the combo to a 'K'-prefixed key, and
    ''' element 1 maps the key back to the text. For 2 decimals, load looks up 'K2' in element 1 and
    ''' shows '0.01'; OK looks up '0.01' in element 0, gets 'K2' and keeps its last character. Both
    ''' elements are created in Form_Load and stay Nothing until then.
    ''' </summary>
    Private ReadOnly collDecimaliArrotondamento(1) As Dictionary(Of String, String)
    ''' <summary>
    ''' Same two-way shape, but element 0 is keyed by translated text. If two description indices
    ''' translate to the same string, Dictionary.Add throws during load. The stored option holds the
    ''' code ECCESSO, CALCOLATO or DIFETTO.
    ''' </summary>
    Private ReadOnly collTipiArrotondamento(1) As Dictionary(Of String, String)

    'Riga 3
    Private ReadOnly panelRitenuta As New MyPanel
    Private ReadOnly lblRitenuta As New MyLabel
    Private ReadOnly lblRitenutaTesto As New MyLabel
    Private ReadOnly txtRitenuta As New MyNumericBox
    Private ReadOnly cmbRitenuta As New MyComboBox
    Private ReadOnly txtRitenutaTesto As New MyTextBox
    Private ReadOnly lblAliquotaRitenuta_Applicazione As New MyLabel
    Private ReadOnly cmbAliquotaRitenuta_Applicazione As New MyComboBox

    ''' <summary>
    ''' Shared by the VAT and withholding application combos, with the stored codes ANAGRAFICHE and
    ''' SEMPRE. Form_Load builds it twice, the second time just before the withholding combo, and
    ''' that second pair of dictionaries is the one read by the load step and by btnOK_Click.
    ''' </summary>
    Private ReadOnly collApplicazioneIvaRitenuta(1) As Dictionary(Of String, String)
    ''' <summary>
    ''' Maps the shown withholding mode to 'K+' or 'K-'. The stored RitenutaFunzione is the single
    ''' character '+' or '-', and load puts 'K' in front of it to find the shown text again.
    ''' </summary>
    Private ReadOnly collRitenutaFunzioni(1) As Dictionary(Of String, String)

    'Riga 4 (piede fattura/Proforma)

    Private ReadOnly tabDocumenti As New MyTabControl
    ''' <summary>
    ''' Not ReadOnly because Form_Load replaces these initial panels with the panels that
    ''' tabDocumenti.AddTab returns. The footer panels are then added to the returned tab panels,
    ''' not to the instances created here.
    ''' </summary>
    Private TabItemFattura As New DevComponents.DotNetBar.SuperTabControlPanel
    Private TabItemProforma As New DevComponents.DotNetBar.SuperTabControlPanel
    Private TabItemDdt As New DevComponents.DotNetBar.SuperTabControlPanel
    Private TabItemFatturaPdf As New DevComponents.DotNetBar.SuperTabControlPanel
    Private TabItemProformaPdf As New DevComponents.DotNetBar.SuperTabControlPanel

    'FATTURA
    Private ReadOnly panelPiedeFattura As New MyPanel
    Private ReadOnly panelPiedeFatturaAllineamento As New MyPanel
    ''' <summary>
    ''' The invoice combo has two entries: index 0 edits a text footer and index 1 picks an image.
    ''' The proforma, DDT and invoice PDF combos add a third entry, index 2, which reuses the
    ''' invoice footer.
    ''' </summary>
    Private ReadOnly cmbPiedeFatturaTipo As New MyComboBox
    Private ReadOnly lblPiedeFatturaAllineamento As New MyLabel
    Private ReadOnly cmbPiedeFatturaAllineamento As New MyComboBox
    Private ReadOnly panelPiedeFatturaFont As New MyPanel
    Private ReadOnly lblPiedeFattura As New MyLabel
    Private ReadOnly lblPiedeFatturaFont As New MyLabel
    Private ReadOnly txtPiedeFattura As New MyTextBox
    Private ReadOnly cmbPiedeFatturaFontNames As New MyComboBox
    Private ReadOnly cmbPiedeFatturaFontSizes As New MyComboBox
    Private ReadOnly panelPiedeFatturaImmagine As New MyPanel
    Private ReadOnly cmbPiedeFatturaImmagine As New MyComboBox
    Private ReadOnly btnPiedeFatturaImmagine As New MyButton

    'PROFORMA
    Private ReadOnly panelPiedeProforma As New MyPanel
    Private ReadOnly panelPiedeProformaAllineamento As New MyPanel
    Private ReadOnly cmbPiedeProformaTipo As New MyComboBox
    Private ReadOnly lblPiedeProformaAllineamento As New MyLabel
    Private ReadOnly cmbPiedeProformaAllineamento As New MyComboBox
    Private ReadOnly panelPiedeProformaFont As New MyPanel
    Private ReadOnly lblPiedeProforma As New MyLabel
    Private ReadOnly lblPiedeProformaFont As New MyLabel
    Private ReadOnly txtPiedeProforma As New MyTextBox
    Private ReadOnly cmbPiedeProformaFontNames As New MyComboBox
    Private ReadOnly cmbPiedeProformaFontSizes As New MyComboBox
    Private ReadOnly panelPiedeProformaImmagine As New MyPanel
    Private ReadOnly cmbPiedeProformaImmagine As New MyComboBox
    Private ReadOnly btnPiedeProformaImmagine As New MyButton

    'FATTURA PDF
    Private ReadOnly panelPiedeFatturaPdf As New MyPanel
    Private ReadOnly panelPiedeFatturaPdfAllineamento As New MyPanel
    Private ReadOnly cmbPiedeFatturaPdfTipo As New MyComboBox
    Private ReadOnly lblPiedeFatturaPdfAllineamento As New MyLabel
    Private ReadOnly cmbPiedeFatturaPdfAllineamento As New MyComboBox
    Private ReadOnly panelPiedeFatturaPdfFont As New MyPanel
    Private ReadOnly lblPiedeFatturaPdf As New MyLabel
    Private ReadOnly lblPiedeFatturaPdfFont As New MyLabel
    Private ReadOnly txtPiedeFatturaPdf As New MyTextBox
    Private ReadOnly cmbPiedeFatturaPdfFontNames As New MyComboBox
    Private ReadOnly cmbPiedeFatturaPdfFontSizes As New MyComboBox
    Private ReadOnly panelPiedeFatturaPdfImmagine As New MyPanel
    Private ReadOnly cmbPiedeFatturaPdfImmagine As New MyComboBox
    Private ReadOnly btnPiedeFatturaPdfImmagine As New MyButton

    'PROFORMA PDF
    Private ReadOnly panelPiedeProformaPdf As New MyPanel
    Private ReadOnly panelPiedeProformaPdfAllineamento As New MyPanel
    Private ReadOnly cmbPiedeProformaPdfTipo As New MyComboBox
    Private ReadOnly lblPiedeProformaPdfAllineamento As New MyLabel
    Private ReadOnly cmbPiedeProformaPdfAllineamento As New MyComboBox
    Private ReadOnly panelPiedeProformaPdfFont As New MyPanel
    Private ReadOnly lblPiedeProformaPdf As New MyLabel
    Private ReadOnly lblPiedeProformaPdfFont As New MyLabel
    Private ReadOnly txtPiedeProformaPdf As New MyTextBox
    Private ReadOnly cmbPiedeProformaPdfFontNames As New MyComboBox
    Private ReadOnly cmbPiedeProformaPdfFontSizes As New MyComboBox
    Private ReadOnly panelPiedeProformaPdfImmagine As New MyPanel
    Private ReadOnly cmbPiedeProformaPdfImmagine As New MyComboBox
    Private ReadOnly btnPiedeProformaPdfImmagine As New MyButton

    'DDT
    Private ReadOnly panelPiedeDdt As New MyPanel
    Private ReadOnly panelPiedeDdtAllineamento As New MyPanel
    Private ReadOnly cmbPiedeDdtTipo As New MyComboBox
    Private ReadOnly lblPiedeDdtAllineamento As New MyLabel
    Private ReadOnly cmbPiedeDdtAllineamento As New MyComboBox
    Private ReadOnly panelPiedeDdtFont As New MyPanel
    Private ReadOnly lblPiedeDdt As New MyLabel
    Private ReadOnly lblPiedeDdtFont As New MyLabel
    Private ReadOnly txtPiedeDdt As New MyTextBox
    Private ReadOnly cmbPiedeDdtFontNames As New MyComboBox
    Private ReadOnly cmbPiedeDdtFontSizes As New MyComboBox
    Private ReadOnly panelPiedeDdtImmagine As New MyPanel
    Private ReadOnly cmbPiedeDdtImmagine As New MyComboBox
    Private ReadOnly btnPiedeDdtImmagine As New MyButton


    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    Private _VisualizzaPagamenti As Boolean = False
    ''' <summary>
    ''' Read once, in Form_Load, to decide whether the payment panels are added to the form. Set it
    ''' before the form loads, because changing it afterwards neither adds nor removes them.
    ''' </summary>
    Public Property VisualizzaPagamenti() As Boolean
        Get
            Return _VisualizzaPagamenti
        End Get
        Set(ByVal value As Boolean)
            If value = _VisualizzaPagamenti Then Exit Property
            _VisualizzaPagamenti = value
        End Set
    End Property


    ''' <summary>
    ''' The second row of the form. It holds the free text for the fiscal regime and the stamp duty
    ''' controls, whose visibility follows chkImpostaBolloApplica.
    ''' </summary>
    Private ReadOnly panelRegimeFiscale As New MyPanel
    Private ReadOnly lblRegimeFiscaleTesto As New MyLabel
    Private ReadOnly txtRegimeFiscaleTesto As New MyTextBox

    Private ReadOnly lblImpostaBolloImporto As New MyLabel
    Private ReadOnly txtImpostaBolloImporto As New MyNumericBox
    Private ReadOnly lblImpostaBolloApplica As New MyLabel
    Private ReadOnly lblImpostaBolloOltre As New MyLabel
    Private ReadOnly lblImpostaBolloDicitura As New MyLabel
    Private ReadOnly chkImpostaBolloApplica As New MyCheckBox
    Private ReadOnly txtImpostaBolloOltre As New MyNumericBox
    Private ReadOnly txtImpostaBolloDicitura As New MyTextBox

    ''' <summary>
    ''' Set True as Form_Load's last step before the form is shown.
    ''' cmbRegimeFiscale_SelectedIndexChanged checks it, so binding the data source and restoring
    ''' the stored regime during load neither raise the confirmation prompt nor overwrite the rates.
    ''' </summary>
    Private _HasLoad As Boolean = False

#Region "ANAGRAFICA FORM"

    ''' <summary>
    ''' Every handler is attached before any control is filled, so each SelectedIndex or Text
    ''' assigned further down already runs its handler. The footer type and font handlers rely on
    ''' this to set visibility and the preview font during load. The blocks must keep their order:
    ''' Famiglie, the lookups and the row chain are each used by later blocks.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick

        ' The PDF logo and background buttons reuse the logo handler; sender tells the three
        ' buttons apart.
        AddHandler btnLogoFattura.Click, AddressOf btnLogoFattura_Click
        AddHandler btnLogoFatturaPdf.Click, AddressOf btnLogoFattura_Click
        AddHandler btnSfondoFattura.Click, AddressOf btnLogoFattura_Click
        AddHandler btnFatture_Path.Click, AddressOf btnFatture_Path_Click

        AddHandler chkImpostaBolloApplica.CheckedChanged, AddressOf chkImpostaBolloApplica_CheckedChanged
        AddHandler chkStampaSituazionePagamenti.CheckedChanged, AddressOf chkStampaSituazionePagamenti_CheckedChanged
        AddHandler cmbRegimeFiscale.SelectedIndexChanged, AddressOf cmbRegimeFiscale_SelectedIndexChanged

        AddHandler cmbPiedeFatturaTipo.SelectedIndexChanged, AddressOf cmbPiedeFatturaTipo_SelectedIndexChanged
        AddHandler cmbPiedeFatturaFontSizes.SelectedIndexChanged, AddressOf cmbPiedeFatturaFont_SelectedIndexChanged
        AddHandler cmbPiedeFatturaFontNames.SelectedIndexChanged, AddressOf cmbPiedeFatturaFont_SelectedIndexChanged

        AddHandler btnPiedeFatturaImmagine.Click, AddressOf btnFatturaPiedeImmagine_Click

        AddHandler cmbPiedeProformaTipo.SelectedIndexChanged, AddressOf cmbPiedeProformaTipo_SelectedIndexChanged
        AddHandler cmbPiedeProformaFontSizes.SelectedIndexChanged, AddressOf cmbPiedeProformaFont_SelectedIndexChanged
        AddHandler cmbPiedeProformaFontNames.SelectedIndexChanged, AddressOf cmbPiedeProformaFont_SelectedIndexChanged

        AddHandler btnPiedeProformaImmagine.Click, AddressOf btnProformaPiedeImmagine_Click


        AddHandler cmbPiedeDdtTipo.SelectedIndexChanged, AddressOf cmbPiedeDdtTipo_SelectedIndexChanged
        AddHandler cmbPiedeDdtFontSizes.SelectedIndexChanged, AddressOf cmbPiedeDdtFont_SelectedIndexChanged
        AddHandler cmbPiedeDdtFontNames.SelectedIndexChanged, AddressOf cmbPiedeDdtFont_SelectedIndexChanged

        AddHandler btnPiedeDdtImmagine.Click, AddressOf btnDdtPiedeImmagine_Click


        AddHandler cmbPiedeFatturaPdfTipo.SelectedIndexChanged, AddressOf cmbPiedeFatturaPdfTipo_SelectedIndexChanged
        AddHandler cmbPiedeFatturaPdfFontSizes.SelectedIndexChanged, AddressOf cmbPiedeFatturaPdfFont_SelectedIndexChanged
        AddHandler cmbPiedeFatturaPdfFontNames.SelectedIndexChanged, AddressOf cmbPiedeFatturaPdfFont_SelectedIndexChanged
        AddHandler btnPiedeFatturaPdfImmagine.Click, AddressOf btnFatturaPdfPiedeImmagine_Click

        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while its controls are created and moved, and is shown only at the
        ' end of Form_Load, after ConfiguraOggetti has sized and centred it.
        Me.Visible = False

        With Me.ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' The caption is description 48 followed, in parentheses, by the translated version
            ' label and Constants.Application.Versione.
            Me.Text = .DescrizioniInLingua(48) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With Me.tlbStandard
            .Buttons.Add(Me.tlbBtnHelp)

            .ImageList = Me.ConfigurazioniSoftware.imlStandard

            ' The Tag 'HELP' is the value tlbStandard_ButtonClick switches on; IndiceDescrizione
            ' picks the button's translated text.
            With Me.tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With

            Me.Controls.Add(Me.tlbStandard)
        End With

        ' Each row panel takes its PosizioneRiga from the panel placed before it, plus 1.
        ' Inserting a panel into this chain therefore moves every later panel down, and their
        ' blocks need no change.
        With Me.panelRow1
            .PosizioneRiga = 1
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            Me.Controls.Add(Me.panelRow1)
        End With


        ' The order of the list sets the combo order. FORFETTARIO comes first, so the combo shows
        ' it until the stored regime is selected near the end of Form_Load.
        Dim objRegimeFiscale As RegimeFiscaleClass

        objRegimeFiscale = New RegimeFiscaleClass
        objRegimeFiscale.Chiave = RegimeFiscaleEnum.FORFETTARIO
        objRegimeFiscale.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1291)
        Me.RegimiFiscaliList.Add(objRegimeFiscale)


        objRegimeFiscale = New RegimeFiscaleClass
        objRegimeFiscale.Chiave = RegimeFiscaleEnum.MINIMI
        objRegimeFiscale.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1292)
        Me.RegimiFiscaliList.Add(objRegimeFiscale)

        objRegimeFiscale = New RegimeFiscaleClass
        objRegimeFiscale.Chiave = RegimeFiscaleEnum.OCCASIONALI
        objRegimeFiscale.Descrizione = Me.ConfigurazioniSoftware.DescrizioniInLingua(1428)
        Me.RegimiFiscaliList.Add(objRegimeFiscale)


        With Me.lblRegimeFiscale
            .IndiceDescrizione = 1290
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelRow1.Controls.Add(Me.lblRegimeFiscale)
        End With

        With Me.cmbRegimeFiscale
            .PosizioneRiga = Me.lblRegimeFiscale.PosizioneRiga
            ' Each control takes the row of the first control on its line and the column after its
            ' left neighbour: regime label at column 1, combo at 2, logo label at 3. To insert a
            ' control, change only the neighbour reference of the control that follows it.
            .PosizioneColonna = Me.lblRegimeFiscale.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' Widths are fractions of the primary screen width, so a 1920-pixel screen gives 192
            ' pixels for 0.1. The Double product is converted implicitly to the Integer Width.
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            Me.panelRow1.Controls.Add(Me.cmbRegimeFiscale)
            ' ValueMember and DisplayMember are set before DataSource, so the binding uses Chiave
            ' for SelectedValue and Descrizione for the shown text. Binding selects the first
            ' entry and raises SelectedIndexChanged, which _HasLoad still blocks.
            .ValueMember = "Chiave"
            .DisplayMember = "Descrizione"
            .DataSource = Me.RegimiFiscaliList
        End With


        With Me.lblLogoFattura
            .IndiceDescrizione = 921
            .PosizioneRiga = Me.lblRegimeFiscale.PosizioneRiga
            .PosizioneColonna = Me.cmbRegimeFiscale.PosizioneColonna + 1
            Me.panelRow1.Controls.Add(Me.lblLogoFattura)
        End With

        With Me.cmbLogoFattura
            .PosizioneRiga = Me.lblLogoFattura.PosizioneRiga
            .PosizioneColonna = Me.lblLogoFattura.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' The leading empty item lets the user clear the logo; on OK an empty text stores an
            ' empty LogoFattura.
            .Items.Add(String.Empty)
            ' Every file in PercorsoFilesLoghi is listed, whatever its type. An exception from
            ' GetFiles, such as a missing folder, is not caught here and stops Form_Load.
            For Each sFile As String In System.IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                .Items.Add(IO.Path.GetFileName(sFile))
                ' The stored option is the folder joined to the file name. Only an exact match
                ' with a file in the folder selects it, and Substring then drops the folder part.
                ' A stored logo from any other folder selects nothing, and OK would then save it
                ' as empty.
                If Me.ConfigurazioniSoftware.CurrentOptions.LogoFattura = ConfigurazioniSoftware.PercorsoFilesLoghi & IO.Path.GetFileName(sFile) Then
                    .Text = Me.ConfigurazioniSoftware.CurrentOptions.LogoFattura.Substring(ConfigurazioniSoftware.PercorsoFilesLoghi.Length)
                End If
            Next
            .Width = My.Computer.Screen.Bounds.Width * 0.1
        End With
        Me.panelRow1.Controls.Add(Me.cmbLogoFattura)

        With Me.btnLogoFattura
            .IndiceDescrizione = 922
            .PosizioneRiga = Me.lblLogoFattura.PosizioneRiga
            .PosizioneColonna = Me.cmbLogoFattura.PosizioneColonna + 1
            .AutoSize = True
        End With
        Me.panelRow1.Controls.Add(Me.btnLogoFattura)

        'Pdf
        With Me.lblLogoFatturaPdf
            .IndiceDescrizione = 1275
            .PosizioneRiga = Me.lblLogoFattura.PosizioneRiga
            .PosizioneColonna = Me.btnLogoFattura.PosizioneColonna + 1
            Me.panelRow1.Controls.Add(Me.lblLogoFatturaPdf)
        End With

        With Me.cmbLogoFatturaPdf
            .PosizioneRiga = Me.lblLogoFatturaPdf.PosizioneRiga
            .PosizioneColonna = Me.lblLogoFatturaPdf.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.Add(String.Empty)
            ' The folder is read again here instead of copying cmbLogoFattura's items, so this
            ' combo has its own list and matches it against LogoFatturaPdf.
            For Each sFile As String In System.IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                .Items.Add(IO.Path.GetFileName(sFile))
                If Me.ConfigurazioniSoftware.CurrentOptions.LogoFatturaPdf = ConfigurazioniSoftware.PercorsoFilesLoghi & IO.Path.GetFileName(sFile) Then
                    .Text = Me.ConfigurazioniSoftware.CurrentOptions.LogoFatturaPdf.Substring(ConfigurazioniSoftware.PercorsoFilesLoghi.Length)
                End If
            Next
            ' Reuses cmbLogoFattura's width so that the logo, PDF logo and background combos are
            ' the same size.
            .Width = Me.cmbLogoFattura.Width
        End With
        Me.panelRow1.Controls.Add(Me.cmbLogoFatturaPdf)

        With Me.btnLogoFatturaPdf
            .IndiceDescrizione = 922
            .PosizioneRiga = Me.lblLogoFatturaPdf.PosizioneRiga
            .PosizioneColonna = Me.cmbLogoFatturaPdf.PosizioneColonna + 1
            .AutoSize = True
        End With
        Me.panelRow1.Controls.Add(Me.btnLogoFatturaPdf)


        'Regime fiscale
        With Me.panelRegimeFiscale
            ' Sits directly under panelRow1; panelRow2 is then placed one row below this panel,
            ' not below panelRow1.
            .PosizioneRiga = Me.panelRow1.PosizioneRiga + 1
            Me.Controls.Add(Me.panelRegimeFiscale)
        End With

        With Me.lblRegimeFiscaleTesto
            .IndiceDescrizione = 1293
            ' The regime text and its box get no column. ConfiguraOggetti sets their Left by hand,
            ' aligning the label with lblImpostaBolloApplica and the box just after the label.
            .PosizioneRiga = 1
            Me.panelRegimeFiscale.Controls.Add(Me.lblRegimeFiscaleTesto)
        End With

        With Me.txtRegimeFiscaleTesto
            .PosizioneRiga = Me.lblRegimeFiscaleTesto.PosizioneRiga
            ' Definisci_MaxLenght caps this free text. The same call caps the other free-text
            ' fields: 200 for the payment and withholding wordings, 5000 for the footers.
            .Definisci_MaxLenght(250)
            Me.panelRegimeFiscale.Controls.Add(Me.txtRegimeFiscaleTesto)
        End With


        'Imposta bollo
        With Me.lblImpostaBolloApplica
            .IndiceDescrizione = 1482
            ' The stamp duty controls go on the row below the regime text, inside the same panel.
            .PosizioneRiga = Me.lblRegimeFiscaleTesto.PosizioneRiga + 1
            .PosizioneColonna = 1
            Me.panelRegimeFiscale.Controls.Add(Me.lblImpostaBolloApplica)
        End With

        With Me.chkImpostaBolloApplica
            .PosizioneRiga = Me.lblImpostaBolloApplica.PosizioneRiga
            .PosizioneColonna = Me.lblImpostaBolloApplica.PosizioneColonna + 1
            Me.panelRegimeFiscale.Controls.Add(Me.chkImpostaBolloApplica)
        End With


        With Me.lblImpostaBolloImporto
            .IndiceDescrizione = 1427
            .PosizioneRiga = Me.lblImpostaBolloApplica.PosizioneRiga
            .PosizioneColonna = Me.chkImpostaBolloApplica.PosizioneColonna + 1
            Me.panelRegimeFiscale.Controls.Add(Me.lblImpostaBolloImporto)
        End With

        With Me.txtImpostaBolloImporto
            .PosizioneRiga = Me.lblImpostaBolloImporto.PosizioneRiga
            .PosizioneColonna = Me.lblImpostaBolloImporto.PosizioneColonna + 1
            .Definisci_Limiti(99, 0, 1)
            .Text = Me.ConfigurazioniSoftware.CurrentOptions.ImpostaBollo.ToString
            Me.panelRegimeFiscale.Controls.Add(Me.txtImpostaBolloImporto)
        End With

        With Me.lblImpostaBolloOltre
            .IndiceDescrizione = 1483
            .PosizioneRiga = Me.lblImpostaBolloApplica.PosizioneRiga
            .PosizioneColonna = Me.txtImpostaBolloImporto.PosizioneColonna + 1
            Me.panelRegimeFiscale.Controls.Add(Me.lblImpostaBolloOltre)
        End With
        With Me.txtImpostaBolloOltre
            .PosizioneRiga = Me.lblImpostaBolloOltre.PosizioneRiga
            .PosizioneColonna = Me.lblImpostaBolloOltre.PosizioneColonna + 1
            .Definisci_Limiti(999, 0, 2)
            Me.panelRegimeFiscale.Controls.Add(Me.txtImpostaBolloOltre)
        End With

        With Me.lblImpostaBolloDicitura
            .IndiceDescrizione = 1484
            .PosizioneRiga = Me.lblImpostaBolloOltre.PosizioneRiga
            .PosizioneColonna = Me.txtImpostaBolloOltre.PosizioneColonna + 1
            Me.panelRegimeFiscale.Controls.Add(Me.lblImpostaBolloDicitura)
        End With
        With Me.txtImpostaBolloDicitura
            .PosizioneRiga = Me.lblImpostaBolloDicitura.PosizioneRiga
            .PosizioneColonna = Me.lblImpostaBolloDicitura.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.35
            Me.panelRegimeFiscale.Controls.Add(Me.txtImpostaBolloDicitura)
        End With

        'Riga 2
        With Me.panelRow2
            ' Placed below panelRegimeFiscale, so the regime row stays between the first and
            ' second rows.
            .PosizioneRiga = Me.panelRegimeFiscale.PosizioneRiga + 1
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            Me.Controls.Add(Me.panelRow2)
        End With

        With Me.lblIntestazioneFattura
            .IndiceDescrizione = 742
            .PosizioneRiga = 1
            .PosizioneColonna = 1

            .AutoSize = False
            ' AutoSize is turned off so that the label keeps its fixed quarter-screen width
            ' instead of shrinking to its text, which lines up the controls that follow it.
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            Me.panelRow2.Controls.Add(Me.lblIntestazioneFattura)
        End With

        With Me.chkIntestazioneFattura
            .PosizioneRiga = Me.lblIntestazioneFattura.PosizioneRiga
            .PosizioneColonna = Me.lblIntestazioneFattura.PosizioneColonna + 1
            Me.panelRow2.Controls.Add(Me.chkIntestazioneFattura)
        End With

        With Me.lblStampaMargineSX
            .IndiceDescrizione = 964
            .PosizioneRiga = Me.lblIntestazioneFattura.PosizioneRiga
            .PosizioneColonna = Me.chkIntestazioneFattura.PosizioneColonna + 1
            Me.panelRow2.Controls.Add(Me.lblStampaMargineSX)
        End With
        With Me.txtStampaMargineSX
            .PosizioneRiga = Me.lblStampaMargineSX.PosizioneRiga
            .PosizioneColonna = Me.lblStampaMargineSX.PosizioneColonna + 1
            .Definisci_Limiti(9, 0, 1)
            ' A narrow box, 2.5% of the screen width, which is 48 pixels on a 1920-pixel screen.
            ' txtStampaMargineTop copies this width.
            .Width = My.Computer.Screen.Bounds.Width * 0.025
            Me.panelRow2.Controls.Add(Me.txtStampaMargineSX)
        End With
        With Me.cmbStampaMargineSX
            .PosizioneRiga = Me.lblStampaMargineSX.PosizioneRiga
            .PosizioneColonna = Me.txtStampaMargineSX.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelRow2.Controls.Add(Me.cmbStampaMargineSX)
            ' Two entries, index 0 and index 1. The loading and saving code read index 0 as a
            ' negative stored margin and index 1 as a positive one.
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(966))
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(967))
            End With
        End With

        With Me.lblStampaMargineTop
            .IndiceDescrizione = 965
            .PosizioneRiga = Me.lblStampaMargineSX.PosizioneRiga
            .PosizioneColonna = Me.cmbStampaMargineSX.PosizioneColonna + 1
            Me.panelRow2.Controls.Add(Me.lblStampaMargineTop)
        End With
        With Me.txtStampaMargineTop
            .PosizioneRiga = Me.lblStampaMargineTop.PosizioneRiga
            .PosizioneColonna = Me.lblStampaMargineTop.PosizioneColonna + 1
            .Definisci_Limiti(9, 0, 1)
            .Width = Me.txtStampaMargineSX.Width
            Me.panelRow2.Controls.Add(Me.txtStampaMargineTop)
        End With

        With Me.cmbStampaMargineTop
            .PosizioneRiga = Me.lblStampaMargineTop.PosizioneRiga
            .PosizioneColonna = Me.txtStampaMargineTop.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelRow2.Controls.Add(Me.cmbStampaMargineTop)
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(968))
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(969))
            End With
        End With


        With Me.lblCopieFattura
            .IndiceDescrizione = 127    'Copie
            .PosizioneRiga = Me.lblIntestazioneFattura.PosizioneRiga
            .PosizioneColonna = Me.cmbStampaMargineTop.PosizioneColonna + 1
            Me.panelRow2.Controls.Add(Me.lblCopieFattura)
        End With
        With Me.txtCopieFattura
            .PosizioneRiga = Me.lblCopieFattura.PosizioneRiga
            .PosizioneColonna = Me.lblCopieFattura.PosizioneColonna + 1
            .Definisci_Limiti(9, 1, 0)
            .Width = My.Computer.Screen.Bounds.Width * 0.02
            Me.panelRow2.Controls.Add(Me.txtCopieFattura)
        End With

        'Riga 3
        With Me.panelRow3
            .PosizioneRiga = Me.panelRow2.PosizioneRiga + 1
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            Me.Controls.Add(Me.panelRow3)
        End With


        With Me.lblFatture_Path
            .IndiceDescrizione = 1194
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelRow3.Controls.Add(Me.lblFatture_Path)
        End With
        With Me.txtFatture_Path
            .PosizioneRiga = Me.lblFatture_Path.PosizioneRiga
            .PosizioneColonna = Me.lblFatture_Path.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.25
            ' PercorsoFilesPdf is only the starting value; the option-loading block replaces it
            ' with PathFatture when that is not empty.
            .Text = Me.ConfigurazioniSoftware.PercorsoFilesPdf
            .Visible = True

            ' Disabled so the path can only come from the folder dialog behind btnFatture_Path.
            .Enabled = False

            Me.panelRow3.Controls.Add(Me.txtFatture_Path)
        End With

        With Me.btnFatture_Path
            .IndiceDescrizione = 934
            .AutoSize = True

            .PosizioneRiga = Me.lblFatture_Path.PosizioneRiga
            .PosizioneColonna = Me.txtFatture_Path.PosizioneColonna + 1
            .Visible = True

            Me.panelRow3.Controls.Add(Me.btnFatture_Path)
        End With

        With Me.lblSfondoFattura
            .IndiceDescrizione = 961
            .PosizioneRiga = Me.lblFatture_Path.PosizioneRiga
            .PosizioneColonna = Me.btnFatture_Path.PosizioneColonna + 1
            Me.panelRow3.Controls.Add(Me.lblSfondoFattura)
        End With

        With Me.cmbSfondoFattura
            .PosizioneRiga = Me.lblSfondoFattura.PosizioneRiga
            .PosizioneColonna = Me.lblSfondoFattura.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.Add(String.Empty)
            ' Background images come from the same logo folder and are matched against
            ' SfondoFattura the same way the logo is.
            For Each sFile As String In System.IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                .Items.Add(IO.Path.GetFileName(sFile))
                If Me.ConfigurazioniSoftware.CurrentOptions.SfondoFattura = ConfigurazioniSoftware.PercorsoFilesLoghi & IO.Path.GetFileName(sFile) Then
                    .Text = Me.ConfigurazioniSoftware.CurrentOptions.SfondoFattura.Substring(ConfigurazioniSoftware.PercorsoFilesLoghi.Length)
                End If
            Next
            .Width = Me.cmbLogoFattura.Width
        End With
        Me.panelRow3.Controls.Add(Me.cmbSfondoFattura)

        With Me.btnSfondoFattura
            .IndiceDescrizione = 922
            .PosizioneRiga = Me.lblSfondoFattura.PosizioneRiga
            .PosizioneColonna = Me.cmbSfondoFattura.PosizioneColonna + 1
            .AutoSize = True
        End With
        Me.panelRow3.Controls.Add(Me.btnSfondoFattura)

        ' Holds the row of the last panel placed. With panelRow3 at row 4, the VAT panel lands at
        ' row 5 when payments are hidden, and at row 7 when the two payment rows take rows 5 and
        ' 6.
        Dim intPosizioneRigaSuccessiva As Integer = Me.panelRow3.PosizioneRiga
        ' The payment controls exist as fields either way, but they are added to the form only
        ' when VisualizzaPagamenti is True. When they are not added, their values are still loaded
        ' and saved back unchanged from the stored options.
        If Me.VisualizzaPagamenti Then
            With Me.panelPagamenti_Row1
                .PosizioneRiga = intPosizioneRigaSuccessiva + 1
                .Tag = "NOBORDER-SPACEMIN"
                .BorderStyle = BorderStyle.None
                Me.Controls.Add(Me.panelPagamenti_Row1)
            End With


            With Me.lblStampaPagamenti
                .IndiceDescrizione = 1078
                .PosizioneRiga = 1
                .PosizioneColonna = 1
                Me.panelPagamenti_Row1.Controls.Add(Me.lblStampaPagamenti)
            End With
            With Me.chkStampaPagamenti
                .PosizioneRiga = Me.lblStampaPagamenti.PosizioneRiga
                .PosizioneColonna = Me.lblStampaPagamenti.PosizioneColonna + 1

                Me.panelPagamenti_Row1.Controls.Add(Me.chkStampaPagamenti)
            End With

            With Me.lblStampaSituazionePagamenti
                .IndiceDescrizione = 1368
                .PosizioneRiga = Me.lblStampaPagamenti.PosizioneRiga
                .PosizioneColonna = Me.chkStampaPagamenti.PosizioneColonna + 1
                Me.panelPagamenti_Row1.Controls.Add(Me.lblStampaSituazionePagamenti)
            End With
            With Me.chkStampaSituazionePagamenti
                .PosizioneRiga = Me.lblStampaSituazionePagamenti.PosizioneRiga
                .PosizioneColonna = Me.lblStampaSituazionePagamenti.PosizioneColonna + 1

                Me.panelPagamenti_Row1.Controls.Add(Me.chkStampaSituazionePagamenti)
            End With


            With Me.lblPagamenti_DicituraSituazioneOK
                .IndiceDescrizione = 1369
                .PosizioneRiga = Me.lblStampaSituazionePagamenti.PosizioneRiga
                .PosizioneColonna = Me.chkStampaSituazionePagamenti.PosizioneColonna + 1

                ' At load, visibility follows the stored flag. After that,
                ' chkStampaSituazionePagamenti_CheckedChanged keeps this label, its box and
                ' panelPagamenti_Row2 in step with the check box.
                .Visible = ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione

                Me.panelPagamenti_Row1.Controls.Add(Me.lblPagamenti_DicituraSituazioneOK)
            End With

            With Me.txtPagamenti_DicituraSituazioneOK
                .PosizioneRiga = Me.lblPagamenti_DicituraSituazioneOK.PosizioneRiga
                .PosizioneColonna = Me.lblPagamenti_DicituraSituazioneOK.PosizioneColonna + 1
                .Definisci_MaxLenght(200)
                .Width = My.Computer.Screen.Bounds.Width * 0.3

                .Visible = ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione

                Me.panelPagamenti_Row1.Controls.Add(Me.txtPagamenti_DicituraSituazioneOK)
            End With

            With Me.panelPagamenti_Row2
                .PosizioneRiga = Me.panelPagamenti_Row1.PosizioneRiga + 1
                .Tag = "NOBORDER-SPACEMIN"
                .BorderStyle = BorderStyle.None

                .Visible = ConfigurazioniSoftware.CurrentOptions.Fattura_Pagamenti_StampaSituazione
                Me.Controls.Add(Me.panelPagamenti_Row2)
            End With

            With Me.lblPagamenti_GiorniSituazioneInsoluti
                .IndiceDescrizione = 1371
                .PosizioneRiga = 1
                .PosizioneColonna = 1

                .AutoSize = False
                .Width = My.Computer.Screen.Bounds.Width * 0.2
                Me.panelPagamenti_Row2.Controls.Add(Me.lblPagamenti_GiorniSituazioneInsoluti)
            End With

            With Me.txtPagamenti_GiorniSituazioneInsoluti
                .PosizioneRiga = Me.lblPagamenti_GiorniSituazioneInsoluti.PosizioneRiga
                .PosizioneColonna = Me.lblPagamenti_GiorniSituazioneInsoluti.PosizioneColonna + 1
                .Definisci_Limiti(30, 0, 0)
                .Width = My.Computer.Screen.Bounds.Width * 0.02
                Me.panelPagamenti_Row2.Controls.Add(Me.txtPagamenti_GiorniSituazioneInsoluti)
            End With

            With Me.lblPagamenti_DicituraSituazioneInsoluti
                .IndiceDescrizione = 1370
                .PosizioneRiga = Me.lblPagamenti_GiorniSituazioneInsoluti.PosizioneRiga
                .PosizioneColonna = Me.txtPagamenti_GiorniSituazioneInsoluti.PosizioneColonna + 1
                .AutoSize = False
                .Width = My.Computer.Screen.Bounds.Width * 0.2

                Me.panelPagamenti_Row2.Controls.Add(Me.lblPagamenti_DicituraSituazioneInsoluti)
            End With

            With Me.txtPagamenti_DicituraSituazioneInsoluti
                .PosizioneRiga = Me.lblPagamenti_DicituraSituazioneInsoluti.PosizioneRiga
                .PosizioneColonna = Me.lblPagamenti_DicituraSituazioneInsoluti.PosizioneColonna + 1
                .Definisci_MaxLenght(200)
                .Width = My.Computer.Screen.Bounds.Width * 0.4
                Me.panelPagamenti_Row2.Controls.Add(Me.txtPagamenti_DicituraSituazioneInsoluti)
            End With


            ' From here on the counter points at the second payment row, whether that row is
            ' visible or not.
            intPosizioneRigaSuccessiva = Me.panelPagamenti_Row2.PosizioneRiga
        End If

        'Iva
        With Me.panelIva
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            .PosizioneRiga = intPosizioneRigaSuccessiva + 1
            Me.Controls.Add(Me.panelIva)
        End With

        With Me.lblAliquotaIVA
            .IndiceDescrizione = 63
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelIva.Controls.Add(Me.lblAliquotaIVA)
        End With
        With Me.txtAliquotaIVA
            .PosizioneRiga = Me.lblAliquotaIVA.PosizioneRiga
            .PosizioneColonna = Me.lblAliquotaIVA.PosizioneColonna + 1
            .Definisci_Limiti(99, 0, 2)
            Me.panelIva.Controls.Add(Me.txtAliquotaIVA)
        End With

        ' The 'amounts with VAT' pair is added hidden and without a position. It stays on the form
        ' only so that its Checked value can still be loaded and saved.
        Me.lblImportiConIVA.Visible = False
        Me.panelIva.Controls.Add(Me.lblImportiConIVA)
        Me.chkImportiConIVA.Visible = False
        Me.panelIva.Controls.Add(Me.chkImportiConIVA)

        With Me.lblDecimaliArrotondamentoIVA
            .IndiceDescrizione = 84 'Arrotonda_Decimali
            .PosizioneRiga = Me.lblAliquotaIVA.PosizioneRiga
            .PosizioneColonna = Me.txtAliquotaIVA.PosizioneColonna + 1
            Me.panelIva.Controls.Add(Me.lblDecimaliArrotondamentoIVA)
        End With
        With Me.cmbDecimaliArrotondamentoIVA
            .PosizioneRiga = Me.lblDecimaliArrotondamentoIVA.PosizioneRiga
            .PosizioneColonna = Me.lblDecimaliArrotondamentoIVA.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' Width_FattoreMoltiplicativo scales fixed pixel sizes; with a factor of 1.5, for
            ' example, 60 pixels become 90.
            .Width = 60 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            Me.panelIva.Controls.Add(Me.cmbDecimaliArrotondamentoIVA)
        End With
        ' Keys K0 to K3 cover 0 to 3 decimals. Each key ends in a single digit, which the save
        ' path depends on because it keeps only the key's last character.
        collDecimaliArrotondamento(0) = New Dictionary(Of String, String)
        collDecimaliArrotondamento(1) = New Dictionary(Of String, String)
        collDecimaliArrotondamento(0).Add("1", "K0")
        collDecimaliArrotondamento(1).Add("K0", "1")
        collDecimaliArrotondamento(0).Add("0.1", "K1")
        collDecimaliArrotondamento(1).Add("K1", "0.1")
        collDecimaliArrotondamento(0).Add("0.01", "K2")
        collDecimaliArrotondamento(1).Add("K2", "0.01")
        collDecimaliArrotondamento(0).Add("0.001", "K3")
        collDecimaliArrotondamento(1).Add("K3", "0.001")
        With Me.cmbDecimaliArrotondamentoIVA
            ' The combo lists the displayed steps taken from element 1's values. Any text the user
            ' picks is a key of element 0, because the two elements are filled in matching pairs.
            For Each singleItem As String In collDecimaliArrotondamento(1).Values
                .Items.Add(singleItem)
            Next
        End With


        collTipiArrotondamento(0) = New Dictionary(Of String, String)
        collTipiArrotondamento(1) = New Dictionary(Of String, String)
        ' Element 0 is keyed by the translated text so that OK can turn the chosen text back into
        ' ECCESSO, CALCOLATO or DIFETTO; element 1 lets load show the text for the stored code.
        collTipiArrotondamento(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(86), "ECCESSO")             'Eccesso
        collTipiArrotondamento(1).Add("ECCESSO", ConfigurazioniSoftware.DescrizioniInLingua(86))             'Eccesso

        collTipiArrotondamento(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(87), "CALCOLATO")           'Calcolato
        collTipiArrotondamento(1).Add("CALCOLATO", ConfigurazioniSoftware.DescrizioniInLingua(87))           'Calcolato

        collTipiArrotondamento(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(88), "DIFETTO")            'Difetto
        collTipiArrotondamento(1).Add("DIFETTO", ConfigurazioniSoftware.DescrizioniInLingua(88))            'Difetto

        With Me.lblTipoArrotondamentoIVA
            .IndiceDescrizione = 85 'Tipo_Arrotondamento_IVA
            .PosizioneRiga = Me.lblDecimaliArrotondamentoIVA.PosizioneRiga
            .PosizioneColonna = Me.cmbDecimaliArrotondamentoIVA.PosizioneColonna + 1
            Me.panelIva.Controls.Add(Me.lblTipoArrotondamentoIVA)
        End With
        With Me.cmbTipoArrotondamentoIVA
            .PosizioneRiga = Me.lblTipoArrotondamentoIVA.PosizioneRiga
            .PosizioneColonna = Me.lblTipoArrotondamentoIVA.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            For Each singleItem As String In collTipiArrotondamento(1).Values
                .Items.Add(singleItem)
            Next
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            Me.panelIva.Controls.Add(Me.cmbTipoArrotondamentoIVA)
        End With

        ' The first build of the application lookup, used here only to fill the VAT application
        ' combo.
        collApplicazioneIvaRitenuta(0) = New Dictionary(Of String, String)
        collApplicazioneIvaRitenuta(1) = New Dictionary(Of String, String)
        collApplicazioneIvaRitenuta(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(1295), "ANAGRAFICHE")   '1295| In base all'anagrafica
        collApplicazioneIvaRitenuta(1).Add("ANAGRAFICHE", ConfigurazioniSoftware.DescrizioniInLingua(1295))   '1295| In base all'anagrafica

        collApplicazioneIvaRitenuta(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(1296), "SEMPRE")      '1296| Sempre
        collApplicazioneIvaRitenuta(1).Add("SEMPRE", ConfigurazioniSoftware.DescrizioniInLingua(1296))      '1296| Sempre

        With Me.lblAliquotaIVA_Applicazione
            .IndiceDescrizione = 1294
            .PosizioneRiga = Me.lblTipoArrotondamentoIVA.PosizioneRiga
            .PosizioneColonna = Me.cmbTipoArrotondamentoIVA.PosizioneColonna + 1
            Me.panelIva.Controls.Add(Me.lblAliquotaIVA_Applicazione)
        End With
        With Me.cmbAliquotaIVA_Applicazione
            .PosizioneRiga = Me.lblAliquotaIVA_Applicazione.PosizioneRiga
            .PosizioneColonna = Me.lblAliquotaIVA_Applicazione.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 150 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            For Each singleItem As String In collApplicazioneIvaRitenuta(1).Values
                .Items.Add(singleItem)
            Next
            Me.panelIva.Controls.Add(Me.cmbAliquotaIVA_Applicazione)
        End With


        With Me.panelRitenuta
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            .PosizioneRiga = Me.panelIva.PosizioneRiga + 1
            Me.Controls.Add(Me.panelRitenuta)
        End With

        With Me.lblRitenuta
            .IndiceDescrizione = 744
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelRitenuta.Controls.Add(Me.lblRitenuta)
        End With
        With Me.txtRitenuta
            .PosizioneRiga = Me.lblRitenuta.PosizioneRiga
            .PosizioneColonna = Me.lblRitenuta.PosizioneColonna + 1
            .Definisci_Limiti(99, 0, 2)
            Me.panelRitenuta.Controls.Add(Me.txtRitenuta)
        End With

        collRitenutaFunzioni(0) = New Dictionary(Of String, String)
        collRitenutaFunzioni(1) = New Dictionary(Of String, String)
        ' The 750 text maps to 'K+' and the 751 text maps to 'K-'. After the 'K' is dropped, these
        ' become the '+' and '-' stored in RitenutaFunzione.
        collRitenutaFunzioni(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(750), "K+")      '750 Trattenuta
        collRitenutaFunzioni(1).Add("K+", ConfigurazioniSoftware.DescrizioniInLingua(750))      '750 Trattenuta

        collRitenutaFunzioni(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(751), "K-")      '751 Da aggiungere
        collRitenutaFunzioni(1).Add("K-", ConfigurazioniSoftware.DescrizioniInLingua(751))      '751 Da aggiungere

        ' Rebuilt with new dictionaries holding the same pairs. The withholding application combo,
        ' the option-loading block and btnOK_Click all read this second instance.
        collApplicazioneIvaRitenuta(0) = New Dictionary(Of String, String)
        collApplicazioneIvaRitenuta(1) = New Dictionary(Of String, String)
        collApplicazioneIvaRitenuta(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(1295), "ANAGRAFICHE")   '1295| In base all'anagrafica
        collApplicazioneIvaRitenuta(1).Add("ANAGRAFICHE", ConfigurazioniSoftware.DescrizioniInLingua(1295))   '1295| In base all'anagrafica

        collApplicazioneIvaRitenuta(0).Add(ConfigurazioniSoftware.DescrizioniInLingua(1296), "SEMPRE")      '1296| Sempre
        collApplicazioneIvaRitenuta(1).Add("SEMPRE", ConfigurazioniSoftware.DescrizioniInLingua(1296))      '1296| Sempre

        With Me.cmbRitenuta
            .PosizioneRiga = Me.lblRitenuta.PosizioneRiga
            .PosizioneColonna = Me.txtRitenuta.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            Dim intLunghezzaMassimaTesto As Integer = 0

            For Each singleItem As String In collRitenutaFunzioni(1).Values
                .Items.Add(singleItem)

                If singleItem.Trim.Length > intLunghezzaMassimaTesto Then intLunghezzaMassimaTesto = singleItem.Trim.Length
            Next

            .Width = My.Computer.Screen.Bounds.Width * 0.15
            Me.panelRitenuta.Controls.Add(Me.cmbRitenuta)
        End With

        With Me.lblAliquotaRitenuta_Applicazione
            .IndiceDescrizione = 1426
            .PosizioneRiga = Me.lblRitenuta.PosizioneRiga
            .PosizioneColonna = Me.cmbRitenuta.PosizioneColonna + 1
            Me.panelRitenuta.Controls.Add(Me.lblAliquotaRitenuta_Applicazione)
        End With
        With Me.cmbAliquotaRitenuta_Applicazione
            .PosizioneRiga = Me.lblAliquotaRitenuta_Applicazione.PosizioneRiga
            .PosizioneColonna = Me.lblAliquotaRitenuta_Applicazione.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 150 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            For Each singleItem As String In collApplicazioneIvaRitenuta(1).Values
                .Items.Add(singleItem)
            Next
            Me.panelRitenuta.Controls.Add(Me.cmbAliquotaRitenuta_Applicazione)
        End With

        With Me.lblRitenutaTesto
            .IndiceDescrizione = 962
            ' The withholding text goes on the next row of the same panel. ConfiguraOggetti later
            ' stretches it from txtRitenuta's left edge to the right edge of
            ' cmbAliquotaRitenuta_Applicazione.
            .PosizioneRiga = Me.cmbRitenuta.PosizioneRiga + 1
            .PosizioneColonna = 1
            Me.panelRitenuta.Controls.Add(Me.lblRitenutaTesto)
        End With
        With Me.txtRitenutaTesto
            .PosizioneRiga = Me.lblRitenutaTesto.PosizioneRiga
            .Definisci_MaxLenght(200)
            Me.panelRitenuta.Controls.Add(Me.txtRitenutaTesto)
        End With


        'Piede fattura/Proforma

        With Me.tabDocumenti
            ' Tabs are added in this order: invoice, proforma, DDT, invoice PDF, proforma PDF.
            ' Each AddTab returns the panel of its tab, and that panel is kept in the matching
            ' field.
            .PosizioneRiga = Me.panelRitenuta.PosizioneRiga + 1
            Me.TabItemFattura = .AddTab(ConfigurazioniSoftware.DescrizioniInLingua(1404))
            Me.TabItemProforma = .AddTab(ConfigurazioniSoftware.DescrizioniInLingua(1405))
            Me.TabItemDdt = .AddTab(ConfigurazioniSoftware.DescrizioniInLingua(1424))
            Me.TabItemFatturaPdf = .AddTab(ConfigurazioniSoftware.DescrizioniInLingua(1406))
            Me.TabItemProformaPdf = .AddTab(ConfigurazioniSoftware.DescrizioniInLingua(1407))
            Me.Controls.Add(Me.tabDocumenti)
        End With


        With Me.panelPiedeFattura
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            .PosizioneRiga = 1
            Me.TabItemFattura.Controls.Add(Me.panelPiedeFattura)
        End With

        'Piede fattura
        With Me.lblPiedeFattura
            .IndiceDescrizione = 924
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelPiedeFattura.Controls.Add(Me.lblPiedeFattura)
        End With

        With Me.cmbPiedeFatturaTipo
            .PosizioneRiga = Me.lblPiedeFattura.PosizioneRiga
            .PosizioneColonna = Me.lblPiedeFattura.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            Me.panelPiedeFattura.Controls.Add(Me.cmbPiedeFatturaTipo)
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1402))
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1403))
            End With
            ' The footer type is not stored; it is worked out from the data. A non-empty
            ' FatturaPiedeImmagine means an image footer, index 1, and anything else means text,
            ' index 0. Setting SelectedIndex already runs
            ' cmbPiedeFatturaTipo_SelectedIndexChanged, which sets the visibility of the text box
            ' and its side panels.
            If ConfigurazioniSoftware.CurrentOptions.FatturaPiedeImmagine.Length > 0 Then
                Me.cmbPiedeFatturaTipo.SelectedIndex = 1
            Else
                Me.cmbPiedeFatturaTipo.SelectedIndex = 0
            End If
        End With

        With Me.txtPiedeFattura
            .PosizioneRiga = Me.lblPiedeFattura.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeFatturaTipo.PosizioneColonna + 1
            .Multiline = True
            .Definisci_MaxLenght(5000)

            ' The single-line height is doubled for multiline text. ConfiguraOggetti later narrows
            ' the box so the alignment and font panels fit beside it.
            .Height = .Height * 2
            .Width = My.Computer.Screen.Bounds.Width * 0.65
            Me.panelPiedeFattura.Controls.Add(Me.txtPiedeFattura)
        End With


        'PANNELLO ALLINEAMENTO
        Me.panelPiedeFatturaAllineamento.PosizioneRiga = Me.txtPiedeFattura.PosizioneRiga
        ' The alignment and font panels share the text box's row; ConfiguraOggetti moves them to
        ' its right once the box has been narrowed.
        Me.panelPiedeFattura.Controls.Add(Me.panelPiedeFatturaAllineamento)

        With Me.lblPiedeFatturaAllineamento
            .IndiceDescrizione = 1318
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelPiedeFatturaAllineamento.Controls.Add(Me.lblPiedeFatturaAllineamento)
        End With

        With Me.cmbPiedeFatturaAllineamento
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            Me.panelPiedeFatturaAllineamento.Controls.Add(Me.cmbPiedeFatturaAllineamento)
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1319)) '1319 Sinistra
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1320)) '1320 Centro
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1321)) '1321 Destra
            End With

            ' The stored alignment is used directly as the index: 0, 1 or 2 for the three entries
            ' above. Any value above 2 or below -1 makes SelectedIndex throw
            ' ArgumentOutOfRangeException, which stops the load.
            .SelectedIndex = Me.ConfigurazioniSoftware.CurrentOptions.PiedeFatturaAllineamento
        End With

        'PANNELLO PIEDE FATTURA FONT
        Me.panelPiedeFatturaFont.PosizioneRiga = Me.txtPiedeFattura.PosizioneRiga
        Me.panelPiedeFattura.Controls.Add(Me.panelPiedeFatturaFont)

        With Me.lblPiedeFatturaFont
            .IndiceDescrizione = 1166
            .PosizioneRiga = 1
            Me.panelPiedeFatturaFont.Controls.Add(Me.lblPiedeFatturaFont)
        End With

        Dim Famiglie As FontFamily()
        With Me.cmbPiedeFatturaFontNames
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .Definisci_MaxLenght(15)
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelPiedeFatturaFont.Controls.Add(Me.cmbPiedeFatturaFontNames)
            ' FontFamily.Families is read once into Famiglie and reused for the proforma, DDT and
            ' PDF font lists, so those blocks must stay after this one.
            Famiglie = FontFamily.Families()
            For Each singleFamily As FontFamily In Famiglie
                Me.cmbPiedeFatturaFontNames.Items.Add(singleFamily.Name)
            Next
            ' In a DropDownList, setting Text selects the matching family if it is listed. That
            ' raises cmbPiedeFatturaFont_SelectedIndexChanged, which exits at once because the
            ' size combo is still empty.
            Me.cmbPiedeFatturaFontNames.Text = Me.ConfigurazioniSoftware.CurrentOptions.PiedeFatturaFontName
        End With

        With Me.cmbPiedeFatturaFontSizes
            .PosizioneRiga = Me.cmbPiedeFatturaFontNames.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeFatturaFontNames.PosizioneColonna + 1
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelPiedeFatturaFont.Controls.Add(Me.cmbPiedeFatturaFontSizes)
            With .Items
                ' Sizes below 10 carry a leading space so the list looks aligned. CSng(" 8") still
                ' gives 8, and OK saves the item text itself, space included, so setting Text on
                ' load finds the same item again.
                .Add(" 8")
                .Add(" 9")
                .Add("10")
                .Add("11")
                .Add("12")
                .Add("14")
                .Add("16")
                .Add("18")
                .Add("22")
                .Add("24")
                .Add("26")
                .Add("36")
                .Add("48")
                .Add("72")
            End With
            ' This assignment raises the font handler once more. If the stored family was found,
            ' both combos now have text and the footer box takes the stored face and size in
            ' points; a stored " 9", for example, gives a 9-point regular font.
            Me.cmbPiedeFatturaFontSizes.Text = Me.ConfigurazioniSoftware.CurrentOptions.PiedeFatturaFontSize
        End With


        'PANNELLO IMMAGINE DEL PIEDE
        Me.panelPiedeFatturaImmagine.PosizioneRiga = 1
        ' The image panel shares row 1 with the text box. The type combo decides which of the two
        ' is visible.
        Me.panelPiedeFattura.Controls.Add(Me.panelPiedeFatturaImmagine)

        With Me.cmbPiedeFatturaImmagine
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.Add(String.Empty)
            For Each sFile As String In System.IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                .Items.Add(IO.Path.GetFileName(sFile))
                ' Matched against FatturaPiedeImmagine the same way as the logos: folder plus name
                ' must equal the stored path, and the folder part is dropped for display.
                If Me.ConfigurazioniSoftware.CurrentOptions.FatturaPiedeImmagine = ConfigurazioniSoftware.PercorsoFilesLoghi & IO.Path.GetFileName(sFile) Then
                    .Text = Me.ConfigurazioniSoftware.CurrentOptions.FatturaPiedeImmagine.Substring(ConfigurazioniSoftware.PercorsoFilesLoghi.Length)
                End If
            Next
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        Me.panelPiedeFatturaImmagine.Controls.Add(Me.cmbPiedeFatturaImmagine)

        With Me.btnPiedeFatturaImmagine
            .IndiceDescrizione = 922
            .AutoSize = True
            .PosizioneRiga = Me.cmbPiedeFatturaImmagine.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeFatturaImmagine.PosizioneColonna + 1
            Me.panelPiedeFatturaImmagine.Controls.Add(Me.btnPiedeFatturaImmagine)
        End With

        'Piede proforma
        With Me.panelPiedeProforma
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            ' Every footer panel reuses panelPiedeFattura's row, so each tab is laid out the same
            ' way.
            .PosizioneRiga = Me.panelPiedeFattura.PosizioneRiga
            Me.TabItemProforma.Controls.Add(Me.panelPiedeProforma)
        End With

        'Proforma
        With Me.lblPiedeProforma
            .IndiceDescrizione = 924
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelPiedeProforma.Controls.Add(Me.lblPiedeProforma)
        End With

        With Me.cmbPiedeProformaTipo
            .PosizioneRiga = Me.lblPiedeProforma.PosizioneRiga
            .PosizioneColonna = Me.lblPiedeProforma.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            Me.panelPiedeProforma.Controls.Add(Me.cmbPiedeProformaTipo)
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1402))
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1403))
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1389))
            End With
            ' Three-way inference. The '<<FATTURA>>' marker in PiedeProforma means 'same as
            ' invoice' (2); otherwise a non-empty ProformaPiedeImmagine means an image (1);
            ' otherwise text (0). btnOK_Click clears the image path whenever it writes the marker,
            ' so the two cases cannot both hold.
            If Me.ConfigurazioniSoftware.CurrentOptions.PiedeProforma = "<<FATTURA>>" Then
                .SelectedIndex = 2
            ElseIf ConfigurazioniSoftware.CurrentOptions.ProformaPiedeImmagine.Length > 0 Then
                .SelectedIndex = 1
            Else
                .SelectedIndex = 0
            End If
        End With

        With Me.txtPiedeProforma
            .PosizioneRiga = Me.lblPiedeProforma.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeProformaTipo.PosizioneColonna + 1
            .Multiline = True
            .Definisci_MaxLenght(5000)

            .Height = .Height * 2

            .Width = My.Computer.Screen.Bounds.Width * 0.65
            Me.panelPiedeProforma.Controls.Add(Me.txtPiedeProforma)
        End With


        'PANNELLO ALLINEAMENTO
        Me.panelPiedeProformaAllineamento.PosizioneRiga = Me.txtPiedeProforma.PosizioneRiga
        Me.panelPiedeProforma.Controls.Add(Me.panelPiedeProformaAllineamento)

        With Me.lblPiedeProformaAllineamento
            .IndiceDescrizione = 1318
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelPiedeProformaAllineamento.Controls.Add(Me.lblPiedeProformaAllineamento)
        End With

        With Me.cmbPiedeProformaAllineamento
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            Me.panelPiedeProformaAllineamento.Controls.Add(Me.cmbPiedeProformaAllineamento)
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1319)) '1319 Sinistra
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1320)) '1320 Centro
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1321)) '1321 Destra
            End With

            .SelectedIndex = Me.ConfigurazioniSoftware.CurrentOptions.PiedeProformaAllineamento
        End With

        'PANNELLO PIEDE PROFORMA FONT
        Me.panelPiedeProformaFont.PosizioneRiga = Me.txtPiedeProforma.PosizioneRiga
        Me.panelPiedeProforma.Controls.Add(Me.panelPiedeProformaFont)

        With Me.lblPiedeProformaFont
            .IndiceDescrizione = 1166
            .PosizioneRiga = 1
            Me.panelPiedeProformaFont.Controls.Add(Me.lblPiedeProformaFont)
        End With

        With Me.cmbPiedeProformaFontNames
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .Definisci_MaxLenght(15)
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelPiedeProformaFont.Controls.Add(Me.cmbPiedeProformaFontNames)
            ' Reuses the family list read for the invoice footer instead of enumerating the fonts
            ' again.
            For Each singleFamily As FontFamily In Famiglie
                Me.cmbPiedeProformaFontNames.Items.Add(singleFamily.Name)
            Next
            Me.cmbPiedeProformaFontNames.Text = Me.ConfigurazioniSoftware.CurrentOptions.PiedeProformaFontName
        End With

        With Me.cmbPiedeProformaFontSizes
            .PosizioneRiga = Me.cmbPiedeProformaFontNames.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeProformaFontNames.PosizioneColonna + 1
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelPiedeProformaFont.Controls.Add(Me.cmbPiedeProformaFontSizes)
            With .Items
                .Add(" 8")
                .Add(" 9")
                .Add("10")
                .Add("11")
                .Add("12")
                .Add("14")
                .Add("16")
                .Add("18")
                .Add("22")
                .Add("24")
                .Add("26")
                .Add("36")
                .Add("48")
                .Add("72")
            End With
            Me.cmbPiedeProformaFontSizes.Text = Me.ConfigurazioniSoftware.CurrentOptions.PiedeProformaFontSize
        End With


        'PANNELLO IMMAGINE DEL PIEDE
        Me.panelPiedeProformaImmagine.PosizioneRiga = 1
        Me.panelPiedeProforma.Controls.Add(Me.panelPiedeProformaImmagine)

        With Me.cmbPiedeProformaImmagine
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.Add(String.Empty)
            For Each sFile As String In System.IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                .Items.Add(IO.Path.GetFileName(sFile))
                If Me.ConfigurazioniSoftware.CurrentOptions.ProformaPiedeImmagine = ConfigurazioniSoftware.PercorsoFilesLoghi & IO.Path.GetFileName(sFile) Then
                    .Text = Me.ConfigurazioniSoftware.CurrentOptions.ProformaPiedeImmagine.Substring(ConfigurazioniSoftware.PercorsoFilesLoghi.Length)
                End If
            Next
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        Me.panelPiedeProformaImmagine.Controls.Add(Me.cmbPiedeProformaImmagine)

        With Me.btnPiedeProformaImmagine
            .IndiceDescrizione = 922
            .AutoSize = True
            .PosizioneRiga = Me.cmbPiedeProformaImmagine.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeProformaImmagine.PosizioneColonna + 1
            Me.panelPiedeProformaImmagine.Controls.Add(Me.btnPiedeProformaImmagine)
        End With


        'Piede fattura Pdf
        With Me.panelPiedeFatturaPdf
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            .PosizioneRiga = Me.panelPiedeFattura.PosizioneRiga
            Me.TabItemFatturaPdf.Controls.Add(Me.panelPiedeFatturaPdf)
        End With

        With Me.lblPiedeFatturaPdf
            .IndiceDescrizione = 924
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelPiedeFatturaPdf.Controls.Add(Me.lblPiedeFatturaPdf)
        End With

        With Me.cmbPiedeFatturaPdfTipo
            .PosizioneRiga = Me.lblPiedeFatturaPdf.PosizioneRiga
            .PosizioneColonna = Me.lblPiedeFatturaPdf.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            Me.panelPiedeFatturaPdf.Controls.Add(Me.cmbPiedeFatturaPdfTipo)
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1402))
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1403))
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1389))
            End With
            ' For the PDF footer the marker sits in FatturaPiedeImmaginePdf, not in the text. The
            ' marker is itself a non-empty string, so the equality test must come before the
            ' length test; otherwise the footer would be read as an image.
            If Me.ConfigurazioniSoftware.CurrentOptions.FatturaPiedeImmaginePdf = "<<FATTURA>>" Then
                .SelectedIndex = 2
            ElseIf ConfigurazioniSoftware.CurrentOptions.FatturaPiedeImmaginePdf.Length > 0 Then
                .SelectedIndex = 1
            Else
                .SelectedIndex = 0
            End If
        End With

        With Me.txtPiedeFatturaPdf
            .PosizioneRiga = Me.lblPiedeFatturaPdf.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeFatturaPdfTipo.PosizioneColonna + 1
            .Multiline = True
            .Definisci_MaxLenght(5000)

            .Height = .Height * 2

            .Width = My.Computer.Screen.Bounds.Width * 0.65
            Me.panelPiedeFatturaPdf.Controls.Add(Me.txtPiedeFatturaPdf)
        End With


        'PANNELLO ALLINEAMENTO
        Me.panelPiedeFatturaPdfAllineamento.PosizioneRiga = Me.txtPiedeFatturaPdf.PosizioneRiga
        Me.panelPiedeFatturaPdf.Controls.Add(Me.panelPiedeFatturaPdfAllineamento)

        With Me.lblPiedeFatturaPdfAllineamento
            .IndiceDescrizione = 1318
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelPiedeFatturaPdfAllineamento.Controls.Add(Me.lblPiedeFatturaPdfAllineamento)
        End With

        With Me.cmbPiedeFatturaPdfAllineamento
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            Me.panelPiedeFatturaPdfAllineamento.Controls.Add(Me.cmbPiedeFatturaPdfAllineamento)
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1319)) '1319 Sinistra
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1320)) '1320 Centro
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1321)) '1321 Destra
            End With

            .SelectedIndex = Me.ConfigurazioniSoftware.CurrentOptions.PiedeFatturaPdfAllineamento
        End With

        'PANNELLO PIEDE FATTURA Pdf FONT
        Me.panelPiedeFatturaPdfFont.PosizioneRiga = Me.txtPiedeProforma.PosizioneRiga
        Me.panelPiedeFatturaPdf.Controls.Add(Me.panelPiedeFatturaPdfFont)

        With Me.lblPiedeFatturaPdfFont
            .IndiceDescrizione = 1166
            .PosizioneRiga = 1
            Me.panelPiedeFatturaPdfFont.Controls.Add(Me.lblPiedeFatturaPdfFont)
        End With

        With Me.cmbPiedeFatturaPdfFontNames
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .Definisci_MaxLenght(15)
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelPiedeFatturaPdfFont.Controls.Add(Me.cmbPiedeFatturaPdfFontNames)
            For Each singleFamily As FontFamily In Famiglie
                Me.cmbPiedeFatturaPdfFontNames.Items.Add(singleFamily.Name)
            Next
            Me.cmbPiedeFatturaPdfFontNames.Text = Me.ConfigurazioniSoftware.CurrentOptions.PiedeFatturaPdfFontName
        End With

        With Me.cmbPiedeFatturaPdfFontSizes
            .PosizioneRiga = Me.cmbPiedeFatturaPdfFontNames.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeFatturaPdfFontNames.PosizioneColonna + 1
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelPiedeFatturaPdfFont.Controls.Add(Me.cmbPiedeFatturaPdfFontSizes)
            With .Items
                .Add(" 8")
                .Add(" 9")
                .Add("10")
                .Add("11")
                .Add("12")
                .Add("14")
                .Add("16")
                .Add("18")
                .Add("22")
                .Add("24")
                .Add("26")
                .Add("36")
                .Add("48")
                .Add("72")
            End With
            Me.cmbPiedeFatturaPdfFontSizes.Text = Me.ConfigurazioniSoftware.CurrentOptions.PiedeFatturaPdfFontSize
        End With


        'PANNELLO IMMAGINE DEL PIEDE
        Me.panelPiedeFatturaPdfImmagine.PosizioneRiga = 1
        Me.panelPiedeFatturaPdf.Controls.Add(Me.panelPiedeFatturaPdfImmagine)

        With Me.cmbPiedeFatturaPdfImmagine
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.Add(String.Empty)
            For Each sFile As String In System.IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                .Items.Add(IO.Path.GetFileName(sFile))
                If Me.ConfigurazioniSoftware.CurrentOptions.FatturaPiedeImmaginePdf = ConfigurazioniSoftware.PercorsoFilesLoghi & IO.Path.GetFileName(sFile) Then
                    .Text = Me.ConfigurazioniSoftware.CurrentOptions.FatturaPiedeImmaginePdf.Substring(ConfigurazioniSoftware.PercorsoFilesLoghi.Length)
                End If
            Next
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        Me.panelPiedeFatturaPdfImmagine.Controls.Add(Me.cmbPiedeFatturaPdfImmagine)

        With Me.btnPiedeFatturaPdfImmagine
            .IndiceDescrizione = 922
            .AutoSize = True
            .PosizioneRiga = Me.cmbPiedeFatturaPdfImmagine.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeFatturaPdfImmagine.PosizioneColonna + 1
            Me.panelPiedeFatturaPdfImmagine.Controls.Add(Me.btnPiedeFatturaPdfImmagine)
        End With

        'Piede ddt
        With Me.panelPiedeDdt
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            .PosizioneRiga = Me.panelPiedeFattura.PosizioneRiga
            Me.TabItemDdt.Controls.Add(Me.panelPiedeDdt)
        End With

        'PIEDE DDT
        With Me.lblPiedeDdt
            .IndiceDescrizione = 924
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelPiedeDdt.Controls.Add(Me.lblPiedeDdt)
        End With

        With Me.cmbPiedeDdtTipo
            .PosizioneRiga = Me.lblPiedeDdt.PosizioneRiga
            .PosizioneColonna = Me.lblPiedeDdt.PosizioneColonna + 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            Me.panelPiedeDdt.Controls.Add(Me.cmbPiedeDdtTipo)
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1402))
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1403))
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1389))
            End With
            ' Same order of checks as for the proforma: first the marker in PiedeDdt, then a
            ' non-empty DdtPiedeImmagine, then text.
            If Me.ConfigurazioniSoftware.CurrentOptions.PiedeDdt = "<<FATTURA>>" Then
                .SelectedIndex = 2
            ElseIf ConfigurazioniSoftware.CurrentOptions.DdtPiedeImmagine.Length > 0 Then
                .SelectedIndex = 1
            Else
                .SelectedIndex = 0
            End If
        End With

        With Me.txtPiedeDdt
            .PosizioneRiga = Me.lblPiedeDdt.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeDdtTipo.PosizioneColonna + 1
            .Multiline = True
            .Definisci_MaxLenght(5000)

            .Height = .Height * 2

            .Width = My.Computer.Screen.Bounds.Width * 0.65
            Me.panelPiedeDdt.Controls.Add(Me.txtPiedeDdt)
        End With


        'PANNELLO ALLINEAMENTO
        Me.panelPiedeDdtAllineamento.PosizioneRiga = Me.txtPiedeDdt.PosizioneRiga
        Me.panelPiedeDdt.Controls.Add(Me.panelPiedeDdtAllineamento)

        With Me.lblPiedeDdtAllineamento
            .IndiceDescrizione = 1318
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelPiedeDdtAllineamento.Controls.Add(Me.lblPiedeDdtAllineamento)
        End With

        With Me.cmbPiedeDdtAllineamento
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            Me.panelPiedeDdtAllineamento.Controls.Add(Me.cmbPiedeDdtAllineamento)
            With .Items
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1319)) '1319 Sinistra
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1320)) '1320 Centro
                .Add(ConfigurazioniSoftware.DescrizioniInLingua(1321)) '1321 Destra
            End With

            .SelectedIndex = Me.ConfigurazioniSoftware.CurrentOptions.PiedeDdtAllineamento
        End With

        'PANNELLO PIEDE DDT FONT
        Me.panelPiedeDdtFont.PosizioneRiga = Me.txtPiedeDdt.PosizioneRiga
        Me.panelPiedeDdt.Controls.Add(Me.panelPiedeDdtFont)

        With Me.lblPiedeDdtFont
            .IndiceDescrizione = 1166
            .PosizioneRiga = 1
            Me.panelPiedeDdtFont.Controls.Add(Me.lblPiedeDdtFont)
        End With

        With Me.cmbPiedeDdtFontNames
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .Definisci_MaxLenght(15)
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelPiedeDdtFont.Controls.Add(Me.cmbPiedeDdtFontNames)
            For Each singleFamily As FontFamily In Famiglie
                Me.cmbPiedeDdtFontNames.Items.Add(singleFamily.Name)
            Next
            Me.cmbPiedeDdtFontNames.Text = Me.ConfigurazioniSoftware.CurrentOptions.PiedeDdtFontName
        End With

        With Me.cmbPiedeDdtFontSizes
            .PosizioneRiga = Me.cmbPiedeDdtFontNames.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeDdtFontNames.PosizioneColonna + 1
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.panelPiedeDdtFont.Controls.Add(Me.cmbPiedeDdtFontSizes)
            With .Items
                .Add(" 8")
                .Add(" 9")
                .Add("10")
                .Add("11")
                .Add("12")
                .Add("14")
                .Add("16")
                .Add("18")
                .Add("22")
                .Add("24")
                .Add("26")
                .Add("36")
                .Add("48")
                .Add("72")
            End With
            Me.cmbPiedeDdtFontSizes.Text = Me.ConfigurazioniSoftware.CurrentOptions.PiedeDdtFontSize
        End With


        'PANNELLO IMMAGINE DEL PIEDE
        Me.panelPiedeDdtImmagine.PosizioneRiga = 1
        Me.panelPiedeDdt.Controls.Add(Me.panelPiedeDdtImmagine)

        With Me.cmbPiedeDdtImmagine
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.Add(String.Empty)
            For Each sFile As String In System.IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                .Items.Add(IO.Path.GetFileName(sFile))
                If Me.ConfigurazioniSoftware.CurrentOptions.DdtPiedeImmagine = ConfigurazioniSoftware.PercorsoFilesLoghi & IO.Path.GetFileName(sFile) Then
                    .Text = Me.ConfigurazioniSoftware.CurrentOptions.DdtPiedeImmagine.Substring(ConfigurazioniSoftware.PercorsoFilesLoghi.Length)
                End If
            Next
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        Me.panelPiedeDdtImmagine.Controls.Add(Me.cmbPiedeDdtImmagine)

        With Me.btnPiedeDdtImmagine
            .IndiceDescrizione = 922
            .AutoSize = True
            .PosizioneRiga = Me.cmbPiedeDdtImmagine.PosizioneRiga
            .PosizioneColonna = Me.cmbPiedeDdtImmagine.PosizioneColonna + 1
            Me.panelPiedeDdtImmagine.Controls.Add(Me.btnPiedeDdtImmagine)
        End With


        With Me.btnAnnulla
            .IndiceDescrizione = 6
            ' Cancel goes one row below the tabs and OK shares that row. ConfiguraOggetti sets
            ' their horizontal places, with Cancel at the right edge and OK to its left.
            .PosizioneRiga = Me.tabDocumenti.PosizioneRiga + 1
            Me.Controls.Add(Me.btnAnnulla)
        End With

        With Me.btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = Me.btnAnnulla.PosizioneRiga
            Me.Controls.Add(Me.btnOK)
        End With

        ' Copies the stored options into the controls. This must come after every control exists
        ' and every lookup has been built, because the IVA and withholding lookups below would
        ' fail on dictionaries that are still Nothing.
        With Me.ConfigurazioniSoftware.CurrentOptions
            'Riga 1
            Me.cmbRegimeFiscale.SelectedValue = CType(.RegimeFiscale, RegimeFiscaleEnum)
            Me.txtRegimeFiscaleTesto.Text = .RegimeFiscaleTesto


            ' A negative ImpostaBolloOltre means the stamp duty is not applied, and OK stores -1
            ' when the box is unchecked. A stored 50 checks the box, while -1 leaves it clear.
            Me.chkImpostaBolloApplica.Checked = .ImpostaBolloOltre >= 0
            Me.txtImpostaBolloImporto.Text = .ImpostaBollo.ToString
            Me.txtImpostaBolloOltre.Text = .ImpostaBolloOltre.ToString
            Me.txtImpostaBolloDicitura.Text = .ImpostaBolloDicitura
            ' Called directly because setting Checked raises CheckedChanged only when the value
            ' changes. When the box stays unchecked the handler would not run, and the amount,
            ' threshold and wording would stay visible.
            Me.chkImpostaBolloApplica_CheckedChanged(Nothing, Nothing)

            If .PathFatture.Length > 0 Then Me.txtFatture_Path.Text = .PathFatture

            'Riga 2
            Me.chkIntestazioneFattura.Checked = .StampaIntestazioneInFattura
            Me.txtCopieFattura.Text = .CopieFattura.ToString
            Me.chkStampaPagamenti.Checked = .StampaPagamenti

            ' The sign is split off: the box gets the absolute value and the combo gets the
            ' direction. A stored -2.5 shows 2.5 with index 0, and 2.5 shows 2.5 with index 1. A
            ' zero margin always comes back with index 1, since even a stored -0 is not below 0.
            Me.txtStampaMargineSX.Text = Math.Abs(.StampaMargineSX).ToString
            Me.txtStampaMargineTop.Text = Math.Abs(.StampaMargineTop).ToString
            If .StampaMargineSX < 0 Then
                '0-Invertito - 1-Normale
                Me.cmbStampaMargineSX.SelectedIndex = 0
            Else
                '0-Invertito - 1-Normale
                Me.cmbStampaMargineSX.SelectedIndex = 1
            End If
            If .StampaMargineTop < 0 Then
                '0-Invertito - 1-Normale
                Me.cmbStampaMargineTop.SelectedIndex = 0
            Else
                '0-Invertito - 1-Normale
                Me.cmbStampaMargineTop.SelectedIndex = 1
            End If


            Me.chkStampaSituazionePagamenti.Checked = .Fattura_Pagamenti_StampaSituazione
            Me.txtPagamenti_DicituraSituazioneOK.Text = .Fattura_Pagamenti_DicituraSituazioneOK
            Me.txtPagamenti_GiorniSituazioneInsoluti.Text = .Fattura_Pagamenti_GiorniInsoluti.ToString
            Me.txtPagamenti_DicituraSituazioneInsoluti.Text = .Fattura_Pagamenti_DicituraSituazioneInsoluti

            'Riga 3
            Me.txtAliquotaIVA.Text = .AliquotaIVA.ToString
            Me.chkImportiConIVA.Checked = .ImportiConIVA

            ' 'K' plus the stored decimal count forms the key, so 2 gives 'K2' and the text
            ' '0.01'. A count outside 0 to 3 has no key, and Item throws KeyNotFoundException,
            ' which stops the load.
            Me.cmbDecimaliArrotondamentoIVA.Text = collDecimaliArrotondamento(1).Item("K" & .DecimaliArrotondamentoIVA.ToString)
            ' TipoArrotondamentoIVA must be one of the three codes added above; any other string
            ' throws KeyNotFoundException here. The same holds for IvaApplicazione and
            ' RitenutaApplicazione with ANAGRAFICHE and SEMPRE.
            Me.cmbTipoArrotondamentoIVA.Text = collTipiArrotondamento(1).Item(.TipoArrotondamentoIVA)
            Me.cmbAliquotaIVA_Applicazione.Text = collApplicazioneIvaRitenuta(1).Item(.IvaApplicazione)


            'Riga 4
            Me.txtRitenuta.Text = .Ritenuta.ToString
            ' RitenutaFunzione holds '+' or '-'; putting 'K' in front finds the shown text.
            Me.cmbRitenuta.Text = collRitenutaFunzioni(1).Item("K" & .RitenutaFunzione)
            Me.cmbAliquotaRitenuta_Applicazione.Text = collApplicazioneIvaRitenuta(1).Item(.RitenutaApplicazione)
            Me.txtRitenutaTesto.Text = .RitenutaTesto

            'tabDocumenti
            Me.txtPiedeFattura.Text = .PiedeFattura
            Me.txtPiedeProforma.Text = .PiedeProforma
            Me.txtPiedeDdt.Text = .PiedeDdt
            Me.txtPiedeFatturaPdf.Text = .PiedeFatturaPdf

        End With

        ' ConfiguraOggetti needs every control added and filled, because it measures their final
        ' sizes to place the tabs, the footer panels and the buttons.
        ConfiguraOggetti()

        ' From this point on, a change of fiscal regime asks the user and may rewrite the rates.
        _HasLoad = True

        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Chr(Keys.Return) is the carriage return character, 13. SendKeys.Send(vbTab) injects a Tab
    ''' keystroke, so focus moves to the next control in tab order.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(Keys.Return) Then
            ' Enter moves focus the way Tab does, except in the multiline footer boxes, where it
            ' is left to the box.
            If Me.ActiveControl IsNot Me.txtPiedeFattura AndAlso Me.ActiveControl IsNot Me.txtPiedeProforma AndAlso Me.ActiveControl IsNot Me.txtPiedeDdt AndAlso Me.ActiveControl IsNot Me.txtPiedeFatturaPdf Then System.Windows.Forms.SendKeys.Send(vbTab)
        End If
    End Sub

    ''' <summary>
    ''' The help key comes from Constants.Key.Help. A user language of 'ITALIANO' opens the
    ''' 'Opzioni' topic and any other language opens 'Software Configurations', exactly as the
    ''' toolbar Help button does.
    ''' </summary>
    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Me.ConfigurazioniSoftware.Constants.Key.Help Then
            If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Me.ConfigurazioniSoftware.Help_Avvia("Opzioni")
            Else
                Me.ConfigurazioniSoftware.Help_Avvia("Software Configurations")
            End If
        End If
    End Sub

    ''' <summary>
    ''' OK and Cancel call Dispose directly; any other way of closing passes through here and
    ''' disposes the form as well.
    ''' </summary>
    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' First applies the standard configuration to every control. The adjustments below read Left
    ''' and Width, so they must come after that call. The method ends by sizing the form around the
    ''' Cancel button and centring it on screen.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With Me.tlbBtnHelp
            ' Appends the help key's name to the tooltip, giving for example ' (F1)' when the
            ' constant is Keys.F1.
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        Me.txtRitenutaTesto.Left = Me.txtRitenuta.Left
        ' Stretches the withholding text to the right edge of the application combo. With the box
        ' at 40 and the combo at 120 with a width of 200, the width is 120 + 200 - 40 = 280.
        Me.txtRitenutaTesto.Width = (Me.cmbAliquotaRitenuta_Applicazione.Left + Me.cmbAliquotaRitenuta_Applicazione.Width) - Me.txtRitenutaTesto.Left

        Me.lblRegimeFiscaleTesto.Left = Me.lblImpostaBolloApplica.Left
        ' Places the regime text box 10 scaled pixels past the label's right edge.
        Me.txtRegimeFiscaleTesto.Left = Me.lblRegimeFiscaleTesto.Left + Me.lblRegimeFiscaleTesto.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        Me.tabDocumenti.Left = Me.lblRegimeFiscale.Left
        ' The tab control spans from lblRegimeFiscale's left edge to 10 scaled pixels past the
        ' invoice footer panel's right edge. The other footers copy the invoice layout below, so
        ' this one width fits every tab.
        Me.tabDocumenti.Width = (Me.panelPiedeFattura.Left + Me.panelPiedeFattura.Width) + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        With Me.txtPiedeFattura
            ' Narrows the footer box so the two side panels fit in its original width. At 1920
            ' pixels the box starts at 1248; with panels of 140 and 180 and a factor of 1, it
            ' becomes 1248 - (140 + 180 + 30) = 898.
            .Width = .Width - CInt(Me.panelPiedeFatturaAllineamento.Width + Me.panelPiedeFatturaFont.Width + (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))

            Me.panelPiedeFatturaAllineamento.Left = (Me.txtPiedeFattura.Left + Me.txtPiedeFattura.Width) + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            Me.panelPiedeFatturaFont.Left = (Me.panelPiedeFatturaAllineamento.Left + Me.panelPiedeFatturaAllineamento.Width) + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            ' Centres the font label over the two font combos. With the names combo at 0, the
            ' sizes combo at 150 and 60 wide, and a 50-pixel label, Left = 0 + (150 + 60 - 50) / 2
            ' = 80.
            Me.lblPiedeFatturaFont.Left = Me.cmbPiedeFatturaFontNames.Left + CInt((Me.cmbPiedeFatturaFontSizes.Left + Me.cmbPiedeFatturaFontSizes.Width - Me.lblPiedeFatturaFont.Width) / 2)

            Me.panelPiedeFatturaImmagine.Left = Me.txtPiedeFattura.Left
        End With


        ' The proforma, PDF and DDT footers copy the invoice footer's width and positions instead
        ' of computing their own. Any change to the invoice layout above therefore carries over to
        ' the other tabs.
        With Me.txtPiedeProforma
            .Width = Me.txtPiedeFattura.Width
            Me.panelPiedeProformaAllineamento.Left = Me.panelPiedeFatturaAllineamento.Left

            Me.panelPiedeProformaFont.Left = Me.panelPiedeFatturaFont.Left
            Me.lblPiedeProformaFont.Left = Me.lblPiedeFatturaFont.Left

            Me.panelPiedeProformaImmagine.Left = Me.panelPiedeFatturaImmagine.Left
        End With


        With Me.txtPiedeFatturaPdf
            .Width = Me.txtPiedeFattura.Width
            Me.panelPiedeFatturaPdfAllineamento.Left = Me.panelPiedeFatturaAllineamento.Left

            Me.panelPiedeFatturaPdfFont.Left = Me.panelPiedeFatturaFont.Left
            Me.lblPiedeFatturaPdfFont.Left = Me.lblPiedeFatturaFont.Left

            Me.panelPiedeFatturaPdfImmagine.Left = Me.panelPiedeFatturaImmagine.Left
        End With


        With Me.txtPiedeDdt
            .Width = Me.txtPiedeFattura.Width
            Me.panelPiedeDdtAllineamento.Left = Me.panelPiedeFatturaAllineamento.Left

            Me.panelPiedeDdtFont.Left = Me.panelPiedeFatturaFont.Left
            Me.lblPiedeDdtFont.Left = Me.lblPiedeFatturaFont.Left

            Me.panelPiedeDdtImmagine.Left = Me.panelPiedeFatturaImmagine.Left
        End With


        Dim intAltezzaParziale As Integer
        ' Despite its name, this holds the largest right edge among the row panels and the tab
        ' control. The payment panels are included even when they were never added to the form.
        intAltezzaParziale = (Me.panelRow1.Left + Me.panelRow1.Width)
        intAltezzaParziale = Math.Max(intAltezzaParziale, Me.panelRow2.Left + Me.panelRow2.Width)
        intAltezzaParziale = Math.Max(intAltezzaParziale, Me.panelRow3.Left + Me.panelRow3.Width)
        intAltezzaParziale = Math.Max(intAltezzaParziale, Me.panelPagamenti_Row1.Left + Me.panelPagamenti_Row1.Width)
        intAltezzaParziale = Math.Max(intAltezzaParziale, Me.panelPagamenti_Row2.Left + Me.panelPagamenti_Row2.Width)
        intAltezzaParziale = Math.Max(intAltezzaParziale, Me.tabDocumenti.Left + Me.tabDocumenti.Width)


        ' Cancel's right edge lines up with the widest row; OK sits 20 scaled pixels to its left.
        Me.btnAnnulla.Left = intAltezzaParziale - Me.btnAnnulla.Width
        Me.btnOK.Left = (Me.btnAnnulla.Left - Me.btnOK.Width) - (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)


        ' The form is sized around the Cancel button: 20 scaled pixels past its right edge and 45
        ' scaled pixels below its bottom edge.
        Me.Width = (Me.btnAnnulla.Left + Me.btnAnnulla.Width) + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = (Me.btnAnnulla.Top + Me.btnAnnulla.Height) + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' Aligns the toolbar's ToolTip element to the right edge of the new form width and gives
        ' it the toolbar's height.
        Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height


        Me.CenterToScreen()
    End Sub

    ''' <summary>
    ''' Disposes the form and leaves CurrentOptions as it was, so edits in the controls are dropped.
    ''' btnOK_Click is the only place that writes them back. Images already copied into the logo
    ''' folder stay there.
    ''' </summary>
    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Dispose()
    End Sub

#End Region

#Region "HELP"
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' The only button added to the toolbar is tlbBtnHelp, whose Tag is 'HELP'.
        Select Case e.Button.Tag.ToString
            Case "HELP"

                If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Me.ConfigurazioniSoftware.Help_Avvia("Opzioni")
                Else
                    Me.ConfigurazioniSoftware.Help_Avvia("Software Configurations")
                End If
        End Select
    End Sub
#End Region

#Region "BOTTONI"

#Region "FUNZIONI PERCORSI"

    ''' <summary>
    ''' Opens the dialog at the current path. On OK it stores the chosen folder with a trailing
    ''' backslash, so a folder X becomes X\. Cancelling keeps the previous text.
    ''' </summary>
    Private Sub btnFatture_Path_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim DialogFiles As New System.Windows.Forms.FolderBrowserDialog
        With DialogFiles
            .SelectedPath = Me.txtFatture_Path.Text
            .ShowNewFolderButton = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.txtFatture_Path.Text = .SelectedPath & "\"
            End If
        End With
        DialogFiles.Dispose()
    End Sub

    ''' <summary>
    ''' Checks the picked file by loading it as an image, then copies it into PercorsoFilesLoghi
    ''' unless a file of that name is already there. Finally it adds the bare name to the combo that
    ''' belongs to sender and selects it. If the folder already holds that name, the existing file
    ''' is kept and the picked one is not copied.
    ''' </summary>
    Private Sub btnLogoFattura_Click(sender As Object, e As EventArgs)
        Dim DialogFiles As New System.Windows.Forms.OpenFileDialog
        With DialogFiles
            .Title = Me.ConfigurazioniSoftware.DescrizioniInLingua(923)
            .InitialDirectory = Me.ConfigurazioniSoftware.PercorsoFilesLoghi

            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                If .FileName <> String.Empty Then
                    Try
                        ' Image.FromFile throws for files it cannot read as an image, and the
                        ' Catch below turns that into the 'invalid image' warning. Disposing at
                        ' once releases the lock that FromFile keeps on the file.
                        Dim img As System.Drawing.Image = Drawing.Image.FromFile(.FileName)
                        img.Dispose()
                        Dim sLogo As String
                        sLogo = IO.Path.GetFileName(.FileName)
                        ' Any failure in this Try, including the copy, ends in the same warning
                        ' and leaves the combo unchanged.
                        If Not Me.FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo) Then System.IO.File.Copy(.FileName, Me.ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo)
                        If sender Is Me.btnLogoFattura Then
                            Me.cmbLogoFattura.Items.Add(sLogo)
                            Me.cmbLogoFattura.Text = sLogo
                        ElseIf sender Is Me.btnLogoFatturaPdf Then
                            Me.cmbLogoFatturaPdf.Items.Add(sLogo)
                            Me.cmbLogoFatturaPdf.Text = sLogo
                        Else
                            ' Any sender other than the two logo buttons is treated as
                            ' btnSfondoFattura, the only other button wired to this handler.
                            Me.cmbSfondoFattura.Items.Add(sLogo)
                            Me.cmbSfondoFattura.Text = sLogo
                        End If

                    Catch ex As Exception
                        MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(232), Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)  'Immagine NON valida
                    End Try
                End If
            End If
        End With
        DialogFiles.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Shows or hides the amount, threshold and wording together. Hiding the amount also changes
    ''' what OK saves, because btnOK_Click takes ImpostaBollo from the box only while it is visible
    ''' and stores 0 otherwise.
    ''' </summary>
    Private Sub chkImpostaBolloApplica_CheckedChanged(sender As Object, e As EventArgs)
        With Me.chkImpostaBolloApplica
            Me.lblImpostaBolloImporto.Visible = .Checked
            Me.txtImpostaBolloImporto.Visible = .Checked

            Me.lblImpostaBolloOltre.Visible = .Checked
            Me.txtImpostaBolloOltre.Visible = .Checked

            Me.lblImpostaBolloDicitura.Visible = .Checked
            Me.txtImpostaBolloDicitura.Visible = .Checked
        End With
    End Sub

    ''' <summary>
    ''' The OK wording and the whole second payment row are visible only while the situation
    ''' printout is checked.
    ''' </summary>
    Private Sub chkStampaSituazionePagamenti_CheckedChanged(sender As Object, e As EventArgs)
        With Me.chkStampaSituazionePagamenti
            Me.lblPagamenti_DicituraSituazioneOK.Visible = .Checked
            Me.txtPagamenti_DicituraSituazioneOK.Visible = .Checked
            Me.panelPagamenti_Row2.Visible = .Checked
        End With
    End Sub

#Region "Regime fiscale"

    ''' <summary>
    ''' Offers to apply preset rates for the newly chosen regime. Every case asks the same yes/no
    ''' question, and answering No leaves all fields untouched. Nothing happens before _HasLoad is
    ''' set, so the values loaded from the options are never replaced by a preset.
    ''' </summary>
    Private Sub cmbRegimeFiscale_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Not _HasLoad Then Exit Sub

        Dim scelta As RegimeFiscaleEnum
        ' SelectedValue is the Chiave of the bound RegimeFiscaleClass entry.
        scelta = CType(Me.cmbRegimeFiscale.SelectedValue, RegimeFiscaleEnum)

        Select Case scelta
            Case RegimeFiscaleEnum.MINIMI
                If MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(266) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(267),
                                   Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione),
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

                    Me.txtAliquotaIVA.Text = "0"
                    Me.txtRitenuta.Text = "0"

                    ' Index 1 of both application combos is the second item taken from the
                    ' lookup's values, the 1296 entry; FORFETTARIO below selects index 0, the 1295
                    ' entry.
                    Me.cmbAliquotaIVA_Applicazione.SelectedIndex = 1
                    Me.cmbAliquotaRitenuta_Applicazione.SelectedIndex = 1
                End If
            Case RegimeFiscaleEnum.OCCASIONALI
                If MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(266) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(267),
                                   Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione),
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

                    Me.txtAliquotaIVA.Text = "0"
                    Me.txtRitenuta.Text = "0"

                    Me.cmbAliquotaIVA_Applicazione.SelectedIndex = 1
                    Me.cmbAliquotaRitenuta_Applicazione.SelectedIndex = 1

                    ' Shows the stamp duty amount and sets it to 2 without checking
                    ' chkImpostaBolloApplica. If the box stays unchecked, btnOK_Click saves
                    ' ImpostaBollo as 2 from the visible box and ImpostaBolloOltre as -1.
                    Me.lblImpostaBolloImporto.Visible = True
                    Me.txtImpostaBolloImporto.Text = "2"
                    Me.txtImpostaBolloImporto.Visible = True
                End If


            Case RegimeFiscaleEnum.FORFETTARIO
                If MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(266) & Environment.NewLine & Me.ConfigurazioniSoftware.DescrizioniInLingua(267),
                                   Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione),
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

                    ' Unlike the other two regimes, this one sets non-zero rates, 22 for VAT and 4
                    ' for withholding, and picks index 0 on both application combos.
                    Me.txtAliquotaIVA.Text = "22"
                    Me.txtRitenuta.Text = "4"

                    Me.cmbAliquotaIVA_Applicazione.SelectedIndex = 0
                    Me.cmbAliquotaRitenuta_Applicazione.SelectedIndex = 0
                End If
        End Select
    End Sub

#End Region


#Region "fATTURA/PROFORMA"
#Region "FATTURA"

    ''' <summary>
    ''' Runs for either font combo and waits until both have text. It then applies the face and size
    ''' in points to the footer box as a preview. If the font cannot be built or the size does not
    ''' convert, the empty Catch swallows the error and the previous font stays.
    ''' </summary>
    Private Sub cmbPiedeFatturaFont_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.cmbPiedeFatturaFontNames.Text.Length = 0 OrElse Me.cmbPiedeFatturaFontSizes.Text.Length = 0 Then Exit Sub

        Try
            Me.txtPiedeFattura.Font = New Font(Me.cmbPiedeFatturaFontNames.Text, CSng(Me.cmbPiedeFatturaFontSizes.Text), FontStyle.Regular, GraphicsUnit.Point)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Index 1 shows only the image picker; any other index, including -1, shows the text box with
    ''' its alignment and font panels.
    ''' </summary>
    Private Sub cmbPiedeFatturaTipo_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.cmbPiedeFatturaTipo.SelectedIndex = 1 Then
            Me.txtPiedeFattura.Visible = False
            Me.panelPiedeFatturaAllineamento.Visible = False
            Me.panelPiedeFatturaFont.Visible = False
            Me.panelPiedeFatturaImmagine.Visible = True
        Else
            Me.panelPiedeFatturaImmagine.Visible = False
            Me.txtPiedeFattura.Visible = True
            Me.panelPiedeFatturaAllineamento.Visible = True
            Me.panelPiedeFatturaFont.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as btnLogoFattura_Click, but the chosen name always goes into
    ''' cmbPiedeFatturaImmagine.
    ''' </summary>
    Private Sub btnFatturaPiedeImmagine_Click(sender As Object, e As EventArgs)
        Dim DialogFiles As New System.Windows.Forms.OpenFileDialog
        With DialogFiles
            .Title = Me.ConfigurazioniSoftware.DescrizioniInLingua(923)
            .InitialDirectory = Me.ConfigurazioniSoftware.PercorsoFilesLoghi


            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                If .FileName <> String.Empty Then
                    Try
                        Dim img As System.Drawing.Image = Drawing.Image.FromFile(.FileName)
                        img.Dispose()

                        Dim sLogo As String
                        sLogo = IO.Path.GetFileName(.FileName)
                        If Not Me.FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo) Then System.IO.File.Copy(.FileName, Me.ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo)
                        Me.cmbPiedeFatturaImmagine.Items.Add(sLogo)
                        Me.cmbPiedeFatturaImmagine.Text = sLogo
                    Catch ex As Exception
                        MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(232), Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning) 'Immagine NON valida
                    End Try
                End If
            End If
        End With
        DialogFiles.Dispose()
    End Sub
#End Region

#Region "Proforma"
    ''' <summary>
    ''' Preview for the proforma footer; like the invoice handler, it waits until both font combos
    ''' have text.
    ''' </summary>
    Private Sub cmbPiedeProformaFont_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.cmbPiedeProformaFontNames.Text.Length = 0 OrElse Me.cmbPiedeProformaFontSizes.Text.Length = 0 Then Exit Sub

        Try
            Me.txtPiedeProforma.Font = New Font(Me.cmbPiedeProformaFontNames.Text, CSng(Me.cmbPiedeProformaFontSizes.Text), FontStyle.Regular, GraphicsUnit.Point)

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Index 2 hides every footer control, since the invoice footer is reused. Index 1 shows only
    ''' the image picker, and index 0 or no selection shows the text editor with its side panels.
    ''' </summary>
    Private Sub cmbPiedeProformaTipo_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.cmbPiedeProformaTipo.SelectedIndex = 2 Then  ' uguale alla fattura
            Me.txtPiedeProforma.Visible = False
            Me.panelPiedeProformaAllineamento.Visible = False
            Me.panelPiedeProformaFont.Visible = False
            Me.panelPiedeProformaImmagine.Visible = False
        ElseIf Me.cmbPiedeProformaTipo.SelectedIndex = 1 Then
            Me.txtPiedeProforma.Visible = False
            Me.panelPiedeProformaAllineamento.Visible = False
            Me.panelPiedeProformaFont.Visible = False
            Me.panelPiedeProformaImmagine.Visible = True
        Else
            Me.panelPiedeProformaImmagine.Visible = False
            Me.txtPiedeProforma.Visible = True
            Me.panelPiedeProformaAllineamento.Visible = True
            Me.panelPiedeProformaFont.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Follows the same validate, copy and select flow as the invoice footer picker, targeting
    ''' cmbPiedeProformaImmagine.
    ''' </summary>
    Private Sub btnProformaPiedeImmagine_Click(sender As Object, e As EventArgs)
        Dim DialogFiles As New System.Windows.Forms.OpenFileDialog
        With DialogFiles
            .Title = Me.ConfigurazioniSoftware.DescrizioniInLingua(923)
            .InitialDirectory = Me.ConfigurazioniSoftware.PercorsoFilesLoghi


            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                If .FileName <> String.Empty Then
                    Try
                        Dim img As System.Drawing.Image = Drawing.Image.FromFile(.FileName)
                        img.Dispose()

                        Dim sLogo As String
                        sLogo = IO.Path.GetFileName(.FileName)
                        If Not Me.FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo) Then System.IO.File.Copy(.FileName, Me.ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo)
                        Me.cmbPiedeProformaImmagine.Items.Add(sLogo)
                        Me.cmbPiedeProformaImmagine.Text = sLogo
                    Catch ex As Exception
                        MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(232), Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning) 'Immagine NON valida
                    End Try
                End If
            End If
        End With
        DialogFiles.Dispose()
    End Sub
#End Region


#Region "Ddt"
    ''' <summary>
    ''' Preview for the DDT footer, with the same rule of waiting until both font combos have text.
    ''' </summary>
    Private Sub cmbPiedeDdtFont_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.cmbPiedeDdtFontNames.Text.Length = 0 OrElse Me.cmbPiedeDdtFontSizes.Text.Length = 0 Then Exit Sub

        Try
            Me.txtPiedeDdt.Font = New Font(Me.cmbPiedeDdtFontNames.Text, CSng(Me.cmbPiedeDdtFontSizes.Text), FontStyle.Regular, GraphicsUnit.Point)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same three-way visibility as the proforma: index 2 reuses the invoice footer and hides
    ''' everything, index 1 shows the image picker, and anything else shows the text editor.
    ''' </summary>
    Private Sub cmbPiedeDdtTipo_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.cmbPiedeDdtTipo.SelectedIndex = 2 Then  ' uguale alla fattura
            Me.txtPiedeDdt.Visible = False
            Me.panelPiedeDdtAllineamento.Visible = False
            Me.panelPiedeDdtFont.Visible = False
            Me.panelPiedeDdtImmagine.Visible = False
        ElseIf Me.cmbPiedeDdtTipo.SelectedIndex = 1 Then
            Me.txtPiedeDdt.Visible = False
            Me.panelPiedeDdtAllineamento.Visible = False
            Me.panelPiedeDdtFont.Visible = False
            Me.panelPiedeDdtImmagine.Visible = True
        Else
            Me.panelPiedeDdtImmagine.Visible = False
            Me.txtPiedeDdt.Visible = True
            Me.panelPiedeDdtAllineamento.Visible = True
            Me.panelPiedeDdtFont.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Same validate, copy and select flow, targeting cmbPiedeDdtImmagine.
    ''' </summary>
    Private Sub btnDdtPiedeImmagine_Click(sender As Object, e As EventArgs)
        Dim DialogFiles As New System.Windows.Forms.OpenFileDialog
        With DialogFiles
            .Title = Me.ConfigurazioniSoftware.DescrizioniInLingua(923)
            .InitialDirectory = Me.ConfigurazioniSoftware.PercorsoFilesLoghi


            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                If .FileName <> String.Empty Then
                    Try
                        Dim img As System.Drawing.Image = Drawing.Image.FromFile(.FileName)
                        img.Dispose()

                        Dim sLogo As String
                        sLogo = IO.Path.GetFileName(.FileName)
                        If Not Me.FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo) Then System.IO.File.Copy(.FileName, Me.ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo)
                        Me.cmbPiedeDdtImmagine.Items.Add(sLogo)
                        Me.cmbPiedeDdtImmagine.Text = sLogo
                    Catch ex As Exception
                        MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(232), Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning) 'Immagine NON valida
                    End Try
                End If
            End If
        End With
        DialogFiles.Dispose()
    End Sub
#End Region

#Region "Fattura Pdf"
    ''' <summary>
    ''' Preview for the invoice PDF footer, with the same rule of waiting until both font combos
    ''' have text.
    ''' </summary>
    Private Sub cmbPiedeFatturaPdfFont_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.cmbPiedeFatturaPdfFontNames.Text.Length = 0 OrElse Me.cmbPiedeFatturaPdfFontSizes.Text.Length = 0 Then Exit Sub

        Try
            Me.txtPiedeFatturaPdf.Font = New Font(Me.cmbPiedeFatturaPdfFontNames.Text, CSng(Me.cmbPiedeFatturaPdfFontSizes.Text), FontStyle.Regular, GraphicsUnit.Point)

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Same three-way visibility as the proforma and DDT footers, applied to the invoice PDF
    ''' controls.
    ''' </summary>
    Private Sub cmbPiedeFatturaPdfTipo_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Me.cmbPiedeFatturaPdfTipo.SelectedIndex = 2 Then  ' uguale alla fattura
            Me.txtPiedeFatturaPdf.Visible = False
            Me.panelPiedeFatturaPdfAllineamento.Visible = False
            Me.panelPiedeFatturaPdfFont.Visible = False
            Me.panelPiedeFatturaPdfImmagine.Visible = False
        ElseIf Me.cmbPiedeFatturaPdfTipo.SelectedIndex = 1 Then
            Me.txtPiedeFatturaPdf.Visible = False
            Me.panelPiedeFatturaPdfAllineamento.Visible = False
            Me.panelPiedeFatturaPdfFont.Visible = False
            Me.panelPiedeFatturaPdfImmagine.Visible = True
        Else
            Me.panelPiedeFatturaPdfImmagine.Visible = False
            Me.txtPiedeFatturaPdf.Visible = True
            Me.panelPiedeFatturaPdfAllineamento.Visible = True
            Me.panelPiedeFatturaPdfFont.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Same validate, copy and select flow, targeting cmbPiedeFatturaPdfImmagine.
    ''' </summary>
    Private Sub btnFatturaPdfPiedeImmagine_Click(sender As Object, e As EventArgs)
        Dim DialogFiles As New System.Windows.Forms.OpenFileDialog
        With DialogFiles
            .Title = Me.ConfigurazioniSoftware.DescrizioniInLingua(923)
            .InitialDirectory = Me.ConfigurazioniSoftware.PercorsoFilesLoghi


            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                If .FileName <> String.Empty Then
                    Try
                        Dim img As System.Drawing.Image = Drawing.Image.FromFile(.FileName)
                        img.Dispose()

                        Dim sLogo As String
                        sLogo = IO.Path.GetFileName(.FileName)
                        If Not Me.FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo) Then System.IO.File.Copy(.FileName, Me.ConfigurazioniSoftware.PercorsoFilesLoghi & sLogo)
                        Me.cmbPiedeFatturaPdfImmagine.Items.Add(sLogo)
                        Me.cmbPiedeFatturaPdfImmagine.Text = sLogo
                    Catch ex As Exception
                        MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(232), Me.ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning) 'Immagine NON valida
                    End Try
                End If
            End If
        End With
        DialogFiles.Dispose()
    End Sub
#End Region

#End Region

#End Region

    ''' <summary>
    ''' Writes every control back into CurrentOptions, then calls Save and disposes the form. An
    ''' empty or non-numeric box, or a combo text that is not a key in its lookup, throws before
    ''' Save. Options assigned before that point are then already changed in memory, but Save is not
    ''' reached.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        With Me.ConfigurazioniSoftware.CurrentOptions
            .RegimeFiscale = CType(Me.cmbRegimeFiscale.SelectedValue, RegimeFiscaleEnum)
            .RegimeFiscaleTesto = Me.txtRegimeFiscaleTesto.Text

            ' When unchecked, the duty is stored as not applied with -1, which clears the box on
            ' the next load. The amount is then decided by the visibility check further down.
            If Me.chkImpostaBolloApplica.Checked Then
                .ImpostaBollo = Double.Parse(Me.txtImpostaBolloImporto.Text)
                .ImpostaBolloOltre = Double.Parse(Me.txtImpostaBolloOltre.Text)

                .ImpostaBolloDicitura = Me.txtImpostaBolloDicitura.Text.Trim
            Else
                .ImpostaBolloOltre = -1
            End If

            .PathFatture = Me.txtFatture_Path.Text

            ' An empty combo text clears the option. Otherwise the folder is joined to the file
            ' name, the same form that Form_Load matches against.
            If Me.cmbLogoFattura.Text.Trim = String.Empty Then
                .LogoFattura = String.Empty
            Else
                .LogoFattura = ConfigurazioniSoftware.PercorsoFilesLoghi & Me.cmbLogoFattura.Text
            End If

            If Me.cmbLogoFatturaPdf.Text.Trim = String.Empty Then
                .LogoFatturaPdf = String.Empty
            Else
                .LogoFatturaPdf = ConfigurazioniSoftware.PercorsoFilesLoghi & Me.cmbLogoFatturaPdf.Text
            End If


            If Me.cmbSfondoFattura.Text.Trim = String.Empty Then
                .SfondoFattura = String.Empty
            Else
                .SfondoFattura = ConfigurazioniSoftware.PercorsoFilesLoghi & Me.cmbSfondoFattura.Text
            End If

            ' Index 0 stores the margin negated, so 2.5 with index 0 becomes -2.5, which Form_Load
            ' turns back into 2.5 with index 0. CDbl throws on an empty box.
            If Me.cmbStampaMargineSX.SelectedIndex = 0 Then
                .StampaMargineSX = -CDbl(Me.txtStampaMargineSX.Text)
            Else
                .StampaMargineSX = CDbl(Me.txtStampaMargineSX.Text)
            End If

            If Me.cmbStampaMargineTop.SelectedIndex = 0 Then
                .StampaMargineTop = -CDbl(Me.txtStampaMargineTop.Text)
            Else
                .StampaMargineTop = CDbl(Me.txtStampaMargineTop.Text)
            End If
            .StampaIntestazioneInFattura = Me.chkIntestazioneFattura.Checked
            ' Integer.Parse throws on an empty or decimal text, and nothing here handles it.
            .CopieFattura = Integer.Parse(Me.txtCopieFattura.Text)
            .StampaPagamenti = Me.chkStampaPagamenti.Checked


            .Fattura_Pagamenti_StampaSituazione = Me.chkStampaSituazionePagamenti.Checked
            .Fattura_Pagamenti_DicituraSituazioneOK = Me.txtPagamenti_DicituraSituazioneOK.Text.Trim
            .Fattura_Pagamenti_GiorniInsoluti = Integer.Parse(Me.txtPagamenti_GiorniSituazioneInsoluti.Text)
            .Fattura_Pagamenti_DicituraSituazioneInsoluti = Me.txtPagamenti_DicituraSituazioneInsoluti.Text.Trim


            .AliquotaIVA = Double.Parse(Me.txtAliquotaIVA.Text)
            .ImportiConIVA = Me.chkImportiConIVA.Checked

            ' Traces back through the lookups: '0.01' gives 'K2' in element 0, Stringa_Destra
            ' keeps '2', and Convert.ToInt16 gives 2, the count Form_Load later turns into 'K2'
            ' again.
            .DecimaliArrotondamentoIVA = Convert.ToInt16(Me.FunzioniStringhe.Stringa_Destra(Me.collDecimaliArrotondamento(0).Item(Me.cmbDecimaliArrotondamentoIVA.Text), 1))
            .TipoArrotondamentoIVA = Me.collTipiArrotondamento(0).Item(Me.cmbTipoArrotondamentoIVA.Text)
            .IvaApplicazione = Me.collApplicazioneIvaRitenuta(0).Item(Me.cmbAliquotaIVA_Applicazione.Text)

            .Ritenuta = Double.Parse(Me.txtRitenuta.Text)


            ' The 750 text gives 'K+', stored as '+'; the 751 text gives 'K-', stored as '-'.
            .RitenutaFunzione = Me.FunzioniStringhe.Stringa_Destra(Me.collRitenutaFunzioni(0).Item(Me.cmbRitenuta.Text), 1)
            .RitenutaApplicazione = Me.collApplicazioneIvaRitenuta(0).Item(Me.cmbAliquotaRitenuta_Applicazione.Text)

            .RitenutaTesto = Me.txtRitenutaTesto.Text

            ' ImpostaBollo is decided again here from the amount box's visibility, after the
            ' check-box branch above, and this value is the one kept.
            If Me.txtImpostaBolloImporto.Visible Then
                .ImpostaBollo = Double.Parse(Me.txtImpostaBolloImporto.Text)
            Else
                .ImpostaBollo = 0
            End If


            ' Text mode is stored when the text entry is chosen, or when the image entry is chosen
            ' but no image is picked; only then are the text, font and alignment saved. Image mode
            ' changes only the path and keeps the stored text settings. Choosing the image entry
            ' with an empty picker therefore saves a text footer, and the form reopens in text
            ' mode.
            If Me.cmbPiedeFatturaTipo.SelectedIndex = 0 OrElse Me.cmbPiedeFatturaImmagine.Text.Trim = String.Empty Then
                .FatturaPiedeImmagine = String.Empty
                .PiedeFattura = Me.txtPiedeFattura.Text
                .PiedeFatturaFontName = Me.cmbPiedeFatturaFontNames.Text
                .PiedeFatturaFontSize = Me.cmbPiedeFatturaFontSizes.Text
                .PiedeFatturaAllineamento = Me.cmbPiedeFatturaAllineamento.SelectedIndex
            Else
                .FatturaPiedeImmagine = ConfigurazioniSoftware.PercorsoFilesLoghi & Me.cmbPiedeFatturaImmagine.Text
            End If

            ' 'Same as invoice' is stored as the '<<FATTURA>>' marker in PiedeProforma, with the
            ' image path cleared so Form_Load finds the marker first. Font and alignment keep
            ' their previous values.
            If Me.cmbPiedeProformaTipo.SelectedIndex = 2 Then  ' uguale alla fattura
                .PiedeProforma = "<<FATTURA>>"
                .ProformaPiedeImmagine = String.Empty
            ElseIf Me.cmbPiedeProformaTipo.SelectedIndex = 0 OrElse Me.cmbPiedeProformaImmagine.Text.Trim = String.Empty Then
                .ProformaPiedeImmagine = String.Empty
                .PiedeProforma = Me.txtPiedeProforma.Text
                .PiedeProformaFontName = Me.cmbPiedeProformaFontNames.Text
                .PiedeProformaFontSize = Me.cmbPiedeProformaFontSizes.Text
                .PiedeProformaAllineamento = Me.cmbPiedeProformaAllineamento.SelectedIndex
            Else
                .ProformaPiedeImmagine = ConfigurazioniSoftware.PercorsoFilesLoghi & Me.cmbPiedeProformaImmagine.Text
            End If

            ' Same rule as the proforma: the marker goes into PiedeDdt and the DDT image path is
            ' cleared.
            If Me.cmbPiedeDdtTipo.SelectedIndex = 2 Then  ' uguale alla fattura
                .PiedeDdt = "<<FATTURA>>"
                .DdtPiedeImmagine = String.Empty
            ElseIf Me.cmbPiedeDdtTipo.SelectedIndex = 0 OrElse Me.cmbPiedeDdtImmagine.Text.Trim = String.Empty Then
                .DdtPiedeImmagine = String.Empty
                .PiedeDdt = Me.txtPiedeDdt.Text
                .PiedeDdtFontName = Me.cmbPiedeDdtFontNames.Text
                .PiedeDdtFontSize = Me.cmbPiedeDdtFontSizes.Text
                .PiedeDdtAllineamento = Me.cmbPiedeDdtAllineamento.SelectedIndex
            Else
                .DdtPiedeImmagine = ConfigurazioniSoftware.PercorsoFilesLoghi & Me.cmbPiedeDdtImmagine.Text
            End If

            ' For the PDF footer the marker goes into the image path, where Form_Load reads it.
            ' An empty text with no image also leaves the invoice footer in the PDF.
            If Me.cmbPiedeFatturaPdfTipo.SelectedIndex = 2 Then  ' uguale alla fattura
                .FatturaPiedeImmaginePdf = "<<FATTURA>>"
            ElseIf Me.cmbPiedeFatturaPdfTipo.SelectedIndex = 0 OrElse Me.cmbPiedeFatturaPdfImmagine.Text.Trim = String.Empty Then
                .FatturaPiedeImmaginePdf = String.Empty
                .PiedeFatturaPdf = Me.txtPiedeFatturaPdf.Text
                .PiedeFatturaPdfFontName = Me.cmbPiedeFatturaPdfFontNames.Text
                .PiedeFatturaPdfFontSize = Me.cmbPiedeFatturaPdfFontSizes.Text
                .PiedeFatturaPdfAllineamento = Me.cmbPiedeFatturaPdfAllineamento.SelectedIndex
            Else
                .FatturaPiedeImmaginePdf = ConfigurazioniSoftware.PercorsoFilesLoghi & Me.cmbPiedeFatturaPdfImmagine.Text
            End If

            ' Save is called on CurrentOptions only after every conversion above has succeeded.
            .Save()
        End With
        Me.Dispose()
    End Sub


    ''' <summary>
    ''' One entry of cmbRegimeFiscale. Chiave is the value read back into
    ''' CurrentOptions.RegimeFiscale, and Descrizione is the translated text shown.
    ''' </summary>
    'Private Class RegimeFiscaleClass
    '    Public Property Chiave As RegimeFiscaleEnum
    '    Public Property Descrizione As String
    'End Class
End Class
