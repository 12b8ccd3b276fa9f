' Prepares the report's group header each time it is formatted. It fills the document number and
' date box according to which document-type checkbox is set, then sizes and places that box. It
' stacks the customer box's fields top-down with a running y cursor, and the box's height follows
' from where the cursor stops. It can also restack the company heading and show a service-contract
' panel. PageStd serves only as a text-measuring surface, so its Font must be set to the target
' control's font before each measurement; the group header height is derived from the customer box
' and may only grow after that.
Imports Configurazioni

Partial Public Class Fatture_New
    Inherits DataDynamics.ActiveReports.ActiveReport3

#Region "Property"


#End Region


#Region "Methods"

    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        Dim stringa As String
        Dim yPosition As Single
        Dim cliente As Configurazioni.ClienteClass

        ' The checkboxes are tested in a fixed order: quote, credit note, pro-forma, delivery
        ' note, then plain invoice. If more than one is checked, the first match in this order
        ' wins.
        If Me.chkIsPreventivo.Checked = True Then
            Me.txtNumeroDocumento.Text = Me.txtNumeroPreventivo.Text
            Me.txtDataDocumento.Text = ConfigurazioniSoftware.CurrentUser.Citta & " " & CDate(Me.txtData.Value).ToString("dd MMMM yyyy")
        ElseIf Me.chkIsNotaCredito.Checked = True Then
            ' The numbering format is a template in which <<K1>> becomes the document number and
            ' <<K2>> the four-digit year of txtData. With format "<<K1>>/<<K2>>" and number 15 the
            ' result is "15/" followed by that year.
            Me.txtNumeroDocumento.Text = ConfigurazioniSoftware.DescrizioniInLingua(780) & " " & ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneFormato.Replace("<<K1>>", Me.txtNumero.Text).Replace("<<K2>>", CDate(Me.txtData.Value).Year.ToString)
            Me.txtDataDocumento.Text = ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & CDate(Me.txtData.Value).ToShortDateString
        ElseIf Me.chkIsProForma.Checked = True Then
            Me.txtNumeroDocumento.Text = ConfigurazioniSoftware.CurrentOptions.ProFormaTesto & " " & ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneFormato.Replace("<<K1>>", Me.txtNumero.Text).Replace("<<K2>>", CDate(Me.txtData.Value).Year.ToString)
            Me.txtDataDocumento.Text = ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & CDate(Me.txtData.Value).ToShortDateString
        ElseIf Me.chkIsDdt.Checked = True Then
            ' The delivery-note label is joined straight to the formatted number, with no space
            ' between them, unlike the other branches.
            Me.txtNumeroDocumento.Text = ConfigurazioniSoftware.DescrizioniInLingua(1412) & ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneFormato.Replace("<<K1>>", Me.txtNumero.Text).Replace("<<K2>>", CDate(Me.txtData.Value).Year.ToString)
            Me.txtDataDocumento.Text = ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & CDate(Me.txtData.Value).ToShortDateString
        Else
            stringa = Me.txtNumero.Text
            ' The suffix is added only when txtSigla has text. Number 15 with sigla "A" becomes
            ' "15-A" before the template substitution.
            If Me.txtSigla.Text IsNot Nothing AndAlso Me.txtSigla.Text.Length > 0 Then stringa &= "-" & Me.txtSigla.Text
            Me.txtNumeroDocumento.Text = ConfigurazioniSoftware.DescrizioniInLingua(716) & " " & ConfigurazioniSoftware.CurrentOptions.FattureNumerazioneFormato.Replace("<<K1>>", stringa).Replace("<<K2>>", CDate(Me.txtData.Value).Year.ToString)
            Me.txtDataDocumento.Text = ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & CDate(Me.txtData.Value).ToShortDateString
        End If

        ' The measuring font is switched before each MeasureText call so the width reflects that
        ' control's own font. The 1.2 factor pads the width by 20%, so text measuring 2.0 in gets
        ' a 2.4 in box.
        Me.PageStd.Font = Me.txtNumeroDocumento.Font
        Me.txtNumeroDocumento.Width = Me.PageStd.MeasureText(Me.txtNumeroDocumento.Text).Width * 1.2
        Me.PageStd.Font = Me.txtDataDocumento.Font
        Me.txtDataDocumento.Width = Me.PageStd.MeasureText(Me.txtDataDocumento.Text).Width * 1.2

        ' Both text boxes take the larger of the two widths so they line up. The frame adds 0.4 cm
        ' on each side, which matches the 0.4 cm left inset applied to the text.
        If Me.txtNumeroDocumento.Width > Me.txtDataDocumento.Width Then
            Me.shapeDocumento.Width = Me.txtNumeroDocumento.Width + CmToInch(0.4) * 2
            Me.txtDataDocumento.Width = Me.txtNumeroDocumento.Width
        Else
            Me.shapeDocumento.Width = Me.txtDataDocumento.Width + CmToInch(0.4) * 2
            Me.txtNumeroDocumento.Width = Me.txtDataDocumento.Width
        End If

        ' With "SX" the box sits level with the customer box, centred vertically and aligned left
        ' with ShapeDettaglio. Otherwise it is centred horizontally above the customer box. When
        ' the page header is visible it ends 0.5 cm above the customer box; when it is hidden its
        ' top is a fixed 2.5 cm above, whatever its height.
        If ConfigurazioniSoftware.CurrentOptions.DocumentoIntestazionePosizione = "SX" Then
            Me.shapeDocumento.Top = Me.ShapeCliente.Top + (Me.ShapeCliente.Height - Me.shapeDocumento.Height) / 2
            Me.shapeDocumento.Left = Me.ShapeDettaglio.Left
        ElseIf Me.PageHeader1.Visible = True Then
            Me.shapeDocumento.Top = Me.ShapeCliente.Top - Me.shapeDocumento.Height - CmToInch(0.5)
            Me.shapeDocumento.Left = Me.ShapeCliente.Left + (Me.ShapeCliente.Width - Me.shapeDocumento.Width) / 2
        Else
            Me.shapeDocumento.Top = Me.ShapeCliente.Top - CmToInch(2.5)
            Me.shapeDocumento.Left = Me.ShapeCliente.Left + (Me.ShapeCliente.Width - Me.shapeDocumento.Width) / 2
        End If

        ' The shape's height is left unchanged here. The number is pinned 0.3 cm below its top,
        ' and the date is pinned so its bottom sits 0.3 cm above the shape's bottom.
        Me.txtNumeroDocumento.Top = Me.shapeDocumento.Top + CmToInch(0.3)
        Me.txtNumeroDocumento.Left = Me.shapeDocumento.Left + CmToInch(0.4)
        Me.txtDataDocumento.Top = Me.shapeDocumento.Top + Me.shapeDocumento.Height - Me.txtDataDocumento.Height - CmToInch(0.3)
        Me.txtDataDocumento.Left = Me.txtNumeroDocumento.Left

        ' Each part is added only when its bound Value is not Nothing, and each leaves a trailing
        ' space. For example "20100", "Milano" and "MI" give "20100 Milano (MI) ".
        stringa = String.Empty
        If Me.txtClienteCap.Value IsNot Nothing Then stringa &= Me.txtClienteCap.Text & " "
        If Me.txtClienteCitta.Value IsNot Nothing Then stringa &= Me.txtClienteCitta.Text & " "
        If Me.txtClienteProvincia.Value IsNot Nothing Then stringa &= "(" & Me.txtClienteProvincia.Text & ") "
        Me.txtClienteCittaComplete.Text = stringa


        ' The code is prefixed and shown only when its value is non-blank and converts to a
        ' positive integer. When the option is off, its visibility is left as designed.
        If ConfigurazioniSoftware.CurrentOptions.StampaCodiceCliente = True Then
            With Me.txtClienteCodice
                If .Value IsNot Nothing AndAlso .Value.ToString.TrimEnd.Length > 0 AndAlso CInt(.Value) > 0 Then
                    .Text = ConfigurazioniSoftware.DescrizioniInLingua(99) & ": " & .Text
                    .Visible = True
                Else
                    .Visible = False
                End If
            End With
        End If

        ' The VAT number and fiscal code lines are shown only when the underlying field is
        ' non-blank after trimming. Hidden lines are skipped later by the layout.
        With Me.txtClientePartitaIvaComplete
            If Me.txtClientePartitaIva.Value IsNot Nothing AndAlso Me.txtClientePartitaIva.Value.ToString.TrimEnd.Length > 0 Then
                .Text = ConfigurazioniSoftware.DescrizioniInLingua(719) & " " & Me.txtClientePartitaIva.Text
                .Visible = True
            Else
                .Visible = False
            End If
        End With

        With Me.txtClienteCodiceFiscaleComplete
            If Me.txtClienteCodiceFiscale.Value IsNot Nothing AndAlso Me.txtClienteCodiceFiscale.Value.ToString.TrimEnd.Length > 0 Then
                .Text = ConfigurazioniSoftware.DescrizioniInLingua(726) & " " & Me.txtClienteCodiceFiscale.Text
                .Visible = True
            Else
                .Visible = False
            End If
        End With

        ' The cursor starts 0.4 cm inside the customer box. Every field is inset 0.3 cm on both
        ' sides, hence the width minus 0.6 cm.
        yPosition = Me.ShapeCliente.Top + CmToInch(0.4)
        Me.txtClienteRagioneSociale.Left = Me.ShapeCliente.Left + CmToInch(0.3)
        Me.txtClienteRagioneSociale.Width = Me.ShapeCliente.Width - CmToInch(0.6)

        ' The company-name font is used to measure both the customer code and the company name.
        ' The font changes again below for the address and every later row.
        Me.PageStd.Font = Me.txtClienteRagioneSociale.Font
        If Me.txtClienteCodice.Visible = True AndAlso Me.txtClienteCodice.Text.Length > 0 Then
            Me.txtClienteCodice.Left = Me.txtClienteRagioneSociale.Left
            Me.txtClienteCodice.Width = Me.txtClienteRagioneSociale.Width
            Me.txtClienteCodice.Top = yPosition
            ' MeasureParagraphHeight wraps the text at the given width, so a code or name spanning
            ' two lines pushes every following field down by its real height.
            yPosition = Me.txtClienteCodice.Top + Me.PageStd.MeasureParagraphHeight(Me.txtClienteCodice.Text, Me.txtClienteCodice.Width).Height
        End If

        Me.txtClienteRagioneSociale.Top = yPosition


        ' The address starts 0.2 cm below the name, a larger gap than the 0.1 cm used between the
        ' other rows.
        yPosition = Me.txtClienteRagioneSociale.Top + Me.PageStd.MeasureParagraphHeight(Me.txtClienteRagioneSociale.Text, Me.txtClienteRagioneSociale.Width).Height + CmToInch(0.2)
        Me.txtClienteIndirizzo.Left = Me.txtClienteRagioneSociale.Left
        Me.txtClienteIndirizzo.Width = Me.txtClienteRagioneSociale.Width
        Me.txtClienteIndirizzo.Top = yPosition

        ' From here on PageStd keeps the address font. It is used for the city line, the optional
        ' rows, the recipient code, the reference line, the company heading and the contract
        ' panel.
        Me.PageStd.Font = Me.txtClienteIndirizzo.Font

        Me.txtClienteCittaComplete.Left = Me.txtClienteRagioneSociale.Left
        Me.txtClienteCittaComplete.Width = Me.txtClienteRagioneSociale.Width
        Me.txtClienteCittaComplete.Top = Me.txtClienteIndirizzo.Top + Me.PageStd.MeasureParagraphHeight(Me.txtClienteIndirizzo.Text, Me.txtClienteIndirizzo.Width).Height + CmToInch(0.1)
        yPosition = Me.txtClienteCittaComplete.Top + Me.PageStd.MeasureParagraphHeight(Me.txtClienteCittaComplete.Text, Me.txtClienteCittaComplete.Width).Height


        ' Each optional row takes a 0.1 cm gap and moves the cursor only if it is visible and
        ' non-empty. Hidden rows take no vertical space, so the box closes up around them.
        If Me.txtClientePartitaIvaComplete.Visible = True AndAlso Me.txtClientePartitaIvaComplete.Text.Length > 0 Then
            Me.txtClientePartitaIvaComplete.Left = Me.txtClienteRagioneSociale.Left
            Me.txtClientePartitaIvaComplete.Width = Me.txtClienteRagioneSociale.Width
            Me.txtClientePartitaIvaComplete.Top = yPosition + CmToInch(0.1)
            yPosition = Me.txtClientePartitaIvaComplete.Top + Me.PageStd.MeasureParagraphHeight(Me.txtClientePartitaIvaComplete.Text, Me.txtClientePartitaIvaComplete.Width).Height
        End If

        If Me.txtClienteCodiceFiscaleComplete.Visible = True AndAlso Me.txtClienteCodiceFiscaleComplete.Text.Length > 0 Then
            Me.txtClienteCodiceFiscaleComplete.Left = Me.txtClienteRagioneSociale.Left
            Me.txtClienteCodiceFiscaleComplete.Width = Me.txtClienteRagioneSociale.Width
            Me.txtClienteCodiceFiscaleComplete.Top = yPosition + CmToInch(0.1)
            yPosition = Me.txtClienteCodiceFiscaleComplete.Top + Me.PageStd.MeasureParagraphHeight(Me.txtClienteCodiceFiscaleComplete.Text, Me.txtClienteCodiceFiscaleComplete.Width).Height
        End If

        ' The row starts visible and is hidden only for a business customer that has neither a
        ' certified-mail address nor a recipient code. Private customers always get the fixed
        ' seven-zero code, and business customers show the mail address in preference to the code.
        ' A public-body customer shows the code even if it is blank. Any other type leaves the
        ' text as it was but still visible.
        With Me.txtClienteCodiceDestinatario
            .Visible = True
            Select Case CType(Me.txtClienteTipo.Value, ClienteTipoClass)
                Case ClienteTipoClass.Privato
                    .Text = ConfigurazioniSoftware.DescrizioniInLingua(1479) & ": 0000000"
                Case ClienteTipoClass.Aziendale
                    If Me.txtClienteFatturaElettronicaPec.Text.Trim.Length > 0 Then
                        .Text = ConfigurazioniSoftware.DescrizioniInLingua(1480) & ": " & Me.txtClienteFatturaElettronicaPec.Text
                    ElseIf Me.txtClienteFatturaElettronicaCodice.Text.Trim.Length > 0 Then
                        .Text = ConfigurazioniSoftware.DescrizioniInLingua(1479) & ": " & Me.txtClienteFatturaElettronicaCodice.Text
                    Else
                        .Visible = False
                    End If
                Case ClienteTipoClass.ASL_Enti_Stato
                    .Text = ConfigurazioniSoftware.DescrizioniInLingua(1481) & ": " & Me.txtClienteFatturaElettronicaCodice.Text
            End Select

            If .Visible = True Then
                .Left = Me.txtClienteRagioneSociale.Left
                .Width = Me.txtClienteRagioneSociale.Width
                .Top = yPosition + CmToInch(0.1)
                yPosition = .Top + Me.PageStd.MeasureParagraphHeight(.Text, .Width).Height
            End If
        End With

        ' The customer record is fetched by code once. Its delivery-note amounts flag is copied to
        ' a checkbox, and its administrator ID is reused below.
        cliente = GestioneClienti.GetCliente_ByCodice(CInt(Me.txtClienteCodice.Value))
        Me.chkClienteHasDdtStampaImporti.Checked = cliente.HasDdtStampaImporti

        ' The reference row appears when the option is on and either the customer code or the
        ' reference value is positive. The customer code takes precedence: its administrator ID is
        ' used if positive, and the text is otherwise left empty. The reference value is used as
        ' the administrator ID only when there is no customer code. An empty reference row is
        ' still placed and measured.
        If ConfigurazioniSoftware.CurrentOptions.FatturaHasStampaRiferimento = True AndAlso ((Me.txtClienteCodice.Text IsNot Nothing AndAlso CInt(Me.txtClienteCodice.Value) > 0) OrElse (Me.txtClienteRiferimento.Text IsNot Nothing AndAlso CInt(Me.txtClienteRiferimento.Value) > 0)) Then
            If Me.txtClienteCodice.Text IsNot Nothing AndAlso CInt(Me.txtClienteCodice.Value) > 0 Then
                Dim IDAmm As Integer = cliente.AmministratoreID
                If IDAmm > 0 Then
                    Me.txtClienteRiferimento.Text = ConfigurazioniSoftware.CurrentOptions.FatturaStampaRiferimentoText & " " & GestioneAmministratori.GetAmministratore_ByParameter(IDAmm, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty).Descrizione
                Else
                    Me.txtClienteRiferimento.Text = String.Empty
                End If
            ElseIf CInt(Me.txtClienteRiferimento.Value) > 0 Then
                Me.txtClienteRiferimento.Text = ConfigurazioniSoftware.CurrentOptions.FatturaStampaRiferimentoText & " " & GestioneAmministratori.GetAmministratore_ByParameter(CInt(Me.txtClienteRiferimento.Value), String.Empty, String.Empty, String.Empty, String.Empty, String.Empty).Descrizione
            Else
                Me.txtClienteRiferimento.Text = String.Empty
            End If
            Me.txtClienteRiferimento.Left = Me.txtClienteRagioneSociale.Left
            Me.txtClienteRiferimento.Width = Me.txtClienteRagioneSociale.Width
            Me.txtClienteRiferimento.Top = yPosition + CmToInch(0.1)
            Me.txtClienteRiferimento.Visible = True
            yPosition = Me.txtClienteRiferimento.Top + Me.PageStd.MeasureParagraphHeight(Me.txtClienteRiferimento.Text, Me.txtClienteRiferimento.Width).Height
        Else
            Me.txtClienteRiferimento.Visible = False
        End If

        ' The bottom padding of 0.4 cm mirrors the top padding. If the box top is 1.0 in and the
        ' cursor ends at 2.5 in, the height becomes 1.5 in plus 0.4 cm.
        Me.ShapeCliente.Height = yPosition - Me.ShapeCliente.Top + CmToInch(0.4)


        ' The header first ends 0.6 cm below the customer box. The company block can only make it
        ' taller.
        Me.GroupHeader1.Height = Me.ShapeCliente.Top + Me.ShapeCliente.Height + CmToInch(0.6)

        ' AndAlso binds tighter than OrElse, so the heading prints either when the invoice option
        ' is on for a non-quote, or for a quote whose logo setting is "<<FATTURA>>". It also
        ' prints for a quote when the quote heading option is on.
        If (Me.chkIsPreventivo.Checked = False OrElse ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo = "<<FATTURA>>") AndAlso ConfigurazioniSoftware.CurrentOptions.StampaIntestazioneInFattura = True OrElse Me.chkIsPreventivo.Checked = True AndAlso ConfigurazioniSoftware.CurrentOptions.Preventivo_StampaIntestazione = True Then
            '************************
            'IntestazioneSocieta
            '************************
            yPosition = Me.txtSocietaIndirizzo.Top + Me.PageStd.MeasureParagraphHeight(Me.txtSocietaIndirizzo.Text, Me.txtSocietaIndirizzo.Width).Height
            ' The company rows stack below the address, whose own Top stays as designed. The gaps
            ' alternate between 0.1 and 0.15 cm, and each hidden row is skipped without taking
            ' space.
            If Me.txtSocietaCitta.Visible = True Then
                Me.txtSocietaCitta.Top = yPosition + CmToInch(0.1)
                yPosition = Me.txtSocietaCitta.Top + Me.PageStd.MeasureParagraphHeight(Me.txtSocietaCitta.Text, Me.txtSocietaCitta.Width).Height
            End If
            If Me.txtSocietaRecapiti.Visible = True Then
                Me.txtSocietaRecapiti.Top = yPosition + CmToInch(0.15)
                yPosition = Me.txtSocietaRecapiti.Top + Me.PageStd.MeasureParagraphHeight(Me.txtSocietaRecapiti.Text, Me.txtSocietaRecapiti.Width).Height
            End If

            ' The VAT and fiscal code rows also need non-empty text, so a visible but blank row
            ' takes no space.
            If Me.txtSocietaPartitaIva.Visible = True AndAlso Me.txtSocietaPartitaIva.Text.Length > 0 Then
                Me.txtSocietaPartitaIva.Top = yPosition + CmToInch(0.15)
                yPosition = Me.txtSocietaPartitaIva.Top + Me.PageStd.MeasureParagraphHeight(Me.txtSocietaPartitaIva.Text, Me.txtSocietaPartitaIva.Width).Height
            End If
            If Me.txtSocietaCodiceFiscale.Visible = True AndAlso Me.txtSocietaCodiceFiscale.Text.Length > 0 Then
                Me.txtSocietaCodiceFiscale.Top = yPosition + CmToInch(0.1)
                yPosition = Me.txtSocietaCodiceFiscale.Top + Me.PageStd.MeasureParagraphHeight(Me.txtSocietaCodiceFiscale.Text, Me.txtSocietaCodiceFiscale.Width).Height
            End If
            If Me.txtSocietaEmail.Visible = True Then
                Me.txtSocietaEmail.Top = yPosition + CmToInch(0.15)
                yPosition = Me.txtSocietaEmail.Top + Me.PageStd.MeasureParagraphHeight(Me.txtSocietaEmail.Text, Me.txtSocietaEmail.Width).Height
            End If
            If Me.txtSocietaSitoWeb.Visible = True Then
                Me.txtSocietaSitoWeb.Top = yPosition + CmToInch(0.1)
                yPosition = Me.txtSocietaSitoWeb.Top + Me.PageStd.MeasureParagraphHeight(Me.txtSocietaSitoWeb.Text, Me.txtSocietaSitoWeb.Width).Height
            End If

            ' The header grows to hold the company block plus 0.1 cm but never shrinks. The result
            ' is the taller of the customer box and the company block.
            If Me.GroupHeader1.Height < yPosition + CmToInch(0.1) Then
                Me.GroupHeader1.Height = yPosition + CmToInch(0.1)
            End If
        End If

        'AntenneImpianti
        If ConfigurazioniSoftware.CurrentOptions.HasGestioneImpiantiAntenne = True Then
            ' Every contract control is hidden first, so the panel stays hidden unless a record
            ' with ID greater than zero is found for a positive customer code.
            Me.ShapeImpiantoAntenna.Visible = False
            Me.lblDatiFornitura.Visible = False
            Me.txtContrattoCodice.Visible = False
            Me.txtDataAttivazione.Visible = False
            Me.txtDataScadenza.Visible = False
            Me.txtLineaTipo.Visible = False

            If Me.txtClienteCodice.Text.Length > 0 AndAlso CInt(Me.txtClienteCodice.Value) > 0 Then
                Dim ric As AntennaImpiantoClass = GestioneAntenneImpianti.GetAntennaImpianto_ByParameter(0, CInt(Me.txtClienteCodice.Value))
                If ric.ID > 0 Then
                    If ric.ContrattoCodice.Length > 0 Then
                        Me.txtContrattoCodice.Text = ric.ContrattoCodice
                        ' Widths are measured with whatever font PageStd last held and padded by
                        ' 20%, the same as the heading box.
                        Me.txtContrattoCodice.Width = Me.PageStd.MeasureText(Me.txtContrattoCodice.Text).Width * 1.2
                        Me.txtContrattoCodice.Visible = True
                    End If

                    ' Activation and expiry dates are shown whenever a record is found. The
                    ' contract code and line type are shown only when non-empty.
                    Me.txtDataAttivazione.Text = ric.DataAttivazione.ToShortDateString
                    Me.txtDataAttivazione.Width = Me.PageStd.MeasureText(Me.txtDataAttivazione.Text).Width * 1.2
                    Me.txtDataAttivazione.Visible = True

                    Me.txtDataScadenza.Text = ric.DataScadenza.ToShortDateString
                    Me.txtDataScadenza.Width = Me.PageStd.MeasureText(Me.txtDataScadenza.Text).Width * 1.2
                    Me.txtDataScadenza.Visible = True

                    If ric.LineaTipo.Length > 0 Then
                        Me.txtLineaTipo.Text = ric.LineaTipo
                        Me.txtLineaTipo.Width = Me.PageStd.MeasureText(Me.txtLineaTipo.Text).Width * 1.2
                        Me.txtLineaTipo.Visible = True
                    End If

                    ' The panel matches the customer box's top and final height, so this step must
                    ' follow the customer box sizing. Its left edge and width come from the
                    ' design.
                    Me.ShapeImpiantoAntenna.Height = Me.ShapeCliente.Height
                    Me.ShapeImpiantoAntenna.Top = Me.ShapeCliente.Top

                    Me.lblContrattoCodice.Width = Me.PageStd.MeasureText(Me.lblContrattoCodice.Text).Width * 1.2
                    Me.lblDataAttivazione.Width = Me.PageStd.MeasureText(Me.lblDataAttivazione.Text).Width * 1.2
                    Me.lblDataScadenza.Width = Me.PageStd.MeasureText(Me.lblDataScadenza.Text).Width * 1.2
                    Me.lblLineaTipo.Width = Me.PageStd.MeasureText(Me.lblLineaTipo.Text).Width * 1.2
                    ' The values column begins at the labels' left edge plus the widest label's
                    ' width. This keeps all values aligned whatever the label language.
                    Dim max As Single = Me.lblContrattoCodice.Width
                    max = Math.Max(max, Me.lblDataAttivazione.Width)
                    max = Math.Max(max, Me.lblDataScadenza.Width)
                    max = Math.Max(max, Me.lblLineaTipo.Width)

                    Me.txtContrattoCodice.Left = Me.lblContrattoCodice.Left + max
                    Me.txtDataAttivazione.Left = Me.txtContrattoCodice.Left
                    Me.txtDataScadenza.Left = Me.txtContrattoCodice.Left
                    Me.txtLineaTipo.Left = Me.txtContrattoCodice.Left

                    ' The section label spans the whole panel width, is right-aligned, and sits
                    ' 0.05 cm below the panel's top.
                    Me.lblDatiFornitura.Width = Me.ShapeImpiantoAntenna.Width
                    Me.lblDatiFornitura.Top = Me.ShapeImpiantoAntenna.Top + CmToInch(0.05)
                    Me.lblDatiFornitura.Alignment = DataDynamics.ActiveReports.TextAlignment.Right

                    ' The rows sit 0.15 cm apart, and each value shares its label's top. A hidden
                    ' contract code or line type still keeps its row slot, because its top is set
                    ' regardless.
                    Me.lblContrattoCodice.Top = Me.lblDatiFornitura.Top + Me.lblDatiFornitura.Height + CmToInch(0.15)
                    Me.txtContrattoCodice.Top = Me.lblContrattoCodice.Top
                    Me.lblDataAttivazione.Top = Me.txtContrattoCodice.Top + Me.txtContrattoCodice.Height + CmToInch(0.15)
                    Me.txtDataAttivazione.Top = Me.lblDataAttivazione.Top
                    Me.lblDataScadenza.Top = Me.txtDataAttivazione.Top + Me.txtDataAttivazione.Height + CmToInch(0.15)
                    Me.txtDataScadenza.Top = Me.lblDataScadenza.Top
                    Me.lblLineaTipo.Top = Me.txtDataScadenza.Top + Me.txtDataScadenza.Height + CmToInch(0.15)
                    Me.txtLineaTipo.Top = Me.lblLineaTipo.Top

                    ' The label and frame become visible only after every control has been sized
                    ' and placed.
                    Me.lblDatiFornitura.Visible = True
                    Me.ShapeImpiantoAntenna.Visible = True
                End If
            End If
        End If
        '*************************

    End Sub


#End Region

End Class
