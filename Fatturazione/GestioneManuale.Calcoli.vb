' Recalculates the amounts of a manually entered invoice. An edit in the materials grid recomputes
' that line's total and net amount. RicalcolaImporti then rebuilds one taxable amount per VAT code
' in dtImportiGrid, adding the ordinary interventions amount under code 1. Next,
' txtImponibile_LostFocus assigns the rates, computes VAT and withholding for each row, adds the
' stamp duty and writes the invoice total. The steps must run in that order, since each reads what
' the previous one wrote, and each change sets bModifica. Edits in the amounts grid recompute only
' the edited row and then re-sum every row.
Imports C1.Win.C1TrueDBGrid

Partial Public Class GestioneManuale
	Inherits Configurazioni.MyForm

#Region " Windows Form Designer generated code "

	'Friend WithEvents txtCodiceCliente As Configurazioni.MyNumericBox
	'Friend WithEvents txtCorpo As Configurazioni.MyTextBox
	'Friend WithEvents txtInterventiOrdinari As Configurazioni.MyNumericBox
	'Friend WithEvents txtImponibile As Configurazioni.MyLabel
	'Friend WithEvents lblImpostaBolloDicitura As Configurazioni.MyLabel
	'Friend WithEvents txtImpostaBolloDicitura As Configurazioni.MyTextBox
	'Friend WithEvents txtTotaleFattura As Configurazioni.MyLabel
	'Friend WithEvents txtTotaleFattura_App As Configurazioni.MyTextBox
	'Friend WithEvents chkRitenuta As Configurazioni.MyCheckBox
	'Friend WithEvents txtIvaAliquota As Configurazioni.MyNumericBox
	'Friend WithEvents txtImpostaBollo As Configurazioni.MyNumericBox
	'Friend WithEvents optIvaPersonalizzata As Configurazioni.MyRadioButton
	'Friend WithEvents optIvaEsente As Configurazioni.MyRadioButton
	'Friend WithEvents gridMateriali As Configurazioni.MyDataGrid
	'Friend WithEvents gridMateriali_colCodice As Configurazioni.MyDataGridTextColumn
	'Friend WithEvents gridMateriali_colDescrizione As Configurazioni.MyDataGridTextColumn
	'Friend WithEvents gridMateriali_colDeleteRow As Configurazioni.MyDataGridDeleteRowColumn
	'Friend WithEvents gridMateriali_colImportoUnitario As Configurazioni.MyDataGridNumericColumn
	'Friend WithEvents gridMateriali_colQuantita As Configurazioni.MyDataGridNumericColumn
	'Friend WithEvents gridMateriali_colImportoTotale As Configurazioni.MyDataGridNumericColumn
	'Friend WithEvents gridMateriali_colSconto As Configurazioni.MyDataGridNumericColumn
	'Friend WithEvents gridMateriali_colImportoNetto As Configurazioni.MyDataGridNumericColumn
	'Friend WithEvents gridMateriali_colCodiceIva As Configurazioni.MyDataGridTextColumn
	'Friend WithEvents dtImportiGrid As System.Data.DataTable
	'Friend WithEvents gridImporti_colIvaAliquota As Configurazioni.MyDataGridNumericColumn
	'Friend WithEvents gridImporti_colRitenutaAliquota As Configurazioni.MyDataGridNumericColumn
	'Friend WithEvents gridImporti_colImponibile As Configurazioni.MyDataGridNumericColumn
	'Friend WithEvents gridImporti_colIva As Configurazioni.MyDataGridNumericColumn
	'Friend WithEvents gridImporti_colRitenuta As Configurazioni.MyDataGridNumericColumn
