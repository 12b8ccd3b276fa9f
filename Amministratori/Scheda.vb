''' <summary>
''' Edits administrator records one at a time in a form built entirely in code. A toolbar and
''' matching function keys offer new, save, discard, delete, first/previous/next/last, search and
''' attachments, and every action goes through FunzioniToolbar. The records live in
''' GestioneAmministratori.dtArchivio, and RowArchivio is the row on screen. A hidden combo bound to
''' the loaded list gives the order used for navigation, and a grid lists the customers returned for
''' the current code, where rows can be flagged for unlinking. bModifica tracks unsaved edits and
''' puts a discard prompt in front of every action that would replace the screen, while
''' bSalvataggioArchivio defers writing the administrator table until the form is disposed;
''' ConfigurazioniSoftware, RicercaDaMenu and ShowCompleteTaskbar are read in Form_Load, so they
''' must be set before the form loads.
''' </summary>
Public Class Scheda
    Inherits Configurazioni.MyForm


#Region "Oggetti della form"
    ''' <summary>
    ''' Shared settings object. Form_Load dereferences it on its first lines and passes it on to
    ''' both management objects, so it must be assigned before the form is loaded.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    ''' <summary>
    ''' When True and the archive has at least one row, Form_Load opens the search dialog instead of
    ''' showing the first record or a blank one.
    ''' </summary>
    Private _RicercaDaMenu As Boolean = False

    ''' <summary>
    ''' Each panel is one visual row of the record. Controls inside a panel use row 1 of that panel,
    ''' and the panels themselves are stacked as form rows 1 to 6 in Form_Load.
    ''' </summary>
    Private ReadOnly PanelRow1 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow2 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow3 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow4 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow5 As New Configurazioni.MyPanel
    Private ReadOnly PanelRow6 As New Configurazioni.MyPanel

    Private ReadOnly lblCodice As New Configurazioni.MyLabel
    ''' <summary>
    ''' Disabled, so the user never types a code. It is filled by RiempiForm when a record is
    ''' loaded, or by GetFreeNumber on the first save. Everywhere in this form, an empty txtCodice
    ''' means the screen holds a new, unsaved record.
    ''' </summary>
    Private ReadOnly txtCodice As New Configurazioni.MyNumericBox
    Private ReadOnly lblRagioneSociale As New Configurazioni.MyLabel
    Private ReadOnly lblCognome As New Configurazioni.MyLabel
    Private ReadOnly lblNome As New Configurazioni.MyLabel
    Private ReadOnly txtRagioneSociale As New Configurazioni.MyTextBox
    Private ReadOnly txtCognome As New Configurazioni.MyTextBox
    Private ReadOnly txtNome As New Configurazioni.MyTextBox

    Private ReadOnly lblCodiceFiscale As New Configurazioni.MyLabel
    Private ReadOnly lblPartitaIva As New Configurazioni.MyLabel
    Private ReadOnly txtCodiceFiscale As New Configurazioni.MyTextBox
    Private ReadOnly txtPartitaIva As New Configurazioni.MyTextBox

    Private ReadOnly lblIndirizzo As New Configurazioni.MyLabel
    Private ReadOnly lblCap As New Configurazioni.MyLabel
    Private ReadOnly lblCitta As New Configurazioni.MyLabel
    Private ReadOnly lblProvincia As New Configurazioni.MyLabel
    Private ReadOnly txtIndirizzo As New Configurazioni.MyTextBox
    Private ReadOnly txtCap As New Configurazioni.MyTextBox
    Private ReadOnly txtCitta As New Configurazioni.MyTextBox
    Private ReadOnly txtProvincia As New Configurazioni.MyTextBox

    Private ReadOnly lblTelefono As New Configurazioni.MyLabel
    Private ReadOnly lblFax As New Configurazioni.MyLabel
    Private ReadOnly lblMail As New Configurazioni.MyLabel
    Private ReadOnly lblNote As New Configurazioni.MyLabel
    Private ReadOnly txtTelefono As New Configurazioni.MyTextBox
    Private ReadOnly txtFax As New Configurazioni.MyTextBox
    Private ReadOnly txtMail As New Configurazioni.MyTextBox
    Private ReadOnly txtNote As New Configurazioni.MyTextBox

    ''' <summary>
    ''' Attachments of the record on screen. AggiornaVisualizzazione resets it and then reads it
    ''' from RowArchivio. The Allegati dialog may replace it. It is written back to the row's
    ''' Allegati column only when SALVA succeeds.
    ''' </summary>
    Private AllegatiList As New List(Of Configurazioni.AllegatoClass)

    ''' <summary>
    ''' Each button's Tag string is what tlbStandard_ButtonClick switches on, so a Tag must match a
    ''' Case there to do anything.
    ''' </summary>
    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbSep1 As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnNuovo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnSalva As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnAbbandona As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnElimina As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnTrova As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnVideo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnStampa As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnPrimo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnPrecedente As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnSuccessivo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnUltimo As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnAllegati As New Configurazioni.MyToolBarButton

    ''' <summary>
    ''' Closes the form through the normal closing path, so the unsaved-changes prompt still
    ''' applies. ConfiguraOggetti right-aligns it under the widest row.
    ''' </summary>
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton
#End Region

#Region "Oggetti e variabili private"
    ''' <summary>
    ''' Owns dtArchivio, the in-memory administrator table that every action reads and edits. The
    ''' same instance is handed to the search form, so the search sees rows added or removed here
    ''' before they are saved.
    ''' </summary>
    Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori
    Private ReadOnly GestioneClienti As New Configurazioni.Clienti

    ''' <summary>
    ''' Row of dtArchivio currently shown. Navigation, search and a successful save set it.
    ''' ABBANDONA refills the form from it, and AggiornaVisualizzazione reads its Allegati column.
    ''' Whenever txtCodice has text, this must be the row for that code.
    ''' </summary>
    Private RowArchivio As System.Data.DataRow

    ''' <summary>
    ''' Never shown. It is bound to the list returned by GestioneAmministratori.Load with Codice as
    ''' the value, and its SelectedIndex is the navigation position. SelectedValue gives the code
    ''' passed to GetAmministratoreRow. It is rebound after every save and delete so it stays in
    ''' step with dtArchivio.
    ''' </summary>
    Private ReadOnly cmbMuovi As New ComboBox

    Private ReadOnly gridClienti As New Configurazioni.MyDataGrid
    ''' <summary>
    ''' Local table behind the customer grid. Its Codice, RagioneSociale and Elimina columns are
    ''' created on the first refresh. A row with Elimina = True is hidden from the grid and unlinked
    ''' from this administrator at the next successful save.
    ''' </summary>
    Private dtClienti As New System.Data.DataTable
    Private ReadOnly gridClienti_colID As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridClienti_colRagioneSociale As New Configurazioni.MyDataGridTextColumn
    ''' <summary>
    ''' Hidden column that receives the True flag when the user confirms the delete button on a row.
    ''' </summary>
    Private ReadOnly gridClienti_colElimina As New Configurazioni.MyDataGridCheckBoxColumn
    Private ReadOnly gridClienti_colDeleteRow As New Configurazioni.MyDataGridDeleteRowColumn

    Private _CodiceSelezionato As Integer = 0

    ''' <summary>
    ''' Set by SALVA, whatever the save returns, and by ELIMINA. Form_Disposed writes dtArchivio to
    ''' storage only when this is True, so edits to the administrator table persist only when the
    ''' form is disposed.
    ''' </summary>
    Private bSalvataggioArchivio As Boolean = False
    ''' <summary>
    ''' True while the screen holds edits not yet saved. The key check, the grid delete button and
    ''' the attachments dialog set it. Every load, save, discard and delete clears it. Closing,
    ''' NUOVO, TROVA and navigation ask before discarding when it is set.
    ''' </summary>
    Private bModifica As Boolean
#End Region

#Region "Proprietà e variabili pubbliche"
    Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property
    Property RicercaDaMenu() As Boolean
        Get
            Return _RicercaDaMenu
        End Get
        Set(ByVal value As Boolean)
            _RicercaDaMenu = value
        End Set
    End Property
    Public Property CodiceSelezionato() As Integer
        Get
            Return _CodiceSelezionato
        End Get
        Set(ByVal value As Integer)
            _CodiceSelezionato = value
        End Set
    End Property
    ''' <summary>
    ''' Stays True until Form_FormClosing gets past the unsaved-changes prompt, then becomes False
    ''' just before the form disposes itself.
    ''' </summary>
    Public IsOpen As Boolean = True
    ''' <summary>
    ''' Read only during Form_Load. False hides Nuovo, Elimina, Trova and the four navigation
    ''' buttons. Unless the menu-search branch runs, Load then always starts on a blank new record.
    ''' </summary>
    Public ShowCompleteTaskbar As Boolean = True
#End Region


#Region "Inizializzazione"
    ''' <summary>
    ''' Builds the whole layout in code, wires the handlers, sizes the form, binds the navigation
    ''' list, and finally picks the start state: search, first record or new record. The form stays
    ''' hidden while all of this happens.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' AddHandler is required here because these controls are plain ReadOnly fields, not
        ' WithEvents, so a Handles clause cannot reach them.
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler gridClienti.ButtonClick, AddressOf gridClienti_ButtonClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        ' Hidden while controls are added and measured. It becomes visible only at the end of this
        ' method, or later through RicercaAmministratore when the search branch exits early.
        Me.Visible = False

        With ConfigurazioniSoftware
            Call .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(1341) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        ' Both objects need the settings before GestioneAmministratori.Load binds cmbMuovi below
        ' and before any customer query in AggiornaVisualizzazione.
        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware

        ' The order of addition is the left-to-right order on the bar: help, the four edit
        ' actions, a separator, navigation, then search, video, print and attachments.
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
            End With
            .ImageList = ConfigurazioniSoftware.imlStandard

            ' ImageKey picks the icon from imlStandard assigned above. IndiceDescrizione is the
            ' text index passed to the project's description lookup.
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
            With tlbBtnNuovo
                .ImageKey = "NUOVO"
                .IndiceDescrizione = 41
                .Tag = "NUOVO"
                .Visible = ShowCompleteTaskbar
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
                .Visible = ShowCompleteTaskbar
            End With
            tlbSep1.Style = Windows.Forms.ToolBarButtonStyle.Separator
            With tlbBtnTrova
                .ImageKey = "TROVA"
                .IndiceDescrizione = 45
                .Tag = "TROVA"
                .Visible = ShowCompleteTaskbar
            End With
            ' VIDEO and STAMPA are always hidden. Their shared Case in tlbStandard_ButtonClick
            ' only offers to discard edits.
            With tlbBtnVideo
                .ImageKey = "VIDEO"
                .IndiceDescrizione = 93
                .Tag = "VIDEO"
                .Visible = False
            End With
            With tlbBtnStampa
                .ImageKey = "STAMPA"
                .IndiceDescrizione = 46
                .Tag = "STAMPA"
                .Visible = False
            End With


            With tlbBtnPrimo
                .ImageKey = "PRIMO"
                .IndiceDescrizione = 774
                .Tag = "PRIMO"
                .Visible = ShowCompleteTaskbar
            End With
            With tlbBtnPrecedente
                .ImageKey = "PRECEDENTE"
                .IndiceDescrizione = 775
                .Tag = "PRECEDENTE"
                .Visible = ShowCompleteTaskbar
            End With
            With tlbBtnSuccessivo
                .ImageKey = "SUCCESSIVO"
                .IndiceDescrizione = 776
                .Tag = "SUCCESSIVO"
                .Visible = ShowCompleteTaskbar
            End With
            With tlbBtnUltimo
                .ImageKey = "ULTIMO"
                .IndiceDescrizione = 777
                .Tag = "ULTIMO"
                .Visible = ShowCompleteTaskbar
            End With

            ' Starts on the ATTACH icon. AggiornaVisualizzazione switches it to ATTACHWD while the
            ' record has at least one attachment, and back again otherwise.
            With tlbBtnAllegati
                .ImageKey = "ATTACH"
                .IndiceDescrizione = 1008
                .Tag = "ALLEGATI"
            End With
        End With
        Me.Controls.Add(tlbStandard)

        'Definizione Anagrafica
        With PanelRow1
            ' Each later panel takes the previous panel's row plus one. That gives form rows 1 to
            ' 6 for the panels, 7 for the notes, 8 for the customer grid and 9 for btnAnnulla.
            .PosizioneRiga = 1
            .BorderStyle = Windows.Forms.BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow1)
        With lblCodice
            .IndiceDescrizione = 29
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        PanelRow1.Controls.Add(lblCodice)
        With txtCodice
            .PosizioneRiga = lblCodice.PosizioneRiga
            .PosizioneColonna = 2
            .DataField = "Codice"
            ' Code field bound to the Codice column. It is filled by RiempiForm on load or from
            ' GetFreeNumber on the first save.
            .Definisci_Limiti(9999999, 0, 0)
            .Enabled = False
        End With
        PanelRow1.Controls.Add(txtCodice)
        With lblCognome
            .IndiceDescrizione = 860
            .PosizioneRiga = lblCodice.PosizioneRiga
            ' Columns chain left to right: each label takes the column after the previous box, and
            ' each box the column after its label. In this row that gives Codice label 1 and box
            ' 2, Cognome label 3 and box 4, Nome label 5 and box 6.
            .PosizioneColonna = txtCodice.PosizioneColonna + 1
        End With
        PanelRow1.Controls.Add(lblCognome)
        With txtCognome
            .PosizioneRiga = lblCognome.PosizioneRiga
            .PosizioneColonna = lblCognome.PosizioneColonna + 1
            .DataField = "Cognome"
            .Definisci_MaxLenght(100)
            ' Width is a fraction of the primary screen width. For example, 1920 pixels times 0.3
            ' gives 576 pixels. The product is a Double and is converted to the Integer width.
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        PanelRow1.Controls.Add(txtCognome)
        With lblNome
            .IndiceDescrizione = 861
            .PosizioneRiga = lblCodice.PosizioneRiga
            .PosizioneColonna = txtCognome.PosizioneColonna + 1
        End With
        PanelRow1.Controls.Add(lblNome)
        With txtNome
            .PosizioneRiga = lblNome.PosizioneRiga
            .PosizioneColonna = lblNome.PosizioneColonna + 1
            .DataField = "Nome"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        PanelRow1.Controls.Add(txtNome)
        With PanelRow2
            .PosizioneRiga = PanelRow1.PosizioneRiga + 1
            .BorderStyle = Windows.Forms.BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow2)
        With lblRagioneSociale
            .IndiceDescrizione = 30
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        PanelRow2.Controls.Add(lblRagioneSociale)
        With txtRagioneSociale
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga
            .PosizioneColonna = lblRagioneSociale.PosizioneColonna + 1
            .DataField = "RagioneSociale"
            .Definisci_MaxLenght(100)
        End With
        PanelRow2.Controls.Add(txtRagioneSociale)
        With PanelRow3
            .PosizioneRiga = PanelRow2.PosizioneRiga + 1
            .BorderStyle = Windows.Forms.BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow3)
        With lblCodiceFiscale
            .IndiceDescrizione = 123
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        PanelRow3.Controls.Add(lblCodiceFiscale)
        With txtCodiceFiscale
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = lblCodiceFiscale.PosizioneColonna + 1
            .DataField = "CodiceFiscale"
            .Definisci_MaxLenght(20)
            .Width = My.Computer.Screen.Bounds.Width * 0.1
        End With
        PanelRow3.Controls.Add(txtCodiceFiscale)
        With lblPartitaIva
            .IndiceDescrizione = 31
            .PosizioneRiga = lblCodiceFiscale.PosizioneRiga
            .PosizioneColonna = txtCodiceFiscale.PosizioneColonna + 1
        End With
        PanelRow3.Controls.Add(lblPartitaIva)
        With txtPartitaIva
            .PosizioneRiga = lblPartitaIva.PosizioneRiga
            .PosizioneColonna = lblPartitaIva.PosizioneColonna + 1
            .DataField = "PartitaIVA"
            .Definisci_MaxLenght(20)
            .Width = My.Computer.Screen.Bounds.Width * 0.1
        End With
        PanelRow3.Controls.Add(txtPartitaIva)
        With PanelRow4
            .PosizioneRiga = PanelRow3.PosizioneRiga + 1
            .BorderStyle = Windows.Forms.BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow4)
        With lblIndirizzo
            .IndiceDescrizione = 32
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        PanelRow4.Controls.Add(lblIndirizzo)
        With txtIndirizzo
            .PosizioneRiga = lblIndirizzo.PosizioneRiga
            ' Uses txtCodice's column, 2, so the address box lines up with the first box of row 1.
            .PosizioneColonna = txtCodice.PosizioneColonna
            .DataField = "Indirizzo"
            .Definisci_MaxLenght(100)
        End With
        PanelRow4.Controls.Add(txtIndirizzo)
        With PanelRow5
            .PosizioneRiga = PanelRow4.PosizioneRiga + 1
            .BorderStyle = Windows.Forms.BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow5)
        With lblCap
            .IndiceDescrizione = 33
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        PanelRow5.Controls.Add(lblCap)
        With txtCap
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = lblCap.PosizioneColonna + 1
            .DataField = "Cap"
            .Definisci_MaxLenght(10)
        End With
        PanelRow5.Controls.Add(txtCap)
        With lblCitta
            .IndiceDescrizione = 34
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCap.PosizioneColonna + 1
        End With
        PanelRow5.Controls.Add(lblCitta)
        With txtCitta
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = lblCitta.PosizioneColonna + 1
            .DataField = "Citta"
            .Definisci_MaxLenght(55)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        PanelRow5.Controls.Add(txtCitta)
        With lblProvincia
            .IndiceDescrizione = 35
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = txtCitta.PosizioneColonna + 1
        End With
        PanelRow5.Controls.Add(lblProvincia)
        With txtProvincia
            .PosizioneRiga = lblCap.PosizioneRiga
            .PosizioneColonna = lblProvincia.PosizioneColonna + 1
            .DataField = "Provincia"
            .Definisci_MaxLenght(5)
        End With
        PanelRow5.Controls.Add(txtProvincia)
        With PanelRow6
            .PosizioneRiga = PanelRow5.PosizioneRiga + 1
            .BorderStyle = Windows.Forms.BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
        End With
        Me.Controls.Add(PanelRow6)
        With lblTelefono
            .IndiceDescrizione = 36
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        PanelRow6.Controls.Add(lblTelefono)
        With txtTelefono
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = lblTelefono.PosizioneColonna + 1
            .DataField = "Telefono"
            .Definisci_MaxLenght(40)
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With
        PanelRow6.Controls.Add(txtTelefono)
        With lblFax
            .IndiceDescrizione = 38
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = txtTelefono.PosizioneColonna + 1
        End With
        PanelRow6.Controls.Add(lblFax)
        With txtFax
            .PosizioneRiga = lblFax.PosizioneRiga
            .PosizioneColonna = lblFax.PosizioneColonna + 1
            .DataField = "Fax"
            .Definisci_MaxLenght(40)
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With
        PanelRow6.Controls.Add(txtFax)
        With lblMail
            .IndiceDescrizione = 39
            .PosizioneRiga = lblTelefono.PosizioneRiga
            .PosizioneColonna = txtFax.PosizioneColonna + 1
        End With
        PanelRow6.Controls.Add(lblMail)
        With txtMail
            .PosizioneRiga = lblMail.PosizioneRiga
            .PosizioneColonna = lblMail.PosizioneColonna + 1
            .DataField = "Mail"
            .Definisci_MaxLenght(100)
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With
        PanelRow6.Controls.Add(txtMail)
        With lblNote
            .IndiceDescrizione = 40
            ' The notes label is not inside a panel. It sits directly on the form at row 7, one
            ' below PanelRow6.
            .PosizioneRiga = PanelRow6.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblNote)
        With txtNote
            .PosizioneRiga = lblNote.PosizioneRiga
            .PosizioneColonna = lblNote.PosizioneColonna + 1
            .DataField = "Note"
            ' Multiline, which is why Form_KeyPress leaves Enter alone inside this box instead of
            ' turning it into Tab.
            .Multiline = True
            .Definisci_MaxLenght(250)
            ' Matches the company-name box's width at this point and doubles the default height to
            ' show two lines.
            .Width = txtRagioneSociale.Width
            .Height *= 2
        End With
        Me.Controls.Add(txtNote)

        'Griglia clienti
        Call DefinizioneGrid()

        'ComboMuovi
        cmbMuovi.Visible = False
        ' Added to Controls even though it is hidden, so the combo is bound within this form.
        Me.Controls.Add(cmbMuovi)

        With btnAnnulla
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
            ' One row below the grid. DefinizioneGrid must therefore have set the grid's row
            ' before this line runs.
            .PosizioneRiga = gridClienti.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        ' Must run after every control and the grid have been added, because it reads their final
        ' Left, Width and Top to size and centre the form.
        ConfiguraOggetti()

        ' DisplayMember and ValueMember are set before DataSource, so the combo binds only once,
        ' with Codice as both the shown text and the value.
        cmbMuovi.DisplayMember = "Codice"
        cmbMuovi.ValueMember = "Codice"
        cmbMuovi.DataSource = GestioneAmministratori.Load(False, False)

        ' Example: with RicercaDaMenu False, ShowCompleteTaskbar True and three archive rows, the
        ' form opens on the first record; with zero rows it opens blank as NUOVO. The Exit Sub
        ' skips the final Visible = True, which RicercaAmministratore sets after a pick.
        If RicercaDaMenu AndAlso GestioneAmministratori.dtArchivio.Rows.Count > 0 Then
            ' Posted: the search runs once the form is shown, so that cancelling it can close the form.
            BeginInvoke(New MethodInvoker(AddressOf RicercaAmministratore))
            Exit Sub
        Else
            If ShowCompleteTaskbar Then
                If GestioneAmministratori.dtArchivio.Rows.Count > 0 Then
                    Call FunzioniToolbar("PRIMO")
                Else
                    Call FunzioniToolbar("NUOVO")
                End If
            Else
                Call FunzioniToolbar("NUOVO")
            End If
        End If

        Me.Visible = True
    End Sub
#End Region

#Region "Funzioni Form"
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter outside the notes box is turned into Tab, moving focus to the next field. Any
        ' other key queues the change check.
        If Me.ActiveControl IsNot txtNote Then
            If e.KeyChar = Chr(13) Then
                Windows.Forms.SendKeys.Send(Chr(9))
            Else
                If bModifica = False Then
                    ' Any other key marks the record as changed once the active field's text
                    ' differs from its OldValue. The test ignores case and surrounding spaces, so
                    ' "abc " against "ABC" counts as unchanged.
                    ' The comparison is queued so that it runs once the key has been applied to the field.
                    Me.BeginInvoke(New MethodInvoker(Sub()
                                                         If Configurazioni.MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper <> Configurazioni.MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper Then
                                                             bModifica = True
                                                         End If
                                                     End Sub))
                End If
            End If
        Else
            ' Inside the notes box, every key, Enter included, goes through the same deferred
            ' change check and nothing is converted.
            If bModifica = False Then
                Me.BeginInvoke(New MethodInvoker(Sub()
                                                     If Configurazioni.MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper <> Configurazioni.MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper Then
                                                         bModifica = True
                                                     End If
                                                 End Sub))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Function-key shortcuts mirroring the toolbar. Only the keys defined in Constants.Key are
    ''' handled. Help picks the topic name by the user's language, exactly as the HELP button does.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Anagrafica Amministratori")
            Else
                ConfigurazioniSoftware.Help_Avvia("Contact File")
            End If
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            Call FunzioniToolbar("NUOVO")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            Call FunzioniToolbar("SALVA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            Call FunzioniToolbar("ABBANDONA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            Call FunzioniToolbar("ELIMINA")
        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca Then
            Call FunzioniToolbar("TROVA")
        End If
    End Sub
    ''' <summary>
    ''' Runs for every close, including btnAnnulla and a cancelled search. The default button is No,
    ''' so Enter keeps the form open with its edits. Past the prompt, the form marks itself closed
    ''' and disposes itself.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If bModifica Then
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        IsOpen = False
        ' Disposing here raises Form_Disposed, which performs the deferred write of dtArchivio.
        Me.Dispose()
    End Sub
    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The table is written before it is disposed below, so the save still reads a live table.
        If bSalvataggioArchivio Then
            GestioneAmministratori.SaveTable()
        End If
        GestioneAmministratori.dtArchivio.Dispose()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sizes and places everything from the measured controls. Standard configuration comes first,
    ''' then the tooltips gain their shortcut names, the panels get a common left margin, and the
    ''' form grows to fit the widest element.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' The scaling factor applies to every pixel offset in this method. For example, a factor
        ' of 1.5 turns this 20-pixel extra into 30.
        gridClienti.Width += (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        ' Appends the shortcut key's enum name in brackets to each tooltip, for example " (F1)" if
        ' Constants.Key.Help were Keys.F1.
        tlbBtnHelp.ToolTipText += " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        tlbBtnNuovo.ToolTipText += " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
        tlbBtnSalva.ToolTipText += " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        tlbBtnAbbandona.ToolTipText += " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        tlbBtnElimina.ToolTipText += " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"
        tlbBtnTrova.ToolTipText += " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")"

        ' All six panels share the same left margin, 10 pixels times the width factor.
        PanelRow1.Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        PanelRow2.Left = PanelRow1.Left
        PanelRow3.Left = PanelRow1.Left
        PanelRow4.Left = PanelRow1.Left
        PanelRow5.Left = PanelRow1.Left
        PanelRow6.Left = PanelRow1.Left

        Dim Pos As Integer
        ' Pos becomes the right edge of the widest element: the company-name box, each panel and
        ' the grid. Example: panel edges of 700 and 850 pixels and a grid edge of 900 give Pos =
        ' 900.
        With txtRagioneSociale
            Pos = .Left + .Width
        End With
        Pos = Math.Max(Pos, PanelRow1.Left + PanelRow1.Width)
        Pos = Math.Max(Pos, PanelRow2.Left + PanelRow2.Width)
        Pos = Math.Max(Pos, PanelRow3.Left + PanelRow3.Width)
        Pos = Math.Max(Pos, PanelRow4.Left + PanelRow4.Width)
        Pos = Math.Max(Pos, PanelRow5.Left + PanelRow5.Width)
        Pos = Math.Max(Pos, PanelRow6.Left + PanelRow6.Width)
        Pos = Math.Max(Pos, gridClienti.Left + gridClienti.Width)

        ' Right-aligns the cancel button on Pos. With Pos 900 and a 75-pixel button, its Left is
        ' 825.
        btnAnnulla.Left = Pos - btnAnnulla.Width

        ' The form gets a 20-pixel right margin and a 45-pixel bottom margin, both scaled.
        ' Continuing the example at factor 1: 825 + 75 + 20 = 920 wide.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)


        ' Centres the grid in the final form width. With a 920-pixel form and a 700-pixel grid,
        ' Left is 110. The Double quotient is converted to Integer.
        gridClienti.Left = (Me.Width - gridClienti.Width) / 2

        ' Places the toolbar's tooltip area flush with the form's right edge and gives it the
        ' bar's height.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height
        Me.CenterToScreen()
    End Sub
#End Region

#Region "Funzioni Oggetti"
    ''' <summary>
    ''' Sets up the customer grid as read-only: no add, no delete, no editing, with the code and
    ''' name columns locked. The only action on it is the always-visible delete button, which flags
    ''' a row rather than removing it.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With gridClienti_colID
            .IndiceDescrizione = 29
            .DataField = "Codice"
            .Width = My.Computer.Screen.Bounds.Width * 0.04
        End With
        With gridClienti_colRagioneSociale
            .IndiceDescrizione = 30
            .DataField = "RagioneSociale"
            .Width = My.Computer.Screen.Bounds.Width * 0.35
        End With
        With gridClienti_colElimina
            .DataField = "Elimina"
            .Visibile = False
        End With

        With gridClienti
            ' Depends on lblNote's row, so it must be called after the notes label is defined.
            ' btnAnnulla in turn uses this row.
            .PosizioneRiga = lblNote.PosizioneRiga + 1
            ' At most 10 rows are visible before the grid scrolls.
            .MaxRow = 10
            .AllowDelete = False
            .AllowAddNew = False
            .EditActive = False
            .Columns.Add(gridClienti_colID)
            .Columns.Add(gridClienti_colRagioneSociale)
            .Columns.Add(gridClienti_colElimina)
            .Columns.Add(gridClienti_colDeleteRow)
            With .Splits(0)
                .DisplayColumns(gridClienti_colDeleteRow).ButtonAlways = True
                .DisplayColumns(gridClienti_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
                .DisplayColumns(gridClienti_colID).Locked = True
                .DisplayColumns(gridClienti_colRagioneSociale).Locked = True
            End With
        End With
        Me.Controls.Add(gridClienti)
    End Sub
    ''' <summary>
    ''' Rebuilds the customer grid and the attachment state for the record on screen. A blank code
    ''' gives an empty grid and no attachments. Call it after RowArchivio and txtCodice have been
    ''' set for the current record.
    ''' </summary>
    Private Sub AggiornaVisualizzazione()
        ' Hidden during the rebuild so the grid is not redrawn for each added row.
        gridClienti.Visible = False
        ' Clearing the rows also drops any Elimina flags not yet saved, which is how ABBANDONA and
        ' navigation discard pending unlinks.
        dtClienti.Rows.Clear()
        With dtClienti.Columns
            ' Columns are created only on the first call. Later calls reuse them.
            If .Count = 0 Then
                .Add("Codice", GetType(Integer))
                .Add("RagioneSociale", GetType(String))
                .Add("Elimina", GetType(Boolean))
            End If
        End With

        ' Attachments and icon are reset first, so a blank record, or a record with a null or
        ' empty Allegati value, ends with an empty list and the ATTACH icon.
        AllegatiList = New List(Of Configurazioni.AllegatoClass)
        tlbBtnAllegati.ImageKey = "ATTACH"
        If txtCodice.Text.Length > 0 Then
            ' Lists the customers returned by GestioneClienti.Load, with the current code among
            ' its arguments. Each starts unflagged.
            For Each Attivita As Configurazioni.ClienteClass In GestioneClienti.Load("RagioneSociale", False, False, False, Integer.Parse(txtCodice.Text), False)
                Dim Row As DataRow = dtClienti.Rows.Add
                Row("Codice") = Attivita.Codice
                Row("RagioneSociale") = Attivita.RagioneSociale
                Row("Elimina") = False
            Next
            ' The Allegati column holds the list object itself. A DBNull value or an empty list
            ' leaves the reset state in place.
            If RowArchivio("Allegati") IsNot DBNull.Value Then
                If CType(RowArchivio("Allegati"), List(Of Configurazioni.AllegatoClass)).Count > 0 Then
                    AllegatiList = CType(RowArchivio("Allegati"), List(Of Configurazioni.AllegatoClass))
                    tlbBtnAllegati.ImageKey = "ATTACHWD"
                End If
            End If
        End If

        ' The view shows only rows whose Elimina is False. Setting the flag therefore hides a row
        ' at once while it stays in dtClienti for SALVA to find.
        Dim dv As New DataView(dtClienti, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)
        gridClienti.SetDataBinding(dv, String.Empty, True)

        gridClienti.Visible = True
    End Sub

    ''' <summary>
    ''' Handles only the delete-row column, and only when the grid has rows. The current row is
    ''' highlighted while the question is shown, then the previous marquee style is restored. On
    ''' Yes, the hidden Elimina cell of that row becomes True.
    ''' </summary>
    Private Sub gridClienti_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        If e.Column.DataColumn Is gridClienti_colDeleteRow AndAlso gridClienti.RowCount > 0 Then
            Dim Style As C1.Win.C1TrueDBGrid.MarqueeEnum = gridClienti.MarqueeStyle
            gridClienti.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                With gridClienti_colElimina
                    .Value = True
                End With
            End If
            gridClienti.MarqueeStyle = Style
            ' Commits the cell change to the bound DataView, which then filters the flagged row
            ' out.
            gridClienti.UpdateData()
            bModifica = True
        End If
    End Sub
#End Region

#Region "Funzioni toolbar"
    ''' <summary>
    ''' Maps the clicked button's Tag to FunzioniToolbar. HELP opens the topic chosen by language,
    ''' and VIDEO and STAMPA are handled here.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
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
            ' These buttons are hidden, and this branch only offers to drop unsaved edits. On Yes,
            ' a coded record is refilled from RowArchivio, and a blank one is cleared.
            Case "VIDEO", "STAMPA"
                Me.Cursor = Windows.Forms.Cursors.WaitCursor
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Me.Cursor = Windows.Forms.Cursors.Default
                        Exit Sub
                    Else
                        If txtCodice.Text.Length > 0 Then
                            Call ConfigurazioniSoftware.AzzeraForm(Me)
                            Call ConfigurazioniSoftware.RiempiForm(Me, RowArchivio)
                        Else
                            Call ConfigurazioniSoftware.AzzeraForm(Me)
                            txtCodice.Text = String.Empty
                        End If
                        bModifica = False
                    End If
                End If
                Me.Cursor = Windows.Forms.Cursors.Default
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Anagrafica Amministratori")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Contact File")
                End If
            Case "ALLEGATI"
                FunzioniToolbar("ALLEGATI")
        End Select
    End Sub

    ''' <summary>
    ''' Runs every record action by its code string. Each action that replaces the screen asks first
    ''' when bModifica is set, and ends by clearing bModifica and restoring the cursor.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case "NUOVO"
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor
                ' Clears the fields and the code, rebuilds the empty grid, and puts focus on the
                ' company name, ready for typing.
                Call ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                AggiornaVisualizzazione()
                txtRagioneSociale.Focus()
                bModifica = False
                Me.Cursor = Windows.Forms.Cursors.Default
            Case "SALVA"
                ' Duplicate checks run only for a new record, and only when the archive already
                ' has rows. Each filled identifier is looked up in turn: VAT number, fiscal code,
                ' company name, then surname with first name. For any hit, answering No cancels
                ' the whole save.
                If txtCodice.Text.Trim.Length = 0 AndAlso GestioneAmministratori.dtArchivio.Rows.Count > 0 Then
                    Dim AmministratoreRicercato As Configurazioni.AmministratoreClass
                    If txtPartitaIva.Text.Trim.Length > 0 Then
                        AmministratoreRicercato = GestioneAmministratori.GetAmministratore_ByParameter(0, Nothing, Nothing, Nothing, txtPartitaIva.Text.Trim, String.Empty)
                        ' A returned Codice above zero is treated as an existing administrator
                        ' with that value. The message shows its code and description.
                        If AmministratoreRicercato.Codice > 0 Then
                            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(272) & Environment.NewLine & AmministratoreRicercato.Codice.ToString & " - " & AmministratoreRicercato.Descrizione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                Exit Sub
                            End If
                        End If
                    End If

                    If txtCodiceFiscale.Text.Trim.Length > 0 Then
                        AmministratoreRicercato = GestioneAmministratori.GetAmministratore_ByParameter(0, Nothing, Nothing, Nothing, Nothing, txtCodiceFiscale.Text.Trim)
                        If AmministratoreRicercato.Codice > 0 Then
                            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(274) & Environment.NewLine & AmministratoreRicercato.Codice.ToString & " - " & AmministratoreRicercato.Descrizione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                Exit Sub
                            End If
                        End If
                    End If

                    If txtRagioneSociale.Text.Trim.Length > 0 Then
                        AmministratoreRicercato = GestioneAmministratori.GetAmministratore_ByParameter(0, txtRagioneSociale.Text.Trim, "", "", "", "")
                        If AmministratoreRicercato.Codice > 0 Then
                            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(273) & Environment.NewLine & AmministratoreRicercato.Codice.ToString & " - " & AmministratoreRicercato.Descrizione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                Exit Sub
                            End If
                        End If
                    End If

                    ' The name check needs both surname and first name. One alone is not looked
                    ' up.
                    If txtCognome.Text.Trim.Length > 0 AndAlso txtNome.Text.Trim.Length > 0 Then
                        AmministratoreRicercato = GestioneAmministratori.GetAmministratore_ByParameter(0, Nothing, txtCognome.Text.Trim, txtNome.Text.Trim, "", "")
                        If AmministratoreRicercato.Codice > 0 Then
                            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(275) & Environment.NewLine & AmministratoreRicercato.Codice.ToString & " - " & AmministratoreRicercato.Descrizione & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(151), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor
                Dim Row As DataRow

                ' A new record takes the next free code and a fresh row in dtArchivio. An existing
                ' record is written back into RowArchivio.
                If txtCodice.Text.Trim.Length = 0 Then
                    txtCodice.Text = GestioneAmministratori.GetFreeNumber.ToString
                    Row = GestioneAmministratori.dtArchivio.Rows.Add
                Else
                    Row = RowArchivio
                End If


                ' SalvataggioDati returns True when the form's values were stored into Row. Only
                ' then are attachments stored, customers unlinked and the navigation list rebuilt.
                If ConfigurazioniSoftware.SalvataggioDati(Me, Row) Then
                    Row("Allegati") = AllegatiList
                    RowArchivio = Row
                    ' Customers flagged in the grid are unlinked from this administrator.
                    Dim Scollegati() As DataRow = dtClienti.Select("Elimina = True")
                    For Each RigaCliente As DataRow In Scollegati
                        ' Looks up each flagged customer's row by its Codice and sets
                        ' AmministratoreID to 0 there.
                        GestioneClienti.GetClienteRow(RigaCliente("Codice"))("AmministratoreID") = 0
                    Next
                    ' The customer table is saved, and the grid rebuilt, only when at least one
                    ' customer was unlinked.
                    If Scollegati.Length > 0 Then
                        GestioneClienti.SaveTable()
                        AggiornaVisualizzazione()
                    End If
                    bModifica = False

                    If cmbMuovi.DataSource Is Nothing Then
                        cmbMuovi.DisplayMember = "Codice"
                        cmbMuovi.ValueMember = "Codice"
                    End If
                    ' Rebinding picks up a newly added row. Setting Text to the saved code then
                    ' selects it, so PRECEDENTE and SUCCESSIVO step from the record just saved.
                    cmbMuovi.DataSource = GestioneAmministratori.Load(False, False)
                    cmbMuovi.Text = txtCodice.Text
                ElseIf Row IsNot RowArchivio Then
                    ' The row added above for a new record is taken out again and the code
                    ' cleared, so a retry starts from a fresh row.
                    GestioneAmministratori.dtArchivio.Rows.Remove(Row)
                    txtCodice.Text = String.Empty
                End If
                ' Set whether the save succeeded or not, so Form_Disposed always writes dtArchivio
                ' once SALVA has been used.
                bSalvataggioArchivio = True
                Me.Cursor = Windows.Forms.Cursors.Default
            Case "ABBANDONA"
                Me.Cursor = Windows.Forms.Cursors.WaitCursor
                ' A record with a code is reloaded from RowArchivio and its customer grid
                ' refreshed. A record without one is cleared, its attachments too.
                If txtCodice.Text.Length > 0 Then
                    Call ConfigurazioniSoftware.AzzeraForm(Me)
                    Call ConfigurazioniSoftware.RiempiForm(Me, RowArchivio)
                Else
                    Call ConfigurazioniSoftware.AzzeraForm(Me)
                    txtCodice.Text = String.Empty
                End If
                AggiornaVisualizzazione()
                ' Cleared after the reload, because RiempiForm and the grid rebuild restore the
                ' saved state.
                bModifica = False
                Me.Cursor = Windows.Forms.Cursors.Default
            Case "ELIMINA"
                ' Only a record that already has a code can be deleted. On a blank record the
                ' action does nothing.
                If txtCodice.Text.Trim.Length = 0 Then
                    Exit Sub
                End If

                'Parametro Amministratori
                Dim RagioneSociale As String = String.Empty
                ' The confirmation names the record by company name, or failing that by surname
                ' and first name joined with one space.
                If txtRagioneSociale.Text.Trim.Length > 0 Then
                    RagioneSociale = txtRagioneSociale.Text.Trim
                Else
                    RagioneSociale = txtCognome.Text.Trim & " " & txtNome.Text.Trim
                End If

                With ConfigurazioniSoftware
                    ' No is the default button, so Enter cancels the delete.
                    If MessageBox.Show(.DescrizioniInLingua(276) & " '" & RagioneSociale & "'?", .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End With

                Me.Cursor = Windows.Forms.Cursors.WaitCursor
                ' The row leaves dtArchivio in memory only. In this form, SaveTable is called only
                ' from Form_Disposed, and only when bSalvataggioArchivio is set. The navigation
                ' list is reloaded without it.
                GestioneAmministratori.dtArchivio.Rows.Remove(RowArchivio)
                ' The list is rebound without the removed row, and the form is left blank as a new
                ' record.
                cmbMuovi.DataSource = GestioneAmministratori.Load(False, False)
                Call ConfigurazioniSoftware.AzzeraForm(Me)
                txtCodice.Text = String.Empty
                AggiornaVisualizzazione()
                bModifica = False
                bSalvataggioArchivio = True
                Me.Cursor = Windows.Forms.Cursors.Default
            Case "PRIMO"
                ' With no rows, nothing happens. Otherwise, answering No to the discard prompt
                ' keeps the current edits.
                If GestioneAmministratori.dtArchivio.Rows.Count > 0 AndAlso bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If

                If GestioneAmministratori.dtArchivio.Rows.Count > 0 Then
                    Me.Cursor = Windows.Forms.Cursors.WaitCursor
                    Call ConfigurazioniSoftware.AzzeraForm(Me)
                    ' Index 0 of the bound list is the first record. Its code, read from
                    ' SelectedValue, fetches the matching row.
                    cmbMuovi.SelectedIndex = 0
                    RowArchivio = GestioneAmministratori.GetAmministratoreRow(cmbMuovi.SelectedValue)
                    ConfigurazioniSoftware.RiempiForm(Me, RowArchivio)
                    AggiornaVisualizzazione()

                    bModifica = False
                    Me.Cursor = Windows.Forms.Cursors.Default
                End If
            Case "PRECEDENTE"
                ' Leaves without moving when the archive is empty, when already on the first
                ' entry, when the combo shows no code (as on a new record), or when the user keeps
                ' the edits.
                If GestioneAmministratori.dtArchivio.Rows.Count = 0 OrElse cmbMuovi.SelectedIndex = 0 OrElse cmbMuovi.Text.Trim.Length = 0 OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor
                ' The current position is read before the form is cleared and the index reset.
                ' Example: from index 3, the record at index 2 is loaded.
                Dim Index As Integer = cmbMuovi.SelectedIndex
                Call ConfigurazioniSoftware.AzzeraForm(Me)
                cmbMuovi.SelectedIndex = 0
                cmbMuovi.SelectedIndex = Index - 1
                RowArchivio = GestioneAmministratori.GetAmministratoreRow(cmbMuovi.SelectedValue)
                ConfigurazioniSoftware.RiempiForm(Me, RowArchivio)
                AggiornaVisualizzazione()

                bModifica = False
                Me.Cursor = Windows.Forms.Cursors.Default
            Case "SUCCESSIVO"
                ' Mirrors PRECEDENTE. It stops on the last entry, at Items.Count - 1, so with 5
                ' entries it never goes past index 4.
                If GestioneAmministratori.dtArchivio.Rows.Count = 0 OrElse cmbMuovi.SelectedIndex = cmbMuovi.Items.Count - 1 OrElse cmbMuovi.Text.Trim.Length = 0 OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor
                Dim Index As Integer = cmbMuovi.SelectedIndex
                Call ConfigurazioniSoftware.AzzeraForm(Me)
                cmbMuovi.SelectedIndex = 0
                cmbMuovi.SelectedIndex = Index + 1
                RowArchivio = GestioneAmministratori.GetAmministratoreRow(cmbMuovi.SelectedValue)
                ConfigurazioniSoftware.RiempiForm(Me, RowArchivio)
                AggiornaVisualizzazione()

                bModifica = False
                Me.Cursor = Windows.Forms.Cursors.Default
            Case "ULTIMO"
                If GestioneAmministratori.dtArchivio.Rows.Count = 0 OrElse (bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No) Then
                    Exit Sub
                End If

                Me.Cursor = Windows.Forms.Cursors.WaitCursor
                Call ConfigurazioniSoftware.AzzeraForm(Me)
                ' Jumps straight to index Items.Count - 1 and loads that record the same way as
                ' the other moves.
                cmbMuovi.SelectedIndex = cmbMuovi.Items.Count - 1
                RowArchivio = GestioneAmministratori.GetAmministratoreRow(cmbMuovi.SelectedValue)
                ConfigurazioniSoftware.RiempiForm(Me, RowArchivio)
                AggiornaVisualizzazione()

                bModifica = False
                Me.Cursor = Windows.Forms.Cursors.Default
            Case "TROVA"
                If bModifica Then
                    If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                End If
                ' bModifica is reset before the search because the user has already agreed to
                ' drop the edits, whatever the search returns: cancelling it closes the form
                ' without asking again.
                bModifica = False
                ' The search loads the chosen record itself. It starts a new record when no row
                ' comes back, and closes the form when the dialog is dismissed.
                Call RicercaAmministratore()
            ' Opens the attachments dialog on the current list, with the company name as its
            ' description. The list is replaced, and the record marked changed, only when the
            ' dialog ends with bSeleziona. It reaches the row only at the next save.
            Case "ALLEGATI"
                Dim frmAllegato As New Allegati
                With frmAllegato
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
        End Select
    End Sub
    ''' <summary>
    ''' Shows the administrator search as a modal dialog over the shared management object. An
    ''' archive with no rows makes this do nothing.
    ''' </summary>
    Private Sub RicercaAmministratore()
        If GestioneAmministratori.dtArchivio.Rows.Count = 0 Then Exit Sub

        Dim FormRicerca As New Ricerca.Amministratori
        With FormRicerca
            ' This form is hidden while the search is open. It reappears only after a selection,
            ' since a dismissed search closes it.
            Me.Visible = False
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestioneAmministratori = GestioneAmministratori
            If txtCodice.Text.Length > 0 Then
                ' The record on screen, if it has a code, is passed so the dialog can highlight
                ' it.
                .CodiceEvidenziato = Integer.Parse(txtCodice.Text)
            End If

            .ShowDialog()
            ' bSeleziona distinguishes a confirmed choice from a dismissed dialog. A confirmed
            ' choice with no RowRicerca falls back to a blank new record.
            If .bSeleziona Then
                If .RowRicerca IsNot Nothing Then
                    ' The row is fetched again from dtArchivio by the chosen Codice, so
                    ' RowArchivio is always a row of this form's table.
                    RowArchivio = GestioneAmministratori.GetAmministratoreRow(.RowRicerca.Item("Codice"))
                    Call ConfigurazioniSoftware.RiempiForm(Me, RowArchivio)
                    AggiornaVisualizzazione()

                    ' Keeps the navigation combo on the record just loaded, so later moves start
                    ' from it.
                    cmbMuovi.Text = txtCodice.Text
                Else
                    'ricerca fallita
                    Call FunzioniToolbar("NUOVO")
                End If
                Me.Visible = True
            Else
                ' Dismissing the search closes this form. Form_FormClosing will not prompt,
                ' because bModifica is already False on both paths that reach here.
                Me.Close()
            End If
            ' The search form is disposed once its result has been read, on every path.
            .Dispose()
        End With
    End Sub
#End Region

End Class
