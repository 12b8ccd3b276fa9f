' A settings dialog that builds all its controls in code on Load and fills them from
' ConfigurazioniSoftware.CurrentOptions and the stored bank list. On OK it writes the values back
' to CurrentOptions, saves them, then syncs the banks. ConfigurazioniSoftware must be assigned
' before the form is shown, because Form_Load uses it at once and hands it to the helper
' collections. Invoice text and numbering format are shown with readable descriptions in place of
' their stored keys, and btnOK_Click turns them back into keys. The form disposes itself on OK, on
' Annulla and on closing.
Imports Configurazioni


Public Class Parametri

#Region "Variabili"
	''' <summary>
	''' Backing field for ConfigurazioniSoftware; Form_Load dereferences it without a Nothing check,
	''' so callers set the property before Show or ShowDialog.
	''' </summary>
	Private _ConfigurazioniSoftware As ConfigurazioniSoftware
	''' <summary>
	''' GlobalGestione and GestioneBanche receive the same ConfigurazioniSoftware in Form_Load
	''' before any of their Load calls run.
	''' </summary>
	Private ReadOnly GlobalGestione As New GlobalCollections
	Private ReadOnly GestioneBanche As New Banche

	''' <summary>
	''' Key/description pairs for the special invoice fields. Form_Load fills it, and it then feeds
	''' cmbCampiSpeciali and the key-to-description swap in txtTestoFattura; btnOK_Click uses it for
	''' the reverse swap.
	''' </summary>
	Private GlobalParametriCorpoFattura As List(Of GenericListClass) = New List(Of GenericListClass)

	Private collApplicazioneIvaRitenuta(1) As Dictionary(Of String, String)

#End Region


#Region "Proprieta"
	Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
		Set(ByVal value As ConfigurazioniSoftware)
			_ConfigurazioniSoftware = value
		End Set
		Get
			ConfigurazioniSoftware = _ConfigurazioniSoftware
		End Get
	End Property


#End Region

#Region "Controlli"
	Private ReadOnly panelConfig As New MyPanel

	Private ReadOnly lblLingua As New MyLabel
	Private ReadOnly lblValuta As New MyLabel
	Private ReadOnly lblGiornoFatturazione As New MyLabel

	Private ReadOnly cmbLingua As New MyComboBox
	Private ReadOnly cmbGiornoFatturazione As New MyComboBox
	Private ReadOnly txtValuta As New MyTextBox

	Private ReadOnly panelFattura_Row1 As New MyPanel

	Private ReadOnly lblTestoFattura As New MyLabel

	Private ReadOnly txtTestoFattura As New MyTextBox

	Private ReadOnly panelCampiSpeciali As New MyPanel

	Private ReadOnly lblCampiSpeciali As New MyLabel

	Private ReadOnly cmbCampiSpeciali As New MyComboBox

	Private ReadOnly btnCampiSpeciali As New MyButton

	Private ReadOnly panelFattura_Row2 As New MyPanel

	Private ReadOnly lblNumerazioneProgressione As New MyLabel
	Private ReadOnly lblNumerazioneFormato As New MyLabel

	Private ReadOnly cmbNumerazioneProgressione As New MyComboBox

	Private ReadOnly txtNumerazioneFormato As New MyTextBox

	Private ReadOnly tabDocumenti As New TabControl

	Private ReadOnly lblBanche As New MyLabel
        Private ReadOnly gridBanche As New MyDataGrid
        Private ReadOnly gridBanche_colCodice As New MyDataGridTextColumn
        Private ReadOnly gridBanche_colDescrizione As New MyDataGridTextColumn
        Private ReadOnly gridBanche_colIBAN As New MyDataGridTextColumn
        Private ReadOnly gridBanche_colDeleteRow As New MyDataGridDeleteRowColumn
        Private ReadOnly dtBanche As New DataTable


	Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton
    Private ReadOnly btnAvanzate As New MyButton


	Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
#End Region


#Region "Procedure e Funzioni"
	''' <summary>
	''' Wires handlers and builds controls by row and column position, then sets their values, and
	''' calls ConfiguraOggetti last, because that method needs every control in place to compute
	''' pixel positions. The form stays hidden while it is built.
	''' </summary>
	Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnCampiSpeciali.Click, AddressOf btnCampiSpeciali_Click
		AddHandler btnAvanzate.Click, AddressOf btnAvanzate_Click
		AddHandler btnOK.Click, AddressOf btnOK_Click
		AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

		Visible = False

		With ConfigurazioniSoftware
			.DefinizioneObjStd(Me, "")
            ' Title is description 48 followed by the version label and number in parentheses.
            Text = .DescrizioniInLingua(48) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
		End With

		GlobalGestione.ConfigurazioniSoftware = ConfigurazioniSoftware
		GestioneBanche.ConfigurazioniSoftware = ConfigurazioniSoftware
		With tlbStandard
			.Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard

			With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
			End With

		End With
        Controls.Add(tlbStandard)


        panelConfig.PosizioneRiga = 1
        Controls.Add(panelConfig)


		With lblLingua
            .IndiceDescrizione = 49
            .PosizioneRiga = 1
            .PosizioneColonna = 1
		End With
		panelConfig.Controls.Add(lblLingua)

		With cmbLingua
			.PosizioneRiga = lblLingua.PosizioneRiga
			.PosizioneColonna = lblLingua.PosizioneColonna + 1
			.Definisci_MaxLenght(50)
			.DropDownStyle = ComboBoxStyle.DropDownList
            ' Widths are scaled by Width_FattoreMoltiplicativo; with a factor of 1.2, 100 becomes
            ' 120 pixels.
            .Width = Math.Round(100 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
		End With
		panelConfig.Controls.Add(cmbLingua)
        Dim objTmpCollectionLingue As New Lingue
        objTmpCollectionLingue.ConfigurazioniSoftware = ConfigurazioniSoftware
        With cmbLingua
            .DisplayMember = "Descrizione"
            ' ValueMember is the description, so the language is matched and later saved by its
            ' text.
            .ValueMember = "Descrizione"
            .DataSource = objTmpCollectionLingue.Load()
        End With
        objTmpCollectionLingue = Nothing


        With lblValuta
            .IndiceDescrizione = 95
            .PosizioneRiga = lblLingua.PosizioneRiga
            .PosizioneColonna = cmbLingua.PosizioneColonna + 1
        End With
        panelConfig.Controls.Add(lblValuta)


        With txtValuta
            .PosizioneRiga = lblValuta.PosizioneRiga
            .PosizioneColonna = lblValuta.PosizioneColonna + 1
            .Definisci_MaxLenght(5)
        End With
        panelConfig.Controls.Add(txtValuta)

        With lblGiornoFatturazione
            .IndiceDescrizione = 50
            .PosizioneRiga = lblValuta.PosizioneRiga
            .PosizioneColonna = txtValuta.PosizioneColonna + 1
        End With
        panelConfig.Controls.Add(lblGiornoFatturazione)

        With cmbGiornoFatturazione
            .PosizioneRiga = lblGiornoFatturazione.PosizioneRiga
            .PosizioneColonna = lblGiornoFatturazione.PosizioneColonna + 1
            .Width = Math.Round(150 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        panelConfig.Controls.Add(cmbGiornoFatturazione)
        With cmbGiornoFatturazione
            .DisplayMember = "Descrizione"
            .ValueMember = "Key"
            ' ValueMember is Key, so SelectedValue yields the key that btnOK_Click stores in
            ' GiornoFatturazione.
            .DataSource = GlobalGestione.LoadGiorniFatturazione(False)
        End With


        panelFattura_Row1.PosizioneRiga = panelConfig.PosizioneRiga + 1
        Controls.Add(panelFattura_Row1)


		' Must load before cmbCampiSpeciali and txtTestoFattura are filled below, since both read
		' this list.
		GlobalParametriCorpoFattura = GlobalGestione.LoadParametriCorpoFattura(False)


		With lblTestoFattura
            .IndiceDescrizione = 89
			.PosizioneRiga = 1
			.PosizioneColonna = 1
		End With
		panelFattura_Row1.Controls.Add(lblTestoFattura)

		With txtTestoFattura
			.PosizioneRiga = lblTestoFattura.PosizioneRiga
			.PosizioneColonna = lblTestoFattura.PosizioneColonna + 1
			.Multiline = True
			.Definisci_MaxLenght(5000)
            ' Width starts at 75% of the screen width; ConfiguraOggetti later narrows it to leave
            ' room for panelCampiSpeciali.
            .Height = .Height * 4
            .Width = My.Computer.Screen.Bounds.Width * 0.75
		End With
		panelFattura_Row1.Controls.Add(txtTestoFattura)

		panelCampiSpeciali.PosizioneRiga = txtTestoFattura.PosizioneRiga
		panelFattura_Row1.Controls.Add(panelCampiSpeciali)
		With lblCampiSpeciali
            .IndiceDescrizione = 134
			.PosizioneRiga = 1
		End With
		panelCampiSpeciali.Controls.Add(lblCampiSpeciali)


		With cmbCampiSpeciali
			.PosizioneRiga = lblCampiSpeciali.PosizioneRiga + 1
			.PosizioneColonna = 1
			' Longest trimmed description sets the combo's max length; "Data" and "Cliente" give
			' 7, and an empty list gives 0.
			Dim intTmpNumCaratteriMaggiore As Integer = 0
			For Each objTmp As GenericListClass In GlobalParametriCorpoFattura

				.Items.Add(objTmp.Descrizione)

				If objTmp.Descrizione.Trim.Length > intTmpNumCaratteriMaggiore Then intTmpNumCaratteriMaggiore = objTmp.Descrizione.Trim.Length
			Next


			.Definisci_MaxLenght(intTmpNumCaratteriMaggiore)
			.DropDownStyle = ComboBoxStyle.DropDownList
			.Width = Math.Round(100 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
		End With
		panelCampiSpeciali.Controls.Add(cmbCampiSpeciali)

		With btnCampiSpeciali
            .IndiceDescrizione = 135
            .PosizioneRiga = cmbCampiSpeciali.PosizioneRiga
			.PosizioneColonna = cmbCampiSpeciali.PosizioneColonna + 1
		End With
		panelCampiSpeciali.Controls.Add(btnCampiSpeciali)


		panelFattura_Row2.PosizioneRiga = panelFattura_Row1.PosizioneRiga + 1
		Controls.Add(panelFattura_Row2)

		With lblNumerazioneProgressione
            .IndiceDescrizione = 1140
			.PosizioneRiga = 1
			.PosizioneColonna = 1
		End With
		panelFattura_Row2.Controls.Add(lblNumerazioneProgressione)

		With cmbNumerazioneProgressione
			.PosizioneRiga = lblNumerazioneProgressione.PosizioneRiga
			.PosizioneColonna = lblNumerazioneProgressione.PosizioneColonna + 1
			.DropDownStyle = ComboBoxStyle.DropDownList
            ' Item order matters because SelectedIndex is stored as
            ' FattureNumerazioneProgressione: index 0 is description 1141 and index 1 is
            ' description 1142.
            .Items.Add(ConfigurazioniSoftware.DescrizioniInLingua(1141))
            .Items.Add(ConfigurazioniSoftware.DescrizioniInLingua(1142))
            .Width = Math.Round(180 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
		End With
		panelFattura_Row2.Controls.Add(cmbNumerazioneProgressione)

        With lblNumerazioneFormato
            .IndiceDescrizione = 1143
            .PosizioneRiga = lblNumerazioneProgressione.PosizioneRiga
            .PosizioneColonna = cmbNumerazioneProgressione.PosizioneColonna + 1

        End With
		panelFattura_Row2.Controls.Add(lblNumerazioneFormato)

		With txtNumerazioneFormato
			.PosizioneRiga = lblNumerazioneFormato.PosizioneRiga
            .PosizioneColonna = lblNumerazioneFormato.PosizioneColonna + 1
            .Width = Math.Round(120 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
		End With
        panelFattura_Row2.Controls.Add(txtNumerazioneFormato)


        ' Placed at fixed pixel coordinates and kept hidden.
        tabDocumenti.Top = 50
        tabDocumenti.Left = 1100

        Controls.Add(tabDocumenti)
        tabDocumenti.TabPages.Add("Fatt Std")
        tabDocumenti.TabPages.Add("Fatt PDF")
        tabDocumenti.Visible = False


        With lblBanche
            .IndiceDescrizione = 1454
            .PosizioneRiga = panelFattura_Row2.PosizioneRiga + 1
            .PosizioneColonna = 1
            .IsMultiLine = False
        End With
        Controls.Add(lblBanche)


        ' Codice is the hidden, locked key column. Rows added in the grid leave it DBNull until
        ' GestioneBanche.Save handles them.
        With gridBanche_colCodice
            .DataField = "Codice"
            .Locked = True
            .Visibile = False
        End With

        With gridBanche_colDescrizione
            .IndiceDescrizione = 758
            .DataField = "Descrizione"
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With

        With gridBanche_colIBAN
            .IndiceDescrizione = 1455
            .DataField = "IBAN"
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        With gridBanche_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Right
            .Width = My.Computer.Screen.Bounds.Width * 0.03
        End With

        With gridBanche
            .PosizioneRiga = lblBanche.PosizioneRiga
            .PosizioneColonna = lblBanche.PosizioneColonna + 1
            .AllowAddNew = True
            .AllowDelete = True
            .MaxRow = 5
            .Columns.Add(gridBanche_colCodice)
            .Columns.Add(gridBanche_colDescrizione)
            .Columns.Add(gridBanche_colIBAN)
            .Columns.Add(gridBanche_colDeleteRow)
            .Splits(0).DisplayColumns(gridBanche_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(gridBanche_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
        End With
        Controls.Add(gridBanche)


        ' Column names match the DataField of each grid column, which the binding relies on.
        With dtBanche.Columns
            .Add("Codice", GetType(Integer))
            .Add("Descrizione", GetType(String))
            .Add("IBAN", GetType(String))
        End With

        ' One row per stored bank, so the table starts as a copy of what GestioneBanche.Load
        ' returns.
        For Each objTmp As BancaClass In GestioneBanche.Load
            With dtBanche.Rows.Add()
                .Item("Codice") = objTmp.Codice
                .Item("Descrizione") = objTmp.Descrizione
                .Item("IBAN") = objTmp.IBAN
            End With
        Next
        gridBanche.SetDataBinding(dtBanche, String.Empty, True)


        With btnAnnulla
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
            .PosizioneRiga = gridBanche.PosizioneRiga + 1
        End With
        Controls.Add(btnAnnulla)


        With btnOK
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.OK
            .PosizioneRiga = btnAnnulla.PosizioneRiga
		End With
		Controls.Add(btnOK)


		With btnAvanzate
            .IndiceDescrizione = 1155
            .PosizioneRiga = btnAnnulla.PosizioneRiga
			.PosizioneColonna = 1
		End With
		Controls.Add(btnAvanzate)


		' Values are applied only after every combo has its items, so Text and SelectedIndex can
		' find a match.
		Dim objOpzioniTmp As Configurazioni.Opzioni = ConfigurazioniSoftware.CurrentOptions

		With cmbLingua
			.Text = objOpzioniTmp.LinguaUtente
		End With

		With txtValuta
			.Text = objOpzioniTmp.Valuta
		End With

		With cmbNumerazioneProgressione
			' The stored integer is used directly as an index, so it must be -1, 0 or 1.
			.SelectedIndex = objOpzioniTmp.FattureNumerazioneProgressione
		End With

        With txtNumerazioneFormato
            ' Shows the <<K1>> and <<K2>> placeholders as descriptions 1144 and 1145 inside << >>;
            ' btnOK_Click applies the inverse replacement.
            .Text = objOpzioniTmp.FattureNumerazioneFormato.Replace("<<K1>>", "<<" & ConfigurazioniSoftware.DescrizioniInLingua(1144) & ">>").Replace("<<K2>>", "<<" & ConfigurazioniSoftware.DescrizioniInLingua(1145) & ">>")
        End With

		With txtTestoFattura
			.Text = objOpzioniTmp.TestoInFattura
			For Each objTmp As GenericListClass In GlobalParametriCorpoFattura
				' Each stored key is replaced by its description, in the order of
				' GlobalParametriCorpoFattura.
				.Text = .Text.Replace(objTmp.Key, objTmp.Descrizione)
			Next
		End With

        ' When no options have been saved yet, the first billing day is selected; otherwise the
        ' item whose key matches is selected.
        If objOpzioniTmp.HasData Then
            With cmbGiornoFatturazione
                .SelectedValue = objOpzioniTmp.GiornoFatturazione
            End With
        Else
            With cmbGiornoFatturazione
                .SelectedIndex = 0
            End With
        End If


		objOpzioniTmp = Nothing

		ConfiguraOggetti()

		Visible = True

	End Sub

	''' <summary>
	''' Enter acts as Tab everywhere except the multiline invoice text, where it must still insert a
	''' line break.
	''' </summary>
	Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
		If ActiveControl IsNot txtTestoFattura Then
			If e.KeyChar = Chr(Keys.Enter) Then
				SendKeys.Send(Chr(Keys.Tab))
			End If
		End If
	End Sub

	Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Only the exact value "ITALIANO" opens the Italian help topic; any other language
            ' opens the English one.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Opzioni")
            Else
                ConfigurazioniSoftware.Help_Avvia("Software Configurations")
            End If
        End If
    End Sub

	''' <summary>
	''' Closing with the window button disposes the form without saving anything.
	''' </summary>
	Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
		Me.Dispose()
	End Sub


	Private Sub ConfiguraOggetti()
		ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

		With tlbBtnHelp
			.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
		End With


		With txtTestoFattura
			' Narrows the text box by the panel width plus 20 scaled pixels. With factor 1, a
			' 1440-pixel box and a 200-pixel panel, it becomes 1220, and the panel starts 10
			' pixels past its right edge.
			.Width = .Width - CInt(panelCampiSpeciali.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

			panelCampiSpeciali.Left = txtTestoFattura.Left + txtTestoFattura.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

			' Offsets the label by half the difference between the button's right edge and the
			' label width. With the combo at 0, the button ending at 200 and a label 80 wide, the
			' label's Left is 60.
			lblCampiSpeciali.Left = cmbCampiSpeciali.Left + CInt((btnCampiSpeciali.Left + btnCampiSpeciali.Width - lblCampiSpeciali.Width) / 2)

			' Annulla is right-aligned to the first invoice row, and OK sits 20 scaled pixels to
			' its left.
			btnAnnulla.Left = panelFattura_Row1.Left + panelFattura_Row1.Width - btnAnnulla.Width

			btnOK.Left = btnAnnulla.Left - btnOK.Width - 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

		End With

        Dim intTmpRight As Integer = btnAnnulla.Left + btnAnnulla.Width


        With Me
            ' Form size is derived from Annulla: its right edge plus 20 scaled pixels, and its
            ' bottom plus 45 scaled pixels.
            .Width = intTmpRight + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        End With


        ' Right-aligns the toolbar tooltip area and gives it the toolbar's height.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()

    End Sub

	Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
		Me.Dispose()
	End Sub

	Private Sub tlbStandard_ButtonClick(sender As Object, e As ToolBarButtonClickEventArgs)
		Select Case e.Button.Tag.ToString
			Case "HELP"
				If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
					ConfigurazioniSoftware.Help_Avvia("Opzioni")
				Else
					ConfigurazioniSoftware.Help_Avvia("Software Configurations")
                End If
        End Select
    End Sub

    Private Sub btnCampiSpeciali_Click(sender As Object, e As EventArgs)
		' Appends the chosen description at the end of the text, clears the combo, and moves the
		' caret to the end. The description stays readable until OK converts it to its key.
		If Not cmbCampiSpeciali.SelectedIndex = -1 Then
			With txtTestoFattura
                .Text += cmbCampiSpeciali.Text
                cmbCampiSpeciali.SelectedIndex = -1
                .Focus()
                .SelectionLength = 0
                .SelectionStart = .Text.Length()
			End With
		End If
	End Sub

	Private Sub btnOK_Click(sender As Object, e As EventArgs)

        ' Empty or whitespace-only invoice text stops the save with a warning; nothing else is
        ' written in that case.
        If txtTestoFattura.Text.Trim.Length = 0 Then
            MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(162) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(163), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If


		With ConfigurazioniSoftware.CurrentOptions

			' The language is stored in upper case, and IsLinguaModificata is raised only when the
			' value actually changes.
			If Not .LinguaUtente = cmbLingua.Text.ToUpper Then
				.LinguaUtente = cmbLingua.Text.ToUpper
				.IsLinguaModificata = True
			End If

            ' Stores the Key of the selected billing day, not its description.
            .GiornoFatturazione = cmbGiornoFatturazione.SelectedValue.ToString
            .Valuta = txtValuta.Text
            .FattureNumerazioneProgressione = cmbNumerazioneProgressione.SelectedIndex
            ' Turns the localized labels back into <<K1>> and <<K2>> before saving.
            .FattureNumerazioneFormato = txtNumerazioneFormato.Text.Replace("<<" & ConfigurazioniSoftware.DescrizioniInLingua(1144) & ">>", "<<K1>>").Replace("<<" & ConfigurazioniSoftware.DescrizioniInLingua(1145) & ">>", "<<K2>>")

			For Each objTmp As GenericListClass In GlobalParametriCorpoFattura
				' Overwrites the text box itself with keys in place of descriptions; this is
				' harmless only because the form is disposed right after.
				txtTestoFattura.Text = txtTestoFattura.Text.Replace(objTmp.Descrizione, objTmp.Key)
            Next
            .TestoInFattura = txtTestoFattura.Text
            ' Persists the options before the banks are processed, so an error in the bank sync
            ' leaves the options already saved.
            .Save()

        End With


		' UpdateData commits a cell that is still being edited. AcceptChanges then marks every row
		' Unchanged and removes rows deleted in the grid, so those rows are not passed to
		' GestioneBanche.Save below; banks no longer in the grid are deleted from Banche.xml.
		gridBanche.UpdateData()
		dtBanche.AcceptChanges()
		' Every stored bank whose Codice no longer appears in the table is deleted; the filter
		' reads like "Codice = 3".
		For Each objBanca As BancaClass In GestioneBanche.Load
			If dtBanche.Select("Codice = " & objBanca.Codice).Length = 0 Then GestioneBanche.Delete(objBanca.Codice)
		Next


        ' Every remaining row is saved, whether new, edited or unchanged. Description and IBAN are
        ' trimmed, and DBNull cells leave the BancaClass defaults.
        For Each objRow As DataRow In dtBanche.Rows
            Dim objTmpBanca As New BancaClass()
            With objTmpBanca
                If objRow.Item("Codice") IsNot DBNull.Value Then
                    .Codice = objRow.Item("Codice")
                End If

                If objRow.Item("Descrizione") IsNot DBNull.Value Then
                    .Descrizione = objRow.Item("Descrizione").ToString.Trim
                End If

                If objRow.Item("IBAN") IsNot DBNull.Value Then
                    .IBAN = objRow.Item("IBAN").ToString.Trim
                End If

            End With

            GestioneBanche.Save(objTmpBanca)

        Next


        ' Disposing closes the dialog after a successful save.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' This form is hidden while the advanced dialog runs modally with the same
    ''' ConfigurazioniSoftware, then shown again.
    ''' </summary>
    Private Sub btnAvanzate_Click(sender As Object, e As EventArgs)
        Me.Visible = False
        Dim objTmp As New Parametri_Advanced()
        objTmp.ConfigurazioniSoftware = ConfigurazioniSoftware
        objTmp.ShowDialog()
        objTmp.Dispose()
        Me.Visible = True
    End Sub
#End Region
End Class