#End Region

    ''' <summary>
    ''' Chooses a branch by the column being edited. The numeric branches replace DBNull neighbours
    ''' with 0 so the CDbl calls below can convert them. They then compute total = unit price ×
    ''' quantity and net = total × (1 − discount / 100), default the VAT code to 1 and rebuild the
    ''' summary.
    ''' </summary>
    Private Sub gridMateriali_BeforeColUpdate(ByVal sender As Object, ByVal e As BeforeColUpdateEventArgs)
        Dim materiale As Configurazioni.MaterialeClass
        If e.Column.DataColumn Is gridMateriali_colDescrizione Then
            'descrizione
            materiale = GestioneMateriali.GetMateriale(gridMateriali_colDescrizione.Value.ToString)
            If materiale.Codice > 0 Then
                gridMateriali_colCodice.Text = materiale.Codice.ToString
                gridMateriali_colImportoUnitario.Value = materiale.ImportoUnitario
                ' Quantity and amounts start at 0, so the new line adds nothing to the per-VAT
                ' totals until a quantity is entered.
                gridMateriali_colQuantita.Value = 0
                gridMateriali_colImportoTotale.Value = 0
                gridMateriali_colImportoNetto.Value = 0
                gridMateriali_colCodiceIva.Value = materiale.CodiceIva
                RicalcolaImporti()
            Else
                ' No matching material: the code is cleared and the description stays as free
                ' text.
                gridMateriali_colCodice.Value = DBNull.Value
            End If
            bModifica = True
        ElseIf e.Column.DataColumn Is gridMateriali_colImportoUnitario Then
            'importounitario
            If txtImponibile.Text.Trim.Length = 0 Then
                txtImponibile.Text = "0"
            End If
            If gridMateriali_colQuantita.Value Is DBNull.Value Then gridMateriali_colQuantita.Value = 0
            If gridMateriali_colImportoUnitario.Value Is DBNull.Value Then gridMateriali_colImportoUnitario.Value = 0
            ' Example: unit price 12.50 × quantity 4 gives a total of 50.
            gridMateriali_colImportoTotale.Value = CDbl(gridMateriali_colImportoUnitario.Value) * CDbl(gridMateriali_colQuantita.Value)
            If gridMateriali_colSconto.Value Is DBNull.Value Then
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value)
            Else
                ' With a 10% discount the net amount is 50 × (1 − 10 / 100) = 45.
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
            End If
            'codice iva
            If gridMateriali_colCodiceIva.Value Is DBNull.Value Then gridMateriali_colCodiceIva.Value = 1
            RicalcolaImporti()
        ElseIf e.Column.DataColumn Is gridMateriali_colQuantita Then
            'quantita
            If txtImponibile.Text.Trim.Length = 0 Then
                txtImponibile.Text = "0"
            End If
            ' Unlike the unit price branch, this one also treats an empty cell text as missing,
            ' not only DBNull.
            If gridMateriali_colQuantita.Value Is DBNull.Value OrElse gridMateriali_colQuantita.Text.Length = 0 Then gridMateriali_colQuantita.Value = 0
            If gridMateriali_colImportoUnitario.Value Is DBNull.Value OrElse gridMateriali_colImportoUnitario.Text.Length = 0 Then gridMateriali_colImportoUnitario.Value = 0
            ' If either text is still empty after the defaults above, the total falls back to 0
            ' instead of being multiplied.
            If gridMateriali_colImportoUnitario.Text.Length > 0 AndAlso gridMateriali_colQuantita.Text.Length > 0 Then
                gridMateriali_colImportoTotale.Value = CDbl(gridMateriali_colImportoUnitario.Value) * CDbl(gridMateriali_colQuantita.Value)
            Else
                gridMateriali_colImportoTotale.Value = 0
            End If
            'importo netto
            If gridMateriali_colImportoTotale.Value Is DBNull.Value OrElse gridMateriali_colImportoTotale.Text.Length = 0 Then
                gridMateriali_colImportoNetto.Value = 0
            Else
                If gridMateriali_colSconto.Value Is DBNull.Value OrElse gridMateriali_colSconto.Text.Length = 0 Then
                    gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value)
                Else
                    gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
                End If
            End If
            'codice iva
            If gridMateriali_colCodiceIva.Value Is DBNull.Value Then gridMateriali_colCodiceIva.Value = 1
            RicalcolaImporti()
        ElseIf e.Column.DataColumn Is gridMateriali_colImportoTotale OrElse e.Column.DataColumn Is gridMateriali_colSconto Then
            'importo totale o sconto
            If txtImponibile.Text.Trim.Length = 0 Then
                txtImponibile.Text = "0"
            End If
            ' In this branch the total is edited directly, so price × quantity is not reapplied,
            ' and only the net amount is derived from the typed total and the discount.
            If gridMateriali_colImportoTotale.Value Is DBNull.Value Then gridMateriali_colImportoTotale.Value = 0

            'importo netto
            If gridMateriali_colImportoTotale.Value Is DBNull.Value OrElse gridMateriali_colImportoTotale.Text.Length = 0 Then
                gridMateriali_colImportoNetto.Value = 0
            Else
                If gridMateriali_colSconto.Value Is DBNull.Value OrElse gridMateriali_colSconto.Text.Length = 0 Then
                    gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value)
                Else
                    gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
                End If
            End If
            'codice iva
            If gridMateriali_colCodiceIva.Value Is DBNull.Value Then gridMateriali_colCodiceIva.Value = 1
            RicalcolaImporti()
        End If
    End Sub

    ''' <summary>
    ''' A change to the VAT code takes effect once the edit ends, so the totals are rebuilt here
    ''' rather than in BeforeColUpdate.
    ''' </summary>
    Private Sub gridMateriali_AfterColEdit(ByVal sender As Object, ByVal e As ColEventArgs)
        If e.Column.DataColumn Is gridMateriali_colCodiceIva Then
            RicalcolaImporti()
        End If
    End Sub

	''' <summary>
	''' Every Imponibile is first reset to 0 so the amounts are summed again instead of added on top
	''' of the old ones. Rates, VAT and withholding already stored on a row stay as they are until
	''' txtImponibile_LostFocus recomputes them.
	''' </summary>
	Private Sub RicalcolaImporti()
		Dim riga, row As DataRow, dvIva_Ritenute As DataView
        ' Refreshes the total column before its cell values are read in the loop below.
        gridMateriali_colImportoTotale.Refresh()
		For Each riga In dtImportiGrid.Rows
			riga("Imponibile") = 0
		Next
		'materiali ordinari
        If txtInterventiOrdinari.Text.Length > 0 Then
			' The ordinary interventions amount always goes under VAT code 1: the existing row is
			' found through a DataView filter, or a new row is added.
			dvIva_Ritenute = New DataView(dtImportiGrid, "CodiceIva = 1", String.Empty, DataViewRowState.CurrentRows)
			If dvIva_Ritenute.Count = 0 Then
				row = dtImportiGrid.Rows.Add()
			Else
				row = dvIva_Ritenute(0).Row
			End If
			row("CodiceIva") = 1
            ' Only non-empty text reaches this parse, because of the length check above.
            row("Imponibile") = Double.Parse(txtInterventiOrdinari.Text)
		End If
		'GRID
        For intRow As Integer = 0 To gridMateriali.RowCount - 1
			If Not gridMateriali_colImportoTotale.CellValue(intRow) Is DBNull.Value Then
				If gridMateriali_colSconto.CellValue(intRow) Is DBNull.Value Then
					If Not gridMateriali_colCodiceIva.CellValue(intRow) Is DBNull.Value Then
						' The filter is built from the integer VAT code, so each code maps to at
						' most the first matching summary row.
						dvIva_Ritenute = New DataView(dtImportiGrid, "CodiceIva = " & CInt(gridMateriali_colCodiceIva.CellValue(intRow)), String.Empty, DataViewRowState.CurrentRows)
						If dvIva_Ritenute.Count = 0 Then
							row = dtImportiGrid.Rows.Add()
							row("CodiceIva") = gridMateriali_colCodiceIva.CellValue(intRow)
							row("Imponibile") = 0
						Else
							row = dvIva_Ritenute(0).Row
						End If
						' Example: two lines with VAT code 2 and totals of 30 and 20 leave one
						' summary row for code 2 with Imponibile 50.
						row("Imponibile") = DirectCast(row("Imponibile"), Double) + CDbl(gridMateriali_colImportoTotale.CellValue(intRow))
					End If
				ElseIf Not gridMateriali_colCodiceIva.CellValue(intRow) Is DBNull.Value AndAlso gridMateriali_colCodiceIva.CellText(intRow).Length > 0 Then
					dvIva_Ritenute = New DataView(dtImportiGrid, "CodiceIva = " & CInt(gridMateriali_colCodiceIva.CellValue(intRow)), String.Empty, DataViewRowState.CurrentRows)
					If dvIva_Ritenute.Count = 0 Then
						row = dtImportiGrid.Rows.Add()
						row("CodiceIva") = gridMateriali_colCodiceIva.CellValue(intRow)
						row("Imponibile") = 0
					Else
						row = dvIva_Ritenute(0).Row
					End If
					' Example: a total of 100 with a 20% discount adds 80 to its VAT code row.
					row("Imponibile") = DirectCast(row("Imponibile"), Double) + CDbl(gridMateriali_colImportoTotale.CellValue(intRow)) * (1 - CDbl(gridMateriali_colSconto.CellValue(intRow)) / 100)
				End If
			End If
		Next
		' Walks backwards so that removing a row does not shift the indexes still to be visited. A
		' row is dropped only when taxable, VAT and withholding are all exactly 0, so a row whose
		' VAT or withholding is still DBNull, such as one just added, is kept.
		For intRow As Integer = dtImportiGrid.Rows.Count - 1 To 0 Step -1
			row = dtImportiGrid.Rows(intRow)
			If Not row("Imponibile") Is DBNull.Value AndAlso DirectCast(row("Imponibile"), Double) = 0 AndAlso Not row("ImportoIva") Is DBNull.Value AndAlso DirectCast(row("ImportoIva"), Double) = 0 AndAlso Not row("ImportoRitenuta") Is DBNull.Value AndAlso DirectCast(row("ImportoRitenuta"), Double) = 0 Then
				dtImportiGrid.Rows.Remove(row)
			End If
		Next
        ' ForceRecalc False: only rows with no AliquotaIva yet receive rates from their VAT code,
        ' and the others keep their rates while their amounts are recomputed.
        txtImponibile_LostFocus(False)
		bModifica = True
	End Sub

    ''' <summary>
    ''' Handles the delete-row button column, and only when the grid has rows.
    ''' </summary>
    Private Sub gridMateriali_ButtonClick(ByVal sender As Object, ByVal e As ColEventArgs)
        If e.Column.DataColumn Is gridMateriali_colDeleteRow Then
            If gridMateriali.RowCount > 0 Then
                DeleteRowMateriali()
            End If
        End If
    End Sub

	''' <summary>
	''' An empty interventions field is set to "0" so that RicalcolaImporti receives a parseable
	''' value after the deletion.
	''' </summary>
	Private Sub DeleteRowMateriali()
        If txtInterventiOrdinari.Text.Trim.Length = 0 Then
            txtInterventiOrdinari.Text = "0"
        End If
        gridMateriali.DeleteRow(True)
        If txtImponibile.Text.Trim.Length = 0 Then
            txtImponibile.Text = "0"
        End If
		' After the deletion, a DBNull total on the current row is replaced with 0.
		If gridMateriali_colImportoTotale.Value Is DBNull.Value Then gridMateriali_colImportoTotale.Value = 0
        RicalcolaImporti()
    End Sub

    ''' <summary>
    ''' Editing a rate on a summary row recomputes that row's VAT or withholding as taxable × rate /
    ''' 100. Example: 200 at 22% gives 44. The handler then sums every row to show the invoice
    ''' total.
    ''' </summary>
    Private Sub gridImporti_BeforeColUpdate(ByVal sender As Object, ByVal e As BeforeColUpdateEventArgs)
        Dim riga As DataRow
        Dim total1, total2, total3, spb, iva, aliq_iva, rit, aliq_rit As Double
        If e.Column.DataColumn Is gridImporti_colIvaAliquota Then
            'iva
            If gridImporti_colIvaAliquota.Value Is DBNull.Value OrElse gridImporti_colImponibile.Value Is DBNull.Value Then
                gridImporti_colIva.Value = 0
            Else
                aliq_iva = gridImporti_colIvaAliquota.Value
                iva = gridImporti_colImponibile.Value
                gridImporti_colIva.Value = iva * aliq_iva / 100
            End If
            bModifica = True
        ElseIf e.Column.DataColumn Is gridImporti_colRitenutaAliquota Then
            'Ritenuta
            If gridImporti_colRitenutaAliquota.Value Is DBNull.Value OrElse gridImporti_colImponibile.Value Is DBNull.Value Then
                gridImporti_colRitenuta.Value = 0
            Else
                If chkRitenuta.Checked Then
                    ' Withholding is computed only while chkRitenuta is checked, and is 0
                    ' otherwise.
                    aliq_rit = gridImporti_colRitenutaAliquota.Value
                    rit = gridImporti_colImponibile.Value
                    gridImporti_colRitenuta.Value = rit * aliq_rit / 100
                Else
                    gridImporti_colRitenuta.Value = 0
                End If
            End If
            bModifica = True
        End If
        Dim grid As C1TrueDBGrid = CType(sender, C1TrueDBGrid)
        ' The edited row is not committed yet, so its VAT and withholding are read from the
        ' pending Value while the other rows use CellValue. Taxable amounts are read from
        ' CellValue for every row.
        For intRow As Integer = 0 To grid.RowCount - 1
            total1 += CDbl(gridImporti_colImponibile.CellValue(intRow))
            If intRow = grid.Row Then
                total2 += CDbl(gridImporti_colIva.Value)
            Else
                total2 += CDbl(gridImporti_colIva.CellValue(intRow))
            End If
            If chkRitenuta.Checked Then
                If intRow = grid.Row Then
                    total3 += CDbl(gridImporti_colRitenuta.Value)
                Else
                    total3 += CDbl(gridImporti_colRitenuta.CellValue(intRow))
                End If
            End If
        Next
        spb = 0
        ' Stamp duty counts only when its field is visible and not empty, and its wording controls
        ' are shown only when the amount is above 0.
        If txtImpostaBollo.Visible AndAlso txtImpostaBollo.Text.Length > 0 Then spb = Double.Parse(txtImpostaBollo.Text)
        lblImpostaBolloDicitura.Visible = spb > 0
        txtImpostaBolloDicitura.Visible = lblImpostaBolloDicitura.Visible
        ' RitenutaFunzione "-" subtracts the withholding, and any other value adds it. Example:
        ' 1000 + 220 − 200 + 2 = 1022.
        If ConfigurazioniSoftware.CurrentOptions.RitenutaFunzione = "-" Then
            txtTotaleFattura.Text = (total1 + total2 - total3 + spb).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
        Else
            txtTotaleFattura.Text = (total1 + total2 + total3 + spb).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
        End If
    End Sub

    ''' <summary>
    ''' Recomputing with ForceRecalc True reassigns the rates on every row, so codes using the
    ''' standard rate pick up the new one.
    ''' </summary>
    Private Sub txtIvaAliquota_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If txtIvaAliquota.TextLength > 0 Then
            txtImponibile_LostFocus(True)
        End If
        bModifica = True
    End Sub

    ''' <summary>
    ''' Toggling withholding recomputes every row with ForceRecalc, so withholding amounts are set
    ''' or zeroed.
    ''' </summary>
    Private Sub chkRitenuta_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        txtImponibile_LostFocus(True)
        bModifica = True
    End Sub

    ''' <summary>
    ''' An empty field becomes "0" before the per-VAT summary is rebuilt.
    ''' </summary>
    Private Sub txtInterventiOrdinari_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If txtInterventiOrdinari.Text.Trim.Length = 0 Then
            txtInterventiOrdinari.Text = "0"
        End If
        RicalcolaImporti()
    End Sub

	''' <summary>
	''' Not an event handler, despite its name: callers pass ForceRecalc. It first decides the VAT
	''' rate to use. The option "SEMPRE" forces the configured rate. The custom option keeps the
	''' typed rate, or 0 when it is blank. Exempt uses 0, and any other case uses the configured
	''' rate.
	''' </summary>
	Private Sub txtImponibile_LostFocus(ByVal ForceRecalc As Boolean)
		Dim riga As DataRow, impbollo As Double
        If ConfigurazioniSoftware.CurrentOptions.IvaApplicazione = "SEMPRE" Then
            txtIvaAliquota.Text = ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString
        ElseIf optIvaPersonalizzata.Checked Then
            If txtIvaAliquota.TextLength = 0 Then
                txtIvaAliquota.Text = "0"
            Else
                txtIvaAliquota.Text = txtIvaAliquota.Text
            End If
        ElseIf optIvaEsente.Checked Then
            txtIvaAliquota.Text = "0"
        Else
            txtIvaAliquota.Text = ConfigurazioniSoftware.CurrentOptions.AliquotaIVA.ToString
        End If
        'calcolo arrotondamenti
        Dim ValArrotondamentoIVA As Double = 0
        With ConfigurazioniSoftware.CurrentOptions
            ' The rounding offset is added before Math.Round to d decimals. Example with d = 2:
            ' ECCESSO adds 0.0049, so 10.001 becomes 10.0059 and rounds to 10.01. DIFETTO
            ' subtracts it, so 10.009 becomes 10.0041 and rounds to 10.00.
            If .TipoArrotondamentoIVA = "ECCESSO" Then ValArrotondamentoIVA = 4.9 / (10 ^ (.DecimaliArrotondamentoIVA + 1))
            If .TipoArrotondamentoIVA = "DIFETTO" Then ValArrotondamentoIVA = -4.9 / (10 ^ (.DecimaliArrotondamentoIVA + 1))
        End With

        ' The total is built up through the text box, which is parsed and reformatted after each
        ' row.
        txtTotaleFattura.Text = "0"

        If dtImportiGrid.Rows.Count > 0 Then
            For Each riga In dtImportiGrid.Rows
                ' When forced or missing, a code with a standard rate takes the form's rate, and
                ' any other code keeps its own. "<<K1>>" in the print wording is replaced by the
                ' rate, so a 22 rate puts 22 in the text.
                If ForceRecalc OrElse riga("AliquotaIva") Is DBNull.Value Then
                    With GestioneCodiciIva.GetCodiceIva_ByID(DirectCast(riga("CodiceIva"), Integer))
                        If .HasAliquotaStandard Then
                            riga("AliquotaIva") = Double.Parse(txtIvaAliquota.Text)
                        Else
                            riga("AliquotaIva") = .AliquotaIva
                        End If
                        riga("Sigla") = .Sigla
                        riga("IvaDicitura") = .DescrizioneStampa.Replace("<<K1>>", riga("AliquotaIva").ToString)

                        ' Only VAT codes flagged with withholding take the configured withholding
                        ' rate, and all others get 0.
                        If .HasRitenuta Then
                            riga("AliquotaRitenuta") = ConfigurazioniSoftware.CurrentOptions.Ritenuta
                        Else
                            riga("AliquotaRitenuta") = 0
                        End If
                    End With
                End If
                ' VAT is rounded per row with the offset above, so the invoice VAT is the sum of
                ' the rounded row amounts.
                riga("ImportoIva") = Math.Round(DirectCast(riga("Imponibile"), Double) * DirectCast(riga("AliquotaIva"), Double) / 100 + ValArrotondamentoIVA, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
                If Not chkRitenuta.Checked Then
                    riga("ImportoRitenuta") = 0
                Else
                    ' Withholding uses the same number of decimals as VAT but without the rounding
                    ' offset.
                    riga("ImportoRitenuta") = Math.Round(DirectCast(riga("Imponibile"), Double) * DirectCast(riga("AliquotaRitenuta"), Double) / 100, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
                End If
                ' Same sign rule for withholding as in the amounts grid handler.
                If ConfigurazioniSoftware.CurrentOptions.RitenutaFunzione = "-" Then
                    txtTotaleFattura.Text = (Double.Parse(txtTotaleFattura.Text) + DirectCast(riga("Imponibile"), Double) + DirectCast(riga("ImportoIva"), Double) - DirectCast(riga("ImportoRitenuta"), Double)).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
                Else
                    txtTotaleFattura.Text = (Double.Parse(txtTotaleFattura.Text) + DirectCast(riga("Imponibile"), Double) + DirectCast(riga("ImportoIva"), Double) + DirectCast(riga("ImportoRitenuta"), Double)).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
                End If
            Next
        End If

        impbollo = 0
        ' A negative threshold turns off stamp duty. Otherwise, a total above the threshold fills
        ' the amount and wording only when they are blank, which keeps user-entered values.
        ' Example: with a threshold of 100 and a total of 150, the stamp duty is filled. A total
        ' at or below the threshold clears both fields.
        If ConfigurazioniSoftware.CurrentOptions.ImpostaBolloOltre >= 0 AndAlso Double.Parse(txtTotaleFattura.Text) > ConfigurazioniSoftware.CurrentOptions.ImpostaBolloOltre Then
            If txtImpostaBollo.Text.Trim.Length = 0 Then
                txtImpostaBollo.Text = ConfigurazioniSoftware.CurrentOptions.ImpostaBollo.ToString
            End If
            If txtImpostaBolloDicitura.Text.Trim.Length = 0 Then
                txtImpostaBolloDicitura.Text = ConfigurazioniSoftware.CurrentOptions.ImpostaBolloDicitura
            End If
        Else
            txtImpostaBollo.Text = String.Empty
            txtImpostaBolloDicitura.Text = String.Empty
        End If
        If txtImpostaBollo.Text.Length > 0 Then impbollo = Double.Parse(txtImpostaBollo.Text)
        ' Stamp duty is added after the threshold check, so it never counts toward the threshold
        ' itself.
        txtTotaleFattura.Text = (Double.Parse(txtTotaleFattura.Text) + impbollo).ToString(ConfigurazioniSoftware.GetFormatoNumeri)
        ' Keeps the same total as plain ToString text, without the display format.
        txtTotaleFattura_App.Text = Double.Parse(txtTotaleFattura.Text).ToString

    End Sub

    ''' <summary>
    ''' Opens the client search modally with this form's configuration and client manager. On a
    ''' selection, it stores the code, sets bRicercaCliente, loads the client through RicercaCliente
    ''' and moves focus to the body. The dialog is disposed whether or not a client was chosen.
    ''' </summary>
    Private Sub TrovaCodiceCliente()
        Dim RicercaCli As New Ricerca.Clienti
        RicercaCli.ConfigurazioniSoftware = ConfigurazioniSoftware
        RicercaCli.ShowIfNotAttivo = False
        RicercaCli.GestioneClienti = GestioneClienti
        RicercaCli.VisualizzaToolBar = False
        RicercaCli.ShowDialog()
        If RicercaCli.bSeleziona Then
            txtCodiceCliente.Text = RicercaCli.RowCliente("Codice").ToString()
            bRicercaCliente = True
            RicercaCliente()
            txtCorpo.Focus()
        End If
        RicercaCli.Dispose()
        RicercaCli = Nothing
    End Sub

End Class
