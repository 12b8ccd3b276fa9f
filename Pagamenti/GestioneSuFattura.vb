''' <summary>
''' Dialog for reviewing and editing the payment schedule of one document and, when the
''' ClientiVisualizzaSituazionePagamenti option is on, the customer's advance payments. The caller
''' sets ConfigurazioniSoftware, Documento, DocumentoPagamenti and AccontiList before showing it.
''' Form_Load builds every control in code, copies the lists into two DataTables and binds each grid
''' to a DataView over its table; ConfiguraOggetti then positions the controls. The payment grid
''' keeps a trailing blank row flagged LastRow: entering a date there turns it into a real
''' instalment and appends a new blank row, and a deletion only sets the hidden Elimina flag.
''' btnOK_Click rebuilds the lists from the tables, warns when the instalments do not match the
''' document total, and on acceptance sets bSeleziona to True and closes.
''' </summary>
Public Class GestioneSuFattura
    Inherits Configurazioni.MyForm

    ''' <summary>
    ''' Holds settings, translated texts, image lists and layout helpers. Form_Load dereferences it
    ''' from its first lines, so it must be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    '
    ' Oggetti
    '
    Private ReadOnly lblFattura As New Configurazioni.MyLabel
    ''' <summary>
    ''' Its Left and right edge anchor the horizontal layout in ConfiguraOggetti: both panels start
    ''' at its Left and btnAnnulla ends at its right edge.
    ''' </summary>
    Private ReadOnly lblCliente As New Configurazioni.MyLabel

    Private ReadOnly lblImportoTotale As New Configurazioni.MyLabel
    ''' <summary>
    ''' A label rather than an editable box, so the document total is shown but cannot be changed
    ''' here.
    ''' </summary>
    Private ReadOnly txtImportoTotale As New Configurazioni.MyLabel

    Private ReadOnly panelAcconti As New Configurazioni.MyPanel
    Private ReadOnly lblAcconti As New Configurazioni.MyLabel
    ''' <summary>
    ''' Gets its columns and rows only when the advances section is enabled. The grid allows new
    ''' rows, so rows the user adds land here too and are read back in btnOK_Click.
    ''' </summary>
    Private ReadOnly dtAccontiGrid As New DataTable
    Private ReadOnly gridAcconti As New Configurazioni.MyDataGrid
        Private ReadOnly gridAcconti_colData As New Configurazioni.MyDataGridTextColumn
        Private ReadOnly gridAcconti_colNote As New Configurazioni.MyDataGridTextColumn
        Private ReadOnly gridAcconti_colImportoVersato As New Configurazioni.MyDataGridNumericColumn
        Private ReadOnly gridAcconti_colImportoUtilizzato As New Configurazioni.MyDataGridNumericColumn
        Private ReadOnly gridAcconti_colDeleteRow As New Configurazioni.MyDataGridDeleteRowColumn

    Private ReadOnly panelPagamenti As New Configurazioni.MyPanel
    ''' <summary>
    ''' Besides the visible fields, it carries ID and Data_Old (the previous due date) for each
    ''' instalment, so btnOK_Click can pass them back unchanged to the caller.
    ''' </summary>
    Private ReadOnly dtPagamentiGrid As New DataTable
    Private ReadOnly gridPagamenti As New Configurazioni.MyDataGrid
        Private ReadOnly gridPagamenti_colData As New Configurazioni.MyDataGridTextColumn
        Private ReadOnly gridPagamenti_colDataPagamento As New Configurazioni.MyDataGridTextColumn
        ''' <summary>
        ''' Has no DataField, so it is an unbound button cell; gridPagamenti_ButtonClick sends its
        ''' clicks to DeleteRowPagamenti.
        ''' </summary>
        Private ReadOnly gridPagamenti_colDeleteRow As New Configurazioni.MyDataGridTextColumn
        Private ReadOnly gridPagamenti_colImporto As New Configurazioni.MyDataGridNumericColumn
        Private ReadOnly gridPagamenti_colPagato As New Configurazioni.MyDataGridCheckBoxColumn
        ''' <summary>
        ''' Hidden and bound to Elimina. Setting it to True makes the "NOT Elimina" filter of the
        ''' bound view hide the row while the row stays in the table.
        ''' </summary>
        Private ReadOnly gridPagamenti_colElimina As New Configurazioni.MyDataGridCheckBoxColumn
        ''' <summary>
        ''' Hidden and bound to LastRow, which is True only on the trailing blank row used for
        ''' entering a new instalment.
        ''' </summary>
        Private ReadOnly gridPagamenti_colLastRow As New Configurazioni.MyDataGridCheckBoxColumn
        Private ReadOnly gridPagamenti_colNote As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    '

    Private _bSeleziona As Boolean = False
    Public Property bSeleziona() As Boolean
        Get
            Return _bSeleziona
        End Get
        Set(ByVal Value As Boolean)
            _bSeleziona = Value
        End Set
    End Property

    ''' <summary>
    ''' Read for the customer name, the document kind, number, date and TotaleFattura. On OK its
    ''' ResiduoAPagare is overwritten with the unpaid total.
    ''' </summary>
    Private _Documento As New Configurazioni.DocumentoClass
    Public Property Documento() As Configurazioni.DocumentoClass
        Get
            Return _Documento
        End Get
        Set(ByVal value As Configurazioni.DocumentoClass)
            _Documento = value
        End Set
    End Property

    ''' <summary>
    ''' Read once in Form_Load and replaced with a new list on OK. The new list includes rows
    ''' flagged Elimina, so the caller can tell which instalments were removed.
    ''' </summary>
    Private _DocumentoPagamenti As New List(Of Configurazioni.PagamentoClass)
    Public Property DocumentoPagamenti() As List(Of Configurazioni.PagamentoClass)
        Get
            Return _DocumentoPagamenti
        End Get
        Set(ByVal value As List(Of Configurazioni.PagamentoClass))
            _DocumentoPagamenti = value
        End Set
    End Property

    ''' <summary>
    ''' Replaced on OK only when the advances section is enabled. Rows deleted in the grid are not
    ''' in the new list.
    ''' </summary>
    Private _AccontiList As New List(Of Configurazioni.AccontoClienteClass)
    Public Property AccontiList() As List(Of Configurazioni.AccontoClienteClass)
        Get
            Return _AccontiList
        End Get
        Set(ByVal value As List(Of Configurazioni.AccontoClienteClass))
            _AccontiList = value
        End Set
    End Property
    '

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        ' Ridefinizione degli EventHandlers
        '
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick

        ' The controls are plain ReadOnly fields, not WithEvents, so their events can only be
        ' wired with AddHandler here and not with Handles clauses.
        AddHandler gridPagamenti.AfterColUpdate, AddressOf gridPagamenti_AfterColUpdate
        AddHandler gridPagamenti.ButtonClick, AddressOf gridPagamenti_ButtonClick
        AddHandler gridAcconti.ButtonClick, AddressOf gridAcconti_ButtonClick

        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        '
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")

            Me.Text = .DescrizioniInLingua(1334) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        '
        ' Richiamo dei ToolBar
        '
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)

            .ImageList = ConfigurazioniSoftware.imlStandard
        End With

        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            ' The Tag is the key that tlbStandard_ButtonClick switches on.
            .Tag = "HELP"
        End With

        Me.Controls.Add(tlbStandard)
        '

        With lblCliente
            .AutoSize = False

            .Text = ConfigurazioniSoftware.DescrizioniInLingua(814) & ": " & Documento.ClienteRagioneSociale

            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center

            .PosizioneRiga = 1
            .PosizioneColonna = 1

            ' Half the screen width, e.g. 960 px on a 1920 px screen. Because btnAnnulla is
            ' right-aligned to this label, this width also sets the dialog width in
            ' ConfiguraOggetti.
            .Width = My.Computer.Screen.Bounds.Width * 0.5
        End With
        Me.Controls.Add(lblCliente)
        ' Tracks the next free layout row. The label takes row 1, so the payments panel gets row
        ' 2, or row 3 when the advances panel is inserted at row 2.
        Dim posizioneRiga As Integer = lblCliente.PosizioneRiga + 1

        ' The advances panel, grid and table columns are built only under this option. btnOK_Click
        ' tests the same option before reading dtAccontiGrid, which has no columns otherwise.
        If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti Then
            panelAcconti.PosizioneRiga = posizioneRiga
            Me.Controls.Add(panelAcconti)

            With lblAcconti
                .IndiceDescrizione = 1380

                .PosizioneRiga = 1
                .PosizioneColonna = 1
            End With
            panelAcconti.Controls.Add(lblAcconti)

            With gridAcconti_colData
                .IndiceDescrizione = 1205
                .DataField = "Data"
                .NumberFormat = "Short Date"
                .EnableDateTimeEditor = True
                .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Center

                .Width = My.Computer.Screen.Bounds.Width * 0.07
            End With

            With gridAcconti_colImportoVersato
                .IndiceDescrizione = 1396
                .DataField = "Importo"
                ' Uses the same limits and the same decimal setting as the payment amount column.
                .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)

                .Width = My.Computer.Screen.Bounds.Width * 0.06
            End With

            With gridAcconti_colImportoUtilizzato
                .IndiceDescrizione = 1397
                .DataField = "ImportoUtilizzato"
                .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)

                .Width = My.Computer.Screen.Bounds.Width * 0.06
            End With

            With gridAcconti_colNote
                .IndiceDescrizione = 40
                .DataField = "Note"

                .Width = My.Computer.Screen.Bounds.Width * 0.25
            End With

            With gridAcconti_colDeleteRow
                .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Center
                .ButtonStyle = True
                .Locked = True

                .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            End With

            With gridAcconti
                .MaxRow = 15

                ' Lets the user type new advances in the grid's add-new row. btnOK_Click keeps
                ' such a row only if its Data is filled.
                .AllowAddNew = True
                .AllowDelete = False

                .PosizioneRiga = lblAcconti.PosizioneRiga + 1
                .PosizioneColonna = 1

                .Columns.Add(gridAcconti_colData)
                .Columns.Add(gridAcconti_colImportoVersato)
                .Columns.Add(gridAcconti_colImportoUtilizzato)
                .Columns.Add(gridAcconti_colNote)

                .Columns.Add(gridAcconti_colDeleteRow)
                ' Shows the delete button on every row. Clicks reach gridAcconti_ButtonClick,
                ' which checks for this column.
                .Splits(0).DisplayColumns(gridAcconti_colDeleteRow).ButtonAlways = True
                .Splits(0).DisplayColumns(gridAcconti_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            End With
            panelAcconti.Controls.Add(gridAcconti)

            With dtAccontiGrid.Columns
                .Add("Data", GetType(Date))
                .Add("Importo", GetType(Double))
                .Add("ImportoUtilizzato", GetType(Double))
                .Add("Note", GetType(String))
            End With

            Dim Acconto As Double = 0
            For Each objAcconto As Configurazioni.AccontoClienteClass In AccontiList
                Dim dr As DataRow = dtAccontiGrid.Rows.Add()
                dr("Data") = objAcconto.Data
                ' A zero amount is left as DBNull so the cell shows blank rather than 0.
                ' btnOK_Click then skips the assignment, so the property keeps whatever a new
                ' AccontoClienteClass holds.
                If objAcconto.Importo > 0 Then
                    dr("Importo") = objAcconto.Importo
                End If
                If objAcconto.ImportoUtilizzato > 0 Then
                    dr("ImportoUtilizzato") = objAcconto.ImportoUtilizzato
                End If
                dr("Note") = objAcconto.Note
                dr = Nothing

                Acconto += objAcconto.Importo - objAcconto.ImportoUtilizzato
            Next

            ' Has no filter and no sort and shows CurrentRows, so rows deleted through the view
            ' leave the grid at once. gridAcconti_ButtonClick casts the grid's DataSource back to
            ' DataView and relies on this binding.
            Dim dvGridAcconto As DataView = New DataView(dtAccontiGrid, String.Empty, String.Empty, DataViewRowState.CurrentRows)
            gridAcconti.SetDataBinding(dvGridAcconto, String.Empty, True)

            posizioneRiga = panelAcconti.PosizioneRiga + 1
        End If

        panelPagamenti.PosizioneRiga = posizioneRiga
        Me.Controls.Add(panelPagamenti)

        With lblFattura
            .AutoSize = False

            ' The credit note test comes first, so a document flagged as both credit note and
            ' pro-forma gets the credit note caption.
            If Documento.IsNotaAccredito Then
                .Text = ConfigurazioniSoftware.DescrizioniInLingua(780) & " "
            ElseIf Documento.IsProForma Then
                .Text = ConfigurazioniSoftware.DescrizioniInLingua(1138) & " "
            Else
                .Text = ConfigurazioniSoftware.DescrizioniInLingua(716) & " "
            End If
            .Text &= Documento.Numero.ToString.Trim & " - " & ConfigurazioniSoftware.DescrizioniInLingua(717) & " " & Documento.Data.ToShortDateString

            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center

            .PosizioneRiga = 1
            .PosizioneColonna = 1

            .Width = My.Computer.Screen.Bounds.Width * 0.5
        End With
        panelPagamenti.Controls.Add(lblFattura)

        With gridPagamenti_colData
            .IndiceDescrizione = 804
            .DataField = "Data"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Center

            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With

        With gridPagamenti_colImporto
            .IndiceDescrizione = 805
            .DataField = "Importo"
            .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)

            .Width = My.Computer.Screen.Bounds.Width * 0.06
        End With

        ' These three value items map the stored strings of the Pagato column to the ON and OFF
        ' check images. A null value maps to no image, so an unset cell shows empty.
        Dim ControllaValue_BOOLEAN_NULLVALUE As New C1.Win.C1TrueDBGrid.ValueItem
        Dim ControllaValue_BOOLEAN_ON As New C1.Win.C1TrueDBGrid.ValueItem
        Dim ControllaValue_BOOLEAN_OFF As New C1.Win.C1TrueDBGrid.ValueItem

        ControllaValue_BOOLEAN_NULLVALUE.Value = VariantType.Null.ToString
        ControllaValue_BOOLEAN_NULLVALUE.DisplayValue = Nothing

        ControllaValue_BOOLEAN_ON.Value = True.ToString
        ControllaValue_BOOLEAN_ON.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("ON")

        ControllaValue_BOOLEAN_OFF.Value = False.ToString
        ControllaValue_BOOLEAN_OFF.DisplayValue = ConfigurazioniSoftware.imlCheck.Images("OFF")

        With gridPagamenti_colPagato
            .IndiceDescrizione = 806
            .DataField = "Pagato"

            .Width = 50 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            .ValueItems.Values.Add(ControllaValue_BOOLEAN_NULLVALUE)
            .ValueItems.Values.Add(ControllaValue_BOOLEAN_ON)
            .ValueItems.Values.Add(ControllaValue_BOOLEAN_OFF)
        End With

        With gridPagamenti_colDataPagamento
            .IndiceDescrizione = 1016
            .DataField = "DataPagamento"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Center

            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With

        With gridPagamenti_colNote
            .IndiceDescrizione = 1083
            .DataField = "Note"

            .Width = My.Computer.Screen.Bounds.Width * 0.1
        End With

        With gridPagamenti_colDeleteRow
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Center
            .ButtonStyle = True
            .Locked = True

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
            .MaxRow = 6

            ' New instalments are not added through the grid's own add-new row. They come from the
            ' LastRow mechanism in gridPagamenti_AfterColUpdate.
            .AllowAddNew = False
            .AllowDelete = False

            .PosizioneRiga = lblFattura.PosizioneRiga + 1
            .PosizioneColonna = 1

            .Columns.Add(gridPagamenti_colData)
            .Columns.Add(gridPagamenti_colImporto)
            .Columns.Add(gridPagamenti_colPagato)
            .Columns.Add(gridPagamenti_colDataPagamento)
            .Columns.Add(gridPagamenti_colNote)
            .Columns.Add(gridPagamenti_colDeleteRow)
            .Columns.Add(gridPagamenti_colElimina)
            .Columns.Add(gridPagamenti_colLastRow)

            .Splits(0).DisplayColumns(gridPagamenti_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(gridPagamenti_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
        End With
        panelPagamenti.Controls.Add(gridPagamenti)

        ' The guard prevents a second pass from re-adding existing column names, which
        ' DataColumnCollection.Add rejects with an exception.
        If dtPagamentiGrid.Columns.Count = 0 Then
            With dtPagamentiGrid.Columns
                .Add("ID", GetType(Integer))
                .Add("Data_Old", GetType(Date))
                .Add("Data", GetType(Date))
                .Add("Importo", GetType(Double))
                .Add("Pagato", GetType(Boolean))
                .Add("DataPagamento", GetType(Date))
                .Add("Note", GetType(String))
                .Add("Elimina", GetType(Boolean))
                .Add("LastRow", GetType(Boolean))
            End With
        End If

        For Each objPagamento As Configurazioni.PagamentoClass In DocumentoPagamenti
            Dim dr As DataRow = dtPagamentiGrid.Rows.Add()
            dr("ID") = objPagamento.ID
            dr("Data_Old") = objPagamento.DataScadenzaOld
            dr("Data") = objPagamento.DataScadenza
            dr("Importo") = objPagamento.Importo
            dr("Pagato") = objPagamento.Pagato
            ' For a Date, "<> Nothing" compares against Date.MinValue. An unpaid instalment, or a
            ' paid one without a recorded date, leaves the payment date cell blank.
            If objPagamento.Pagato AndAlso objPagamento.DataPagamento <> Nothing Then
                dr("DataPagamento") = objPagamento.DataPagamento
            End If
            dr("Note") = objPagamento.Note
            ' Both flags get definite values because the view filter tests Elimina and btnOK_Click
            ' assigns Pagato and Elimina straight to Boolean properties, which a DBNull cannot
            ' convert to.
            dr("Elimina") = False
            dr("LastRow") = False
            dr = Nothing
        Next

        ' The blank entry row. Its Data stays DBNull, so btnOK_Click skips it, and its Pagato and
        ' Elimina are set for the same reason as on the loaded rows.
        Dim drr As DataRow = dtPagamentiGrid.Rows.Add()
        drr("LastRow") = True
        drr("Pagato") = False
        drr("Elimina") = False

        ' The filter hides instalments flagged for deletion, but those rows stay in
        ' dtPagamentiGrid and are still handed back by btnOK_Click.
        Dim dvGrid As DataView = New DataView(dtPagamentiGrid, "NOT Elimina", String.Empty, DataViewRowState.CurrentRows)
        gridPagamenti.SetDataBinding(dvGrid, String.Empty, True)

        With lblImportoTotale
            .IndiceDescrizione = 120

            .PosizioneRiga = panelPagamenti.PosizioneRiga + 1
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblImportoTotale)

        With txtImportoTotale
            .Text = Documento.TotaleFattura.ToString(ConfigurazioniSoftware.GetFormatoNumeri)

            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center

            .PosizioneRiga = lblImportoTotale.PosizioneRiga
        End With
        Me.Controls.Add(txtImportoTotale)

        With btnOK
            .IndiceDescrizione = 47

            .PosizioneRiga = lblImportoTotale.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnOK)

        With btnAnnulla
            .IndiceDescrizione = 6

            .PosizioneRiga = btnOK.PosizioneRiga
        End With
        Me.Controls.Add(btnAnnulla)

        ' Runs after every control has been added because it reads the positions and sizes those
        ' controls end up with.
        ConfiguraOggetti()

        ' The form stays hidden while it is built and laid out, and is shown only once the layout
        ' is complete.
        Me.Visible = True
    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into Tab, so pressing Enter moves the focus to the next field.
        If e.KeyChar = Chr(13) Then
            ' Invia il TAB per emulare il salto della casella in seguito al tasto INVIO come un tempo
            SendKeys.Send(Chr(9))
        End If
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Picks the help topic by user language, the same way as the toolbar Help button does.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti su Fattura")
            Else
                ConfigurazioniSoftware.Help_Avvia("Invoice Payment")
            End If
        End If
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub

    Private Sub ConfiguraOggetti()
        ' The standard configuration comes first. The manual Left, Width and Height adjustments
        ' below read the sizes and positions it leaves.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti Then
            panelAcconti.Left = lblCliente.Left
            ' Centres the label in the panel, e.g. an 800 px panel and a 200 px label give Left =
            ' 300.
            lblAcconti.Left = (panelAcconti.Width - lblAcconti.Width) / 2

        End If
        panelPagamenti.Left = lblCliente.Left

        ' Places the total 10 scaled pixels to the right of its caption label.
        txtImportoTotale.Left = lblImportoTotale.Left + lblImportoTotale.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' Right-aligns Annulla with the customer label, and OK sits 30 scaled pixels to its left.
        ' With lblCliente at Left 20 and Width 960, two 100 px buttons and a factor of 1:
        ' Annulla.Left = 880 and OK.Left = 750.
        btnAnnulla.Left = lblCliente.Left + lblCliente.Width - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The form size is derived from the Annulla button plus margins. In the example above the
        ' width is 880 + 100 + 20 = 1000.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        '
        ' Tool Bar
        '
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub

    Private Sub gridPagamenti_AfterColUpdate(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        ' Reacts only when the edited cell is the Data of the blank LastRow row. With three
        ' instalments plus the blank row, typing a date in the blank row makes it the fourth
        ' instalment and adds a new blank fifth row.
        If gridPagamenti_colLastRow.Value AndAlso e.Column.DataColumn Is gridPagamenti_colData Then
            gridPagamenti_colLastRow.Value = False

            ' Pushes the pending cell edit and the cleared LastRow flag into the DataRow before
            ' the changes are accepted.
            gridPagamenti.UpdateData()
            dtPagamentiGrid.AcceptChanges()

            ' The new blank row gets the same flag values as the one created in Form_Load, so the
            ' view filter and btnOK_Click handle it the same way.
            Dim dr As DataRow = dtPagamentiGrid.Rows.Add()
            dr("LastRow") = True
            dr("Pagato") = False
            dr("Elimina") = False

            ' Moves the cursor onto the new blank row, ready for the next entry.
            gridPagamenti.MoveLast()
        End If
    End Sub

    Private Sub gridPagamenti_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        If e.Column.DataColumn Is gridPagamenti_colDeleteRow Then
            DeleteRowPagamenti()
        ElseIf e.Column.DataColumn Is gridPagamenti_colPagato Then
            ' Each time the grid raises ButtonClick for the Pagato column, today's date is written
            ' into the payment date of the current row.
            gridPagamenti_colDataPagamento.Value = Now.Date()
        End If
    End Sub

    Private Sub DeleteRowPagamenti()
        With gridPagamenti
            ' The blank LastRow row cannot be deleted, and nothing happens on an empty grid.
            If Not gridPagamenti_colLastRow.Value AndAlso .RowCount > 0 Then
                ' Highlights the whole row while the confirmation is open, so the user can see
                ' which row is meant. The previous marquee style is restored afterwards.
                Dim Marquee As C1.Win.C1TrueDBGrid.MarqueeEnum = gridPagamenti.MarqueeStyle
                gridPagamenti.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
                If System.Windows.Forms.MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                    ' A soft delete: the row keeps its data and stays in the table. The filter
                    ' hides it, and btnOK_Click leaves it out of both totals.
                    gridPagamenti_colElimina.Value = True
                End If
                gridPagamenti.MarqueeStyle = Marquee

                ' Commits the flag to the DataRow so the filtered view drops the row from the
                ' grid.
                gridPagamenti.UpdateData()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clicking the delete cell of an advance row removes that row after confirmation.
    ''' </summary>
    Private Sub gridAcconti_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        If e.Column.DataColumn Is gridAcconti_colDeleteRow Then
            Dim dv As DataView = CType(gridAcconti.DataSource, DataView)
            ' Checks the grid position against the view count. The add-new position of the grid,
            ' equal to dv.Count, has no DataRowView behind it.
            If gridAcconti.Row >= 0 AndAlso gridAcconti.Row < dv.Count Then
                If System.Windows.Forms.MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.EliminaRigaGrid), String.Empty, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                    ' Deletes through the view. btnOK_Click calls AcceptChanges before it reads
                    ' the table, so a row still marked Deleted is dropped first and the loop never
                    ' reads a deleted row.
                    dv(gridAcconti.Row).Delete()
                End If
            End If
        End If
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Closes without touching bSeleziona or the lists, so the caller sees the dialog as
        ' cancelled.
        Me.Close()
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        ' Every toolbar button is expected to carry a Tag; only "HELP" is handled.
        Dim strButtonTag As String = e.Button.Tag.ToString

        Select Case strButtonTag
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti su Fattura")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Invoice Payment")
                End If
        End Select
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ConfigurazioniSoftware.CurrentOptions.ClientiVisualizzaSituazionePagamenti Then
            gridAcconti.UpdateData()
            ' Commits pending grid edits and removes rows deleted in the grid, because reading
            ' fields of a row in the Deleted state throws.
            dtAccontiGrid.AcceptChanges()

            Dim AccontiList As New List(Of Configurazioni.AccontoClienteClass)
            For Each dr As DataRow In dtAccontiGrid.Rows
                ' A row without a date is dropped, e.g. a new row with only an amount typed in.
                If dr("Data") IsNot System.DBNull.Value Then
                    Dim objAcconto As New Configurazioni.AccontoClienteClass

                    With objAcconto
                        .Data = dr("Data")
                        If dr("Importo") IsNot System.DBNull.Value Then
                            .Importo = dr("Importo")
                        End If
                        If dr("ImportoUtilizzato") IsNot System.DBNull.Value Then
                            .ImportoUtilizzato = dr("ImportoUtilizzato")
                        End If
                        If dr("Note") IsNot System.DBNull.Value Then
                            .Note = dr("Note").ToString
                        End If
                    End With

                    AccontiList.Add(objAcconto)
                End If
            Next dr

            ' This assignment happens before the total check below, independently of the answer
            ' given there.
            Me.AccontiList = AccontiList
        End If


        gridPagamenti.UpdateData()
        ' Commits edits such as the last typed cell, so the loop reads current values.
        dtPagamentiGrid.AcceptChanges()

        Dim PagamentoList As New List(Of Configurazioni.PagamentoClass)
        ' TotalePagamento sums the instalments not flagged Elimina, and TotalePagamentoNONPagato
        ' sums the unpaid ones among them. With 100 paid, 100 unpaid and 50 flagged, the totals
        ' are 200 and 100.
        Dim TotalePagamento As Double = 0
        Dim TotalePagamentoNONPagato As Double = 0
        For Each dr As DataRow In dtPagamentiGrid.Rows
            ' Skips rows without a due date, which always includes the blank LastRow row.
            If dr("Data") IsNot System.DBNull.Value Then
                Dim objPagamento As New Configurazioni.PagamentoClass

                With objPagamento
                    If dr("Data_Old") IsNot System.DBNull.Value Then
                        .DataScadenzaOld = dr("Data_Old")
                    End If
                    If dr("ID") IsNot System.DBNull.Value Then
                        .ID = dr("ID")
                    End If
                    .DataScadenza = dr("Data")
                    If dr("Importo") IsNot System.DBNull.Value Then
                        .Importo = dr("Importo")
                    End If
                    ' Read without a DBNull check because Form_Load and
                    ' gridPagamenti_AfterColUpdate always set Pagato and Elimina on the rows they
                    ' create.
                    .Pagato = dr("Pagato")
                    If dr("DataPagamento") IsNot System.DBNull.Value Then
                        .DataPagamento = dr("DataPagamento")
                    End If
                    If dr("Note") IsNot System.DBNull.Value Then
                        .Note = dr("Note").ToString
                    End If
                    .Elimina = dr("Elimina")

                    If Not .Elimina Then
                        TotalePagamento += .Importo
                        If Not .Pagato Then
                            TotalePagamentoNONPagato += .Importo
                        End If
                    End If

                    ' Rows flagged Elimina are still added, with Elimina set to True.
                    PagamentoList.Add(objPagamento)
                End With
            End If
        Next

        ' The sum is compared with the invoice total, both rounded to the amount decimals. Answering No, the
        ' default, keeps the dialog open with the edits intact and nothing written back.
        If Math.Round(TotalePagamento, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA) <> Math.Round(Documento.TotaleFattura, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA) Then
            With ConfigurazioniSoftware
                If System.Windows.Forms.MessageBox.Show(.DescrizioniInLingua(270) & " (" & .CurrentOptions.Valuta & " " & TotalePagamento.ToString(.GetFormatoNumeri) & ")" & Environment.NewLine & .DescrizioniInLingua(271) & " (" & .CurrentOptions.Valuta & " " & Documento.TotaleFattura.ToString(.GetFormatoNumeri) & ")" & Environment.NewLine & .DescrizioniInLingua(113), .DescrizioniInLingua(.Constants.Messages.Attenzione), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End With
        End If

        ' Both lists and the residue are written only after the totals match or the user accepts
        ' the difference.
        Me.DocumentoPagamenti = PagamentoList
        Me.Documento.ResiduoAPagare = TotalePagamentoNONPagato

        ' Marks the edit as confirmed just before closing, so the caller can apply
        ' DocumentoPagamenti and ResiduoAPagare.
        Me.bSeleziona = True

        Me.Close()
    End Sub

End Class
