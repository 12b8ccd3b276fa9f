' Edits quotes kept as rows of the GestionePreventivi table: client header fields, a reference
' (amministratore), a date, a number, a long text and a list of attachments. Load builds every
' control in code on a row/column grid, loads the quote, client and reference tables, and then
' either opens the quote search or starts a blank quote. Toolbar buttons and function keys all
' funnel into FunzioniToolbar, which handles new, save, abandon, delete, first/previous/next/last
' navigation through the hidden cmbMove combo, search and attachments. The shared state is
' RowPreventivo (the row shown), txtID (empty while the quote is unsaved), bModifica (unsaved
' edits, checked before anything discards them) and AllegatiList. Typing a client code fills the
' header from GestioneClienti and hides the reference buttons, because the reference then comes
' from the client.
Imports Configurazioni
Imports Scanner

Public Class Gestione
    Inherits Configurazioni.MyForm

#Region "Funzioni: Componenti e Variabili Standard"
    ''' <summary>
    ''' Must be assigned before the form loads, because Load dereferences it from its first steps to
    ''' build titles, images, sizes and every data table.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' File helper used for two things: testing whether the quote archive file exists at load, and
    ''' turning the quote number into a valid PDF file name.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
#End Region
#Region "Funzioni: Componenti Potenziale"
    '-Panels
    Private ReadOnly panelPotenziale As New MyPanel

    ''' <summary>
    ''' Four borderless row panels nested in panelPotenziale; each one numbers its own rows and
    ''' columns from 1, so a control's position is relative to its row panel.
    ''' </summary>
    Private ReadOnly panelPotenziale_Row1 As New MyPanel
    Private ReadOnly panelPotenziale_Row2 As New MyPanel
    Private ReadOnly panelPotenziale_Row3 As New MyPanel
    Private ReadOnly panelPotenziale_Row4 As New MyPanel
    '-Labels
    Private ReadOnly lblCodiceCliente As New MyLabel
    Private ReadOnly lblRagioneSociale As New MyLabel
    Private ReadOnly lblCodiceFiscale As New MyLabel
    Private ReadOnly lblPartitaIva As New MyLabel
    Private ReadOnly lblIndirizzo As New MyLabel
    Private ReadOnly lblCap As New MyLabel
    Private ReadOnly lblCitta As New MyLabel
    Private ReadOnly lblProvincia As New MyLabel
    Private ReadOnly lblTelefono As New MyLabel
    Private ReadOnly lblFax As New MyLabel
    Private ReadOnly lblMail As New MyLabel

    Private ReadOnly lblData As New MyLabel
    Private ReadOnly lblNumero As New MyLabel

    '-TextBox
    Private ReadOnly txtID As New MyNumericBox
    ''' <summary>
    ''' Client code entry. Leaving it after a change triggers a lookup that overwrites all header
    ''' fields below.
    ''' </summary>
    Private ReadOnly txtCodiceCliente As New MyNumericBox
    Private ReadOnly btnCliente As New MyButton

    Private ReadOnly txtRagioneSociale As New MyTextBox
    Private ReadOnly txtCodiceFiscale As New MyTextBox
    Private ReadOnly txtPartitaIva As New MyTextBox
    Private ReadOnly txtIndirizzo As New MyTextBox
    Private ReadOnly txtCap As New MyTextBox
    Private ReadOnly txtCitta As New MyTextBox
    Private ReadOnly txtProvincia As New MyTextBox
    Private ReadOnly txtTelefono As New MyTextBox
    Private ReadOnly txtFax As New MyTextBox
    Private ReadOnly txtMail As New MyTextBox

    Private ReadOnly lblRiferimento As New MyLabel
    ''' <summary>
    ''' Despite its prefix this is a label, not a text box, and it has no DataField; it only shows
    ''' the description for the code held in the hidden txtRiferimentoID.
    ''' </summary>
    Private ReadOnly txtRiferimento As New MyLabel
    ''' <summary>
    ''' Hidden holder of the reference code, bound to the AmministratoreID column; it is the value
    ''' actually saved with the quote.
    ''' </summary>
    Private ReadOnly txtRiferimentoID As New MyNumericBox
    Private ReadOnly btnRiferimento As New MyButton
    Private ReadOnly btnRiferimentoElimina As New MyButton

    Private ReadOnly btnImportCliente As New MyButton

    ''' <summary>
    ''' Date, number and text fields sit directly on the form, below panelPotenziale, not inside it.
    ''' </summary>
    Private ReadOnly txtData As New MyDateBox
    Private ReadOnly txtNumero As New MyTextBox
    Private ReadOnly lblTestoPreventivo As New MyLabel
    Private ReadOnly txtTestoPreventivo As New MyTextEditor
#End Region
#Region "Funzioni: Toolbar"
    ''' <summary>
    ''' The toolbar buttons are identified by their Tag strings, and the click handler switches on
    ''' those strings, so Tag values and Case labels must match.
    ''' </summary>
    Private ReadOnly tlbStandard As New MyToolBar

    Private ReadOnly tlbSep1 As New MyToolBarButton
    Private ReadOnly tlbBtnNuovo As New MyToolBarButton
    Private ReadOnly tlbBtnSalva As New MyToolBarButton
    Private ReadOnly tlbBtnAbbandona As New MyToolBarButton
    Private ReadOnly tlbBtnElimina As New MyToolBarButton
    Private ReadOnly tlbBtnTrova As New MyToolBarButton
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnStampa As New MyToolBarButton
    Private ReadOnly tlbBtnVideo As New MyToolBarButton
    Private ReadOnly tlbBtnPdf As New MyToolBarButton
    Private ReadOnly tlbBtnWord As New MyToolBarButton
    Private ReadOnly tlbBtnPrimo As New MyToolBarButton
    Private ReadOnly tlbBtnPrecedente As New MyToolBarButton
    Private ReadOnly tlbBtnSuccessivo As New MyToolBarButton
    Private ReadOnly tlbBtnUltimo As New MyToolBarButton
    Private ReadOnly tlbBtnAllegati As New MyToolBarButton
    Private ReadOnly tlbBtnOpzioni As New MyToolBarButton
#End Region

    ''' <summary>
    ''' Attachments of the current quote; it is reset on every record load by
    ''' AggiornaVisualizzazione and written into the row's "Allegati" column only on SALVA.
    ''' </summary>
    Private AllegatiList As New Generic.List(Of Configurazioni.AllegatoClass)
    Private ReadOnly btnAnnulla As New MyButton
    ''' <summary>
    ''' Client code as it was when the code box gained focus; LostFocus compares against it to
    ''' decide whether a lookup is needed.
    ''' </summary>
    Private ClienteOld As String = String.Empty

    ''' <summary>
    ''' Gate for RicercaCliente: the lookup runs only when this is True, so merely tabbing through
    ''' the code box does not reload the client.
    ''' </summary>
    Private bRicercaCliente As Boolean = False

    Private ReadOnly GestionePreventivi As New Configurazioni.Preventivi
    Private ReadOnly GestioneClienti As New Configurazioni.Clienti
    Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori
    ''' <summary>
    ''' Row currently shown. It stays unset for a brand-new quote until the first successful save
    ''' assigns the row just added.
    ''' </summary>
    Private RowPreventivo As DataRow

#Region "Funzioni: Form"
    ''' <summary>
    ''' Set by the caller before showing the form; when True and the archive has rows, Load opens
    ''' the quote search instead of a blank quote.
    ''' </summary>
    Private _RicercaDaMenu As Boolean = False
    Public Property RicercaDaMenu() As Boolean
        Get
            Return _RicercaDaMenu
        End Get
        Set(ByVal value As Boolean)
            _RicercaDaMenu = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden combo bound to the quote list with ID as value; its selected index is the navigation
    ''' cursor, so the order of its items defines first, previous, next and last.
    ''' </summary>
    Private ReadOnly cmbMove As New ComboBox

    ''' <summary>
    ''' Attaches handlers, builds and lays out all controls while hidden, loads the data, and only
    ''' then shows the form, either in search mode or on a blank quote.
    ''' </summary>
    Private Sub Gestione_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The control fields are not declared WithEvents, so their events are wired here with
        ' AddHandler instead of Handles clauses.
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick

        AddHandler txtCodiceCliente.GotFocus, AddressOf txtCodiceCliente_GotFocus
        AddHandler txtCodiceCliente.LostFocus, AddressOf txtCodiceCliente_LostFocus
        AddHandler btnCliente.Click, AddressOf btnCliente_Click

        AddHandler btnRiferimento.Click, AddressOf btnRiferimento_Click
        AddHandler btnRiferimentoElimina.Click, AddressOf btnRiferimentoElimina_Click
        AddHandler btnImportCliente.Click, AddressOf btnImportCliente_Click

        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' Kept hidden while hundreds of layout changes run; it is made visible again as the last
        ' step of Load.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            ' Caption built from the translated text at index 851 followed by the version label
            ' and the application version in brackets.
            Me.Text = .DescrizioniInLingua(851) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' The client table feeds code lookup, the client search and the import button; the
        ' reference table feeds the reference description and its search.
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneClienti.LoadTable()

        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAmministratori.Load(False, False)

        ' The order of these Add calls is the order the buttons appear on the toolbar; the
        ' separator splits editing buttons from navigation and output buttons.
        With tlbStandard
            With .Buttons
                .Add(tlbBtnHelp)
                .Add(tlbBtnNuovo)
                .Add(tlbBtnSalva)
                .Add(tlbBtnAbbandona)
                .Add(tlbBtnElimina)

                .Add(tlbSep1)
                .Add(tlbBtnPrimo)
                .Add(tlbBtnPrecedente)
                .Add(tlbBtnSuccessivo)
                .Add(tlbBtnUltimo)
                .Add(tlbBtnTrova)

                .Add(tlbBtnVideo)
                .Add(tlbBtnStampa)
                .Add(tlbBtnAllegati)

                .Add(tlbBtnPdf)
                .Add(tlbBtnWord)

                .Add(tlbBtnOpzioni)
            End With
            .ImageList = ConfigurazioniSoftware.imlStandard

            ' Each button gets an image key from imlStandard, a translated tooltip index and the
            ' Tag string that drives the click dispatch.
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
            With tlbBtnNuovo
                .ImageKey = "NUOVO"
                .IndiceDescrizione = 41
                .Tag = "NUOVO"
            End With
            With tlbBtnSalva
                .ImageKey = "SALVA"
                .IndiceDescrizione = 42
                .Tag = "SALVA"
            End With
            With tlbBtnAbbandona
                .ImageKey = "ABBANDONA"
                .IndiceDescrizione = 43
                .Tag = "ABBANDONA"
            End With
            With tlbBtnElimina
                .ImageKey = "ELIMINA"
                .IndiceDescrizione = 44
                .Tag = "ELIMINA"
            End With

            tlbSep1.Style = ToolBarButtonStyle.Separator
            With tlbBtnTrova
                .ImageKey = "TROVA"
                .IndiceDescrizione = 45
                .Tag = "TROVA"
            End With
            With tlbBtnPrimo
                .ImageKey = "PRIMO"
                .IndiceDescrizione = 774
                .Tag = "PRIMO"
            End With
            With tlbBtnPrecedente
                .ImageKey = "PRECEDENTE"
                .IndiceDescrizione = 775
                .Tag = "PRECEDENTE"
            End With
            With tlbBtnSuccessivo
                .ImageKey = "SUCCESSIVO"
                .IndiceDescrizione = 776
                .Tag = "SUCCESSIVO"
            End With
            With tlbBtnUltimo
                .ImageKey = "ULTIMO"
                .IndiceDescrizione = 777
                .Tag = "ULTIMO"
            End With
            With tlbBtnAllegati
                .ImageKey = "ATTACH"
                .IndiceDescrizione = 1008
                ' The tag "ALLEGATI" differs from the image key; AggiornaVisualizzazione swaps
                ' this key to "ATTACHWD" when the shown quote has attachments and back to "ATTACH"
                ' otherwise.
                .Tag = "ALLEGATI"
            End With

            Me.Controls.Add(tlbStandard)

            With tlbBtnVideo
                .ImageKey = "VIDEO"
                .IndiceDescrizione = 93
                .Tag = "VIDEO"
            End With
            With tlbBtnStampa
                .ImageKey = "STAMPA"
                .IndiceDescrizione = 94
                .Tag = "STAMPA"
            End With
            With tlbBtnPdf
                .ImageKey = "PDF"
                .IndiceDescrizione = 783
                .Tag = "PDF"
            End With
            With tlbBtnWord
                .ImageKey = "WORD"
                .IndiceDescrizione = 1148
                .Tag = "WORD"
            End With

            With tlbBtnOpzioni
                .ImageKey = "OPZIONI"
                .IndiceDescrizione = 54
                .Tag = "OPZIONI"
            End With
        End With

        Me.Controls.Add(tlbStandard)

        ' Hidden, bound to the ID column. An empty value marks an unsaved quote: SALVA, ABBANDONA,
        ' ELIMINA, the exports and the import all test it.
        With txtID
            .DataField = "ID"
            .Visible = False
        End With
        Me.Controls.Add(txtID)

        '-----------------------Potenziale
        With panelPotenziale
            ' Panel rows set the vertical order; the date row below is placed at this panel's row
            ' plus one.
            .PosizioneRiga = 1
        End With
        Me.Controls.Add(panelPotenziale)

        With panelPotenziale_Row1
            .PosizioneRiga = 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        panelPotenziale.Controls.Add(panelPotenziale_Row1)

        With lblCodiceCliente
            .IndiceDescrizione = 99
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelPotenziale_Row1.Controls.Add(lblCodiceCliente)

        With txtCodiceCliente
            ' Each control takes the row of the one before it and the next column, so inserting a
            ' control means shifting the column of every later control in the row.
            .PosizioneRiga = lblCodiceCliente.PosizioneRiga
            .PosizioneColonna = lblCodiceCliente.PosizioneColonna + 1
            .DataField = "ClienteCodice"
            .Definisci_Limiti(9999999, 0, 0)
        End With
        panelPotenziale_Row1.Controls.Add(txtCodiceCliente)

        With btnCliente
            .PosizioneRiga = txtCodiceCliente.PosizioneRiga
            .PosizioneColonna = txtCodiceCliente.PosizioneColonna + 1
            ' Square button sized at 30 units times the screen scale factors; a factor of 1.5
            ' gives 45 by 45.
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images.Item("TROVA")
        End With
        panelPotenziale_Row1.Controls.Add(btnCliente)

        With lblRagioneSociale
            .IndiceDescrizione = 30
            .PosizioneRiga = lblCodiceCliente.PosizioneRiga
            .PosizioneColonna = btnCliente.PosizioneColonna + 1
        End With
        panelPotenziale_Row1.Controls.Add(lblRagioneSociale)

        With txtRagioneSociale
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga
            .PosizioneColonna = lblRagioneSociale.PosizioneColonna + 1
            .DataField = "RagioneSociale"
            .Definisci_MaxLenght(200)
            ' Widths are fractions of the primary screen width; on a 1920-pixel screen 0.35 gives
            ' 672.
            .Width = My.Computer.Screen.Bounds.Width * 0.35
        End With
        panelPotenziale_Row1.Controls.Add(txtRagioneSociale)

        '-----------------------Potenziale    Row2
        With panelPotenziale_Row2
            .PosizioneRiga = panelPotenziale_Row1.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        panelPotenziale.Controls.Add(panelPotenziale_Row2)

        With lblCodiceFiscale
            .IndiceDescrizione = 123
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelPotenziale_Row2.Controls.Add(lblCodiceFiscale)

        With txtCodiceFiscale
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = lblCodiceFiscale.PosizioneColonna + 1
            .DataField = "CodiceFiscale"
            .Definisci_MaxLenght(20)
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With
        panelPotenziale_Row2.Controls.Add(txtCodiceFiscale)

        With lblPartitaIva
            .IndiceDescrizione = 31
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = txtCodiceFiscale.PosizioneColonna + 1
        End With
        panelPotenziale_Row2.Controls.Add(lblPartitaIva)

        With txtPartitaIva
            .PosizioneRiga = lblPartitaIva.PosizioneRiga
            .PosizioneColonna = lblPartitaIva.PosizioneColonna + 1
            .DataField = "PartitaIVA"
            .Definisci_MaxLenght(20)
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With
        panelPotenziale_Row2.Controls.Add(txtPartitaIva)

        With lblRiferimento
            .IndiceDescrizione = 37
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = txtPartitaIva.PosizioneColonna + 1
        End With
        panelPotenziale_Row2.Controls.Add(lblRiferimento)

        ' Added to the outer panel rather than a row panel because it is invisible and only
        ' carries the bound value.
        With txtRiferimentoID
            .DataField = "AmministratoreID"
            .Visible = False
        End With
        panelPotenziale.Controls.Add(txtRiferimentoID)

        With txtRiferimento
            .PosizioneRiga = lblRiferimento.PosizioneRiga
            .PosizioneColonna = lblRiferimento.PosizioneColonna + 1
            ' A solid border makes this label look like an input box; with AutoSize off its width
            ' is the fixed 20 percent of the screen set below.
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
            .AutoSize = False
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        panelPotenziale_Row2.Controls.Add(txtRiferimento)

        ' The clear button comes before the search button in column order, so the search button is
        ' the rightmost control in the row.
        With btnRiferimentoElimina
            .PosizioneRiga = txtRiferimento.PosizioneRiga
            .PosizioneColonna = txtRiferimento.PosizioneColonna + 1
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images.Item("CANCELLA")
        End With
        panelPotenziale_Row2.Controls.Add(btnRiferimentoElimina)

        With btnRiferimento
            .PosizioneRiga = txtRiferimento.PosizioneRiga
            .PosizioneColonna = btnRiferimentoElimina.PosizioneColonna + 1
            .Height = 30 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Image = ConfigurazioniSoftware.imlStandard.Images.Item("TROVA")
        End With
        panelPotenziale_Row2.Controls.Add(btnRiferimento)

        '-----------------------Potenziale    Row3
        With panelPotenziale_Row3
            .PosizioneRiga = panelPotenziale_Row2.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        panelPotenziale.Controls.Add(panelPotenziale_Row3)

        With lblIndirizzo
            .IndiceDescrizione = 32
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelPotenziale_Row3.Controls.Add(lblIndirizzo)

        With txtIndirizzo
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = lblIndirizzo.PosizioneColonna + 1
            .DataField = "Indirizzo"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelPotenziale_Row3.Controls.Add(txtIndirizzo)

        With lblCap
            .IndiceDescrizione = 33
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            .PosizioneColonna = txtIndirizzo.PosizioneColonna + 1
        End With
        panelPotenziale_Row3.Controls.Add(lblCap)

        With txtCap
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = lblCap.PosizioneColonna + 1
            .DataField = "Cap"
            .Definisci_MaxLenght(10)
            .Width = My.Computer.Screen.Bounds.Width * 0.05
        End With
        panelPotenziale_Row3.Controls.Add(txtCap)

        With lblCitta
            .IndiceDescrizione = 34
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCap.PosizioneColonna + 1
        End With
        panelPotenziale_Row3.Controls.Add(lblCitta)

        With txtCitta
            .PosizioneRiga = lblCitta.PosizioneRiga
            .PosizioneColonna = lblCitta.PosizioneColonna + 1
            .DataField = "Citta"
            .Definisci_MaxLenght(55)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With
        panelPotenziale_Row3.Controls.Add(txtCitta)

        With lblProvincia
            .IndiceDescrizione = 35
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCitta.PosizioneColonna + 1
        End With
        panelPotenziale_Row3.Controls.Add(lblProvincia)

        With txtProvincia
            .PosizioneRiga = lblProvincia.PosizioneRiga
            .PosizioneColonna = lblProvincia.PosizioneColonna + 1
            .DataField = "Provincia"
            .Definisci_MaxLenght(5)
            .Width = My.Computer.Screen.Bounds.Width * 0.04
        End With
        panelPotenziale_Row3.Controls.Add(txtProvincia)

        '-----------------------Potenziale    Row4
        With panelPotenziale_Row4
            .PosizioneRiga = panelPotenziale_Row3.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        panelPotenziale.Controls.Add(panelPotenziale_Row4)

        With lblTelefono
            .IndiceDescrizione = 36
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelPotenziale_Row4.Controls.Add(lblTelefono)

        With txtTelefono
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = lblTelefono.PosizioneColonna + 1
            .DataField = "Telefono"
            .Definisci_MaxLenght(50)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelPotenziale_Row4.Controls.Add(txtTelefono)

        With lblFax
            .IndiceDescrizione = 38
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = txtTelefono.PosizioneColonna + 1
        End With
        panelPotenziale_Row4.Controls.Add(lblFax)

        With txtFax
            .PosizioneRiga = lblFax.PosizioneRiga
            .PosizioneColonna = lblFax.PosizioneColonna + 1
            .DataField = "Fax"
            .Definisci_MaxLenght(50)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelPotenziale_Row4.Controls.Add(txtFax)

        With lblMail
            .IndiceDescrizione = 39
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = txtFax.PosizioneColonna + 1
        End With
        panelPotenziale_Row4.Controls.Add(lblMail)

        With txtMail
            .PosizioneRiga = lblMail.PosizioneRiga
            .PosizioneColonna = lblMail.PosizioneColonna + 1
            .DataField = "Mail"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        panelPotenziale_Row4.Controls.Add(txtMail)

        With btnImportCliente
            ' Placed on the row after the fourth row panel; its horizontal position is computed
            ' later in ConfiguraOggetti to centre it in the panel.
            .PosizioneRiga = panelPotenziale_Row4.PosizioneRiga + 1
            .AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
            .AutoSize = True
            .IndiceDescrizione = 857
        End With
        panelPotenziale.Controls.Add(btnImportCliente)
        '-----------------------------------------------------------

        With lblData
            .IndiceDescrizione = 856
            ' One row below the whole client panel, starting again at column 1 on the form itself.
            .PosizioneRiga = panelPotenziale.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblData)
        With txtData
            .PosizioneRiga = lblData.PosizioneRiga
            .PosizioneColonna = lblData.PosizioneColonna + 1
            .DataField = "Data"
        End With
        Me.Controls.Add(txtData)

        With lblNumero
            .IndiceDescrizione = 852
            .PosizioneRiga = lblData.PosizioneRiga
            .PosizioneColonna = txtData.PosizioneColonna + 1
        End With
        Me.Controls.Add(lblNumero)
        With txtNumero
            .PosizioneRiga = lblNumero.PosizioneRiga
            .PosizioneColonna = lblNumero.PosizioneColonna + 1
            .DataField = "Numero"
            .Definisci_MaxLenght(500)
        End With
        Me.Controls.Add(txtNumero)


        ' No column is set for the label or the editor; ConfiguraOggetti later sets their Left
        ' values explicitly.
        With lblTestoPreventivo
            .IndiceDescrizione = 853
            .PosizioneRiga = lblData.PosizioneRiga + 1
        End With
        Me.Controls.Add(lblTestoPreventivo)

        With txtTestoPreventivo
            .PosizioneRiga = lblTestoPreventivo.PosizioneRiga
            .DataField = "TestoPreventivo"
            .Definisci_MaxLenght(10000)
            .Width = My.Computer.Screen.Bounds.Width * 0.8
            ' Fourteen times the editor's initial height, giving a multi-line editing area.
            .Height = .Height * 14
        End With
        Me.Controls.Add(txtTestoPreventivo)

        cmbMove.Visible = False
        Me.Controls.Add(cmbMove)

        ' Placed on the row after the quote text; ConfiguraOggetti right-aligns it and sizes the
        ' form around it.
        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = lblTestoPreventivo.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        ' Must run after every control has been added, because it measures widths and positions
        ' that only exist once the controls are placed.
        ConfiguraOggetti()

        '-Carica Lista Preventivi
        GestionePreventivi.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' The archive table is loaded first; the navigation combo is bound only when the archive
        ' file exists, otherwise it stays unbound until the first save binds it.
        GestionePreventivi.LoadTable()

        If FunzioniFiles.File.TestaEsistenza(GestionePreventivi.FileArchivio) Then
            cmbMove.DisplayMember = "ID"
            cmbMove.ValueMember = "ID"
            cmbMove.DataSource = GestionePreventivi.Load()
        End If

        ' With an empty archive a search would exit at once, so a blank quote is opened instead
        ' even when a menu search was requested.
        If RicercaDaMenu AndAlso GestionePreventivi.dtArchivio.Rows.Count > 0 Then
            '-Ricerca
            RicercaPreventivo()
        Else
            '-Nuovo
            FunzioniToolbar("NUOVO")
        End If

        '-Visibile
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Unsaved-changes flag. It is set by typing that changes the active control's text, by
    ''' reference and attachment edits, and is cleared after new, save, abandon, delete, navigation
    ''' and search.
    ''' </summary>
    Private bModifica As Boolean
    ''' <summary>
    ''' Enter acts as Tab everywhere except in the quote text editor, where it must still insert a
    ''' new line.
    ''' </summary>
    Private Sub Gestione_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        If Not Me.ActiveControl Is txtTestoPreventivo Then
            If e.KeyChar = Chr(13) Then
                SendKeys.Send(vbTab)
                Exit Sub
            End If
        End If

        ' Compares trimmed upper-case text, so changing only case or spacing does not mark the
        ' form as modified: "rossi " against "ROSSI" counts as equal.
        If Not bModifica Then
            With MyObjDefinition.objActiveControl
                If .Oggetto.Text.Trim.ToUpper <> .OldValue.Trim.ToUpper Then
                    bModifica = True
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Function keys mirror the toolbar: each configured key calls FunzioniToolbar with the same
    ''' code as the matching button.
    ''' </summary>
    Private Sub Gestione_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' The named help topic is opened only for Italian users; other languages get an empty
            ' topic.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Preventivi")
            Else
                ConfigurazioniSoftware.Help_Avvia("")
            End If

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            FunzioniToolbar("NUOVO")

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            FunzioniToolbar("SALVA")

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            FunzioniToolbar("ABBANDONA")

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            FunzioniToolbar("ELIMINA")

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca Then
            FunzioniToolbar("TROVA")

        End If
    End Sub
    ''' <summary>
    ''' With unsaved edits the user is asked to confirm; the default button is No, and No cancels
    ''' the close. Any close that goes ahead disposes the form.
    ''' </summary>
    Private Sub Gestione_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If bModifica Then

            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If

        End If

        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Releases the quote archive table owned by GestionePreventivi when the form goes away.
    ''' </summary>
    Private Sub Gestione_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        GestionePreventivi.dtArchivio.Dispose()
    End Sub
    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Final layout pass: after the standard positioning, it aligns the row panels, sizes the outer
    ''' panel to its widest row and right-aligns the number field, editor and cancel button to that
    ''' edge, then sizes and centres the form.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        Dim LeftMax As Integer

        panelPotenziale.Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' Appends the configured shortcut key in brackets to each translated tooltip, so the hint
        ' shows both the action and its key.
        tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        tlbBtnNuovo.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
        tlbBtnSalva.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        tlbBtnAbbandona.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        tlbBtnElimina.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"

        tlbBtnTrova.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")"

        panelPotenziale_Row1.Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        panelPotenziale_Row2.Left = panelPotenziale_Row1.Left
        panelPotenziale_Row3.Left = panelPotenziale_Row1.Left
        panelPotenziale_Row4.Left = panelPotenziale_Row1.Left

        txtNumero.Width = txtTestoPreventivo.Left + txtTestoPreventivo.Width - txtNumero.Left

        ' LeftMax becomes the right edge of the widest row panel. For rows ending at 800, 950, 700
        ' and 900 it is 950.
        LeftMax = panelPotenziale_Row1.Left + panelPotenziale_Row1.Width
        LeftMax = Math.Max(LeftMax, panelPotenziale_Row2.Left + panelPotenziale_Row2.Width)
        LeftMax = Math.Max(LeftMax, panelPotenziale_Row3.Left + panelPotenziale_Row3.Width)
        LeftMax = Math.Max(LeftMax, panelPotenziale_Row4.Left + panelPotenziale_Row4.Width)

        ' Adding the row inset again leaves a right margin equal to the left one: with a 10-unit
        ' inset and widest edge 950 the panel is 960 wide.
        panelPotenziale.Width = LeftMax + panelPotenziale_Row1.Left
        ' Centres the import button: a 960-wide panel and a 100-wide button give Left 430.
        btnImportCliente.Left = (panelPotenziale.Width - btnImportCliente.Width) / 2

        ' From here LeftMax is the panel's right edge in form coordinates, the line every lower
        ' control is stretched or aligned to.
        LeftMax = panelPotenziale.Left + panelPotenziale.Width

        lblTestoPreventivo.Left = lblData.Left
        ' The editor starts 20 scaled units to the right of its label.
        txtTestoPreventivo.Left = lblTestoPreventivo.Left + lblTestoPreventivo.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        ' The number field is stretched so its right edge meets the panel's right edge.
        txtNumero.Width = LeftMax - txtNumero.Left

        txtTestoPreventivo.Width = LeftMax - txtTestoPreventivo.Left
        btnAnnulla.Left = LeftMax - btnAnnulla.Width

        ' The form is sized from the cancel button's bottom-right corner plus a margin of 20
        ' scaled units on the right and 35 below.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + (35 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        ' The toolbar's tooltip area is pinned to the right end of the toolbar and given the
        ' toolbar's height.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub
#End Region
#Region "Funzioni-Funzioni:"
    ''' <summary>
    ''' Dispatches on the clicked button's Tag; editing and navigation tags go straight to
    ''' FunzioniToolbar, while output, help, options and attachments are handled here or forwarded.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "NUOVO"
                FunzioniToolbar("NUOVO")

            Case "SALVA"
                FunzioniToolbar("SALVA")

            Case "ABBANDONA"
                FunzioniToolbar("ABBANDONA")

            Case "ELIMINA"
                FunzioniToolbar("ELIMINA")

            Case "PRIMO"
                FunzioniToolbar("PRIMO")

            Case "PRECEDENTE"
                FunzioniToolbar("PRECEDENTE")

            Case "SUCCESSIVO"
                FunzioniToolbar("SUCCESSIVO")

            Case "ULTIMO"
                FunzioniToolbar("ULTIMO")

            Case "TROVA"
                FunzioniToolbar("TROVA")


            Case "WORD"
                ' Exports need a saved quote and no pending edits, because they read the stored
                ' record by ID rather than the form's fields.
                If txtID.Text.Length = 0 Then Exit Sub

                If bModifica Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(219), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else

                    Dim ExportData As New WordExport.ExportData
                    With ExportData
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        .ExportTemplate = WordExport.constExportTemplate.Nessuno
                        ' The wrapper carries the quote ID, not a client code, as the single entry
                        ' of the export's ID list.
                        Dim Cliente As New GenericListClass
                        Cliente.ID = Integer.Parse(txtID.Text)
                        .IDs.Add(Cliente)
                        ' The quote-specific folder is used when configured; an empty setting
                        ' falls back to the PDF folder.
                        If ConfigurazioniSoftware.CurrentOptions.Preventivo_Path.Length > 0 Then
                            .SavingPath = ConfigurazioniSoftware.CurrentOptions.Preventivo_Path

                        Else
                            .SavingPath = ConfigurazioniSoftware.PercorsoFilesPdf

                        End If

                        .ShowDialog()
                    End With

                    ExportData = Nothing

                End If

            Case "VIDEO", "STAMPA", "PDF"
                If txtID.Text.Length = 0 Then Exit Sub

                If bModifica Then
                    MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(219), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    Me.Cursor = Cursors.WaitCursor

                    ' Folder and sanitised quote number are concatenated directly with ".pdf", so
                    ' any path separator has to come from PercorsoFilesPdf.
                    Dim PercorsoFiles_Pdf As String = ConfigurazioniSoftware.PercorsoFilesPdf & FunzioniFiles.File.GetValidName(txtNumero.Text) & ".pdf"

                    '-Imposta Report
                    Dim Preventivo As Reports.ReportConfig_New = New Reports.ReportConfig_New
                    Dim Docs As New List(Of Configurazioni.DocumentoClass)
                    ' The report gets a one-item list built from the stored quote with the ID
                    ' shown in txtID.
                    Docs.Add(GestionePreventivi.GetPreventivo(Integer.Parse(txtID.Text)))

                    With Preventivo
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        .ReportName = "FATTURE"
                        .VisualizzaPagamenti = False
                        .DocumentiToPrint = Docs

                        ' VIDEO opens the report, PDF writes it to the computed file, and anything
                        ' else (STAMPA) prints it.
                        Select Case e.Button.Tag.ToString
                            Case "VIDEO"
                                .TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.APERTURA

                            Case "PDF"
                                .FileName = PercorsoFiles_Pdf
                                .TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.PDF

                            Case Else
                                .TipoDiStampa = Reports.ReportConfig_New.valTipoDiStampa.STAMPA

                        End Select

                        .ShowDialog()
                        .Dispose()
                    End With

                    Preventivo = Nothing

                    Me.Cursor = Cursors.Default

                    ' After a PDF export the user is told the full path of the file written.
                    If e.Button.Tag.ToString = "PDF" Then
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(197) & Environment.NewLine & PercorsoFiles_Pdf, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                End If

            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Preventivi")
                Else
                    ConfigurazioniSoftware.Help_Avvia("")
                End If

            Case "ALLEGATI"
                FunzioniToolbar("ALLEGATI")

            ' The options window is shown modeless and nothing is read back from it.
            Case "OPZIONI"
                With New Opzioni
                    .ConfigurazioniSoftware = ConfigurazioniSoftware

                    .Show()
                End With

        End Select

    End Sub

    ''' <summary>
    ''' Creates a new client from the header fields of a saved quote, after checking for existing
    ''' clients with the same VAT number or company name and asking before adding a possible
    ''' duplicate.
    ''' </summary>
    Private Sub btnImportCliente_Click(ByVal sender As Object, ByVal e As EventArgs)
        If txtID.Text.Length = 0 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor

        ' With an empty client table the import is refused with a message rather than proceeding.
        If GestioneClienti.dtArchivio.Rows.Count = 0 Then
            Me.Cursor = Cursors.Default
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(221), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim FindByPartitaIva As ClienteClass
        If txtPartitaIva.Text.Trim.Length > 0 Then
            FindByPartitaIva = GestioneClienti.GetCliente_ByPartitaIva(txtPartitaIva.Text.Trim)
            ' A returned client with Codice 0 means no match; any other code is a duplicate, and
            ' the confirmation defaults to No, which aborts the import.
            If FindByPartitaIva.Codice <> 0 Then
                If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(150) & Environment.NewLine & FindByPartitaIva.Codice.ToString & " - " & FindByPartitaIva.RagioneSociale & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
        End If

        ' The name check runs even after the user accepted a VAT duplicate, so a record matching
        ' both can prompt twice.
        Dim FindByRagioneSociale As ClienteClass
        If txtRagioneSociale.Text.Trim.Length > 0 Then
            FindByRagioneSociale = GestioneClienti.GetCliente_ByRagioneSociale(txtRagioneSociale.Text.Trim)
            If FindByRagioneSociale.Codice <> 0 Then
                If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(152) & Environment.NewLine & FindByRagioneSociale.Codice.ToString & " - " & FindByRagioneSociale.RagioneSociale & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If
        End If

        Dim NewCliente As New ClienteClass
        With NewCliente
            .RagioneSociale = txtRagioneSociale.Text
            .PartitaIVA = txtPartitaIva.Text
            .CodiceFiscale = txtCodiceFiscale.Text
            .Indirizzo = txtIndirizzo.Text
            .CAP = txtCap.Text
            .Citta = txtCitta.Text
            .Provincia = txtProvincia.Text
            .Telefono = txtTelefono.Text
            .Fax = txtFax.Text

            ' The reference is copied only when one is set; otherwise AmministratoreID is left at
            ' the new object's default.
            If txtRiferimentoID.Text.Length > 0 Then
                .AmministratoreID = Integer.Parse(txtRiferimentoID.Text)
            End If

            .Mail = txtMail.Text
        End With

        ' The new client is saved through GestioneClienti; the quote's own client code field is
        ' not changed by this.
        GestioneClienti.Save(NewCliente)

        Me.Cursor = Cursors.Default

        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(220), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub
#End Region
#Region "Funzioni-Funzioni: Riferimenti"
    ''' <summary>
    ''' Picks the reference through a search dialog. Selecting with no row means "create new": a
    ''' reference form is opened and waited on, then both reference lists are reloaded; selecting a
    ''' row copies its code and description and marks the quote modified.
    ''' </summary>
    Private Sub btnRiferimento_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' With no references loaded the search is not opened at all.
        If GestioneAmministratori.dtArchivio.Rows.Count = 0 Then Exit Sub

        Dim Ricerca As New Ricerca.Amministratori
        Me.Visible = False
        With Ricerca
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestioneAmministratori = GestioneAmministratori

            ' The current reference, if any, is passed so the search can highlight it.
            If txtRiferimentoID.Text.Length > 0 Then
                .CodiceEvidenziato = Integer.Parse(txtRiferimentoID.Text)
            End If

            .ShowDialog()

            If .bSeleziona Then
                If .RowRicerca Is Nothing Then
                    '-Nuovo Amministratore
                    Dim AmministratoreForm As New Amministratori.Scheda
                    AmministratoreForm.ConfigurazioniSoftware = ConfigurazioniSoftware
                    AmministratoreForm.IsOpen = True
                    AmministratoreForm.ShowCompleteTaskbar = False
                    AmministratoreForm.Show(Me)
                    ' The reference form is shown modeless, so this loop keeps pumping messages
                    ' until the form reports it has closed.
                    While AmministratoreForm.IsOpen
                        Application.DoEvents()
                    End While

                    AmministratoreForm = Nothing

                    ' Table and list are reloaded so the newly created reference is visible to
                    ' lookups and the next search; it is not assigned to this quote.
                    GestioneAmministratori.LoadTable()
                    GestioneAmministratori.Load(False, False)

                Else

                    ' The hidden code receives the selected Codice and the display label its
                    ' Descrizione; both must be set together to stay consistent.
                    txtRiferimentoID.Text = .RowRicerca.Item("Codice").ToString

                    txtRiferimento.Text = .RowRicerca.Item("Descrizione").ToString

                    bModifica = True

                End If

            End If

            .Dispose()

        End With
        Ricerca = Nothing

        Me.Visible = True

    End Sub
    ''' <summary>
    ''' Clears both the hidden code and its label and marks the quote modified; nothing happens when
    ''' no reference is set.
    ''' </summary>
    Private Sub btnRiferimentoElimina_Click(ByVal sender As Object, ByVal e As EventArgs)
        If txtRiferimentoID.Text.Length = 0 Then Exit Sub

        txtRiferimentoID.Text = String.Empty
        txtRiferimento.Text = String.Empty
        bModifica = True
    End Sub
