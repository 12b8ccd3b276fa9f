' Edits one supplier invoice and its payment instalments, then writes the edited values back into
' the objects the caller passed in. The caller assigns ConfigurazioniSoftware, Fattura,
' PagamentiFattura and optionally PagamentoConfiguraFornitore before the form loads, because
' Form_Load reads them directly to build and fill every control. The taxable amount is the typed
' invoice amount plus the discounted net of each material row. txtImponibile_LostFocus derives
' VAT, withholding and total from it, and every edit path funnels into that method. Payment rows
' live in a table shown through a view that hides rows flagged Elimina, always ending with one
' blank placeholder row. OK copies everything back and sets bSeleziona, while Annulla only closes.
Imports System.Collections.Generic
'Imports Excel = Microsoft.Office.Interop.Excel
Imports c1.win.c1truedbgrid
Imports Configurazioni
Imports Materiali
Imports Pagamenti

''' <summary>
''' A modal editor built on MyForm. Fattura and PagamentiFattura must be set before Load, since
''' Form_Load and AggiornaGrid_Pagamenti read their members without checking for Nothing.
''' </summary>
Public Class Fatture
    Inherits Configurazioni.MyForm

#Region "Dichiarazione Oggetti"

    ''' <summary>
    ''' Shared configuration object. Form_Load hands it to the three helper objects, and it supplies
    ''' localized texts, images, screen scaling factors, rounding options and the withholding
    ''' percentage.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Must be assigned before the form loads, since the first lines of Form_Load already call
    ''' methods on it.
    ''' </summary>
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ' Dichiarazione oggetti per i Dati della Fattura
    Private ReadOnly lblFornitore As New MyLabel
    ''' <summary>
    ''' Public, unlike the other header controls, so its caption can be set from outside the form.
    ''' </summary>
    Public ReadOnly txtFornitore As New MyLabel
    Private ReadOnly lblData As New MyLabel
    Private ReadOnly lblNumero As New MyLabel
    ''' <summary>
    ''' Its date becomes Fattura.DataFattura on OK and is also the start date passed to
    ''' GetScadenzeConfigura when instalments are generated.
    ''' </summary>
    Private ReadOnly txtData As New MyDateBox
    Private ReadOnly txtNumero As New MyTextBox
    Private ReadOnly lblCorpo As New MyLabel
    Private ReadOnly txtCorpo As New MyTextBox

    ' Dichiarazione oggetti per Totali Fattura
    Private ReadOnly lblImportoFattura As New MyLabel
    ''' <summary>
    ''' The lump invoice amount, added to the net of the material rows to form the taxable amount.
    ''' It is WithEvents so its GotFocus and LostFocus handlers can adjust the running total.
    ''' </summary>
    WithEvents txtImportoFattura As New MyNumericBox
    Private ReadOnly lblIsNotaCredito As New MyLabel
    ''' <summary>
    ''' When checked, btnPagamentiGenera_Click stores each generated instalment amount negated, and
    ''' OK saves the state as IsNotaCredito.
    ''' </summary>
    Private ReadOnly chkIsNotaCredito As New MyCheckBox

    ' Dichiarazione oggetti per GridMateriali
    Private ReadOnly lblMateriali As New MyLabel
    ''' <summary>
    ''' Backing table of the materials grid. Its columns are created once in
    ''' DefinizioneGrid_Materiali, and btnOK_Click reads its rows back into FatturaMaterialeClass
    ''' objects.
    ''' </summary>
    Private ReadOnly dtMaterialiGrid As New DataTable
    WithEvents gridMateriali As New MyDatagrid
    ''' <summary>
    ''' Hidden and locked, so the user never types a code. It is filled only when a typed
    ''' description matches an archive material, and cleared to DBNull otherwise.
    ''' </summary>
    Private ReadOnly gridMateriali_colCodice As New MyDataGridTextColumn
    Private ReadOnly gridMateriali_colDescrizione As New MyDataGridTextColumn
    ''' <summary>
    ''' Button column with no data field. A click on it reaches gridMateriali_ButtonClick, which
    ''' deletes the current row.
    ''' </summary>
    Private ReadOnly gridMateriali_colDeleteRow As New MyDataGridDeleteRowColumn

    Private ReadOnly gridMateriali_colImportoUnitario As New MyDataGridNumericColumn
    Private ReadOnly gridMateriali_colQuantita As New MyDataGridNumericColumn
    Private ReadOnly gridMateriali_colImportoTotale As New MyDataGridNumericColumn
    Private ReadOnly gridMateriali_colSconto As New MyDataGridNumericColumn
    Private ReadOnly gridMateriali_colImportoNetto As New MyDataGridNumericColumn

    ' Dichiarazione oggetti per ArchivioMateriali
    WithEvents btnMateriali As New MyButton
    ''' <summary>
    ''' Material archive. It supplies the description list for the combo, looks up a material by
    ''' description, and is shared with the Archivio dialog so changes made there are visible here.
    ''' </summary>
    Private ReadOnly GestioneMateriali As New Configurazioni.Materiali

    ' Dichiarazione oggetti per Costi, Spese, Altro
    Private ReadOnly lblRitenuta As New MyLabel
    Private ReadOnly lblRitenutaApplica As New MyLabel
    WithEvents txtRitenuta As New MyNumericBox
    WithEvents chkRitenuta As New MyCheckBox

    ' Dichiarazione per IVA e Totale
    Private ReadOnly lblIvaAliquta As New MyLabel
    WithEvents txtIvaAliquta As New MyNumericBox
    Private ReadOnly lblImponibile As New MyLabel
    Private ReadOnly lblImportoIVA As New MyLabel
    WithEvents txtImponibile As New MyNumericBox
    WithEvents txtImportoIVA As New MyNumericBox
    Private ReadOnly lblTotaleFattura As New MyLabel
    Private ReadOnly txtTotaleFattura As New MyNumericBox
    ''' <summary>
    ''' Running taxable amount. CalcolaTotali rebuilds it from scratch, while the invoice-amount
    ''' focus handlers adjust it incrementally: with 150 held and 100 in the box, GotFocus leaves
    ''' 50, and typing 120 then leaving gives 170.
    ''' </summary>
    Private ImportoTotale As Double = 0

    ' Dichiarazione oggetti generali
    WithEvents btnOK As New MyButton
    WithEvents btnAnnulla As New MyButton
    ''' <summary>
    ''' Toolbar holding only the help button; its click is routed by button Tag in
    ''' tlbStandard_ButtonClick.
    ''' </summary>
    Private WithEvents tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

    Private ReadOnly GestioneFattureFornitori As New FattureFornitori

    ' Dichiarazione oggetti per Pagamento Configurazione
    Private ReadOnly GestionePagamentiConfigura As New PagamentiConfigura

    Private ReadOnly lblPagamentoConfigura As New MyLabel
    ''' <summary>
    ''' Bound to the payment templates with ID as value and Descrizione as text. Its SelectedValue
    ''' is the template id btnPagamentiGenera_Click passes to GetScadenzeConfigura.
    ''' </summary>
    Private ReadOnly cmbPagamentoConfigura As New MyComboBox
    WithEvents btnPagamentoConfigura As New MyButton
    WithEvents btnPagamentiGenera As New MyButton

    ' Dichiarazione oggetti per Rate / Pagamenti
    Private ReadOnly lblPagamenti As New MyLabel
    ''' <summary>
    ''' Not ReadOnly because AggiornaGrid_Pagamenti replaces it with a brand new DataTable each time
    ''' it runs.
    ''' </summary>
    Private dtPagamentiGrid As New DataTable
    WithEvents gridPagamenti As New MyDatagrid
    Private ReadOnly gridPagamenti_colData As New MyDataGridTextColumn
    Private ReadOnly gridPagamenti_colDataPagamento As New MyDataGridTextColumn
    ''' <summary>
    ''' Unbound button column; clicking it, or pressing Delete in the grid, goes to
    ''' DeleteRowPagamenti.
    ''' </summary>
    Private ReadOnly gridPagamenti_colDeleteRow As New MyDataGridTextColumn
    Private ReadOnly gridPagamenti_colImporto As New MyDataGridNumericColumn
    Private ReadOnly gridPagamenti_colPagato As New MyDataGridCheckBoxColumn
    ''' <summary>
    ''' Hidden soft-delete flag. Rows set to True drop out of the "NOT Elimina" view but stay in
    ''' dtPagamentiGrid, so OK still returns them with Elimina set.
    ''' </summary>
    Private ReadOnly gridPagamenti_colElimina As New MyDataGridCheckBoxColumn
    ''' <summary>
    ''' Hidden marker of the trailing blank row. Giving that row a date turns it into a normal
    ''' instalment and appends a new marker row, and a marked row cannot be deleted.
    ''' </summary>
    Private ReadOnly gridPagamenti_colLastRow As New MyDataGridCheckBoxColumn
    Private ReadOnly gridPagamenti_colNote As New MyDataGridTextColumn

#End Region

    ''' <summary>
    ''' Template id to preselect in cmbPagamentoConfigura; values of 0 or less leave the combo's own
    ''' default selection.
    ''' </summary>
    Private _PagamentoConfiguraFornitore As Integer = 0
    Public Property PagamentoConfiguraFornitore() As Integer
        Get
            Return _PagamentoConfiguraFornitore
        End Get
        Set(ByVal value As Integer)
            _PagamentoConfiguraFornitore = value
        End Set
    End Property

    ''' <summary>
    ''' Input and output of the form. Form_Load reads its fields into the controls, and btnOK_Click
    ''' overwrites them and appends to PagamentiRiferimenti. Nothing is written to it on Annulla.
    ''' </summary>
    Private _Fattura As FatturaFornitoreClass
    Public Property Fattura() As FatturaFornitoreClass
        Get
            Return _Fattura
        End Get
        Set(ByVal value As FatturaFornitoreClass)
            _Fattura = value
        End Set
    End Property

    ''' <summary>
    ''' Instalments shown in the payments grid. btnOK_Click replaces the reference with a newly
    ''' built list, so the caller must read it from this property after the dialog closes.
    ''' </summary>
    Private _PagamentiFattura As List(Of PagamentoFornitoreClass)
    Public Property PagamentiFattura() As List(Of PagamentoFornitoreClass)
        Get
            Return _PagamentiFattura
        End Get
        Set(ByVal value As List(Of PagamentoFornitoreClass))
            _PagamentiFattura = value
        End Set
    End Property

    Public bSeleziona As Boolean = False        ' E' la variabile di ritorno: Viene passata al form chiamante e se = true vuol dire che l'utente ha cliccato il tasto OK, altrimenti ha cliccato il tasto Annulla
    ''' <summary>
    ''' Set by almost every edit path. Within this form it is read only in Form_KeyPress, to skip
    ''' the text comparison once a change has already been recorded.
    ''' </summary>
    Private bModifica As Boolean

    ''' <summary>
    ''' Builds the whole form while hidden. The order matters: the materials grid must exist before
    ''' lblImponibile takes the row after it, the payment controls use lblImponibile's row,
    ''' CalcolaTotali needs both grids, and ConfiguraOggetti measures the finished controls.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Visible = False

        With ConfigurazioniSoftware

            .DefinizioneObjStd(Me, "")
            ' Window title is the localized form description followed, in parentheses, by the
            ' localized version label and the application version.
            Me.Text = .DescrizioniInLingua(96) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

        End With

        ' The helpers receive the configuration before any use: GestionePagamentiConfigura.Load
        ' and GestioneMateriali.Load are both called later in this same method.
        GestioneFattureFornitori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestionePagamentiConfigura.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneMateriali.ConfigurazioniSoftware = ConfigurazioniSoftware

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp

                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"        'Definisco un tag in quanto IndiceDescrizione_Functions può restituire stringa vuota

            End With
        End With

        Me.Controls.Add(tlbStandard)

        ' DATI FATTURA

        With lblFornitore
            .IndiceDescrizione = 1056
            ' Controls are placed by logical row and column here. ConfiguraOggetti later overrides
            ' the pixel Left or Top of many of them.
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblFornitore)

        With txtFornitore
            .PosizioneRiga = lblFornitore.PosizioneRiga
            .PosizioneColonna = lblFornitore.PosizioneColonna + 1
        End With
        Me.Controls.Add(txtFornitore)

        With lblData
            .IndiceDescrizione = 97
            .PosizioneRiga = txtFornitore.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblData)

        With txtData
            .PosizioneRiga = lblData.PosizioneRiga
            .PosizioneColonna = 2
            ' Header fields are filled straight from Fattura, so a Fattura of Nothing fails at
            ' this point.
            .Value = Fattura.DataFattura
        End With
        Me.Controls.Add(txtData)

        With lblNumero
            .IndiceDescrizione = 98
            ' No column is given to the number label and box, nor to the credit-note pair, because
            ' ConfiguraOggetti chains their Left positions after txtData.
            .PosizioneRiga = lblData.PosizioneRiga
        End With
        Me.Controls.Add(lblNumero)

        With txtNumero
            .PosizioneRiga = lblNumero.PosizioneRiga
            ' The invoice number is limited to 30 characters, and the multiline body below to
            ' 5000.
            .Definisci_MaxLenght(30)
            .Text = Fattura.NumeroFattura
        End With
        Me.Controls.Add(txtNumero)

        With lblIsNotaCredito
            .IndiceDescrizione = 779
            .PosizioneRiga = lblNumero.PosizioneRiga
            .ForeColor = Color.DarkRed
        End With
        Me.Controls.Add(lblIsNotaCredito)

        With chkIsNotaCredito
            .PosizioneRiga = lblIsNotaCredito.PosizioneRiga
            .DataField = "IsNotaCredito"
            .Checked = Fattura.IsNotaCredito
        End With
        Me.Controls.Add(chkIsNotaCredito)


        With lblCorpo
            .IndiceDescrizione = 117
            .PosizioneRiga = lblNumero.PosizioneRiga + 1
            .PosizioneColonna = lblData.PosizioneColonna
        End With
        Me.Controls.Add(lblCorpo)

        With txtCorpo
            .PosizioneRiga = lblCorpo.PosizioneRiga
            .PosizioneColonna = txtData.PosizioneColonna
            .Multiline = True
            .Definisci_MaxLenght(5000)
            .Text = Fattura.Descrizione
            ' The body box is eight standard heights tall; Form_KeyPress leaves Enter alone in it
            ' so it can take new lines.
            .Height = .Height * 8
        End With
        Me.Controls.Add(txtCorpo)

        ' DATI IMPOTANTI TOTALE FATTURA

        With lblImportoFattura
            .IndiceDescrizione = 1236
            .PosizioneRiga = lblCorpo.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblImportoFattura)

        With txtImportoFattura
            .PosizioneRiga = lblImportoFattura.PosizioneRiga
            .PosizioneColonna = lblImportoFattura.PosizioneColonna + 1
            .DataField = "ImportoFattura"
            .Definisci_Limiti(999999, 0, 3)
            .Text = Fattura.ImportoFattura.ToString
        End With
        Me.Controls.Add(txtImportoFattura)



        ' DEFINIZIONE GRIGLIA MATERIALI

        DefinizioneGrid_Materiali()

        'DATI FINALI

        With lblImponibile
            .IndiceDescrizione = 118
            ' Placed in the row after the materials grid, which is why DefinizioneGrid_Materiali
            ' runs just before this block.
            .PosizioneRiga = gridMateriali.PosizioneRiga + 1
        End With
        Me.Controls.Add(lblImponibile)

        With txtImponibile
            .PosizioneRiga = lblImponibile.PosizioneRiga
            .DataField = "Imponibile"
            .Definisci_Limiti(999999, 0, 3)
            .Text = Fattura.Imponibile.ToString
            ' Read-only for the user; it is only written by CalcolaTotali, the material handlers,
            ' the invoice-amount focus handler and OK.
            .Enabled = False
        End With
        Me.Controls.Add(txtImponibile)

        ' Seeds the running total with the stored taxable amount; CalcolaTotali at the end of
        ' Form_Load recomputes it from the current inputs anyway.
        ImportoTotale = Fattura.Imponibile


        With lblImportoIVA
            .IndiceDescrizione = 119
            .PosizioneRiga = lblImponibile.PosizioneRiga + 1
        End With
        Me.Controls.Add(lblImportoIVA)

        With txtImportoIVA
            .PosizioneRiga = lblImportoIVA.PosizioneRiga
            .DataField = "ImportoIVA"
            ' Uses the same number of decimals that txtImponibile_LostFocus passes to Math.Round
            ' for the VAT and withholding amounts.
            .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Text = Fattura.ImportoIVA.ToString
            .Enabled = False
        End With
        Me.Controls.Add(txtImportoIVA)

        With txtIvaAliquta
            .PosizioneRiga = lblImportoIVA.PosizioneRiga
            .Definisci_Limiti(99, 0, 2)
            .Text = Fattura.AliquotaIVA.ToString
        End With
        Me.Controls.Add(txtIvaAliquta)

        With lblIvaAliquta
            .PosizioneRiga = txtIvaAliquta.PosizioneRiga
            .Text = "%"
        End With
        Me.Controls.Add(lblIvaAliquta)

        With lblRitenuta
            .IndiceDescrizione = 746
            .PosizioneRiga = lblImportoIVA.PosizioneRiga + 1
        End With
        Me.Controls.Add(lblRitenuta)

        With txtRitenuta
            .PosizioneRiga = lblRitenuta.PosizioneRiga
            .DataField = "Ritenuta"
            .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Text = Fattura.Ritenuta.ToString
            ' Disabled because the withholding amount is always derived from the taxable amount
            ' and chkRitenuta, never typed.
            .Enabled = False
        End With
        Me.Controls.Add(txtRitenuta)

        With chkRitenuta
            .PosizioneRiga = lblRitenuta.PosizioneRiga
            ' chkRitenuta is WithEvents, so checking it here already runs
            ' chkRitenuta_CheckedChanged, recomputing VAT, withholding and total with the
            ' percentage from the current options.
            If Fattura.AliquotaRitenuta > 0 Then
                .Checked = True
            End If
        End With
        Me.Controls.Add(chkRitenuta)

        With lblRitenutaApplica
            .IndiceDescrizione = 935        '   Ritenuta Da Applicare
            .PosizioneRiga = chkRitenuta.PosizioneRiga
        End With
        Me.Controls.Add(lblRitenutaApplica)

        With lblTotaleFattura
            .IndiceDescrizione = 120
            .PosizioneRiga = lblRitenuta.PosizioneRiga + 1
        End With
        Me.Controls.Add(lblTotaleFattura)

        With txtTotaleFattura
            .PosizioneRiga = lblTotaleFattura.PosizioneRiga
            .Definisci_Limiti(999999, 0, 3)
            .Enabled = False
            ' This stored total is shown only briefly; CalcolaTotali a few lines below rewrites it
            ' through txtImponibile_LostFocus.
            .Text = Fattura.TotaleFattura.ToString
        End With
        Me.Controls.Add(txtTotaleFattura)

        ' Payment controls go after lblImponibile because they share its row. CalcolaTotali then
        ' rebuilds the taxable amount from the invoice amount and grid rows, so the shown totals
        ' reflect the lines rather than the stored totals.
        DefinizioneGrid_Pagamenti()
        CalcolaTotali()

        With btnOK
            .IndiceDescrizione = 47
        End With
        Me.Controls.Add(btnOK)

        With btnAnnulla
            .IndiceDescrizione = 6
        End With
        Me.Controls.Add(btnAnnulla)

        ' Runs last because it reads the Left and Width of the controls already added.
        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' F-key style help: Italian users open the named topic, everyone else gets Help_Avvia with an
    ''' empty topic. tlbStandard_ButtonClick uses the same rule.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Fatture Fornitori")
            Else
                ConfigurazioniSoftware.Help_Avvia("")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter acts as Tab to move between fields, except in the multiline body, where it must insert
    ''' a line break.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If Not Me.ActiveControl Is txtCorpo Then
            If e.KeyChar = ChrW(CInt(Keys.Enter)) Then
                SendKeys.Send(vbTab)
                Exit Sub
            End If
        End If

        ' A change is recorded when the active control's text differs from its OldValue after
        ' trimming and upper-casing, so "abc " against "ABC" does not count as a change.
        If bModifica = False AndAlso Not MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper = MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper Then bModifica = True

    End Sub

    ''' <summary>
    ''' Disposing on every close, through OK or Annulla, means the same instance cannot be shown
    ''' again.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Closes with bSeleziona still False and without touching Fattura or PagamentiFattura, since
    ''' only btnOK_Click writes them.
    ''' </summary>
    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Pixel layout pass. Every horizontal gap is multiplied by Width_FattoreMoltiplicativo and
    ''' every vertical gap by Height_FattoreMoltiplicativo so spacing follows the screen scaling.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ' Positions below are computed from the current Left and Width of other controls, so they
        ' come after this standard configuration pass.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        Dim MyWidth As Integer

        ' The help button's tooltip gets the help key's enum name appended in parentheses.
        tlbBtnHelp.ToolTipText = tlbBtnHelp.ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        ' Chains the header row left to right with 20 scaled pixels between items: with factor 1,
        ' txtData at Left 100 and Width 120 puts lblNumero at 240.
        lblNumero.Left = txtData.Left + txtData.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        txtNumero.Left = lblNumero.Left + lblNumero.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        lblIsNotaCredito.Left = txtNumero.Left + txtNumero.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        chkIsNotaCredito.Left = lblIsNotaCredito.Left + lblIsNotaCredito.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' MyWidth is the rightmost edge among the number box, the body and the materials grid; it
        ' sets the right margin for the Annulla button and so the form width.
        MyWidth = txtNumero.Left + txtNumero.Width
        If txtCorpo.Left + txtCorpo.Width > MyWidth Then MyWidth = txtCorpo.Left + txtCorpo.Width
        If gridMateriali.Left + gridMateriali.Width > MyWidth Then MyWidth = gridMateriali.Left + gridMateriali.Width

        'Definisco l'eventuale riposizionamento del bottone "Gestisci Materiali"

        btnMateriali.Top = lblMateriali.Top + lblMateriali.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        ' Centres the archive button under the materials label: a 100 wide label at Left 10 and a
        ' 30 wide button give Left 10 + 35 = 45.
        btnMateriali.Left = lblMateriali.Left + (lblMateriali.Width - btnMateriali.Width) / 2

        ' Provisional right alignment; the total box and its label are placed again further down,
        ' relative to txtImponibile.
        txtTotaleFattura.Left = MyWidth - txtTotaleFattura.Width
        lblTotaleFattura.Left = txtTotaleFattura.Left - lblTotaleFattura.Width - 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo - btnAnnulla.Width - 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' PARTE SOTTO CONFIGURAZIONE PAGAMENTO

        lblPagamenti.Left = lblData.Left
        gridPagamenti.Left = txtCorpo.Left

        lblPagamentoConfigura.Left = lblData.Left
        ' The configure button sits flush with the payments grid's right edge, and the combo fills
        ' the space from the grid's left edge to 5 scaled pixels before that button.
        btnPagamentoConfigura.Left = gridPagamenti.Left + gridPagamenti.Width - btnPagamentoConfigura.Width
        cmbPagamentoConfigura.Left = gridPagamenti.Left
        cmbPagamentoConfigura.Width = btnPagamentoConfigura.Left - cmbPagamentoConfigura.Left - 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        btnPagamentiGenera.Text = ConfigurazioniSoftware.DescrizioniInLingua(993)   '"Genera Rate/Pagamenti
        ' The generate button is three standard button widths wide and centred under the template
        ' combo.
        btnPagamentiGenera.Width = MyObjDefinition.WidthStd.Button * 3
        btnPagamentiGenera.Left = cmbPagamentoConfigura.Left + (cmbPagamentoConfigura.Width - btnPagamentiGenera.Width) / 2
        btnPagamentiGenera.Top = cmbPagamentoConfigura.Top + cmbPagamentoConfigura.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Vertical stack: combo, generate button, then payments grid, each 5 scaled pixels below
        ' the previous; the label is centred on the grid's height.
        gridPagamenti.Top = btnPagamentiGenera.Top + btnPagamentiGenera.Height + 5 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        lblPagamenti.Top = gridPagamenti.Top + (gridPagamenti.Height - lblPagamenti.Height) / 2

        ' PARTE FINALE

        With lblImponibile
            ' Currency is appended with &= rather than assigned, so this method must run only once
            ' per form, as it does from Form_Load.
            .Text &= " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            With lblImportoIVA
                .Text &= " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            End With
            With lblRitenuta
                .Text &= " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            End With
            With lblTotaleFattura
                .Text &= " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            End With

            With lblImportoFattura
                .Text &= " (" & ConfigurazioniSoftware.CurrentOptions.Valuta & ")"
            End With


            'Centro gli oggetti di importo con le corrispondenti label
            Dim MyWidth_Label As Integer = 0
            ' Widest of the four amount labels, so all amount boxes share one column;
            ' lblImportoFattura is not part of this column.
            If lblImponibile.Width > MyWidth_Label Then MyWidth_Label = lblImponibile.Width
            If lblImportoIVA.Width > MyWidth_Label Then MyWidth_Label = lblImportoIVA.Width
            If lblRitenuta.Width > MyWidth_Label Then MyWidth_Label = lblRitenuta.Width
            If lblTotaleFattura.Width > MyWidth_Label Then MyWidth_Label = lblTotaleFattura.Width

            ' With factor 1, body right edge 900, widest label 150, box 100 and Annulla 80:
            ' 900-150-100-30-80-20 = 520, so txtImponibile ends at 800, leaving Annulla's width
            ' plus 20.
            lblImponibile.Left = txtCorpo.Left + txtCorpo.Width - MyWidth_Label - txtImponibile.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo - btnAnnulla.Width - 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            lblImportoIVA.Left = lblImponibile.Left
            lblRitenuta.Left = lblImponibile.Left
            lblTotaleFattura.Left = lblImponibile.Left

            txtImponibile.Left = lblImponibile.Left + MyWidth_Label + 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            ' IVA, withholding and total boxes are right-aligned to txtImponibile's right edge.
            ' The rate box and "%" follow the IVA box, and the withholding checkbox and its label
            ' follow the withholding box.
            txtImportoIVA.Left = txtImponibile.Left + txtImponibile.Width - txtImportoIVA.Width
            txtIvaAliquta.Left = txtImportoIVA.Left + txtImportoIVA.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            lblIvaAliquta.Left = txtIvaAliquta.Left + txtIvaAliquta.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            txtRitenuta.Left = txtImponibile.Left + txtImponibile.Width - txtRitenuta.Width
            chkRitenuta.Left = txtRitenuta.Left + txtRitenuta.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            lblRitenutaApplica.Left = chkRitenuta.Left + chkRitenuta.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            txtTotaleFattura.Left = txtImponibile.Left + txtImponibile.Width - txtTotaleFattura.Width

            ' OK and Annulla sit 20 scaled pixels below the total, Annulla ending at MyWidth and
            ' OK 30 scaled pixels to its left.
            btnAnnulla.Top = txtTotaleFattura.Top + txtTotaleFattura.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            btnOK.Top = btnAnnulla.Top

            btnAnnulla.Left = MyWidth - btnAnnulla.Width
            btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            ' The form size is taken from Annulla's bottom-right corner plus margins of 20 scaled
            ' pixels across and 45 down.
            Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

            ' The toolbar's tooltip area is right-aligned to the new form width and given the
            ' toolbar's height.
            tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
            tlbStandard.ToolTip.Height = tlbStandard.Height
        End With

        ' Centring happens only after Width and Height are final.
        Me.CenterToScreen()

    End Sub


#Region "DEFINIZIONE GRID MATERIALI"

    ''' <summary>
    ''' Sets up the materials grid: column formats, bind to dtMaterialiGrid filled from
    ''' Fattura.Materiali, the description drop-down list from the archive, and the archive button.
    ''' </summary>
    Private Sub DefinizioneGrid_Materiali()

        With lblMateriali
            .IndiceDescrizione = 1237
            .PosizioneRiga = lblImportoFattura.PosizioneRiga + 1
            .PosizioneColonna = lblData.PosizioneColonna
        End With
        Me.Controls.Add(lblMateriali)

        With gridMateriali_colCodice
            .DataField = "Codice"
            ' The code column is first in the table but hidden; the Descrizione handler in
            ' BeforeColUpdate is the only place that fills it.
            .Locked = True : .Visibile = False
        End With

        With gridMateriali_colQuantita
            .IndiceDescrizione = 759 '"Quantità"
            .DataField = "Quantita"
            .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            ' Widths are fractions of the screen width: on a 1920 pixel screen, quantity gets
            ' about 77, description about 614 and net about 173 pixels.
            .Width = My.Computer.Screen.Bounds.Width * 0.04
        End With
        With gridMateriali_colImportoUnitario
            .IndiceDescrizione = 760 '"Importo" Unitario
            .DataField = "ImportoUnitario"
            ' Unit price and line total accept negative values, while quantity has a lower limit
            ' of 0.
            .Definisci_Limiti(999999, -999999, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.08
        End With
        With gridMateriali_colImportoTotale
            .IndiceDescrizione = 761 '"Importo Totale"
            .DataField = "ImportoTotale"
            .Definisci_Limiti(9999999, -9999999, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.09
        End With
        With gridMateriali_colSconto
            .IndiceDescrizione = 1242 'Sconto
            .DataField = "Sconto"
            .Definisci_Limiti(99, 0, 2)
            .Width = My.Computer.Screen.Bounds.Width * 0.05
        End With
        With gridMateriali_colImportoNetto
            .IndiceDescrizione = 1247 ' Importo Netto
            .DataField = "ImportoNetto"
            .Width = My.Computer.Screen.Bounds.Width * 0.09
            ' Net is locked because it is always computed as line total times (1 - discount/100).
            .Locked = True
        End With

        With gridMateriali_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.03
        End With

        With gridMateriali

            .PosizioneRiga = lblMateriali.PosizioneRiga
            .PosizioneColonna = txtData.PosizioneColonna
            ' Users can append rows, but AllowDelete is off, so rows are removed only through the
            ' delete button column.
            .AllowAddNew = True
            .AllowDelete = False
            .MaxRow = 5

            ' Columns are added in display order; the hidden code column comes first and the
            ' delete button last.
            .Columns.Add(gridMateriali_colCodice)
            .Columns.Add(gridMateriali_colDescrizione)
            .Columns.Add(gridMateriali_colQuantita)
            .Columns.Add(gridMateriali_colImportoUnitario)
            .Columns.Add(gridMateriali_colImportoTotale)
            .Columns.Add(gridMateriali_colSconto)
            .Columns.Add(gridMateriali_colImportoNetto)
            .Columns.Add(gridMateriali_colDeleteRow)

            ' ButtonAlways shows the delete button on every row, drawn with the ELIMINA image.
            .Splits(0).DisplayColumns(gridMateriali_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(gridMateriali_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")

        End With

        Me.Controls.Add(gridMateriali)

        ' Materiale Descrizione
        With gridMateriali_colDescrizione
            .IndiceDescrizione = 758
            .DataField = "Descrizione"
            ' A sorted combo whose items come from RiproponiMateriali, so typing or choosing a
            ' description can match an archive material.
            .ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.SortedComboBox
            .MaxLength = 500
            .Width = My.Computer.Screen.Bounds.Width * 0.32
        End With
        ' AutoDropDown opens the description list as soon as the cell is edited.
        gridMateriali.Splits(0).DisplayColumns(gridMateriali_colDescrizione).AutoDropDown = True

        ' Dichiarazione tabella di gridMateriali
        With dtMaterialiGrid.Columns
            ' The Count check keeps the columns from being added twice; dtMaterialiGrid is
            ' ReadOnly and never replaced.
            If .Count = 0 Then
                .Add("Codice", GetType(System.Int32))
                .Add("Descrizione", GetType(System.String))
                .Add("ImportoUnitario", GetType(System.Double))
                .Add("Quantita", GetType(System.Double))
                .Add("ImportoTotale", GetType(System.Double))
                .Add("Sconto", GetType(System.Double))
                .Add("ImportoNetto", GetType(System.Double))
            End If
        End With


        ' Rows come from the invoice's saved materials. Net is not stored there, so it is derived:
        ' a line total of 200 with a discount of 10 gives 180.
        For Each XMateriale As FatturaMaterialeClass In Fattura.Materiali

            Dim MyRow As DataRow = dtMaterialiGrid.Rows.Add

            With XMateriale

                MyRow("Codice") = .MaterialeCodice
                MyRow("Descrizione") = .MaterialeDescrizione
                MyRow("ImportoUnitario") = .MaterialeImportoUnitario
                MyRow("Quantita") = .MaterialeQuantita
                MyRow("ImportoTotale") = .MaterialeImportoTotale
                MyRow("Sconto") = .MaterialeSconto
                MyRow("ImportoNetto") = .MaterialeImportoTotale * (1 - .MaterialeSconto / 100)

            End With

        Next

        ' Binds after all columns are configured; the third argument asks the grid to keep those
        ' columns rather than generate new ones.
        gridMateriali.SetDataBinding(dtMaterialiGrid, String.Empty, True)

        ' Carico il Materiale per uscire automaticamente in combo
        RiproponiMateriali()

        ' Ridimensiona Bottone ArchivioMateriali
        With btnMateriali
            ' Square button, 3% of the screen width on each side, using the APRI image.
            .Width = My.Computer.Screen.Bounds.Width * 0.03
            .Height = .Width
            .Image = ConfigurazioniSoftware.imlStandard.Images("APRI")
        End With
        Me.Controls.Add(btnMateriali)

    End Sub

    ''' <summary>
    ''' Reacts to a committed cell edit in the materials grid. Each branch handles one column group,
    ''' recomputes the row's derived cells, then refreshes the totals and exits.
    ''' </summary>
    Private Sub gridMateriali_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles gridMateriali.BeforeColUpdate

        ' GESTIONE DELLA COLONNA DESCRIZIONE (Aggiornamento sulle altre Colonne)

        If e.Column.DataColumn Is gridMateriali_colDescrizione Then
            ' In realtà, su questa colonna, non viene impostato il valore di Codice della colonna che si sta aggiornando, vado a questo evento perché voglio effettuare delle personalizzazioni

            Dim XMateriale As MaterialeClass = GestioneMateriali.GetMateriale(gridMateriali_colDescrizione.Value.ToString)

            ' A code above zero counts as a match. The row's old net amount is taken out of the
            ' running total before the material's values replace the row.
            If XMateriale.Codice > 0 Then

                ' In questa situazione ho trovato un Materiale
                ' -> Tolgo al Importo totale di Fattura l'importo totale Unitario della riga (equivale a togliere tutta la riga, salvo dopo renderlo solo correttivo dell'importo unitario)

                If Not gridMateriali_colImportoTotale.Value Is System.DBNull.Value Then
                    If gridMateriali_colSconto.Value Is System.DBNull.Value Then
                        ' Example: a row total of 200 with a discount of 10 removes 180; without a
                        ' discount the full 200 is removed.
                        ImportoTotale -= CDbl(gridMateriali_colImportoTotale.Value)
                    Else
                        ImportoTotale -= CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
                    End If
                End If
                txtImponibile.Text = ImportoTotale.ToString(ConfigurazioniSoftware.GetFormatoNumeri)

                ' Called directly, not through focus, so VAT, withholding and total follow the
                ' reduced taxable amount at once.
                txtImponibile_LostFocus(Nothing, Nothing)

                gridMateriali_colCodice.Text = XMateriale.Codice.ToString
                gridMateriali_colImportoUnitario.Value = XMateriale.ImportoUnitario '"ImportoUnitario"
                ' Quantity, total and net are zeroed, so the chosen material adds nothing until a
                ' quantity is entered, which matches the amount just subtracted.
                gridMateriali_colQuantita.Value = 0     '"Quantita"
                gridMateriali_colImportoTotale.Value = 0     '"ImportoTotale"
                gridMateriali_colImportoNetto.Value = 0

            Else

                ' A description not found in the archive is kept as free text with no code.
                gridMateriali_colCodice.Value = System.DBNull.Value

            End If

            bModifica = True        'Abilito il flag di Modifica 

            ' Each branch exits so only one column group is processed per event.
            Exit Sub

        End If

        ' GESTIONE DELLE COLONNE IMPORTOUNITARIO

        If e.Column.DataColumn Is gridMateriali_colImportoUnitario Then
            ' Colonna in cui ho eseguito una modifica
            ' -> Aggiorno l'importo totale della riga

            If txtImponibile.Text.Trim.Length = 0 Then txtImponibile.Text = "0"

            ' Se non è stata inserita nessuna quantità la azzero
            If gridMateriali_colQuantita.Value Is System.DBNull.Value Then gridMateriali_colQuantita.Value = 0
            ' Se l'importo unitario non è definito allora lo definisco = 0.
            If gridMateriali_colImportoUnitario.Value Is System.DBNull.Value Then gridMateriali_colImportoUnitario.Value = 0

            ' Line total is unit price times quantity: 12.5 × 4 = 50, and with a discount of 20
            ' the net becomes 40.
            gridMateriali_colImportoTotale.Value = CDbl(gridMateriali_colImportoUnitario.Value) * CDbl(gridMateriali_colQuantita.Value)

            If gridMateriali_colSconto.Value Is System.DBNull.Value Then
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value)
            Else
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
            End If

            ' Totals are rebuilt from every row rather than adjusted by the difference.
            CalcolaTotali()

            Exit Sub

        End If

        ' GESTIONE DELLE COLONNE QUANTITA

        If e.Column.DataColumn Is gridMateriali_colQuantita Then
            ' Colonna in cui ho eseguito una modifica
            ' -> Aggiorno l'importo totale della riga

            Dim MyQuantita As Double = 0
            ' Locals start at 0, so an empty quantity or unit price gives a line total of 0. The
            ' extra Text checks also treat a cleared cell as empty.
            Dim MyImporto As Double = 0

            If txtImponibile.Text.Trim.Length = 0 Then txtImponibile.Text = "0"

            ' Se non è stata inserita nessuna quantità la azzero
            If gridMateriali_colQuantita.Value Is System.DBNull.Value OrElse gridMateriali_colQuantita.Text.Length = 0 Then
                gridMateriali_colQuantita.Value = 0
            Else
                MyQuantita = CDbl(gridMateriali_colQuantita.Value)
            End If

            ' Se l'importo unitario non è definito allora lo definisco = 0.
            If gridMateriali_colImportoUnitario.Value Is System.DBNull.Value OrElse gridMateriali_colImportoUnitario.Text.Length = 0 Then
                gridMateriali_colImportoUnitario.Value = 0
            Else
                MyImporto = CDbl(gridMateriali_colImportoUnitario.Value)
            End If

            gridMateriali_colImportoTotale.Value = MyImporto * MyQuantita

            If gridMateriali_colSconto.Value Is System.DBNull.Value Then
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value)
            Else
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
            End If

            CalcolaTotali()

            Exit Sub

        End If

        ' GESTIONE DELLE COLONNE IMPORTOTOTALE
        If e.Column.DataColumn Is gridMateriali_colImportoTotale OrElse e.Column.DataColumn Is gridMateriali_colSconto Then

            ' A directly typed line total or discount recomputes only the net; unit price and
            ' quantity are left as they are.
            If txtImponibile.Text.Trim.Length = 0 Then txtImponibile.Text = "0"

            If gridMateriali_colImportoTotale.Value Is System.DBNull.Value Then gridMateriali_colImportoTotale.Value = 0

            If gridMateriali_colSconto.Value Is System.DBNull.Value Then
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value)
            Else
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
            End If

            CalcolaTotali()

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the taxable amount from scratch: invoice amount plus each row's discounted net.
    ''' Rows with an empty total are skipped and an empty discount counts as none, so 100 plus rows
    ''' of 200 at 10% and 50 gives 330.
    ''' </summary>
    Private Sub CalcolaTotali()

        If txtImportoFattura.Text.Length = 0 Then
            ImportoTotale = 0
        Else
            ImportoTotale = Double.Parse(txtImportoFattura.Text)
        End If


        ' Walks the rows the grid shows, by index, reading cells with CellValue.
        For MyRow As Integer = 0 To gridMateriali.RowCount - 1

            If Not gridMateriali_colImportoTotale.CellValue(MyRow) Is System.DBNull.Value Then

                If gridMateriali_colSconto.CellValue(MyRow) Is System.DBNull.Value Then
                    ImportoTotale += CDbl(gridMateriali_colImportoTotale.CellValue(MyRow))
                Else
                    ImportoTotale += CDbl(gridMateriali_colImportoTotale.CellValue(MyRow)) * (1 - CDbl(gridMateriali_colSconto.CellValue(MyRow)) / 100)
                End If
            End If

        Next

        ' The formatted text is what txtImponibile_LostFocus parses to derive VAT, withholding and
        ' total.
        txtImponibile.Text = ImportoTotale.ToString(ConfigurazioniSoftware.GetFormatoNumeri)

        txtImponibile_LostFocus(Nothing, Nothing)

        bModifica = True

    End Sub

    ''' <summary>
    ''' Only the delete column reacts; the RowCount check avoids deleting when the grid has no rows.
    ''' </summary>
    Private Sub gridMateriali_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridMateriali.ButtonClick

        If e.Column.DataColumn Is gridMateriali_colDeleteRow Then

            If gridMateriali.RowCount > 0 Then

                DeleteRowMateriali()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Removes the current material row and lets CalcolaTotali rebuild the totals from the rows
    ''' that remain.
    ''' </summary>
    Private Sub DeleteRowMateriali()

        ' An empty invoice amount is written back as "0" so the conversion below and in
        ' CalcolaTotali has a number to read.
        If txtImportoFattura.Text.Trim.Length = 0 Then txtImportoFattura.Text = "0"

        ImportoTotale = Convert.ToDouble(txtImportoFattura.Text)

        gridMateriali.DeleteRow(True)

        If txtImponibile.Text.Trim.Length = 0 Then txtImponibile.Text = "0"

        ' After the deletion, whichever row becomes current gets a line total of 0 if it had none.
        If gridMateriali_colImportoTotale.Value Is System.DBNull.Value Then gridMateriali_colImportoTotale.Value = 0

        CalcolaTotali()

    End Sub

    ''' <summary>
    ''' Opens the material archive as a modal dialog while this form is hidden. It shares
    ''' GestioneMateriali, then reloads the description list so new or renamed materials can be
    ''' chosen.
    ''' </summary>
    Private Sub btnMateriali_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMateriali.Click

        ' Richiamo la maschera di gestione del materiale

        Me.Visible = False

        Dim x As New Materiali.Archivio
        x.ConfigurazioniSoftware = ConfigurazioniSoftware
        x.GestioneMateriali = GestioneMateriali
        x.ShowDialog()

        ' Carico il Materiale per uscire automaticamente in combo

        RiproponiMateriali()

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Refills the description combo from the archive, clearing the old items first so nothing is
    ''' listed twice.
    ''' </summary>
    Private Sub RiproponiMateriali()

        gridMateriali_colDescrizione.ValueItems.Values.Clear()

        For Each XMateriale As MaterialeClass In GestioneMateriali.Load(0)

            Dim ValueItem As New C1.Win.C1TrueDBGrid.ValueItem
            ValueItem.Value = XMateriale.Descrizione

            ' The stored value is the full description, while the text shown in the list is cut to
            ' 80 characters for descriptions longer than that.
            If XMateriale.Descrizione.Length > 80 Then
                ValueItem.DisplayValue = XMateriale.Descrizione.Substring(0, 80)
            Else
                ValueItem.DisplayValue = XMateriale.Descrizione
            End If

            gridMateriali_colDescrizione.ValueItems.Values.Add(ValueItem)

        Next

        ' Translate makes the grid show each item's DisplayValue instead of its raw value.
        gridMateriali_colDescrizione.ValueItems.Translate = True
    End Sub

