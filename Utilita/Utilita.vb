Imports FunzioniComuni
Imports System.IO

Partial Public Class Utilita
    Inherits Configurazioni.MyForm

#Region "  DEFINIZIONI OGGETTI"

#Region "      FUNZIONI COMUNI"

    ''' <summary>
    ''' This must be assigned before the form is shown, because Load and every handler use it
    ''' without checking.
    ''' </summary>
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware

    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles
    Private ReadOnly FunzioniWeb As New GestioneWeb

#End Region

#Region "      OGGETTI"

    Private ReadOnly lblSep1 As New Configurazioni.MyLabel
    Private ReadOnly lblSpacePanelVisite As New Configurazioni.MyLabel
    Private ReadOnly lblSpacePanelFatture As New Configurazioni.MyLabel
    Private ReadOnly lblSpacePanelPagamenti As New Configurazioni.MyLabel
    Private ReadOnly lblClienti As New Configurazioni.MyLabel
    Private ReadOnly lblFatture As New Configurazioni.MyLabel
    Private ReadOnly lblFattureAll As New Configurazioni.MyLabel
    Private ReadOnly lblPagamenti As New Configurazioni.MyLabel
    Private ReadOnly lblPagamentiAll As New Configurazioni.MyLabel
    Private ReadOnly lblPagamentiAnno As New Configurazioni.MyLabel
    Private ReadOnly lblPagamentiMese As New Configurazioni.MyLabel
    Private ReadOnly chkClienti As New Configurazioni.MyCheckBox

    Private ReadOnly panelVisite As New Configurazioni.MyPanel
    Private ReadOnly panelDocumenti As New Configurazioni.MyPanel
    Private ReadOnly panelPagamenti As New Configurazioni.MyPanel

    Private ReadOnly lblDocumentiDataDa As New Configurazioni.MyLabel
    Private ReadOnly lblDocumentiDataA As New Configurazioni.MyLabel
    Private ReadOnly txtDocumentiDataDa As New Configurazioni.MyDateBox
    Private ReadOnly txtDocumentiDataA As New Configurazioni.MyDateBox
    Private ReadOnly lblProforma As New Configurazioni.MyLabel
    Private ReadOnly lblDdt As New Configurazioni.MyLabel
    Private ReadOnly chkProforma As New Configurazioni.MyCheckBox
    Private ReadOnly chkDdt As New Configurazioni.MyCheckBox
    Private ReadOnly btnDocumentiElimina As New Configurazioni.MyButton

    Private ReadOnly lblVisite As New Configurazioni.MyLabel
    Private ReadOnly lblVisiteAll As New Configurazioni.MyLabel
    Private ReadOnly lblVisiteAnno As New Configurazioni.MyLabel
    Private ReadOnly lblVisiteMese As New Configurazioni.MyLabel

    Private ReadOnly chkVisite As New Configurazioni.MyCheckBox
    Private ReadOnly chkDocumenti As New Configurazioni.MyCheckBox
    Private ReadOnly chkPagamenti As New Configurazioni.MyCheckBox
    Private ReadOnly chkVisiteAll As New Configurazioni.MyCheckBox
    Private ReadOnly chkFatture As New Configurazioni.MyCheckBox
    Private ReadOnly chkPagamentiAll As New Configurazioni.MyCheckBox
    Private ReadOnly txtVisiteAnno As New Configurazioni.MyNumericBox
    Private ReadOnly txtPagamentiAnno As New Configurazioni.MyNumericBox
    Private ReadOnly cmbVisiteMese As New Configurazioni.MyComboBox
    Private ReadOnly cmbPagamentiMese As New Configurazioni.MyComboBox

    Private ReadOnly panelAltro As New Configurazioni.MyPanel
    Private ReadOnly lblAltro As New Configurazioni.MyLabel
    Private ReadOnly lblSpacePanelAltro As New Configurazioni.MyLabel
    Private ReadOnly chkAltro As New Configurazioni.MyCheckBox
    Private ReadOnly btnAltro_InterventiMateriali As New Configurazioni.MyButton
    Private ReadOnly btnAltro_RicalcolaIva As New Configurazioni.MyButton
    Private ReadOnly btnAltro_RicalcolaRitenuta As New Configurazioni.MyButton

    Private ReadOnly btnBackup As New Configurazioni.MyButton
    Private ReadOnly btnRestore As New Configurazioni.MyButton
    Private ReadOnly btnInvioArchivio As New Configurazioni.MyButton
    Private ReadOnly btnExportArchivi As New Configurazioni.MyButton

    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

#End Region

#End Region