#End Region

#Region "Funzioni: Controllo di Funzione"
    ''' <summary>
    ''' Central command handler shared by the toolbar, the function keys, Load and
    ''' RicercaPreventivo; every branch that discards the shown data first asks for confirmation
    ''' when bModifica is set.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione

            Case "NUOVO"
                ' Confirmation pattern used throughout: default button No, and answering No leaves
                ' the current data untouched.
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Cursors.WaitCursor

                'Nuovo
                ConfigurazioniSoftware.AzzeraForm(Me)
                ' After AzzeraForm txtID is empty, so AggiornaVisualizzazione resets attachments
                ' and icon without touching RowPreventivo.
                AggiornaVisualizzazione()

                txtRagioneSociale.Focus()
                bModifica = False

                Me.Cursor = Cursors.Default

            Case "SALVA"
                Me.Cursor = Cursors.WaitCursor

                ' An empty txtID means a new quote: a free number is written into txtID before
                ' SalvataggioDati so the ID goes into the newly added row; otherwise the shown row
                ' is updated.
                Dim row As DataRow
                If txtID.Text.Trim.Length = 0 Then
                    txtID.Text = GestionePreventivi.GetFreeNumber.ToString
                    row = GestionePreventivi.dtArchivio.Rows.Add
                Else
                    row = RowPreventivo
                End If

                ' On failure only a row added here is removed and txtID cleared; an existing row
                ' is kept so the quote remains editable.
                If Not ConfigurazioniSoftware.SalvataggioDati(Me, row) Then
                    If row IsNot RowPreventivo Then
                        GestionePreventivi.dtArchivio.Rows.Remove(row)
                        txtID.Text = String.Empty
                    End If
                    Me.Cursor = Cursors.Default

                    Exit Sub
                End If

                'Salvataggio Allegati
                row.Item("Allegati") = Me.AllegatiList

                GestionePreventivi.SaveTable()

                '-Carica Lista Movimenti per navigazione
                RowPreventivo = row
                If cmbMove.DataSource Is Nothing Then
                    cmbMove.DisplayMember = "ID"
                    cmbMove.ValueMember = "ID"
                End If
                cmbMove.DataSource = GestionePreventivi.Load
                ' Selecting by ID value positions the navigation cursor on the quote just saved;
                ' this parse relies on txtID holding a number at this point.
                cmbMove.SelectedValue = Integer.Parse(txtID.Text)


                bModifica = False

                Me.Cursor = Cursors.Default

            ' For a saved quote the form is refilled from RowPreventivo, dropping edits; for an
            ' unsaved one it is emptied.
            Case "ABBANDONA"
                Me.Cursor = Cursors.WaitCursor

                If Not txtID.Text.Length = 0 Then
                    '-Modifica
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    ConfigurazioniSoftware.RiempiForm(Me, RowPreventivo)

                Else
                    '-Nuovo
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    txtID.Text = String.Empty

                End If

                AggiornaVisualizzazione()
                bModifica = False

                Me.Cursor = Cursors.Default

            ' Requires a saved quote and a confirmation naming the company; then the current row
            ' is removed from the table, the form emptied and the table saved.
            Case "ELIMINA"
                If txtID.Text.Trim.Length = 0 Then Exit Sub

                If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(115) & " '" & txtRagioneSociale.Text.Trim & "'?", ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If

                Me.Cursor = Cursors.WaitCursor

                GestionePreventivi.dtArchivio.Rows.Remove(RowPreventivo)
                ConfigurazioniSoftware.AzzeraForm(Me)
                txtID.Text = String.Empty

                GestionePreventivi.SaveTable()

                AggiornaVisualizzazione()
                bModifica = False

                Me.Cursor = Cursors.Default

            ' Moves to the combo's first item and loads the row with that ID; the archive must
            ' have rows.
            Case "PRIMO"
                If GestionePreventivi.dtArchivio.Rows.Count = 0 Then Exit Sub

                If bModifica Then
                    '-Se in Modifica
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Cursors.WaitCursor

                'Primo
                ConfigurazioniSoftware.AzzeraForm(Me)
                ' The combo's value is the quote ID, which GetPreventivoRow turns back into a
                ' table row.
                cmbMove.SelectedIndex = 0

                RowPreventivo = GestionePreventivi.GetPreventivoRow(DirectCast(cmbMove.SelectedValue, Integer))

                ConfigurazioniSoftware.RiempiForm(Me, RowPreventivo)

                AggiornaVisualizzazione()

                bModifica = False

                Me.Cursor = Cursors.Default

            Case "PRECEDENTE"
                ' Going back is refused at index 0 and when the combo shows no text, which means
                ' there is no current position to move from.
                If GestionePreventivi.dtArchivio.Rows.Count = 0 OrElse cmbMove.SelectedIndex = 0 Then Exit Sub
                If cmbMove.Text.Trim.Length = 0 Then Exit Sub

                If bModifica Then
                    '-Se in Modifica
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Cursors.WaitCursor

                'Precendente
                Dim nInd As Integer = cmbMove.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbMove.SelectedIndex = 0
                cmbMove.SelectedIndex = nInd - 1

                RowPreventivo = GestionePreventivi.GetPreventivoRow(DirectCast(cmbMove.SelectedValue, Integer))

                ConfigurazioniSoftware.RiempiForm(Me, RowPreventivo)

                AggiornaVisualizzazione()

                bModifica = False

                Me.Cursor = Cursors.Default

            Case "SUCCESSIVO"
                ' Going forward is refused at the last item: with 10 items, index 9 is the end.
                If GestionePreventivi.dtArchivio.Rows.Count = 0 OrElse cmbMove.SelectedIndex = cmbMove.Items.Count - 1 Then Exit Sub
                If cmbMove.Text.Trim.Length = 0 Then Exit Sub

                If bModifica Then
                    '-Se in Modifica
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Cursors.WaitCursor

                'Successivo
                Dim nInd As Integer = cmbMove.SelectedIndex
                ConfigurazioniSoftware.AzzeraForm(Me)
                cmbMove.SelectedIndex = 0
                cmbMove.SelectedIndex = nInd + 1

                RowPreventivo = GestionePreventivi.GetPreventivoRow(DirectCast(cmbMove.SelectedValue, Integer))

                ConfigurazioniSoftware.RiempiForm(Me, RowPreventivo)

                AggiornaVisualizzazione()

                bModifica = False

                Me.Cursor = Cursors.Default

            Case "ULTIMO"
                If GestionePreventivi.dtArchivio.Rows.Count = 0 Then Exit Sub

                If bModifica Then
                    '-Se in Modifica
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Cursors.WaitCursor

                'Ultimo
                ConfigurazioniSoftware.AzzeraForm(Me)
                ' The last item is at Items.Count minus one.
                cmbMove.SelectedIndex = cmbMove.Items.Count - 1

                RowPreventivo = GestionePreventivi.GetPreventivoRow(DirectCast(cmbMove.SelectedValue, Integer))

                ConfigurazioniSoftware.RiempiForm(Me, RowPreventivo)

                AggiornaVisualizzazione()

                bModifica = False

                Me.Cursor = Cursors.Default

            ' Opens the quote search after confirming discarded edits; RicercaPreventivo does
            ' nothing when the archive is empty.
            Case "TROVA"
                '-Ricerca
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If

                RicercaPreventivo()

            ' The current attachment list goes to the dialog; on confirmation the returned list
            ' replaces it and the quote is marked modified. Nothing is written to the row until
            ' SALVA.
            Case "ALLEGATI"
                Dim Allegati As New Scanner.Allegati
                With Allegati
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .txtDescrizione.Text = txtRagioneSociale.Text
                    .AllegatiList = AllegatiList
                    .ShowDialog()

                    If .bSeleziona Then
                        AllegatiList = .AllegatiList
                        bModifica = True
                    End If
                    .Dispose()
                End With
                Allegati = Nothing

        End Select

    End Sub
    ''' <summary>
    ''' Refreshes what depends on the loaded data: attachments and their toolbar icon, the reference
    ''' description, and whether the reference buttons are usable.
    ''' </summary>
    Private Sub AggiornaVisualizzazione()
        AllegatiList = New Generic.List(Of Configurazioni.AllegatoClass)
        tlbBtnAllegati.ImageKey = "ATTACH"
        ' AndAlso short-circuits, so RowPreventivo is read only for a saved quote, and DBNull is
        ' ruled out before the cast to the attachment list.
        If Not txtID.Text.Length = 0 AndAlso Not RowPreventivo.Item("Allegati") Is DBNull.Value AndAlso CType(RowPreventivo.Item("Allegati"), Generic.List(Of Configurazioni.AllegatoClass)).Count > 0 Then
            AllegatiList = RowPreventivo.Item("Allegati")
            tlbBtnAllegati.ImageKey = "ATTACHWD"
        End If

        ' A reference code of 0 or empty shows no description; any positive code is looked up by
        ' ID to get its text.
        If txtRiferimentoID.Text.Length > 0 AndAlso Integer.Parse(txtRiferimentoID.Text) > 0 Then
            txtRiferimento.Text = GestioneAmministratori.GetAmministratore_ByParameter(Integer.Parse(txtRiferimentoID.Text), "", "", "", "", "").Descrizione
        Else
            txtRiferimento.Text = String.Empty
        End If

        ' The reference can be changed by hand only when no client is linked (empty or 0 code); a
        ' linked client's reference comes from the client record.
        If txtCodiceCliente.Text.Length = 0 OrElse Integer.Parse(txtCodiceCliente.Text) = 0 Then
            btnRiferimentoElimina.Visible = True
            btnRiferimento.Visible = True

        Else
            btnRiferimentoElimina.Visible = False
            btnRiferimento.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Opens the quote search with the current quote highlighted. A chosen row is reloaded by ID
    ''' from the table; choosing without a row starts a new quote. The form is hidden while the
    ''' dialog is open.
    ''' </summary>
    Private Sub RicercaPreventivo()
        If GestionePreventivi.dtArchivio.Rows.Count = 0 Then Exit Sub

        Dim Ricerca As New Ricerca.Preventivi
        Me.Visible = False
        With Ricerca
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestionePreventivi = GestionePreventivi
            If txtID.Text.Length > 0 Then
                .PreventivoEvidenziato = Integer.Parse(txtID.Text)
            End If

            .ShowDialog()

            If .bSeleziona Then

                If Not .RowPreventivo Is Nothing Then
                    ' The row is fetched again from GestionePreventivi by the selected ID, so the
                    ' form edits the archive's own row rather than the search's copy.
                    RowPreventivo = GestionePreventivi.GetPreventivoRow(DirectCast(.RowPreventivo.Item("ID"), Integer))

                    '-Prima Azzera Form
                    ConfigurazioniSoftware.AzzeraForm(Me)
                    txtID.Text = String.Empty

                    '-Ora Riempi
                    If Not RowPreventivo Is Nothing Then
                        ConfigurazioniSoftware.RiempiForm(Me, RowPreventivo)
                        ' Relies on RiempiForm having written the row's ID into txtID; txtID was
                        ' emptied just above, so an empty value here would make the parse fail.
                        cmbMove.SelectedValue = Integer.Parse(txtID.Text)
                        AggiornaVisualizzazione()
                    End If

                Else ' Nothing
                    '-Nuovo
                    FunzioniToolbar("NUOVO")

                End If

                ' Runs only when the user chose something; cancelling the search keeps the current
                ' data and its modified state.
                bModifica = False

            End If

            ' The form is made visible again whether or not a choice was made.
            Me.Visible = True

            .Dispose()

        End With

        Ricerca = Nothing
    End Sub

    ''' <summary>
    ''' Snapshot of the code on entry; the lookup flag is cleared so only a real change re-triggers
    ''' it.
    ''' </summary>
    Private Sub txtCodiceCliente_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        bRicercaCliente = False
        ClienteOld = txtCodiceCliente.Text.Trim
    End Sub
    ''' <summary>
    ''' RicercaCliente is always called, but it looks the client up only when the code changed; an
    ''' emptied code just makes the reference buttons visible again.
    ''' </summary>
    Private Sub txtCodiceCliente_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If txtCodiceCliente.Text.Trim <> ClienteOld Then
            bRicercaCliente = True
        End If
        RicercaCliente()
    End Sub
    Private Sub btnCliente_Click(ByVal sender As Object, ByVal e As EventArgs)
        TrovaCodiceCliente()
    End Sub
    ''' <summary>
    ''' Client search limited by ShowIfNotAttivo = False and without its toolbar; a selection writes
    ''' the code and forces the lookup immediately, then moves focus to the quote text.
    ''' </summary>
    Private Sub TrovaCodiceCliente()
        Dim Ricerca As New Ricerca.Clienti
        With Ricerca
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .ShowIfNotAttivo = False
            .GestioneClienti = GestioneClienti
            .VisualizzaToolBar = False

            .ShowDialog()

            If .bSeleziona Then
                txtCodiceCliente.Text = .RowCliente.Item("Codice").ToString

                bRicercaCliente = True
                RicercaCliente()

                txtTestoPreventivo.Focus()
            End If

            .Dispose()

        End With
        Ricerca = Nothing
    End Sub
    ''' <summary>
    ''' Resolves the client code. An empty code re-enables the reference buttons; an unknown code
    ''' (lookup returns Codice 0) warns and clears every header field and the reference; a known
    ''' code fills the header and the reference from the client and hides the reference buttons.
    ''' </summary>
    Private Sub RicercaCliente()
        If txtCodiceCliente.Text.Length = 0 Then
            btnRiferimento.Visible = True
            btnRiferimentoElimina.Visible = True

            Exit Sub
        End If

        If bRicercaCliente Then
            ' The code box is numeric, so Integer.Parse is applied directly to its text.
            Dim Cliente As ClienteClass = GestioneClienti.GetCliente_ByCodice(Integer.Parse(txtCodiceCliente.Text))

            If Cliente.Codice = 0 Then
                With ConfigurazioniSoftware
                    MessageBox.Show(.DescrizioniInLingua(130), .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End With

                txtCodiceCliente.Text = String.Empty
                txtRagioneSociale.Text = String.Empty
                txtCodiceFiscale.Text = String.Empty
                txtPartitaIva.Text = String.Empty
                txtIndirizzo.Text = String.Empty
                txtCap.Text = String.Empty
                txtCitta.Text = String.Empty
                txtProvincia.Text = String.Empty
                txtTelefono.Text = String.Empty
                txtFax.Text = String.Empty
                txtMail.Text = String.Empty
                ' The reference is cleared along with the header, so no reference from the
                ' rejected code remains.
                txtRiferimentoID.Text = String.Empty
                txtRiferimento.Text = String.Empty

                txtCodiceCliente.Focus()

            Else

                txtRagioneSociale.Text = Cliente.RagioneSociale
                txtCodiceFiscale.Text = Cliente.CodiceFiscale
                txtPartitaIva.Text = Cliente.PartitaIVA
                txtIndirizzo.Text = Cliente.Indirizzo
                txtCap.Text = Cliente.CAP
                txtCitta.Text = Cliente.Citta
                txtProvincia.Text = Cliente.Provincia
                txtTelefono.Text = Cliente.Telefono
                txtFax.Text = Cliente.Fax
                txtMail.Text = Cliente.Mail
                ' The reference is always taken from the client, overwriting any reference chosen
                ' by hand before the code was entered.
                txtRiferimentoID.Text = Cliente.AmministratoreID.ToString
                txtRiferimento.Text = GestioneAmministratori.GetAmministratore_ByParameter(Cliente.AmministratoreID, "", "", "", "", "").Descrizione

                btnRiferimentoElimina.Visible = False
                btnRiferimento.Visible = False

                txtTestoPreventivo.Focus()

            End If

        End If
    End Sub

#End Region

End Class
