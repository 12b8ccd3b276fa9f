Partial Public Class Gestione
    Inherits Configurazioni.MyForm

#Region "Eventi Standard: Controllo"

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        '---> Controlli standard applicati ad ogni elemento
        If Me.ActiveControl IsNot txtNote AndAlso _
           Me.ActiveControl IsNot txtPagamentoDescrizione AndAlso _
           Me.ActiveControl IsNot txtCorpoFattura Then
            ' Enter becomes Tab everywhere except the multiline note, payment description and
            ' invoice body fields, where Enter must still insert a new line. Returning here also
            ' skips the change check below for that key.
            If e.KeyChar = Chr(13) Then
                '---> per evitare che il tasto invio scateni il controllo per singola colonna, perdendo di vista l'effettivo campo modifico e salvando o meno il record!
                SendKeys.Send(Chr(9))
                Return
            End If
        End If

        ' Once bModifica is true it stays true. The comparison ignores case and surrounding
        ' spaces, so typing "abc" over "ABC " does not count as a change.
        ' The comparison is queued so that it runs once the key has been applied to the field.
        If Not bModifica Then
            '---> Non sono ancora in modifica: controllo se ho modificato un controllo
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 If Configurazioni.MyObjDefinition.objActiveControl.Oggetto.Text.Trim.ToUpper <> Configurazioni.MyObjDefinition.objActiveControl.OldValue.Trim.ToUpper Then
                                                     '---> se il campo modificato è un campo cercato, allora mi metto in modifica, altrimenti è stata eseguita un'operazione nella griglia
                                                     bModifica = True
                                                 End If
                                             End Sub))
        End If

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '---> Controlli standard applicati ad ogni elemento
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Only the exact string "ITALIANO" opens the Italian help topic; every other language
            ' value gets the English one.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Anagrafica Clienti")
            Else
                ConfigurazioniSoftware.Help_Avvia("Client File")
            End If

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Nuovo Then
            '---> Gestione nuovo elemento
            FunzioniToolbar("NUOVO")

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Salva Then
            '---> Gestione salvataggio
            FunzioniToolbar("SALVA")

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Abbandona Then
            '---> Lancio ripristino
            FunzioniToolbar("ABBANDONA")

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Elimina Then
            '---> Lancio eliminazione
            FunzioniToolbar("ELIMINA")

        ElseIf e.KeyCode = ConfigurazioniSoftware.Constants.Key.Ricerca Then
            '---> Lancio ricerca
            FunzioniToolbar("TROVA")

        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If bModifica Then
            ' The default button is No, so pressing Enter on the prompt keeps the form open
            ' instead of discarding the pending changes.
            If MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(112) & Environment.NewLine & ConfigurazioniSoftware.DescrizioniInLingua(113), _
                               ConfigurazioniSoftware.DescrizioniInLingua(114), _
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                               MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
                Return
            End If
        End If

        IsOpen = False
        ' Disposing here raises Form_Disposed, which may save the archive, so closing always ends
        ' in that save step.
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' The archive must be saved before dtArchivio is disposed; saving runs only when
    ''' bSalvataggioArchivio is set.
    ''' </summary>
    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        '---> Controlli di operazione standard
        If bSalvataggioArchivio Then GestioneClienti.SaveTable()
        GestioneClienti.dtArchivio.Dispose()
    End Sub

    ''' <summary>
    ''' Closing through this button goes through Form_FormClosing, so the unsaved-changes prompt
    ''' still applies.
    ''' </summary>
    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '---> Chiudo la gestione attuale
        Me.Close()
    End Sub

    Private Sub ConfiguraOggetti()
        '---> Qui si può configurare la gestione e la toolbar: comunque ho già inserito la standard!
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        '---> Configurazione dei Tooltip Toolbar con i tasti di scelta rapida
        tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        ' These tooltips are appended to, not replaced, so running this method twice would show
        ' the shortcut twice.
        tlbBtnNuovo.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Nuovo.ToString & ")"
        tlbBtnSalva.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Salva.ToString & ")"
        tlbBtnAbbandona.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Abbandona.ToString & ")"
        tlbBtnElimina.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Elimina.ToString & ")"
        tlbBtnTrova.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")"

        '---> Configurazione della form di inserimento e modifica.....
        panelAnagraficaRow0.Left = CInt(20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        panelAnagraficaRow1.Left = panelAnagraficaRow0.Left
        tabScheda.Left = panelAnagraficaRow0.Left

        panelAnagraficaSoggettoTipo.Left = CInt(panelAnagraficaRow0.Left + panelAnagraficaRow0.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        ' The tab width is the widest right edge among the inner panels plus a scaled margin. For
        ' example, a widest edge of 600 with a factor of 1.5 gives 600 + 15 = 615.
        panelIva.Left = CInt(panelFatturazioneRow1.Left + panelFatturazioneRow1.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Dim nAppW As Integer = panelAnagraficaRow1.Width
        nAppW = Math.Max(nAppW, panelAnagraficaRow2.Width)
        nAppW = Math.Max(nAppW, panelAnagraficaRow3.Width)
        nAppW = Math.Max(nAppW, panelAnagraficaRow4.Width)
        nAppW = Math.Max(nAppW, txtNote.Left + txtNote.Width)
        nAppW = Math.Max(nAppW, panelIva.Left + panelIva.Width)
        nAppW = Math.Max(nAppW, panelImporti.Left + panelImporti.Width)
        tabScheda.Width = CInt(nAppW + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        ' The tab height is the lowest bottom edge plus 50 scaled units. For example, a lowest
        ' edge of 400 with a factor of 1.2 gives 460.
        Dim nAppH As Integer = txtNote.Top + txtNote.Height
        nAppH = Math.Max(nAppH, panelPagamento.Top + panelPagamento.Height)
        nAppH = Math.Max(nAppH, panelPagamentoDescrizione.Top + panelPagamentoDescrizione.Height)
        tabScheda.Height = CInt(nAppH + 50 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        panelFatturazioneMesi.Left = CInt(panelFatturazioneGiorni.Left + panelFatturazioneGiorni.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        lblIvaPerc.Left = CInt(txtIvaAliquota.Left + txtIvaAliquota.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        optCorpoFatturaPersonalizzato.Left = CInt(optCorpoFatturaStandard.Left + optCorpoFatturaStandard.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        optPagamentoDescrizionePersonalizzato.Left = CInt(optPagamentoDescrizionePersonalizzato.Left + optPagamentoDescrizionePersonalizzato.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        panelCampiSpeciali.Left = CInt(txtCorpoFattura.Left + txtCorpoFattura.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        panelCorpoFattura.Width = CInt(panelCampiSpeciali.Left + panelCampiSpeciali.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        btnCorpoIngrandisci.Left = CInt(btnCampiSpeciali.Left + btnCampiSpeciali.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        '---> Configurazione dello spazio dei bottoni...
        btnAnnulla.Top = CInt(tabScheda.Top + tabScheda.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        btnAnnulla.Left = tabScheda.Left + tabScheda.Width - btnAnnulla.Width
        lblArchivioRiferimento.Top = btnAnnulla.Top
        lblArchivioRiferimento.Left = tabScheda.Left
        ' This centres the combo vertically on the label. For example, a label 24 high and a combo
        ' 20 high put the combo 2 below the label's top.
        cmbArchivioRiferimento.Top = CInt(lblArchivioRiferimento.Top + (lblArchivioRiferimento.Height - cmbArchivioRiferimento.Height) / 2)
        cmbArchivioRiferimento.Left = CInt(lblArchivioRiferimento.Left + lblArchivioRiferimento.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        ' The combo takes a quarter of the screen width, for example 480 on a 1920-wide screen.
        cmbArchivioRiferimento.Width = CInt(My.Computer.Screen.Bounds.Width * 0.25)


        '---> Configurazione delle dimensioni della Form
        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        '---> Nascondo lo spazio per il tooltip in orizzontale!
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        '---> Configurazione della posizione della form
        Me.CenterToScreen()

    End Sub

    Private Sub DefinizioneGrid()
        '---> Definizione delle colonne nei controlli!

        With Me.gridVisite_colGiorno
            .IndiceDescrizione = 899
            .DataField = "Giorno"
            .Locked = True

            .ValueItems.Translate = True

            ' Stored values are "K" plus the day number. Translate shows the localized name in
            ' place of the key, so the order in which the items are added does not matter.
            Dim values(6) As C1.Win.C1TrueDBGrid.ValueItem
            values(0) = New C1.Win.C1TrueDBGrid.ValueItem
            values(0).Value = "K" & System.DayOfWeek.Tuesday
            values(0).DisplayValue = ConfigurazioniSoftware.DescrizioniInLingua(55) ' "Tuesday"
            Me.gridVisite_colGiorno.ValueItems.Values.Add(values(0))

            values(1) = New C1.Win.C1TrueDBGrid.ValueItem
            values(1).Value = "K" & System.DayOfWeek.Wednesday
            values(1).DisplayValue = ConfigurazioniSoftware.DescrizioniInLingua(56) ' "Wednesday"
            Me.gridVisite_colGiorno.ValueItems.Values.Add(values(1))

            values(2) = New C1.Win.C1TrueDBGrid.ValueItem
            values(2).Value = "K" & System.DayOfWeek.Thursday
            values(2).DisplayValue = ConfigurazioniSoftware.DescrizioniInLingua(57) ' "Thursday"
            Me.gridVisite_colGiorno.ValueItems.Values.Add(values(2))

            values(3) = New C1.Win.C1TrueDBGrid.ValueItem
            values(3).Value = "K" & System.DayOfWeek.Friday
            values(3).DisplayValue = ConfigurazioniSoftware.DescrizioniInLingua(58) ' "Friday"
            Me.gridVisite_colGiorno.ValueItems.Values.Add(values(3))

            values(4) = New C1.Win.C1TrueDBGrid.ValueItem
            values(4).Value = "K" & System.DayOfWeek.Saturday
            values(4).DisplayValue = ConfigurazioniSoftware.DescrizioniInLingua(59) ' "Saturday"
            Me.gridVisite_colGiorno.ValueItems.Values.Add(values(4))

            values(5) = New C1.Win.C1TrueDBGrid.ValueItem
            ' Sunday is stored as 7 instead of DayOfWeek.Sunday (0), so the keys run K1 (Monday)
            ' to K7 (Sunday) and every visit's Giorno uses the same 1-7 numbering.
            values(5).Value = "K" & 7
            values(5).DisplayValue = ConfigurazioniSoftware.DescrizioniInLingua(60) ' "Sunday"
            Me.gridVisite_colGiorno.ValueItems.Values.Add(values(5))

            values(6) = New C1.Win.C1TrueDBGrid.ValueItem
            values(6).Value = "K" & System.DayOfWeek.Monday
            values(6).DisplayValue = ConfigurazioniSoftware.DescrizioniInLingua(61) ' "Monday"
            Me.gridVisite_colGiorno.ValueItems.Values.Add(values(6))

        End With

        ' The check columns store the strings "True" and "False" and show an image for each. The
        ' same two ValueItem objects are shared by all four month check columns.
        Dim vi_True As New C1.Win.C1TrueDBGrid.ValueItem
        Dim vi_False As New C1.Win.C1TrueDBGrid.ValueItem
        vi_True.Value = True.ToString
        vi_True.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")
        vi_False.Value = False.ToString
        vi_False.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")

        Dim vi_advanced_true As New C1.Win.C1TrueDBGrid.ValueItem
        Dim vi_advanced_false As New C1.Win.C1TrueDBGrid.ValueItem
        vi_advanced_true.Value = True.ToString
        vi_advanced_true.DisplayValue = ConfigurazioniSoftware.imlStandard.Images("APRI")
        vi_advanced_false.Value = False.ToString
        vi_advanced_false.DisplayValue = ConfigurazioniSoftware.imlStandard.Images("NUOVO")

        With Me.gridVisite_colAdvanced
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            .Locked = True
            ' Three percent of the screen width, for example 1920 × 0.03 = 57.6, which rounds to
            ' 58.
            .Width = CInt(My.Computer.Screen.Bounds.Width * 0.03)
            .DataField = "HasVisite"
            .ValueItems.Values.Add(vi_advanced_true)
            .ValueItems.Values.Add(vi_advanced_false)

            .ValueItems.Translate = True
        End With

        With Me.gridVisite
            .AllowAddNew = False        ' Il tasto + del Tastierino numerico è configurato come "Nuovo" elemento della Gestione 
            'quindi quando sono sulla gestione Adv Digitando il tasto + come "Anteprima Elenco della Gestione che ho aperto (in questo caso Adv!)
            .AllowDelete = False        ' Il tasto - del Tastierino numerico è configurato come "Elimina" elemento della Gestione 
            'quindi quando sono sulla gestione Adv Digitando il tasto - come "Cancella Elemento della Gestione che ho aperto (in questo caso Adv!)

            .HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            .VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None

            ' One row per weekday. Both scrollbars are hidden, so all seven rows must fit in the
            ' visible area.
            .MaxRow = 7

            .CellTips = C1.Win.C1TrueDBGrid.CellTipEnum.Floating
            .Columns.Add(gridVisite_colGiorno)
            .Columns.Add(gridVisite_colAdvanced)

            ' Without ButtonAlways the button would show only in the current cell.
            .Splits(0).DisplayColumns(gridVisite_colAdvanced).ButtonAlways = True '--> Forza la visualizzazione del Bottone in TUTTE le righe!
        End With

        With Me.gridMesiFatturazione_colIDMese1
            .DataField = "IDMese1"
            .Visibile = False
        End With

        With Me.gridMesiFatturazione_colIDMese2
            .DataField = "IDMese2"
            .Visibile = False
        End With
        With Me.gridMesiFatturazione_colMese1
            .IndiceDescrizione = 1012
            .DataField = "Mese1"
            .Width = CInt(70 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            .Locked = True
        End With
        With Me.gridMesiFatturazione_colMese2
            .IndiceDescrizione = gridMesiFatturazione_colMese1.IndiceDescrizione
            .DataField = "Mese2"
            .Width = gridMesiFatturazione_colMese1.Width
            .Locked = True
        End With
        With Me.gridMesiFatturazione_colConsidera1
            .IndiceDescrizione = 1013
            .DataField = "Considera1"
            .Width = CInt(85 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

            .ValueItems.Values.Add(vi_True)
            .ValueItems.Values.Add(vi_False)
        End With
        With Me.gridMesiFatturazione_colConsidera2
            .IndiceDescrizione = gridMesiFatturazione_colConsidera1.IndiceDescrizione
            .DataField = "Considera2"
            .Width = gridMesiFatturazione_colConsidera1.Width

            .ValueItems.Values.Add(vi_True)
            .ValueItems.Values.Add(vi_False)
        End With
        With Me.gridMesiFatturazione_colEmetti1
            .IndiceDescrizione = 1014
            .DataField = "Emetti1"
            .Width = CInt(70 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

            .ValueItems.Values.Add(vi_True)
            .ValueItems.Values.Add(vi_False)
        End With
        With Me.gridMesiFatturazione_colEmetti2
            .IndiceDescrizione = gridMesiFatturazione_colEmetti1.IndiceDescrizione
            .DataField = "Emetti2"
            .Width = gridMesiFatturazione_colEmetti1.Width

            .ValueItems.Values.Add(vi_True)
            .ValueItems.Values.Add(vi_False)
        End With

        With Me.gridMesiFatturazione
            .AllowAddNew = False        ' Il tasto + del Tastierino numerico è configurato come "Nuovo" elemento della Gestione 
            'quindi quando sono sulla gestione Adv Digitando il tasto + come "Anteprima Elenco della Gestione che ho aperto (in questo caso Adv!)
            .AllowDelete = False        ' Il tasto - del Tastierino numerico è configurato come "Elimina" elemento della Gestione 
            'quindi quando sono sulla gestione Adv Digitando il tasto - come "Cancella Elemento della Gestione che ho aperto (in questo caso Adv!)

            .HScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None
            .VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.None

            ' Six rows across two side-by-side month column sets give twelve month slots with no
            ' scrolling.
            .MaxRow = 6

            '---> Definizione puntuale dell'ordine delle colonne
            .Columns.Add(gridMesiFatturazione_colIDMese1)
            .Columns.Add(gridMesiFatturazione_colMese1)
            .Columns.Add(gridMesiFatturazione_colConsidera1)
            .Columns.Add(gridMesiFatturazione_colEmetti1)

            .Columns.Add(gridMesiFatturazione_colIDMese2)
            .Columns.Add(gridMesiFatturazione_colMese2)
            .Columns.Add(gridMesiFatturazione_colConsidera2)
            .Columns.Add(gridMesiFatturazione_colEmetti2)


        End With

    End Sub

    Private Sub chkHasChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '---> Abilito il bottone di salvataggio in quanto è stato cambiato un dato!
        bModifica = True
    End Sub

    Private Sub gridVisite_FetchCellTips(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellTipsEventArgs)
        If e.Column IsNot Nothing Then
            If e.Column.DataColumn Is Me.gridVisite_colAdvanced Then
                '---> Mostro le visite in dettaglio!
                If Not dtVisite.Rows(e.Row)("HasVisite") Is DBNull.Value AndAlso DirectCast(dtVisite.Rows(e.Row)("HasVisite"), Boolean) Then
                    e.CellTip = ConfigurazioniSoftware.DescrizioniInLingua(1220) '"Sono impostate delle visite multiple per il giorno selezionato:" & System.Environment.NewLine & "premere per visualizzare!"
                Else
                    e.CellTip = ConfigurazioniSoftware.DescrizioniInLingua(1221) '"Premere il tasto per impostare delle visite multiple in questo giorno della settimana!"
                End If
            Else
                e.CellTip = String.Empty

            End If
        End If
    End Sub

    ''' <summary>
    ''' Any edit attempt in the visits grid marks the record as changed, even if the value ends up
    ''' the same.
    ''' </summary>
    Private Sub gridVisite_BeforeColUpdate(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs)
        bModifica = True
    End Sub

    Private Sub gridVisite_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)

        ' Button clicks in any other column are ignored.
        If Me.gridVisite.Columns(Me.gridVisite.Col) Is Me.gridVisite_colAdvanced Then
            '---> Ho premuto il bottone: apro la gestione avanzata delle visite!

            '---> Gestione del valore già inserito nella form successiva...
            Dim valore_Visite As New List(Of Configurazioni.VisitaStandardClass)
            For Each visita As Configurazioni.VisitaStandardClass In VisiteStandardList
                ' The day number is read by dropping the first character of the stored key, so
                ' "K7" gives 7; every day key must keep a one-character prefix or this CInt fails.
                If visita.Giorno = CInt(Me.gridVisite_colGiorno.Value.ToString.Substring(1)) Then
                    valore_Visite.Add(visita)
                End If
            Next

            '---> Visualizzazione della gestione avanzata delle visite settimanali!
            Dim win As New Visite_Advanced
            win.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

            win.Cliente_RagioneSociale = Me.txtRagioneSociale.Text
            win.Giorno_Descrizione = Me.gridVisite_colGiorno.Text
            win.VisiteStandard = valore_Visite
            win.VisualizzaDipendenti = VisualizzaDipendenti
            win.ShowDialog()

            ' Nothing in VisiteStandardList changes unless the dialog reports a save; closing it
            ' any other way leaves the previous visits for this day untouched.
            If win.HasSaved Then
                '---> I dati sono stati cambiati: gestisco la variazione delle visite!

                '---> Controllo se ci sono visite per il dato giorno specifico!
                If win.VisiteStandard.Count > 0 Then
                    '---> Ho delle visite vere proprie!

                    '---> Imposto nella colonna come True
                    Me.gridVisite_colAdvanced.Value = True

                Else
                    '---> Non ho delle visite vere e proprie!

                    '---> Imposto nella colonna come False
                    Me.gridVisite_colAdvanced.Value = False
                End If

                '---> Faccio la rimozione di elementi esistenti... 
                For i As Integer = VisiteStandardList.Count - 1 To 0 Step -1
                    If VisiteStandardList.Item(i).Giorno = CInt(Me.gridVisite_colGiorno.Value.ToString.Substring(1)) Then
                        VisiteStandardList.Remove(VisiteStandardList.Item(i))
                    End If
                Next

                '--> Ripasso i dati all'interno della composizione dei dati finali!
                For Each elemento As Configurazioni.VisitaStandardClass In win.VisiteStandard
                    ' Each returned visit is stamped with the current row's day before it goes
                    ' back into the shared list, so the filter at the top of this method finds it
                    ' again next time.
                    elemento.Giorno = CInt(Me.gridVisite_colGiorno.Value.ToString.Substring(1))
                    VisiteStandardList.Add(elemento)
                Next

                '---> Abilito il bottone di salvataggio in quanto è stato cambiato un dato!
                win.Dispose()
                bModifica = True

            End If
            win = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Any button press in the months grid marks the record as changed, without checking whether a
    ''' value actually differs.
    ''' </summary>
    Private Sub gridMesiFatturazione_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        '---> Abilito il bottone di salvataggio in quanto è stato cambiato un dato!
        bModifica = True
    End Sub

#End Region

End Class