#Region "  DEFINIZIONI FORM"

    ''' <summary>
    ''' This adds the payments checkbox and panel when True. It has no effect once Load has run.
    ''' </summary>
    Public Property VisualizzaPagamenti As Boolean = False

#End Region

#Region "  GESTIONE FORM"

    ''' <summary>
    ''' Handlers are attached here rather than with Handles clauses. The form is hidden while
    ''' controls are built and positioned, then shown.
    ''' </summary>
    Private Sub Eliminazione_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'ATTACH EVENTI
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick

        AddHandler chkVisite.CheckStateChanged, AddressOf chkVisite_CheckStateChanged
        AddHandler chkVisiteAll.CheckStateChanged, AddressOf chkVisiteAll_CheckStateChanged
        AddHandler chkDocumenti.CheckStateChanged, AddressOf chkFatture_CheckStateChanged
        AddHandler btnDocumentiElimina.Click, AddressOf btnDocumentiElimina_Click
        AddHandler chkPagamenti.CheckStateChanged, AddressOf chkPagamenti_CheckStateChanged
        AddHandler chkPagamentiAll.CheckStateChanged, AddressOf chkPagamentiAll_CheckStateChanged
        AddHandler chkAltro.CheckStateChanged, AddressOf chkAltro_CheckStateChanged

        AddHandler btnBackup.Click, AddressOf btnBackup_Click
        AddHandler btnInvioArchivio.Click, AddressOf btnInvioArchivio_Click
        AddHandler btnRestore.Click, AddressOf btnRestore_Click
        AddHandler btnAltro_InterventiMateriali.Click, AddressOf btnAltro_InterventiMateriali_Click
        AddHandler btnAltro_RicalcolaIva.Click, AddressOf btnAltro_RicalcolaIva_Click
        AddHandler btnAltro_RicalcolaRitenuta.Click, AddressOf btnAltro_RicalcolaRitenuta_Click
        AddHandler btnExportArchivi.Click, AddressOf btnExportArchivi_Click

        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        'Creazione Componente
        Me.Visible = False
        ' ConfigurazioniSoftware is used from the first line of Load, so it must be assigned
        ' before the form is shown.
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(732) _
                    & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) _
                    & " " & .Constants.Application.Versione & ")"
        End With

        'Definisce tollbar differenziando quelle collegate al's data corrente
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With

            Me.Controls.Add(tlbStandard)
        End With

        'CHECKBOX CLIENTI
        With chkClienti
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(chkClienti)

        'LABEL CLIENTI
        With lblClienti
            .IndiceDescrizione = 733
            .PosizioneRiga = 1
        End With
        Me.Controls.Add(lblClienti)

        'LIENEA SEPARAZIONE SX/DX
        With lblSep1
            .Text = "AAA"
            .PosizioneRiga = lblClienti.PosizioneRiga + 1
        End With
        Me.Controls.Add(lblSep1)

        'CHECKBOX VISITE
        Me.Controls.Add(chkVisite)

        'LABEL VISITE
        lblVisite.IndiceDescrizione = 734
        Me.Controls.Add(lblVisite)

        'PANEL VISITE
        With panelVisite
            ' Rows: lblClienti is row 1 and lblSep1 row 2, so the visits and documents panels
            ' share row 3. The payments and tools panels share row 4, and btnBackup through
            ' btnExportArchivi take rows 5 to 8, with OK and Annulla on row 9.
            .PosizioneRiga = lblSep1.PosizioneRiga + 1
            .Enabled = False
        End With
        Me.Controls.Add(panelVisite)

        'LABEL SPACE PANEL VISITE
        With lblSpacePanelVisite
            ' Row 1 of each panel holds only this hidden spacer. The group checkbox sits across
            ' the panel's top edge, so the fields start at row 2.
            .Text = "AAA"
            .PosizioneRiga = 1
        End With
        panelVisite.Controls.Add(lblSpacePanelVisite)

        'LABEL VISITE ANNO
        With lblVisiteAnno
            .IndiceDescrizione = 66
            .PosizioneRiga = lblSpacePanelVisite.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        panelVisite.Controls.Add(lblVisiteAnno)

        'CAMPO VISITE ANNO
        With txtVisiteAnno
            .PosizioneRiga = lblVisiteAnno.PosizioneRiga
            .Definisci_Limiti(9999, 2000, 0)
            ' The year field stays blank until chkVisite is ticked, which fills in the current
            ' year.
            .Text = String.Empty
        End With
        panelVisite.Controls.Add(txtVisiteAnno)

        'LABEL VISITE MESE
        With lblVisiteMese
            .IndiceDescrizione = 67
            .PosizioneRiga = lblVisiteAnno.PosizioneRiga + 1
            .PosizioneColonna = lblVisiteAnno.PosizioneColonna
        End With
        panelVisite.Controls.Add(lblVisiteMese)

        'CAMPO VISITE MESE
        With cmbVisiteMese
            .PosizioneRiga = lblVisiteMese.PosizioneRiga
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelVisite.Controls.Add(cmbVisiteMese)

        ' The first item, with ID 0, stands for all months, and GlobalMesi follows it. btnOK_Click
        ' relies on ID 0 meaning "all".
        With cmbVisiteMese
            Dim objList As New Configurazioni.GenericListClass
            With objList
                .ID = 0
                .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(736)
            End With
            .Items.Add(objList)
            For Each objList In ConfigurazioniSoftware.GlobalMesi
                .Items.Add(objList)
            Next
            .ValueMember = "ID"
            .DisplayMember = "Descrizione"
            .SelectedIndex = 0
        End With

        'CHECKBOX TUTTE LE VISITE
        With chkVisiteAll
            .PosizioneRiga = lblVisiteMese.PosizioneRiga + 1
            .PosizioneColonna = lblVisiteAnno.PosizioneColonna
        End With
        panelVisite.Controls.Add(chkVisiteAll)

        'LABEL TUTTE LE VISITE
        With lblVisiteAll
            .IndiceDescrizione = 735
            .PosizioneRiga = chkVisiteAll.PosizioneRiga
        End With
        panelVisite.Controls.Add(lblVisiteAll)

        'CHECKBOX DOCUMENTI
        Me.Controls.Add(chkDocumenti)

        'LABEL DOCUMENTI
        lblFatture.IndiceDescrizione = 737
        Me.Controls.Add(lblFatture)

        'PANEL DOCUMENTI
        With panelDocumenti
            ' On the same row as panelVisite, this panel is placed to its right in
            ' ConfiguraOggetti.
            .PosizioneRiga = panelVisite.PosizioneRiga
            .Enabled = False
        End With
        Me.Controls.Add(panelDocumenti)

        'LABEL SPACE PANEL DOCUMENTI
        With lblSpacePanelFatture
            .Text = "AAA"
            .PosizioneRiga = 1
        End With
        panelDocumenti.Controls.Add(lblSpacePanelFatture)

        'LABEL DOCUMENTI DATA DA
        With lblDocumentiDataDa
            .IndiceDescrizione = 1216
            .PosizioneRiga = lblSpacePanelFatture.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        panelDocumenti.Controls.Add(lblDocumentiDataDa)

        'CAMPO DOCUMENTI DATA DA
        txtDocumentiDataDa.PosizioneRiga = lblDocumentiDataDa.PosizioneRiga
        panelDocumenti.Controls.Add(txtDocumentiDataDa)

        'LABEL DOCUMENTI DATA A
        With lblDocumentiDataA
            .IndiceDescrizione = 1217
            .PosizioneRiga = lblDocumentiDataDa.PosizioneRiga + 1
            .PosizioneColonna = lblDocumentiDataDa.PosizioneColonna
        End With
        panelDocumenti.Controls.Add(lblDocumentiDataA)

        'CAMPO DOCUMENTI DATA A
        txtDocumentiDataA.PosizioneRiga = lblDocumentiDataA.PosizioneRiga
        panelDocumenti.Controls.Add(txtDocumentiDataA)

        'CHECKBOX TUTTE LE FATTURE
        With chkFatture
            .PosizioneRiga = lblDocumentiDataA.PosizioneRiga + 1
            .PosizioneColonna = lblDocumentiDataA.PosizioneColonna
        End With
        panelDocumenti.Controls.Add(chkFatture)

        'LABEL TUTTE LE FATTURE
        With lblFattureAll
            .IndiceDescrizione = 738
            .PosizioneRiga = chkFatture.PosizioneRiga
        End With
        panelDocumenti.Controls.Add(lblFattureAll)

        'CHECKBOX PROFORMA
        With chkProforma
            .PosizioneRiga = lblFattureAll.PosizioneRiga + 1
            .PosizioneColonna = chkFatture.PosizioneColonna
        End With
        panelDocumenti.Controls.Add(chkProforma)

        'LABEL PROFORMA
        With lblProforma
            .IndiceDescrizione = 1044
            .PosizioneRiga = chkProforma.PosizioneRiga
        End With
        panelDocumenti.Controls.Add(lblProforma)

        'CHECKBOX DDT
        With chkDdt
            .PosizioneRiga = lblProforma.PosizioneRiga + 1
            .PosizioneColonna = chkFatture.PosizioneColonna
        End With
        panelDocumenti.Controls.Add(chkDdt)

        'LABEL DDT
        With lblDdt
            .IndiceDescrizione = 1421
            .PosizioneRiga = chkDdt.PosizioneRiga
        End With
        panelDocumenti.Controls.Add(lblDdt)

        'BUTTON Elimina DOCUMENTI
        With btnDocumentiElimina
            .IndiceDescrizione = 1422
            .PosizioneRiga = chkDdt.PosizioneRiga + 1
        End With
        panelDocumenti.Controls.Add(btnDocumentiElimina)

        ' VisualizzaPagamenti is read only here and in ConfiguraOggetti, so it must be set before
        ' the form is shown.
        If VisualizzaPagamenti Then

            'CHECKBOX PAGAMENTI
            Me.Controls.Add(chkPagamenti)

            'LABEL PAGAMENTI
            lblPagamenti.IndiceDescrizione = 819
            Me.Controls.Add(lblPagamenti)

            'PANEL PAGAMENTI
            With panelPagamenti
                ' The payments panel sits below the visits panel in the left column.
                .PosizioneRiga = panelVisite.PosizioneRiga + 1
                .Enabled = False
            End With
            Me.Controls.Add(panelPagamenti)

            'LABEL SPACE PANEL PAGAMENTI
            With lblSpacePanelPagamenti
                .Text = "AAA"
                .PosizioneRiga = 1
            End With
            panelPagamenti.Controls.Add(lblSpacePanelPagamenti)

            'LABEL PAGAMENTI ANNO
            With lblPagamentiAnno
                .IndiceDescrizione = 66
                .PosizioneRiga = lblSpacePanelPagamenti.PosizioneRiga + 1
                .PosizioneColonna = 1
            End With
            panelPagamenti.Controls.Add(lblPagamentiAnno)

            'CAMPO PAGAMENTI ANNO
            With txtPagamentiAnno
                .PosizioneRiga = lblPagamentiAnno.PosizioneRiga
                .Definisci_Limiti(9999, 2000, 0)
                .Text = String.Empty
            End With
            panelPagamenti.Controls.Add(txtPagamentiAnno)

            'LABEL PAGAMENTI MESE
            With lblPagamentiMese
                .IndiceDescrizione = 67
                .PosizioneRiga = lblPagamentiAnno.PosizioneRiga + 1
                .PosizioneColonna = lblPagamentiAnno.PosizioneColonna
            End With
            panelPagamenti.Controls.Add(lblPagamentiMese)

            'CAMPO PAGAMENTI MESE
            With cmbPagamentiMese
                .PosizioneRiga = lblPagamentiMese.PosizioneRiga
                .DropDownStyle = ComboBoxStyle.DropDownList
            End With
            panelPagamenti.Controls.Add(cmbPagamentiMese)

            With cmbPagamentiMese
                Dim objList As New Configurazioni.GenericListClass
                With objList
                    .ID = 0
                    .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(736)
                End With
                .Items.Add(objList)
                For Each objList In ConfigurazioniSoftware.GlobalMesi
                    .Items.Add(objList)
                Next
                .ValueMember = "ID"
                .DisplayMember = "Descrizione"
                .SelectedIndex = 0
            End With

            'CHECKBOX TUTTE LE PAGAMENTI
            With chkPagamentiAll
                .PosizioneRiga = lblPagamentiMese.PosizioneRiga + 1
                .PosizioneColonna = lblPagamentiAnno.PosizioneColonna
            End With
            panelPagamenti.Controls.Add(chkPagamentiAll)

            'LABEL TUTTE LE PAGAMENTI
            With lblPagamentiAll
                .IndiceDescrizione = 820
                .PosizioneRiga = chkPagamentiAll.PosizioneRiga
            End With
            panelPagamenti.Controls.Add(lblPagamentiAll)

        End If

        'CHECKBOX ALTRO
        Me.Controls.Add(chkAltro)

        'LABEL ALTRO
        lblAltro.IndiceDescrizione = 1244
        Me.Controls.Add(lblAltro)

        'PANEL ALTRO
        With panelAltro
            ' The tools panel sits below the documents panel in the right column. It is on the
            ' same row as panelPagamenti when that panel exists.
            .PosizioneRiga = panelDocumenti.PosizioneRiga + 1
            .Enabled = False
        End With
        Me.Controls.Add(panelAltro)

        'LABEL SPACE PANEL ALTRO
        With lblSpacePanelAltro
            .Text = "AAA"
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        panelAltro.Controls.Add(lblSpacePanelAltro)

        'PRIMI 3 CAMPI
        With btnAltro_InterventiMateriali
            .Text = "AAA"
            .PosizioneRiga = lblSpacePanelAltro.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        panelAltro.Controls.Add(btnAltro_InterventiMateriali)
        With btnAltro_RicalcolaIva
            .Text = "AAA"
            .PosizioneRiga = btnAltro_InterventiMateriali.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        panelAltro.Controls.Add(btnAltro_RicalcolaIva)

        With btnAltro_RicalcolaRitenuta
            .Text = "AAA"
            .PosizioneRiga = btnAltro_RicalcolaIva.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        panelAltro.Controls.Add(btnAltro_RicalcolaRitenuta)

        'BUTTON BACK UP
        With btnBackup
            .Text = "AAA"
            .PosizioneRiga = panelAltro.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnBackup)

        'BUTTON RESTORE
        With btnRestore
            .Text = "AAA"
            .PosizioneRiga = btnBackup.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnRestore)

        'BUTTON INVIO ARCHIVIO
        With btnInvioArchivio
            .Text = "AAA"
            .PosizioneRiga = btnRestore.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnInvioArchivio)

        'BUTTON EXPORT ARCHIVI
        With btnExportArchivi
            .Text = "AAA"
            .PosizioneRiga = btnInvioArchivio.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnExportArchivi)

        'Button OK
        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = btnExportArchivi.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnOK)
        'Button ANNULLA
        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = btnOK.PosizioneRiga
        End With
        Me.Controls.Add(btnAnnulla)

        'Gestione Windows
        ConfiguraOggetti()

        'Visualizzazione
        Me.Visible = True


    End Sub

    ''' <summary>
    ''' Enter is turned into Tab, so it moves to the next field instead of pressing a button.
    ''' </summary>
    Private Sub Eliminazione_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            SendKeys.Send(ChrW(Keys.Tab))
        End If
    End Sub

    ''' <summary>
    ''' Only the exact value "ITALIANO" opens the Italian help topic. Every other language gets the
    ''' English one.
    ''' </summary>
    Private Sub Eliminazione_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Eliminazione Archivi")
            Else
                ConfigurazioniSoftware.Help_Avvia("Delete File")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The form is disposed when it closes, so an instance cannot be shown again.
    ''' </summary>
    Private Sub Eliminazione_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' This reads the Left, Top and Width of controls, so every control must already be added. Load
    ''' calls it last, while the form is still hidden.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        'Richiama la routine standard
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            ' This appends the help key name to the tooltip text already set by the standard
            ' routine. A second call would append it again.
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        ' The spacer labels only reserve layout rows and are never shown.
        lblSep1.Visible = False
        lblSpacePanelVisite.Visible = False
        lblSpacePanelFatture.Visible = False
        lblSpacePanelPagamenti.Visible = False
        lblSpacePanelAltro.Visible = False

        'POSIZIONAMENTI
        'Clienti
        lblClienti.Left = CInt(chkClienti.Left + chkClienti.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        ' This centres the label vertically on the checkbox. Example: a checkbox 20 high and a
        ' label 14 high give an offset of 3.
        lblClienti.Top = CInt(chkClienti.Top + ((chkClienti.Height - lblClienti.Height) / 2))

        'PANEL VISITE
        panelVisite.Left = chkClienti.Left
        'CHECKBOX VISITE
        chkVisite.Top = CInt(panelVisite.Top - (chkVisite.Height / 2))
        chkVisite.Left = CInt(panelVisite.Left + (5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'LABEL VISITE
        lblVisite.Top = CInt(chkVisite.Top + ((chkVisite.Height - lblVisite.Height) / 2))
        lblVisite.Left = CInt(chkVisite.Left + chkVisite.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))

        'CAMPO VISITE ANNO
        txtVisiteAnno.Left = CInt(lblVisiteAnno.Left + lblVisiteAnno.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'CAMPO VISITE MESE
        cmbVisiteMese.Left = CInt(lblVisiteMese.Left + lblVisiteMese.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))

        'LABEL VISITE TUTTE
        lblVisiteAll.Left = CInt(chkVisiteAll.Left + chkVisiteAll.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'DIMENSIONI
        Dim maxWidth As Long = txtVisiteAnno.Left + txtVisiteAnno.Width
        If (cmbVisiteMese.Left + cmbVisiteMese.Width) > maxWidth Then maxWidth = (cmbVisiteMese.Left + cmbVisiteMese.Width)
        If (lblVisiteAll.Left + lblVisiteAll.Width) > maxWidth Then maxWidth = (lblVisiteAll.Left + lblVisiteAll.Width)
        ' The panel width is the rightmost child edge plus the first column's left offset, which
        ' gives equal margins on both sides. Example: Left 10 and a right edge of 200 give a width
        ' of 210.
        panelVisite.Width = CInt(chkVisiteAll.Left + maxWidth)

        'PANEL DOCUMENTI
        panelDocumenti.Left = CInt(panelVisite.Left + panelVisite.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'CHECKBOX DOCUMENTI
        chkDocumenti.Top = CInt(panelDocumenti.Top - (chkDocumenti.Height / 2))
        chkDocumenti.Left = CInt(panelDocumenti.Left + (5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'LABEL DOCUMENTI
        lblFatture.Top = CInt(chkDocumenti.Top + ((chkDocumenti.Height - lblFatture.Height) / 2))
        lblFatture.Left = CInt(chkDocumenti.Left + chkDocumenti.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'CAMPO DOCUMENTI DATA DA
        txtDocumentiDataDa.Left = CInt(lblDocumentiDataDa.Left + lblDocumentiDataDa.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'CAMPO DOCUMENTI DATA A
        txtDocumentiDataA.Left = CInt(lblDocumentiDataA.Left + lblDocumentiDataA.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'LABEL DOCUMENTI TUTTE
        lblFattureAll.Left = CInt(chkFatture.Left + chkFatture.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'LABEL DOCUMENTI PROFORMA
        lblProforma.Left = CInt(chkProforma.Left + chkProforma.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'LABEL DOCUMENTI DDT
        lblDdt.Left = CInt(chkDdt.Left + chkDdt.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'DIMENSIONI
        maxWidth = txtDocumentiDataDa.Left + txtDocumentiDataDa.Width
        maxWidth = Math.Max(maxWidth, txtDocumentiDataA.Left + txtDocumentiDataA.Width)
        maxWidth = Math.Max(maxWidth, lblFattureAll.Left + lblFattureAll.Width)
        maxWidth = Math.Max(maxWidth, lblProforma.Left + lblProforma.Width)
        maxWidth = Math.Max(maxWidth, lblDdt.Left + lblDdt.Width)
        panelDocumenti.Width = CInt(chkFatture.Left + maxWidth)
        'BUTTON Elimina DOCUMENTI
        btnDocumentiElimina.Left = CInt((panelDocumenti.Width - btnDocumentiElimina.Width) / 2)

        'PANEL PAGAMENTI
        If VisualizzaPagamenti Then
            panelPagamenti.Left = panelVisite.Left
            'CHECKBOX PAGAMENTI
            chkPagamenti.Top = CInt(panelPagamenti.Top - (chkPagamenti.Height / 2))
            chkPagamenti.Left = CInt(panelPagamenti.Left + (5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
            'LABEL PAGAMENTI
            lblPagamenti.Top = CInt(chkPagamenti.Top + ((chkPagamenti.Height - lblPagamenti.Height) / 2))
            lblPagamenti.Left = CInt(chkPagamenti.Left + chkPagamenti.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
            'CAMPO PAGAMENTI ANNO
            txtPagamentiAnno.Left = CInt(lblPagamentiAnno.Left + lblPagamentiAnno.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
            'CAMPO PAGAMENTI MESE
            cmbPagamentiMese.Left = CInt(lblPagamentiMese.Left + lblPagamentiMese.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
            'LABEL PAGAMENTI TUTTE
            lblPagamentiAll.Left = CInt(chkPagamentiAll.Left + chkPagamentiAll.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
            'DIMENSIONI
            maxWidth = txtPagamentiAnno.Left + txtPagamentiAnno.Width
            If (cmbPagamentiMese.Left + cmbPagamentiMese.Width) > maxWidth Then maxWidth = (cmbPagamentiMese.Left + cmbPagamentiMese.Width)
            If (lblPagamentiAll.Left + lblPagamentiAll.Width) > maxWidth Then maxWidth = (lblPagamentiAll.Left + lblPagamentiAll.Width)
            panelPagamenti.Width = CInt(chkPagamentiAll.Left + maxWidth)
        End If

        'PANEL ALTRO
        panelAltro.Left = panelDocumenti.Left
        ' The tools panel takes the left position and width of the documents panel, so the two
        ' right-hand panels line up.
        panelAltro.Width = panelDocumenti.Width
        'CHECKBOX ALTRO
        chkAltro.Top = CInt(panelAltro.Top - (chkAltro.Height / 2))
        chkAltro.Left = CInt(panelAltro.Left + (5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        'LABEL ALTRO
        lblAltro.Top = CInt(chkAltro.Top + ((chkAltro.Height - lblAltro.Height) / 2))
        lblAltro.Left = CInt(chkAltro.Left + chkAltro.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))

        ' The buttons span the panel minus the same margin on each side. Example: a panel 300 wide
        ' with Left = 10 gives buttons 280 wide.
        btnAltro_InterventiMateriali.Width = panelAltro.Width - (btnAltro_InterventiMateriali.Left * 2)
        btnAltro_InterventiMateriali.Text = ConfigurazioniSoftware.DescrizioniInLingua(1245) '"Archivio Interventi Materiali"
        btnAltro_RicalcolaIva.Width = btnAltro_InterventiMateriali.Width
        btnAltro_RicalcolaIva.Text = ConfigurazioniSoftware.DescrizioniInLingua(1270) '"Ricalcola IVA"
        btnAltro_RicalcolaRitenuta.Width = btnAltro_InterventiMateriali.Width
        btnAltro_RicalcolaRitenuta.Text = ConfigurazioniSoftware.DescrizioniInLingua(1281) '"Ricalcola Ritenuta"

        'BUTTON BACKUP
        btnBackup.Width = btnBackup.Width * 3
        ' Example: with panelVisite.Left = 10, a documents right edge of 610 and a width of 300,
        ' Left = 10 + (610 - 300) / 2 = 165. The next three buttons use the same width and
        ' formula, so they line up in one column.
        btnBackup.Left = CInt(panelVisite.Left + (((panelDocumenti.Left + panelDocumenti.Width) - btnBackup.Width) / 2))
        btnRestore.Width = btnBackup.Width
        btnInvioArchivio.Width = btnBackup.Width
        btnExportArchivi.Width = btnBackup.Width
        btnRestore.Left = CInt(panelVisite.Left + (((panelDocumenti.Left + panelDocumenti.Width) - btnRestore.Width) / 2))
        btnInvioArchivio.Left = CInt(panelVisite.Left + (((panelDocumenti.Left + panelDocumenti.Width) - btnInvioArchivio.Width) / 2))
        btnExportArchivi.Left = CInt(panelVisite.Left + (((panelDocumenti.Left + panelDocumenti.Width) - btnExportArchivi.Width) / 2))

        btnBackup.Text = ConfigurazioniSoftware.DescrizioniInLingua(784)
        btnRestore.Text = ConfigurazioniSoftware.DescrizioniInLingua(953)
        btnInvioArchivio.Text = ConfigurazioniSoftware.DescrizioniInLingua(778)
        btnExportArchivi.Text = ConfigurazioniSoftware.DescrizioniInLingua(1476)


        ' Annulla is right-aligned with the documents panel. OK sits 30 scaled units to its left.
        btnAnnulla.Left = panelDocumenti.Left + panelDocumenti.Width - btnAnnulla.Width
        btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))

        ' The form size is derived from the Annulla button, so it must be placed last.
        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))

        ' The toolbar tooltip is pinned to the right edge using the final form width.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()


    End Sub

#Region "  EVENTI BUTTON"

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Ticking the box prefills the current year. Both branches reset chkVisiteAll, whose own
    ''' handler runs at that point and reacts only while chkVisite is ticked.
    ''' </summary>
    Private Sub chkVisite_CheckStateChanged(sender As Object, e As EventArgs)
        'Campo Anno
        If chkVisite.Checked Then
            txtVisiteAnno.Text = Now.Date.Year.ToString
            chkVisiteAll.Checked = False
            panelVisite.Enabled = True
        Else
            txtVisiteAnno.Text = String.Empty
            chkVisiteAll.Checked = False
            panelVisite.Enabled = False
        End If
        ' These lines undo any disabling done by chkVisiteAll, so the fields are usable the next
        ' time the panel is enabled. The month resets to ID 0, which means all months.
        txtVisiteAnno.Enabled = True
        cmbVisiteMese.Enabled = True
        cmbVisiteMese.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' This reacts only while visits are selected. "All" blanks the year and disables the year and
    ''' month fields, so no stale filter can be shown next to it.
    ''' </summary>
    Private Sub chkVisiteAll_CheckStateChanged(sender As Object, e As EventArgs)
        If chkVisite.Checked Then
            If chkVisiteAll.Checked Then
                txtVisiteAnno.Text = String.Empty
                txtVisiteAnno.Enabled = False
                cmbVisiteMese.Enabled = False
            Else
                txtVisiteAnno.Text = Now.Date.Year.ToString
                txtVisiteAnno.Enabled = True
                cmbVisiteMese.Enabled = True
            End If
            cmbVisiteMese.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' This handler is attached to chkDocumenti in Load, not to chkFatture. It turns the whole
    ''' documents panel on or off.
    ''' </summary>
    Private Sub chkFatture_CheckStateChanged(sender As Object, e As EventArgs)
        If chkDocumenti.Checked Then
            panelDocumenti.Enabled = True
        Else
            panelDocumenti.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' This is the same logic as chkVisite_CheckStateChanged, applied to the payments controls.
    ''' </summary>
    Private Sub chkPagamenti_CheckStateChanged(sender As Object, e As EventArgs)
        'Campo Anno
        If chkPagamenti.Checked Then
            txtPagamentiAnno.Text = Now.Date.Year.ToString
            chkPagamentiAll.Checked = False
            panelPagamenti.Enabled = True
        Else
            txtPagamentiAnno.Text = String.Empty
            chkPagamentiAll.Checked = False
            panelPagamenti.Enabled = False
        End If
        txtPagamentiAnno.Enabled = True
        cmbPagamentiMese.Enabled = True
        cmbPagamentiMese.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' This is the same logic as chkVisiteAll_CheckStateChanged, applied to the payments controls.
    ''' </summary>
    Private Sub chkPagamentiAll_CheckStateChanged(sender As Object, e As EventArgs)
        If chkPagamenti.Checked Then
            If chkPagamentiAll.Checked Then
                txtPagamentiAnno.Text = String.Empty
                txtPagamentiAnno.Enabled = False
                cmbPagamentiMese.Enabled = False
            Else
                txtPagamentiAnno.Text = Now.Date.Year.ToString
                txtPagamentiAnno.Enabled = True
                cmbPagamentiMese.Enabled = True
            End If
            cmbPagamentiMese.SelectedIndex = 0
        End If
    End Sub
    Private Sub chkAltro_CheckStateChanged(sender As Object, e As EventArgs)
        panelAltro.Enabled = chkAltro.Checked
    End Sub

    Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Eliminazione Archivi")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Delete File")
                End If
        End Select
    End Sub

    Private Sub btnDocumentiElimina_Click(sender As Object, e As EventArgs)
        Dim Msg As String
        'MESSAGGIO DI ELIMINAZIONE
        With ConfigurazioniSoftware
            Msg = .DescrizioniInLingua(279) & Environment.NewLine
            Msg += Environment.NewLine & .DescrizioniInLingua(177) & Environment.NewLine
            Msg += .DescrizioniInLingua(176)

            ' Any answer other than No continues. No is the default button, so pressing Enter
            ' cancels.
            If MessageBox.Show(Msg, .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No Then
                'ELIMINAZIONE
                Me.Cursor = Cursors.WaitCursor

                Dim objFatture As New Configurazioni.Fatture
                Dim objPagamenti As New Configurazioni.Pagamenti

                objFatture.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                objPagamenti.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

                ' Documents are loaded for the chosen date range. Each one is then kept or skipped
                ' by its own type flag.
                Dim ListOfIDFromArchivesFatture = objFatture.Load(txtDocumentiDataDa.Value.Date, txtDocumentiDataA.Value.Date)
                For Each objFattura In ListOfIDFromArchivesFatture
                    'Test Selezione Archivi
                    Dim CanContinue As Boolean = False
                    ' The order of these tests decides the type. A document flagged as pro forma
                    ' follows chkProforma even if it is also flagged as DDT, and only documents
                    ' with neither flag follow chkFatture.
                    If objFattura.IsProForma Then
                        CanContinue = chkProforma.Checked
                    ElseIf objFattura.IsDdt Then
                        CanContinue = chkDdt.Checked
                    Else
                        CanContinue = chkFatture.Checked
                    End If

                    If CanContinue Then
                        'ELIMINAZIONE
                        objPagamenti.DeleteForFattura(objFattura.Data, objFattura.ID, objFattura.PagamentiRiferimenti)
                        objFattura.Elimina = True
                        ' Each document is saved on its own in a one-item list. A document's
                        ' deletion is therefore written before the next document is handled.
                        Dim tmpFatture As New List(Of Configurazioni.DocumentoClass)
                        tmpFatture.Add(objFattura)
                        objFatture.Save(tmpFatture)
                    End If

                Next

                Me.Cursor = Cursors.Default
            End If

        End With
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' chkPagamenti can only be ticked when VisualizzaPagamenti added it to the form. chkAltro
        ' is not part of this test because it only enables the tool buttons.
        If chkClienti.Checked _
            OrElse chkVisite.Checked _
            OrElse chkDocumenti.Checked _
            OrElse chkPagamenti.Checked Then

            'MESSAGGIO DI ELIMINAZIONE
            Dim Msg As String = ConfigurazioniSoftware.DescrizioniInLingua(170) + Environment.NewLine + Environment.NewLine
            ' mese is read even when visits are not selected. The cast needs a selected item,
            ' which Load guarantees by setting SelectedIndex to 0. ID 0 is the "all months" entry
            ' added first, so mese > 0 means a single month was chosen.
            Dim mese As Integer = CType(cmbVisiteMese.SelectedItem, Configurazioni.GenericListClass).ID
            ' cmbPagamentiMese is filled only when VisualizzaPagamenti is True. Otherwise it has
            ' no selected item and mesePagamenti stays 0, which is why it is guarded while mese is
            ' not.
            Dim mesePagamenti As Integer
            If Not cmbPagamentiMese.SelectedItem Is Nothing Then
                mesePagamenti = CType(cmbPagamentiMese.SelectedItem, Configurazioni.GenericListClass).ID
            End If

            With ConfigurazioniSoftware
                If chkClienti.Checked Then
                    Msg += .DescrizioniInLingua(171) + Environment.NewLine
                End If

                If chkVisite.Checked Then
                    Msg += ConfigurazioniSoftware.DescrizioniInLingua(172)
                    If Not chkVisiteAll.Checked Then
                        If mese > 0 Then
                            Msg += " (" & ConfigurazioniSoftware.DescrizioniInLingua(174) _
                                & ": " & cmbVisiteMese.Text _
                                & " - " & txtVisiteAnno.Text & ")"
                        Else
                            Msg += " (" & ConfigurazioniSoftware.DescrizioniInLingua(173) _
                                & ": " & txtVisiteAnno.Text & ")"
                        End If
                    End If
                    Msg += Environment.NewLine
                End If

                If chkDocumenti.Checked Then
                    If chkProforma.Checked Then
                        Msg += ConfigurazioniSoftware.DescrizioniInLingua(248)
                    Else
                        Msg += ConfigurazioniSoftware.DescrizioniInLingua(175)
                    End If
                    Msg += Environment.NewLine
                End If

                If chkPagamenti.Checked Then
                    Msg += ConfigurazioniSoftware.DescrizioniInLingua(204)
                    If Not chkPagamentiAll.Checked Then
                        If mesePagamenti > 0 Then
                            Msg += " (" & ConfigurazioniSoftware.DescrizioniInLingua(174) _
                                & ": " & cmbPagamentiMese.Text _
                                & " - " & txtPagamentiAnno.Text & ")"
                        Else
                            Msg += " (" & ConfigurazioniSoftware.DescrizioniInLingua(173) _
                                & ": " & txtPagamentiAnno.Text & ")"
                        End If
                    End If
                    Msg += Environment.NewLine
                End If

                Msg += Environment.NewLine
                Msg += ConfigurazioniSoftware.DescrizioniInLingua(176)

                ' Two confirmations are required, each with No as the default button. Because of
                ' AndAlso, the second box is shown only if the first one was not answered No, and
                ' only a No on either box cancels the deletion.
                Dim EliminazioneOK As Boolean = MessageBox.Show(Msg, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No AndAlso
                                          MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(177) + Environment.NewLine +
                                                          ConfigurazioniSoftware.DescrizioniInLingua(176), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No


                If EliminazioneOK Then
                    'ELIMINAZIONE
                    Me.Cursor = Cursors.WaitCursor
                    If chkClienti.Checked Then
                        ' The file name is appended straight to PercorsoFilesDB, so that path must
                        ' already end with a folder separator. The year-folder paths below rely on
                        ' the same rule.
                        FunzioniFiles.File.Delete(ConfigurazioniSoftware.PercorsoFilesDB & "Clienti.xml")
                    End If

                    If chkVisite.Checked Then
                        If chkVisiteAll.Checked Then
                            Dim NomeFile As String
                            ' Only the immediate subfolders of PercorsoFilesDB are scanned. Files
                            ' placed directly in PercorsoFilesDB are not touched.
                            For Each Directory_i In System.IO.Directory.GetDirectories(ConfigurazioniSoftware.PercorsoFilesDB)
                                For Each File_i In System.IO.Directory.GetFiles(Directory_i)
                                    NomeFile = Path.GetFileName(File_i)
                                    ' The name is compared in upper case, so the prefix matches
                                    ' however the stored file name is cased.
                                    If NomeFile.ToUpper.StartsWith("GESTIONEVISITE ") Then FunzioniFiles.File.Delete(File_i)
                                Next
                                ' The year folder is removed only when no files are left directly
                                ' in it. The count covers files in that folder alone, not in its
                                ' subfolders.
                                If My.Computer.FileSystem.GetFiles(Directory_i).Count = 0 Then FunzioniFiles.Directory.Delete(Directory_i)
                            Next
                        Else
                            ' If the year folder does not exist, nothing is deleted and no message
                            ' is shown.
                            If FunzioniFiles.Directory.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesDB & txtVisiteAnno.Text) Then
                                Dim Folder As String
                                If mese > 0 Then
                                    ' The year folder is taken directly from the text in
                                    ' txtVisiteAnno. The file name is "GestioneVisite ", then the
                                    ' month field, then ".xml".
                                    Folder = ConfigurazioniSoftware.PercorsoFilesDB & txtVisiteAnno.Text & "\" & "GestioneVisite " & FunzioniStringhe.Stringa_Destra("0" & mese, 2) & ".xml"
                                    FunzioniFiles.File.Delete(Folder)
                                Else
                                    ' One file is deleted per entry in GlobalMesi, numbered from 1
                                    ' to Count. With 12 entries, the month fields 1 to 12 are
                                    ' tried in turn.
                                    For i As Integer = 1 To ConfigurazioniSoftware.GlobalMesi.Count
                                        Folder = ConfigurazioniSoftware.PercorsoFilesDB & txtVisiteAnno.Text & "\" & "GestioneVisite " & FunzioniStringhe.Stringa_Destra("0" & i.ToString, 2) & ".xml"
                                        FunzioniFiles.File.Delete(Folder)
                                    Next
                                End If
                                ' After deleting by month, the year folder is removed only if it
                                ' is now empty of files.
                                If My.Computer.FileSystem.GetFiles(ConfigurazioniSoftware.PercorsoFilesDB & txtVisiteAnno.Text).Count = 0 Then FunzioniFiles.Directory.Delete(ConfigurazioniSoftware.PercorsoFilesDB & txtVisiteAnno.Text)
                            End If
                        End If
                    End If

                    ' The bulk document deletion runs only when chkFatture is ticked, and it
                    ' removes every matching file in every year folder. The date range and the pro
                    ' forma/DDT boxes are used only by btnDocumentiElimina.
                    If chkDocumenti.Checked AndAlso chkFatture.Checked Then

                        Dim NomeFile As String
                        For Each Directory_i In System.IO.Directory.GetDirectories(ConfigurazioniSoftware.PercorsoFilesDB)
                            For Each File_i In System.IO.Directory.GetFiles(Directory_i)
                                NomeFile = Path.GetFileName(File_i)
                                If NomeFile.ToUpper.StartsWith("GESTIONEFATTURE") OrElse NomeFile.ToUpper.StartsWith("DOCUMENTIGENERATI") Then FunzioniFiles.File.Delete(File_i)
                            Next
                            If My.Computer.FileSystem.GetFiles(Directory_i).Count = 0 Then FunzioniFiles.Directory.Delete(Directory_i)
                        Next

                    End If

                    If chkPagamenti.Checked Then
                        If chkPagamentiAll.Checked Then
                            Dim NomeFile As String
                            For Each Directory_i In System.IO.Directory.GetDirectories(ConfigurazioniSoftware.PercorsoFilesDB)
                                For Each File_i In System.IO.Directory.GetFiles(Directory_i)
                                    NomeFile = Path.GetFileName(File_i)
                                    If NomeFile.ToUpper.StartsWith("GESTIONEPAGAMENTI ") Then FunzioniFiles.File.Delete(File_i)
                                Next
                                If My.Computer.FileSystem.GetFiles(Directory_i).Count = 0 Then FunzioniFiles.Directory.Delete(Directory_i)
                            Next
                        Else
                            ' This mirrors the visits branch, using the GestionePagamenti file
                            ' names and the payments year and month.
                            If FunzioniFiles.Directory.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesDB & txtPagamentiAnno.Text) Then
                                Dim Folder As String
                                If mesePagamenti > 0 Then
                                    Folder = ConfigurazioniSoftware.PercorsoFilesDB & txtPagamentiAnno.Text & "\" & "GestionePagamenti " & FunzioniStringhe.Stringa_Destra("0" & mesePagamenti, 2) & ".xml"
                                    FunzioniFiles.File.Delete(Folder)
                                Else
                                    For i As Integer = 1 To ConfigurazioniSoftware.GlobalMesi.Count
                                        Folder = ConfigurazioniSoftware.PercorsoFilesDB & txtPagamentiAnno.Text & "\" & "GestionePagamenti " & FunzioniStringhe.Stringa_Destra("0" & i.ToString, 2) & ".xml"
                                        FunzioniFiles.File.Delete(Folder)
                                    Next
                                End If
                                If My.Computer.FileSystem.GetFiles(ConfigurazioniSoftware.PercorsoFilesDB & txtPagamentiAnno.Text).Count = 0 Then FunzioniFiles.Directory.Delete(ConfigurazioniSoftware.PercorsoFilesDB & txtPagamentiAnno.Text)
                            End If
                        End If
                    End If

                    'CLEAR
                    chkClienti.Checked = False
                    chkVisite.Checked = False
                    chkDocumenti.Checked = False
                    chkPagamenti.Checked = False

                    Me.Cursor = Cursors.Default
                End If
            End With
        End If

    End Sub

    Private Sub btnBackup_Click(sender As Object, e As EventArgs)
        Me.Cursor = Cursors.WaitCursor
        Using dlgBrowse As New FolderBrowserDialog
            With dlgBrowse
                .Description = ConfigurazioniSoftware.DescrizioniInLingua(952) '= "Scegliere la cartella dove salvare i files di back-up"
                ' The dialog starts at the last backup path only when that folder still exists.
                If ConfigurazioniSoftware.CurrentOptions.PercorsoBackup.Length > 0 AndAlso FunzioniFiles.Directory.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.PercorsoBackup) Then
                    .SelectedPath = ConfigurazioniSoftware.CurrentOptions.PercorsoBackup
                End If
                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    If .SelectedPath.Length > 0 Then
                        ' The backup always goes into a NomeSoftware subfolder of the chosen
                        ' folder. Restore looks for that same subfolder.
                        Dim percorso As String = .SelectedPath & "\" & ConfigurazioniSoftware.Constants.Application.NomeSoftware
                        ' An existing backup is deleted only if the user answers Yes. If the
                        ' answer is No, the folder is still there at the next test, so nothing is
                        ' copied and message 237 is shown.
                        If FunzioniFiles.Directory.TestaEsistenza(percorso) _
                            AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(234) & Environment.NewLine _
                                                    & Environment.NewLine _
                                                    & ConfigurazioniSoftware.DescrizioniInLingua(235), _
                                                    ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                            FunzioniFiles.Directory.Delete(percorso)
                        End If

                        If Not FunzioniFiles.Directory.TestaEsistenza(percorso) Then
                            FunzioniFiles.Directory.Copy(ConfigurazioniSoftware.PercorsoFilesDB, percorso)
                            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(236), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ' The options are saved only after a copy. PercorsoBackup stores the
                            ' chosen parent folder, not the NomeSoftware subfolder, so the next
                            ' dialog opens at the same place.
                            With ConfigurazioniSoftware.CurrentOptions
                                .DataUltimoBackup = Now
                                .PercorsoBackup = dlgBrowse.SelectedPath
                                .Save()
                            End With
                        Else
                            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(237), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If
                End If
            End With
        End Using
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub btnRestore_Click(sender As Object, e As EventArgs)
        Me.Cursor = Cursors.WaitCursor
        'Richiede il percorso di origine
        Using dlgBrowse As New FolderBrowserDialog
            With dlgBrowse
                .Description = ConfigurazioniSoftware.DescrizioniInLingua(954)
                If ConfigurazioniSoftware.CurrentOptions.PercorsoBackup.Length > 0 AndAlso FunzioniFiles.Directory.TestaEsistenza(ConfigurazioniSoftware.CurrentOptions.PercorsoBackup) Then
                    .SelectedPath = ConfigurazioniSoftware.CurrentOptions.PercorsoBackup
                End If

                If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    If .SelectedPath.Length > 0 Then
                        Dim Path As String = .SelectedPath
                        ' Either the backup's parent folder or the NomeSoftware subfolder itself
                        ' can be chosen. The subfolder is used when it exists.
                        If FunzioniFiles.Directory.TestaEsistenza(Path & "\" & ConfigurazioniSoftware.Constants.Application.NomeSoftware) Then
                            Path = Path & "\" & ConfigurazioniSoftware.Constants.Application.NomeSoftware
                        End If
                        ' Yes is the default button here. A No answer shows message 240 and leaves
                        ' the data untouched.
                        If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(238), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                            ' The live data folder is deleted before the copy. The restored folder
                            ' therefore replaces it entirely rather than merging, and files that
                            ' exist only in the current data are lost.
                            FunzioniFiles.Directory.Delete(ConfigurazioniSoftware.PercorsoFilesDB)
                            FunzioniFiles.Directory.Copy(Path, ConfigurazioniSoftware.PercorsoFilesDB)
                            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(239), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(240), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If
                End If
            End With
        End Using
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub btnInvioArchivio_Click(sender As Object, e As EventArgs)
        ' This notice is always shown in this fixed text, whatever LinguaUtente is set to. No is
        ' the default answer.
        Dim text As String = "Procedendo con l’operazione, verranno inviati, al supporto tecnico di Quasavan, gli archivi per essere testati. Quasavan si impegna a trattare gli archivi secondo le Normative vigenti e a NON conservare gli stessi una volta ritenute risolte le problematiche tecniche oggetto della segnalazione." & Environment.NewLine _
            & "In nessun caso Quasavan, i suoi collaboratori e Rivenditori potranno essere ritenuti responsabili per danni di qualsiasi tipo (inclusi danni al sistema, perdita di dati, accessi, benefici o altri vantaggi economici) sorti, o connessi in qualsiasi modo, con questo servizio." & Environment.NewLine _
            & Environment.NewLine _
            & "Se ha qualche dubbio sull'identità, abilità tecnica o altro aspetto riguardante la nostra Società, non proceda con l’operazione!" & Environment.NewLine _
            & Environment.NewLine _
            & "Vuole quindi procedere con l'operazione?"

        If MessageBox.Show(text, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No Then
            ' Connectivity is checked before the form is hidden. If it fails, the connection
            ' message is shown and the form stays open.
            If FunzioniWeb.WebSiteIsAvailable Then
                Me.Visible = False

                'APERTURA TRANSFER DEI DATA
                Dim Email As String
                ' The remote folder is keyed by the user's mail. When there is no user data,
                ' "trialuser" is used instead.
                If ConfigurazioniSoftware.CurrentUser.HasData Then
                    Email = FunzioniStringhe.Mail_to_String(ConfigurazioniSoftware.CurrentUser.Mail)
                Else
                    Email = "trialuser"
                End If
                ' If the connection cannot be opened, nothing is uploaded, no message is shown,
                ' and the form still closes.
                ' Server and credentials come from the option FTP ARCHIVI (ftp://user:password@host:port).
                Dim Ftp As New Uri(ConfigurazioniSoftware.CurrentOptions.FtpArchivi)
                Dim Accesso() As String = (Ftp.UserInfo & ":").Split(":"c)
                If FunzioniWeb.ApriFtp(Ftp.Host, Uri.UnescapeDataString(Accesso(0)), Uri.UnescapeDataString(Accesso(1)), Ftp.Port) Then

                    Dim fWaiting As New Configurazioni.Waiting
                    With fWaiting
                        .ConfigurazioniSoftware = ConfigurazioniSoftware

                        ' The waiting window runs on its own thread, so it keeps updating while
                        ' the upload blocks this one.
                        Dim tWaiting As New Threading.Thread(AddressOf .WaitingStart)
                        .LastExecutionProgress.Add(180)
                        .OperationsInProgress.Add(ConfigurazioniSoftware.DescrizioniInLingua(1401)) '= "Invio archivi per test"
                        tWaiting.Start()

                        ' The upload target is ArchiviPath followed by "/" and the folder returned
                        ' here for Email.
                        Dim PercorsoNumerico = FunzioniWeb.Directory.FindFreePath(ConfigurazioniSoftware.Constants.Site.ArchiviPath, Email)

                        Dim Uploaded As Boolean = FunzioniWeb.Directory.Upload(ConfigurazioniSoftware.PercorsoFilesDB, ConfigurazioniSoftware.Constants.Site.ArchiviPath & "/" & PercorsoNumerico, "*.*", False)
                        ' The connection is closed before the waiting window is told the operation
                        ' has finished.
                        FunzioniWeb.Close()

                        ' Advancing ActiveOperation is what lets the waiting window finish.
                        .ActiveOperation += 1
                        ' This loops until fWaiting.IsAlive turns False, so the result message
                        ' appears only after the waiting window has ended.
                        Do
                        Loop While fWaiting.IsAlive

                        If Uploaded Then
                            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(195), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(196), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End With

                End If

                ' The form closes after any upload attempt, whether it succeeded or not.
                Me.Close()

            Else

                With ConfigurazioniSoftware
                    MessageBox.Show(.DescrizioniInLingua(.Constants.Messages.Connessione), .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End With

            End If
        End If
    End Sub
    Private Sub btnAltro_InterventiMateriali_Click(sender As Object, e As EventArgs)
        ' The grid opens on the MATERIALI archive.
        Dim fEliminazione As New Eliminazione_Grid
        With fEliminazione
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .TipoArchivio = "MATERIALI"
            .ShowDialog()
        End With
    End Sub
    Private Sub btnAltro_RicalcolaIva_Click(sender As Object, e As EventArgs)
        Dim fRicalcoloIva As New RicalcolaIva : With fRicalcoloIva
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .ShowDialog()
        End With
    End Sub
    Private Sub btnAltro_RicalcolaRitenuta_Click(sender As Object, e As EventArgs)
        Dim fRicalcoloRitenuta As New RicalcolaRitenuta : With fRicalcoloRitenuta
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .ShowDialog()
        End With
    End Sub
    Private Sub btnExportArchivi_Click(sender As Object, e As EventArgs)
        Dim fExportArchivi As New ExportArchivi : With fExportArchivi
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            ' The export window opens on the Clienti archive.
            .TipoArchivio = UtilitaTipoArchivio.Clienti
            .ShowDialog()
        End With
    End Sub

#End Region

#End Region

End Class