#End Region '"DEFINIZIONE GRID MATERIALI"

#Region "DEFINIZIONE GRID PAGAMENTI"

    ''' <summary>
    ''' Builds the payment area: template combo and its configure button, the generate button, the
    ''' instalment grid columns, then fills the grid through AggiornaGrid_Pagamenti.
    ''' </summary>
    Private Sub DefinizioneGrid_Pagamenti()

        With lblPagamentoConfigura
            .IndiceDescrizione = 951
            .PosizioneRiga = lblImponibile.PosizioneRiga
        End With
        Me.Controls.Add(lblPagamentoConfigura)

        With cmbPagamentoConfigura
            ' DropDownList allows only existing templates to be chosen.
            .DropDownStyle = ComboBoxStyle.DropDownList
            .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
        End With
        Me.Controls.Add(cmbPagamentoConfigura)

        With cmbPagamentoConfigura

            .DisplayMember = "Descrizione"
            .ValueMember = "ID"

            ' DisplayMember and ValueMember are set before DataSource so the binding uses them
            ' right away.
            .DataSource = GestionePagamentiConfigura.Load(True)

            ' Preselects the supplier's template when a positive id was passed in.
            If PagamentoConfiguraFornitore > 0 Then .SelectedValue = PagamentoConfiguraFornitore

        End With

        With btnPagamentoConfigura
            .PosizioneRiga = lblPagamentoConfigura.PosizioneRiga
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images("APRI")
        End With
        Me.Controls.Add(btnPagamentoConfigura)

        ' Added without a position; ConfiguraOggetti sets its text, width, Left and Top.
        Me.Controls.Add(btnPagamentiGenera)

        With lblPagamenti
            .IndiceDescrizione = 803
        End With
        Me.Controls.Add(lblPagamenti)


        Dim MyValueItem_Vuoto As New C1.Win.C1TrueDBGrid.ValueItem
        Dim MyValueItem_ON As New C1.Win.C1TrueDBGrid.ValueItem
        Dim MyValueItem_OFF As New C1.Win.C1TrueDBGrid.ValueItem

        With gridPagamenti_colData
            .IndiceDescrizione = 804 '"Scadenza"
            .DataField = "Data"

            ' Due and payment dates use the short date format and a date editor in the cell.
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True

            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With

        With gridPagamenti_colImporto
            .IndiceDescrizione = 805 ' "Importo"
            .DataField = "Importo"
            .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.06
        End With

        ' In questo caso lo definisco sulle tre possibilità

        MyValueItem_Vuoto.Value = VariantType.Null.ToString
        MyValueItem_Vuoto.DisplayValue = Nothing
        MyValueItem_ON.Value = True.ToString
        MyValueItem_ON.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
        MyValueItem_OFF.Value = False.ToString
        MyValueItem_OFF.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")

        ' The paid column maps three values to images: "Null" shows nothing, "True" the ON image
        ' and "False" the OFF image, so an unset flag appears blank.
        With gridPagamenti_colPagato
            .IndiceDescrizione = 806 '"Pagato"
            .DataField = "Pagato"
            .Width = 50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .ValueItems.Values.Add(MyValueItem_Vuoto)
            .ValueItems.Values.Add(MyValueItem_ON)
            .ValueItems.Values.Add(MyValueItem_OFF)
        End With

        With gridPagamenti_colDataPagamento
            .IndiceDescrizione = 1016 '"Data Pagamento"
            .DataField = "DataPagamento"

            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True

            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With

        With gridPagamenti_colNote
            .IndiceDescrizione = 1083
            .DataField = "Note"
            .Width = My.Computer.Screen.Bounds.Width * 0.1
        End With

        With gridPagamenti_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            .Locked = True      ' In modo che uno clicchi sota, non in una cella
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        With gridPagamenti_colElimina
            .DataField = "Elimina"
            .Visibile = False
        End With

        With gridPagamenti_colLastRow
            .DataField = "LastRow"
            .Visibile = False
        End With

        With gridPagamenti
            ' New rows come only from the trailing LastRow mechanism or from generation, and
            ' deleting only flags Elimina, so both grid options are off.
            .MaxRow = 3
            .AllowAddNew = False
            .AllowDelete = False

            .Columns.Add(gridPagamenti_colData)
            .Columns.Add(gridPagamenti_colImporto)
            .Columns.Add(gridPagamenti_colPagato)
            .Columns.Add(gridPagamenti_colDataPagamento)
            .Columns.Add(gridPagamenti_colNote)

            .Columns.Add(gridPagamenti_colDeleteRow)
            .Columns.Add(gridPagamenti_colElimina)
            .Columns.Add(gridPagamenti_colLastRow)

            ' The delete button is always visible on each row, with the ELIMINA image.
            .Splits(0).DisplayColumns(gridPagamenti_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(gridPagamenti_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")

        End With
        Me.Controls.Add(gridPagamenti)

        ' The table and view are built last, after every column is in place.
        AggiornaGrid_Pagamenti()

    End Sub

    ''' <summary>
    ''' Opens the template configuration dialog modally, sharing GestionePagamentiConfigura so the
    ''' reload below sees its changes.
    ''' </summary>
    Private Sub btnPagamentoConfigura_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPagamentoConfigura.Click

        ' Richiamo la maschera di configurazione dei pagamenti

        Dim x As New Pagamenti.Configura
        x.ConfigurazioniSoftware = ConfigurazioniSoftware
        x.GestionePagamentiConfigura = GestionePagamentiConfigura
        x.ShowDialog()
        ' Templates added or changed there are offered at once, keeping the one chosen.
        Dim Scelta As Object = cmbPagamentoConfigura.SelectedValue
        cmbPagamentoConfigura.DataSource = GestionePagamentiConfigura.Load(True)
        If Scelta IsNot Nothing Then cmbPagamentoConfigura.SelectedValue = Scelta

    End Sub

    ''' <summary>
    ''' Turns the trailing placeholder into a real instalment once its due date is set, and appends
    ''' a new placeholder. Any other edit only records a change.
    ''' </summary>
    Private Sub gridPagamenti_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridPagamenti.AfterColUpdate

        If gridPagamenti_colLastRow.Value Then
            If e.Column.DataColumn Is gridPagamenti_colData Then

                ' The edited row stops being the placeholder, so it can now be deleted.
                gridPagamenti_colLastRow.Value = False
                ' UpdateData writes the pending cell edit into dtPagamentiGrid before the new row
                ' is added; AcceptChanges then marks the rows unchanged, and they stay visible
                ' because the view shows CurrentRows.
                gridPagamenti.UpdateData()
                dtPagamentiGrid.AcceptChanges()
                Dim Row As DataRow = Me.dtPagamentiGrid.Rows.Add

                ' Pagato and Elimina start False; an empty Elimina would not satisfy the "NOT
                ' Elimina" filter and the new row would not appear.
                Row("LastRow") = True
                Row("Pagato") = False
                Row("Elimina") = False

                ' Moves to the new placeholder so the next due date can be typed there.
                gridPagamenti.MoveLast()

            End If
        End If

        bModifica = True


    End Sub

    ''' <summary>
    ''' A click on the delete column asks to remove the instalment, and a click on the paid column
    ''' stamps today's date as the payment date.
    ''' </summary>
    Private Sub gridPagamenti_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridPagamenti.ButtonClick

        If e.Column.DataColumn Is gridPagamenti_colDeleteRow Then

            DeleteRowPagamenti()

        ElseIf e.Column.DataColumn Is gridPagamenti_colPagato Then
            ' Now.Date drops the time, so the payment date holds today's date only.
            gridPagamenti_colDataPagamento.Value = Now.Date
        End If

    End Sub

    ''' <summary>
    ''' The Delete key follows the same path as the delete button, including the confirmation.
    ''' </summary>
    Private Sub gridPagamenti_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridPagamenti.KeyDown

        If e.KeyCode = Keys.Delete Then
            DeleteRowPagamenti()
        End If

    End Sub

    ''' <summary>
    ''' Soft-deletes the current instalment after confirmation. The placeholder row is never
    ''' deleted.
    ''' </summary>
    Private Sub DeleteRowPagamenti()

        If Not gridPagamenti_colLastRow.Value Then

            If gridPagamenti.RowCount > 0 Then

                Dim MarqueeStyle As MarqueeEnum = gridPagamenti.MarqueeStyle

                ' The row is highlighted while the question is shown, then the previous marquee
                ' style is restored.
                gridPagamenti.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
                If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    ' Yes only sets the flag; the row stays in the table so OK still hands it to
                    ' the caller with Elimina True.
                    gridPagamenti_colElimina.Value = True
                End If
                gridPagamenti.MarqueeStyle = MarqueeStyle

                ' UpdateData pushes the flag into the table, so the "NOT Elimina" view hides the
                ' row. The change is recorded whether or not the user answered Yes.
                gridPagamenti.UpdateData()
                bModifica = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the payment table from PagamentiFattura, appends the placeholder row and binds a
    ''' view that hides deleted rows. The grid is hidden meanwhile.
    ''' </summary>
    Private Sub AggiornaGrid_Pagamenti()

        gridPagamenti.Visible = False

        dtPagamentiGrid.Rows.Clear()
        dtPagamentiGrid.Columns.Clear()
        ' The old table is emptied and then replaced by a new instance, so dtPagamentiGrid now
        ' refers to a fresh table.
        dtPagamentiGrid = New DataTable

        With dtPagamentiGrid.Columns
            .Add("ID", GetType(System.Int32))
            ' Data_Old keeps each saved instalment's original due date; btnOK_Click passes it back
            ' as DataScadenzaOld for rows that have an ID.
            .Add("Data_Old", GetType(System.DateTime))
            .Add("Data", GetType(System.DateTime))
            .Add("Importo", GetType(System.Double))
            .Add("Pagato", GetType(System.Boolean))
            .Add("DataPagamento", GetType(System.DateTime))
            .Add("Note", GetType(System.String))
            .Add("Elimina", GetType(System.Boolean))
            .Add("LastRow", GetType(System.Boolean))
        End With


        For Each XPagamentoFornitore As PagamentoFornitoreClass In PagamentiFattura

            Dim MyRow As DataRow = dtPagamentiGrid.Rows.Add

            With XPagamentoFornitore

                MyRow("ID") = .ID
                MyRow("Data") = .DataScadenza
                MyRow("Importo") = .Importo
                MyRow("Pagato") = .Pagato
                ' A payment date is shown only for paid instalments whose date differs from
                ' Nothing, the type's default value.
                If .Pagato AndAlso Not .DataPagamento = Nothing Then
                    MyRow("DataPagamento") = .DataPagamento
                End If

                MyRow("Note") = .Note

                MyRow("Data_Old") = MyRow("Data")
                ' Elimina is carried over, so instalments already flagged for deletion stay
                ' hidden.
                MyRow("Elimina") = .Elimina

                MyRow("LastRow") = False

            End With

        Next

        ' Every load ends with one placeholder row, with flags set so the view shows it.
        Dim MyRow_LastRow As DataRow = Me.dtPagamentiGrid.Rows.Add

        MyRow_LastRow("LastRow") = True
        MyRow_LastRow("Pagato") = False
        MyRow_LastRow("Elimina") = False


        ' Risposizionamento della Datatable per non mostrare i valori eliminati
        Dim MyView As New DataView(dtPagamentiGrid, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)
        ' Binding to the view rather than the table lets rows hidden by Elimina remain in
        ' dtPagamentiGrid.
        gridPagamenti.SetDataBinding(MyView, String.Empty, True)

        gridPagamenti.Visible = True

    End Sub

    ''' <summary>
    ''' Replaces the shown instalments with ones generated from the selected template, invoice date
    ''' and total. It does nothing when no template is chosen, the template id is 0, or the total is
    ''' empty.
    ''' </summary>
    Private Sub btnPagamentiGenera_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPagamentiGenera.Click

        ' Trovato il pagamento imposto va a generare le date
        If Not cmbPagamentoConfigura.SelectedValue Is Nothing AndAlso Not DirectCast(cmbPagamentoConfigura.SelectedValue, Integer) = 0 AndAlso txtTotaleFattura.Text.Length <> 0 Then

            ' Ricavo le rate e la data corrispondente

            gridPagamenti.Visible = False
            Dim dtPagamentiView As DataView

            ' Nascondo tutte le scadenze precedenti
            For Each MyRow As DataRow In dtPagamentiGrid.Rows
                ' Every existing row, saved instalments and the old placeholder alike, is flagged
                ' rather than removed, so saved ones reach the caller with Elimina True.
                MyRow("Elimina") = True
            Next

            ' Due dates count from the invoice date without time, and amounts split the total as
            ' currently shown in txtTotaleFattura.
            Dim PagamentiConfigura As List(Of PagamentoClass) = GestionePagamentiConfigura.GetScadenzeConfigura(DirectCast(cmbPagamentoConfigura.SelectedValue, Integer), txtData.Value.Date, Double.Parse(txtTotaleFattura.Text))

            For Each Pagamento As PagamentoClass In PagamentiConfigura

                Dim MyRow As DataRow = dtPagamentiGrid.Rows.Add

                MyRow("Data") = Pagamento.DataScadenza

                ' For a credit note each amount is stored negated: an instalment of 150 becomes
                ' -150.
                If chkIsNotaCredito.Checked Then
                    MyRow("Importo") = -Pagamento.Importo
                Else
                    MyRow("Importo") = Pagamento.Importo
                End If

                MyRow("Pagato") = False
                MyRow("Elimina") = False
                MyRow("LastRow") = False

            Next

            ' A fresh placeholder row replaces the one just hidden, so new due dates can still be
            ' added.
            Dim MyRow_LastRow As DataRow = dtPagamentiGrid.Rows.Add

            MyRow_LastRow("LastRow") = True
            MyRow_LastRow("Pagato") = False
            MyRow_LastRow("Elimina") = False


            ' Risposizionamento della Datatable per non mostrare i valori eliminati

            dtPagamentiView = New DataView(dtPagamentiGrid, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)

            ' Rebinds the grid to a new view over the same table so the hidden and added rows take
            ' effect.
            gridPagamenti.SetDataBinding(dtPagamentiView, String.Empty, True)


            bModifica = True
            gridPagamenti.Visible = True

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Takes the current invoice amount out of the running total on entry; the LostFocus handler
    ''' adds the final value back, keeping the total in step with the box.
    ''' </summary>
    Private Sub txtImportoFattura_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImportoFattura.GotFocus

        If txtImportoFattura.Text.Trim.Length <> 0 Then ImportoTotale -= Double.Parse(txtImportoFattura.Text)

    End Sub

    ''' <summary>
    ''' Adds the edited invoice amount back and refreshes the taxable amount and everything derived
    ''' from it. An empty box counts as 0.
    ''' </summary>
    Private Sub txtImportoFattura_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImportoFattura.LostFocus

        If txtImportoFattura.Text.Trim.Length = 0 Then txtImportoFattura.Text = "0"

        ImportoTotale += Double.Parse(txtImportoFattura.Text)

        txtImponibile.Text = ImportoTotale.ToString(ConfigurazioniSoftware.GetFormatoNumeri)

        txtImponibile_LostFocus(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Central derivation, also called directly with Nothing arguments: VAT and withholding from
    ''' the taxable amount, then total = taxable + VAT, minus or plus withholding depending on the
    ''' options. An empty VAT rate becomes 0.
    ''' </summary>
    Private Sub txtImponibile_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImponibile.LostFocus

        ' Verifico che l'imponibile non sia vuoto

        If txtImponibile.Text.Length <> 0 OrElse txtImportoFattura.Text.Length <> 0 Then

            ' Gestione dell'IVA

            If txtIvaAliquta.Text.Length = 0 Then txtIvaAliquta.Text = "0"

            ' Rounding behaviour, decimals and the withholding percentage all come from the
            ' current options, not from values stored on the invoice.
            With ConfigurazioniSoftware.CurrentOptions

                Dim Arrotondamento As Double = 0

                If .TipoArrotondamentoIVA = "ECCESSO" Then
                    ' Bias before Math.Round: with 2 decimals ECCESSO adds 0.0049, so 12.341
                    ' becomes 12.3459 and rounds to 12.35. DIFETTO subtracts it, so 12.349 becomes
                    ' 12.3441 and rounds to 12.34. Other settings add nothing.
                    Arrotondamento = 4.9 / 10 ^ (CInt(.DecimaliArrotondamentoIVA) + 1)
                ElseIf .TipoArrotondamentoIVA = "DIFETTO" Then
                    Arrotondamento = -4.9 / 10 ^ (CInt(.DecimaliArrotondamentoIVA) + 1)
                End If


                ' VAT = taxable × rate / 100 + bias, rounded: 330 at 22 gives 72.6.
                txtImportoIVA.Text = Math.Round(Double.Parse(txtImponibile.Text) * Double.Parse(txtIvaAliquta.Text) / 100 + Arrotondamento, .DecimaliArrotondamentoIVA).ToString


                If chkRitenuta.Checked Then
                    ' Withholding uses the options' percentage, with no bias: a taxable amount of
                    ' 1000 at 20 gives 200. With the box unchecked it is 0.
                    txtRitenuta.Text = Math.Round((Double.Parse(txtImponibile.Text) * .Fornitori_Ritenuta) / 100, .DecimaliArrotondamentoIVA).ToString
                Else
                    txtRitenuta.Text = "0"
                End If

            End With


            ' Calcolo la Ritenuta e il Totale

            If txtRitenuta.Text.Length = 0 Then txtRitenuta.Text = "0"

            ' With "-" the withholding reduces the total: 1000 + 220 - 200 = 1020. Any other
            ' setting adds it instead.
            If ConfigurazioniSoftware.CurrentOptions.Fornitori_RitenutaFunzione = "-" Then

                txtTotaleFattura.Text = (Double.Parse(txtImponibile.Text) + Double.Parse(txtImportoIVA.Text) - Double.Parse(txtRitenuta.Text)).ToString

            Else

                txtTotaleFattura.Text = (Double.Parse(txtImponibile.Text) + Double.Parse(txtImportoIVA.Text) + Double.Parse(txtRitenuta.Text)).ToString

            End If

        End If

    End Sub

    ''' <summary>
    ''' Recomputes only the total from the three amount boxes, treating empty ones as 0; VAT is not
    ''' recalculated here.
    ''' </summary>
    Private Sub txtRitenuta_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRitenuta.LostFocus

        ' Posso calcolare il totale solo se non c'è nessun elemento == 0

        If txtImponibile.Text.Length = 0 Then txtImponibile.Text = "0"
        If txtImportoIVA.Text.Length = 0 Then txtImportoIVA.Text = "0"
        If txtRitenuta.Text.Length = 0 Then txtRitenuta.Text = "0"

        If ConfigurazioniSoftware.CurrentOptions.Fornitori_RitenutaFunzione = "-" Then

            txtTotaleFattura.Text = (Double.Parse(txtImponibile.Text) + Double.Parse(txtImportoIVA.Text) - Double.Parse(txtRitenuta.Text)).ToString

        Else

            txtTotaleFattura.Text = (Double.Parse(txtImponibile.Text) + Double.Parse(txtImportoIVA.Text) + Double.Parse(txtRitenuta.Text)).ToString

        End If

    End Sub

    ''' <summary>
    ''' A new VAT rate recomputes VAT, withholding and total, and records a change.
    ''' </summary>
    Private Sub txtIvaAliquta_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIvaAliquta.LostFocus

        txtImponibile_LostFocus(txtImponibile, e)
        bModifica = True

    End Sub

    ''' <summary>
    ''' Toggling withholding recomputes it, using the options' percentage when checked and 0 when
    ''' not.
    ''' </summary>
    Private Sub chkRitenuta_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRitenuta.CheckedChanged

        txtImponibile_LostFocus(txtImponibile, e)
        bModifica = True

    End Sub

    ''' <summary>
    ''' Buttons are told apart by Tag, which is set because the localized caption may be empty.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tlbStandard.ButtonClick

        Dim MyKey As String = e.Button.Tag.ToString

        If MyKey = "HELP" Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Fatture Fornitori")
            Else
                ConfigurazioniSoftware.Help_Avvia("")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Commits the edit: rebuilds the materials list and taxable amount from the table, copies
    ''' every field into Fattura, then rebuilds PagamentiFattura from the payment table before
    ''' closing with bSeleziona True.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Procedura per impostare tutti i valori
        If txtImportoFattura.Text.Trim.Length = 0 Then txtImportoFattura.Text = "0"
        Dim ImportoFattura As Double = Double.Parse(txtImportoFattura.Text)
        Dim Materiali As New List(Of FatturaMaterialeClass)

        ' Empty line totals and discounts are written back into the row as 0, so each saved
        ' material has numeric values.
        For Each MyMaterialeRow As DataRow In dtMaterialiGrid.Rows

            If MyMaterialeRow("ImportoTotale") Is System.DBNull.Value OrElse MyMaterialeRow("ImportoTotale").ToString.Trim.Length = 0 Then MyMaterialeRow("ImportoTotale") = 0
            If MyMaterialeRow("Sconto") Is System.DBNull.Value OrElse MyMaterialeRow("Sconto").ToString.Trim.Length = 0 Then MyMaterialeRow("Sconto") = 0

            ' Same net formula as CalcolaTotali, here summed over the table rows on top of the
            ' invoice amount.
            ImportoFattura += CDbl(MyMaterialeRow("ImportoTotale")) * (1 - CDbl(MyMaterialeRow("Sconto")) / 100)

            Dim MyMateriale As New FatturaMaterialeClass

            With MyMateriale
                ' Only non-empty cells are copied; empty ones leave the FatturaMaterialeClass
                ' property at its initial value.
                If Not MyMaterialeRow("Codice") Is System.DBNull.Value Then .MaterialeCodice = MyMaterialeRow("Codice")
                If Not MyMaterialeRow("Descrizione") Is System.DBNull.Value Then .MaterialeDescrizione = MyMaterialeRow("Descrizione").ToString
                If Not MyMaterialeRow("ImportoUnitario") Is System.DBNull.Value Then .MaterialeImportoUnitario = MyMaterialeRow("ImportoUnitario")
                If Not MyMaterialeRow("Quantita") Is System.DBNull.Value Then .MaterialeQuantita = MyMaterialeRow("Quantita")
                If Not MyMaterialeRow("Sconto") Is System.DBNull.Value Then .MaterialeSconto = MyMaterialeRow("Sconto")
                .MaterialeImportoTotale = MyMaterialeRow("ImportoTotale")

            End With

            Materiali.Add(MyMateriale)

        Next

        ' The taxable amount is refreshed and derived again just before the boxes are read, so
        ' Fattura gets consistent numbers.
        txtImponibile.Text = ImportoFattura.ToString(ConfigurazioniSoftware.GetFormatoNumeri)

        txtImponibile_LostFocus(Nothing, Nothing)

        ' Each amount is parsed from its box, so the values saved match what the form shows.
        With Fattura

            .DataFattura = txtData.Value
            .NumeroFattura = txtNumero.Text
            .Descrizione = txtCorpo.Text
            .ImportoFattura = Double.Parse(txtImportoFattura.Text)
            .Materiali = Materiali
            .Imponibile = Double.Parse(txtImponibile.Text)
            .AliquotaIVA = Double.Parse(txtIvaAliquta.Text)
            .ImportoIVA = Double.Parse(txtImportoIVA.Text)
            .Ritenuta = Double.Parse(txtRitenuta.Text)
            ' AliquotaRitenuta is taken from the options when a withholding amount exists, and is 0 otherwise.
            If .Ritenuta > 0 Then .AliquotaRitenuta = ConfigurazioniSoftware.CurrentOptions.Fornitori_Ritenuta Else .AliquotaRitenuta = 0
            .TotaleFattura = Double.Parse(txtTotaleFattura.Text)
            .IsNotaCredito = chkIsNotaCredito.Checked

        End With

        '' DEFINIZIONE TABELLA PAGAMENTI
        gridPagamenti.UpdateData()
        ' UpdateData has pushed any pending cell edit; AcceptChanges makes those edits the rows'
        ' current values for the view below.
        dtPagamentiGrid.AcceptChanges()

        ' The view has no filter, so rows flagged Elimina are included, and it is sorted by due
        ' date so the new list is in date order.
        Dim dtPagamenti As New DataView(dtPagamentiGrid, String.Empty, "Data", DataViewRowState.CurrentRows)
        PagamentiFattura = New List(Of PagamentoFornitoreClass)

        For Each PagamentoRowMyView As DataRowView In dtPagamenti

            ' Rows without a due date, such as the trailing placeholder, are skipped.
            If Not PagamentoRowMyView("Data") Is System.DBNull.Value Then

                Dim MyPagamento As New PagamentoFornitoreClass

                With MyPagamento

                    ' ID and the original due date are set only for instalments loaded from
                    ' PagamentiFattura; generated or newly added rows keep the defaults.
                    If Not PagamentoRowMyView("ID") Is System.DBNull.Value Then
                        .DataScadenzaOld = PagamentoRowMyView("Data_Old")
                        .ID = PagamentoRowMyView("ID")
                    End If
                    .DataScadenza = PagamentoRowMyView("Data")
                    If Not PagamentoRowMyView("Importo") Is System.DBNull.Value Then .Importo = PagamentoRowMyView("Importo")
                    If Not PagamentoRowMyView("Pagato") Is System.DBNull.Value Then .Pagato = PagamentoRowMyView("Pagato")
                    If Not PagamentoRowMyView("DataPagamento") Is System.DBNull.Value Then .DataPagamento = PagamentoRowMyView("DataPagamento")
                    If Not PagamentoRowMyView("Note") Is System.DBNull.Value Then .Note = PagamentoRowMyView("Note").ToString
                    If Not PagamentoRowMyView("Elimina") Is System.DBNull.Value Then .Elimina = PagamentoRowMyView("Elimina")

                End With

                PagamentiFattura.Add(MyPagamento)
                ' The invoice keeps the "year-month" of each instalment, so LoadForFattura finds them again.
                Dim Riferimento As String = MyPagamento.DataScadenza.Year & "-" & MyPagamento.DataScadenza.Month
                ' References are only added, and not added twice; month numbers are not padded, so
                ' March gives a month part of 3, not 03.
                If Not MyPagamento.Elimina AndAlso Not Fattura.PagamentiRiferimenti.Contains(Riferimento) Then Fattura.PagamentiRiferimenti.Add(Riferimento)

            End If

        Next

        ' bSeleziona := e consente di verificare se l'utente ha premuto il tasto "Annulla"
        bSeleziona = True
        ' Closing runs Form_FormClosing, which disposes the form; bSeleziona is already True for
        ' the caller to check.
        Me.Close()

    End Sub



End Class
