' Handles the keyboard shortcuts, unsaved-change tracking, closing and cleanup of the manual
' invoice form, and also lays out its controls and the materials grid. Key presses are turned into
' FunzioniToolbar commands. KeyPress sets bModifica, which FormClosing checks before it asks for
' confirmation and disposes the form, and the Disposed handler then releases the data tables.
' ConfiguraOggetti sizes the tab from the panels' outer edges and then sizes the window from
' btnAnnulla. DefinizioneGrid_Materiali builds the columns before loading the rows, and
' RiproponiMateriali and RiproponiCodiciIva refill the dropdown lists.
Imports C1.Win.C1TrueDBGrid
Imports Configurazioni

Partial Public Class GestioneManuale
    Inherits MyForm

    'PanelRow1

    'pannello da degli ultimi tre campi

    'pannelli aggiuntivi
    '------------------Campi tabMateriali-------------------------

    '---------------------------------------------------

    Private Sub GestioneManuale_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The Ricerca key opens the customer lookup only while txtCodiceCliente has focus, and it
        ' exits at once. The later Ricerca branch, which sends TROVA, is therefore reached only
        ' from other controls.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca AndAlso ActiveControl Is txtCodiceCliente Then
            TrovaCodiceCliente()
            Exit Sub
        End If

        ' Any language other than "ITALIANO" opens the English help topic.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Fatture Manuali")
            Else
                ConfigurazioniSoftware.Help_Avvia("Manual Invoices")
            End If
            Exit Sub
        End If

        ' NUOVO, like TROVA below, needs ShowCompleteToolbar. SALVA, ABBANDONA and ELIMINA are
        ' sent whatever the toolbar mode.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo AndAlso ShowCompleteToolbar Then
            FunzioniToolbar("NUOVO")
            Exit Sub
        End If

        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            FunzioniToolbar("SALVA")
            Exit Sub
        End If

        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            FunzioniToolbar("ABBANDONA")
            Exit Sub
        End If

        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            FunzioniToolbar("ELIMINA")
            Exit Sub
        End If

        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca AndAlso ShowCompleteToolbar Then
            FunzioniToolbar("TROVA")
            Exit Sub
        End If
    End Sub

    Private Sub GestioneManuale_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter is sent on as a Tab so that focus moves to the next field. txtCorpo and
        ' txtPagamentoDescrizione are left out and keep the Enter key.
        If ActiveControl IsNot txtCorpo AndAlso ActiveControl IsNot txtPagamentoDescrizione AndAlso e.KeyChar = Chr(Keys.Enter) Then
            SendKeys.Send(vbTab) : Exit Sub
        End If

        ' Once set, this flag stays true here. Only the first keystroke that differs from OldValue
        ' matters, ignoring case and leading or trailing spaces. For example, "abc " against "ABC"
        ' does not count as a change.
        ' The comparison is queued so that it runs once the key has been applied to the field.
        If Not bModifica Then
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 'tolgo gli spazi finali e iniziali e il WhiteSpace. Metto in maiuscolo
                                                 If MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper <> MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper Then
                                                     bModifica = True
                                                 End If
                                             End Sub))
        End If
    End Sub

    Private Sub GestioneManuale_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The question is asked only when bModifica is set, and its default button is No.
        ' Answering No cancels the close, while Yes or an unmodified form goes on to Dispose.
        If bModifica AndAlso MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), ConfigurazioniSoftware.DescrizioniInLingua(114), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
            e.Cancel = True
            Exit Sub
        End If

        ' Disposing here raises the Disposed handler below, which releases the data tables.
        Me.Dispose()
    End Sub

    Private Sub GestioneManuale_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        ' Releases three tables, one of which is reached through GestioneClienti instead of this
        ' form.
        GestioneClienti.dtArchivio.Dispose()
        dtMaterialiMese_App.Dispose()
        dtFatture.Dispose()
    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As System.EventArgs)
        ' Goes through Close, so the unsaved-change confirmation in FormClosing still applies.
        Me.Close()
    End Sub

    Private Sub ConfiguraOggetti()
        Dim newWidth As Integer
        Dim newHeight As Integer


        ' Runs before all the manual placement below, which reads the controls' current positions
        ' and widths.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        'ToolBar
        With tlbBtnHelp : .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")" : End With
        ' Each toolbar tooltip gets the name of its shortcut key appended in brackets.
        With tlbBtnNuovo : .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")" : End With
        With tlbBtnClona : .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Clona.ToString & ")" : End With
        With tlbBtnSalva : .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")" : End With
        With tlbBtnAbbandona : .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")" : End With
        With tlbBtnElimina : .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")" : End With
        With tlbBtnTrova : .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")" : End With

        btnClienteAnagrafica.Text = ConfigurazioniSoftware.DescrizioniInLingua(1033)
        ' The customer button is doubled in width, and the invoice-data button copies that width.
        ' Both sit to the right of chkRitenuta with gaps of 10 scaled units.
        btnClienteAnagrafica.Width *= 2
        btnClienteAnagrafica.Left = chkRitenuta.Left + chkRitenuta.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        btnClienteDatiFatture.Text = ConfigurazioniSoftware.DescrizioniInLingua(1228)
        btnClienteDatiFatture.Width = btnClienteAnagrafica.Width
        btnClienteDatiFatture.Left = btnClienteAnagrafica.Left + btnClienteAnagrafica.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo


        'indico la larghezza dei pannelli
        panelRow2.Width = btnClienteDatiFatture.Left + btnClienteDatiFatture.Width + lblCodiceCliente.Left

        'panelIva
        panelIva.Left = panelFatturazioneRow1.Left + panelFatturazioneRow1.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        lblIvaPerc.Left = txtIvaAliquota.Left + txtIvaAliquota.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        '---------------------------
        panelAnagraficheCollegate.Left = panelInterventi.Left + panelInterventi.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' Aligns the right edge of panelImporti with the right edge of panelAnagraficheCollegate.
        panelImporti.Left = panelAnagraficheCollegate.Left + panelAnagraficheCollegate.Width - panelImporti.Width

        'dimensiono il tab control
        newWidth = panelRow1.Left + panelRow1.Width
        ' The tab width is the largest right edge among the panels. For example, edges of 600, 750
        ' and 700 give 750, plus a margin of 10 scaled units.
        newWidth = Math.Max(newWidth, panelRow2.Left + panelRow2.Width)
        newWidth = Math.Max(newWidth, panelRow3.Left + panelRow3.Width)
        newWidth = Math.Max(newWidth, panelRow4.Left + panelRow4.Width)
        newWidth = Math.Max(newWidth, panelRow5.Left + panelRow5.Width)
        newWidth = Math.Max(newWidth, panelRow6.Left + panelRow6.Width)
        newWidth = Math.Max(newWidth, panelRow7.Left + panelRow7.Width)
        newWidth = Math.Max(newWidth, panelIva.Left + panelIva.Width)
        newWidth = Math.Max(newWidth, panelAnagraficheCollegate.Left + panelAnagraficheCollegate.Width)

        tabFattura.Left = panelRow1.Left
        tabFattura.Width = newWidth + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The tab height comes from the lowest bottom edge of these three panels plus 50 scaled
        ' units. panelPagamenti counts even when it is hidden further down.
        newHeight = panelPagamenti.Top + panelPagamenti.Height
        newHeight = Math.Max(newHeight, panelImporti.Top + panelImporti.Height)
        newHeight = Math.Max(newHeight, panelFatturaElettronica.Top + panelFatturaElettronica.Height)

        tabFattura.Height = newHeight + 50 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        txtTotaleFattura.Left = lblTotaleFattura.Left + lblTotaleFattura.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        If VisualizzaPagamenti Then
            ' Stretches the payment combo up to 5 scaled units before its configure button.
            cmbPagamentoConfigura.Width = btnPagamentoConfigura.Left - cmbPagamentoConfigura.Left - 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            btnPagamentiGenera.Text = ConfigurazioniSoftware.DescrizioniInLingua(993)
            btnPagamentiGenera.Width = MyObjDefinition.WidthStd.Button * 3
            btnPagamentiGenera.Left = lblPagamentoConfigura.Left

            lblHasStampaPagamenti.Left = btnPagamentiGenera.Left + btnPagamentiGenera.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            chkHasStampaPagamenti.Left = lblHasStampaPagamenti.Left + lblHasStampaPagamenti.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Else
            ' Only the visibility changes here, so the tab size computed above stays the same.
            panelPagamenti.Visible = False
        End If

        ' The right edge of the button lines up with newWidth, and the window size below is
        ' derived from this button.
        btnAnnulla.Left = newWidth - btnAnnulla.Width
        btnAnnulla.Top = tabFattura.Top + tabFattura.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        'ToolTip
        tipRicerca.SetToolTip(txtCodiceCliente, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Ricerca))
        tipRicerca.SetToolTip(btnCliente, ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Ricerca))

        'dimensione della finestra
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        'riaggiusta posizione toolbar a destra
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        ' Centering happens last, once the final size is known.
        CenterToScreen()
    End Sub

    Private Sub DefinizioneGrid_Materiali()
        ' The code is bound to the grid but locked and hidden.
        With gridMateriali_colCodice
            .DataField = "Codice"

            .Locked = True
            .Visibile = False
        End With
        With gridMateriali_colQuantita
            .IndiceDescrizione = 759
            .DataField = "Quantita"

            ' Quantity gets 999999 and 0 as limits. The amount columns below get symmetric
            ' negative bounds, and all three use the VAT rounding decimals.
            .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            ' Widths are fractions of the primary screen width. For example, 1920 px × 0.04 =
            ' 76.8, which is stored as 77.
            .Width = My.Computer.Screen.Bounds.Width * 0.04
        End With

        With gridMateriali_colImportoUnitario
            .IndiceDescrizione = 760
            .DataField = "ImportoUnitario"

            .Definisci_Limiti(999999, -999999, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.08
        End With

        With gridMateriali_colImportoTotale
            .IndiceDescrizione = 761
            .DataField = "ImportoTotale"

            .Definisci_Limiti(9999999, -9999999, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.09
        End With

        With gridMateriali_colSconto
            .IndiceDescrizione = 1242
            .DataField = "Sconto"

            ' The discount column uses fixed limits of 99 and 0 with 2 decimals, not the VAT
            ' rounding setting.
            .Definisci_Limiti(99, 0, 2)
            .Width = My.Computer.Screen.Bounds.Width * 0.05
        End With

        With gridMateriali_colImportoNetto
            .IndiceDescrizione = 1247
            .DataField = "ImportoNetto"
            .Width = My.Computer.Screen.Bounds.Width * 0.09
            ' The net amount is locked, so it can be shown but not typed into.
            .Locked = True
        End With

        With gridMateriali_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.AllineamentoSinistraBottomDx
            ' This column has no DataField and shows an always-visible button carrying the ELIMINA
            ' image.
            .Width = My.Computer.Screen.Bounds.Width * 0.03
        End With

        With gridMateriali
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .AllowAddNew = True
            .AllowDelete = False
            .MaxRow = 5
            ' The order of Columns.Add sets the column order, starting with the hidden code and
            ' ending with the delete button.
            .Columns.Add(gridMateriali_colCodice)
            .Columns.Add(gridMateriali_colDescrizione)
            .Columns.Add(gridMateriali_colQuantita)
            .Columns.Add(gridMateriali_colImportoUnitario)
            .Columns.Add(gridMateriali_colImportoTotale)
            .Columns.Add(gridMateriali_colSconto)
            .Columns.Add(gridMateriali_colImportoNetto)
            .Columns.Add(gridMateriali_colCodiceIva)
            .Columns.Add(gridMateriali_colDeleteRow)
            .Splits(0).DisplayColumns(gridMateriali_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(gridMateriali_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA") 'RIUSO LA STESSA IMAGE DI ELIMINA
        End With
        ' The grid is hosted inside panelInterventi.
        panelInterventi.Controls.Add(gridMateriali)

        ' The description and VAT code columns are finished after Columns.Add, because their
        ' DisplayColumns entries in Splits(0) exist only once they are in the grid.
        With gridMateriali_colDescrizione
            .IndiceDescrizione = 758
            .DataField = "Descrizione"

            .ValueItems.Presentation = PresentationEnum.ComboBox
            .MaxLength = 500
            .Width = My.Computer.Screen.Bounds.Width * 0.3
        End With
        gridMateriali.Splits(0).DisplayColumns(gridMateriali_colDescrizione).AutoDropDown = True

        With gridMateriali_colCodiceIva
            .IndiceDescrizione = 1256
            .DataField = "CodiceIva"
            .ValueItems.Presentation = PresentationEnum.ComboBox
            .MaxLength = 3
            .Width = My.Computer.Screen.Bounds.Width * 0.04
        End With

        gridMateriali.Splits(0).DisplayColumns(gridMateriali_colCodiceIva).AutoDropDown = True

        ' Loads the rows only after every column is defined and bound.
        RicercaMaterialiFattura()
    End Sub

    Private Sub RiproponiMateriali()
        ' Clearing first means repeated calls replace the list instead of adding duplicates.
        gridMateriali_colDescrizione.ValueItems.Values.Clear()

        ' With no customer code, -1 is passed to GestioneMateriali.Load; otherwise the text is
        ' converted to the ID.
        Dim intIDCliente As Integer = -1
        If txtCodiceCliente.Text.Length > 0 Then
            intIDCliente = txtCodiceCliente.Text
        End If

        For Each Materiale As MaterialeClass In GestioneMateriali.Load(intIDCliente)
            Dim objNewValueDescrizione As New ValueItem
            objNewValueDescrizione.Value = Materiale.Descrizione

            ' The stored Value keeps the full description, and only the shown text is cut. For
            ' example, a 120-character description shows its first 80 characters.
            If Materiale.Descrizione.Length > 80 Then
                objNewValueDescrizione.DisplayValue = Materiale.Descrizione.Substring(0, 80)
            Else
                objNewValueDescrizione.DisplayValue = Materiale.Descrizione
            End If

            gridMateriali_colDescrizione.ValueItems.Values.Add(objNewValueDescrizione)
        Next

        ' With Translate on, the grid shows the DisplayValue of the item whose Value matches the
        ' cell.
        gridMateriali_colDescrizione.ValueItems.Translate = True
    End Sub

    Private Sub RiproponiCodiciIva()
        Dim objNewValueCodice As ValueItem

        gridMateriali_colCodiceIva.ValueItems.Values.Clear()
        gridImporti_colCodiceIva.ValueItems.Values.Clear()

        ' The same ValueItem object is added to both the materials and the amounts VAT columns.
        ' Its value is the code as a string, and it shows the Sigla.
        For Each CodiceIva As CodiceIvaClass In GestioneCodiciIva.Load
            objNewValueCodice = New ValueItem
            objNewValueCodice.Value = CodiceIva.Codice.ToString
            objNewValueCodice.DisplayValue = CodiceIva.Sigla

            gridMateriali_colCodiceIva.ValueItems.Values.Add(objNewValueCodice)
            gridImporti_colCodiceIva.ValueItems.Values.Add(objNewValueCodice)
        Next

        ' Both columns display the Sigla in place of the stored numeric code.
        gridMateriali_colCodiceIva.ValueItems.Translate = True
        gridImporti_colCodiceIva.ValueItems.Translate = True
    End Sub

End Class
