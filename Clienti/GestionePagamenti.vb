''' <summary>
''' A dialog that shows one client's advances in an editable grid and the unpaid instalments of a
''' payment list in a read-only grid, with a signed running balance underneath. Before the form
''' loads, the caller must set ConfigurazioniSoftware, AccontiList, PagamentiList and usually
''' lblCliente, because Form_Load reads all of them. Form_Load builds the controls, fills two
''' DataTables from the lists and computes the starting balance. The advance-grid handlers then keep
''' the balance label current as cells are edited or rows deleted. OK rebuilds AccontiList from the
''' advances table, sets bSeleziona and closes; every other exit leaves both lists as they were.
''' </summary>
Public Class GestionePagamenti

#Region " PROPRIETA' "
    ''' <summary>
    ''' Form_Load, ConfiguraOggetti and every handler dereference this object for descriptions,
    ''' images, number format, options and help, so it must be assigned before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    ''' <summary>
    ''' The caller may replace this label. Its Text is never set in this class. Its width (half the
    ''' screen) decides where the OK and Cancel buttons go, and through them the width of the form
    ''' in ConfiguraOggetti.
    ''' </summary>
    Private _lblCliente As New Configurazioni.MyLabel
    Public Property lblCliente() As Configurazioni.MyLabel
        Get
            Return _lblCliente
        End Get
        Set(ByVal Value As Configurazioni.MyLabel)
            _lblCliente = Value
        End Set
    End Property

    Private ReadOnly panelSituazioneContabile As New Configurazioni.MyPanel
    Private ReadOnly lblSituazioneContabile As New Configurazioni.MyLabel
    ''' <summary>
    ''' The running balance lives only in this label's Text. The advance-grid handlers read it back
    ''' with Double.Parse, adjust it and write it again, so the text written with GetFormatoNumeri
    ''' is exactly what they parse.
    ''' </summary>
    Private ReadOnly txtSituazioneContabile As New Configurazioni.MyLabel

    Private ReadOnly lblAcconti As New Configurazioni.MyLabel
    ''' <summary>
    ''' This is the backing store for gridAcconti, through a DataView. Its columns are added in
    ''' Form_Load, and btnOK_Click reads the final rows from it.
    ''' </summary>
    Private ReadOnly dtAccontiGrid As New DataTable
    Private ReadOnly gridAcconti As New Configurazioni.MyDataGrid
    Private ReadOnly gridAcconti_colData As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridAcconti_colNote As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridAcconti_colImportoVersato As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridAcconti_colImportoUtilizzato As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridAcconti_colDeleteRow As New Configurazioni.MyDataGridDeleteRowColumn

    Private ReadOnly lblPagamenti As New Configurazioni.MyLabel
    ''' <summary>
    ''' This holds only the unpaid entries. It carries an ID column that no grid column displays.
    ''' </summary>
    Private ReadOnly dtPagamentiGrid As New DataTable
    Private ReadOnly gridPagamenti As New Configurazioni.MyDataGrid
    Private ReadOnly gridPagamenti_colData As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridPagamenti_colImporto As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridPagamenti_colNote As New Configurazioni.MyDataGridTextColumn

    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

    ''' <summary>
    ''' It stays False when the form is closed with Annulla or the window's close box. Only
    ''' btnOK_Click sets it to True, after AccontiList has been replaced.
    ''' </summary>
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
    ''' This list is read once in Form_Load. On OK it is replaced by a new list object rather than
    ''' edited in place, so a reference to the old list still holds the old advances.
    ''' </summary>
    Private _AccontiList As List(Of Configurazioni.AccontoClienteClass) = New List(Of Configurazioni.AccontoClienteClass)
    Public Property AccontiList() As List(Of Configurazioni.AccontoClienteClass)
        Get
            Return _AccontiList
        End Get
        Set(ByVal Value As List(Of Configurazioni.AccontoClienteClass))
            _AccontiList = Value
        End Set
    End Property

    ''' <summary>
    ''' This list is only read, to show unpaid entries and subtract them from the balance. This form
    ''' never changes it.
    ''' </summary>
    Private _PagamentiList As List(Of Configurazioni.PagamentoClass) = New List(Of Configurazioni.PagamentoClass)
    Public Property PagamentiList() As List(Of Configurazioni.PagamentoClass)
        Get
            Return _PagamentiList
        End Get
        Set(ByVal Value As List(Of Configurazioni.PagamentoClass))
            _PagamentiList = Value
        End Set
    End Property
#End Region

#Region " FORM "
    ''' <summary>
    ''' Handlers are attached with AddHandler here, not with Handles clauses. The steps run in
    ''' order: build the controls, fill both tables while building the balance, bind the grids, then
    ''' lay everything out in ConfiguraOggetti.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler Me.tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler Me.gridAcconti.BeforeColUpdate, AddressOf gridAcconti_BeforeColUpdate
        AddHandler Me.gridAcconti.ButtonClick, AddressOf gridAcconti_ButtonClick
        AddHandler Me.btnOK.Click, AddressOf btnOK_Click
        AddHandler Me.btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden until ConfiguraOggetti has sized, positioned and centred every
        ' control; it is shown again on the last line of this method.
        Me.Visible = False

        With Me.ConfigurazioniSoftware
            .DefinizioneObjStd(Me, String.Empty)

            Me.Text = .DescrizioniInLingua(1334) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        'TOOLBARSTANDARD
        With tlbStandard
            .Buttons.Add(Me.tlbBtnHelp)
            .ImageList = Me.ConfigurazioniSoftware.imlStandard
            With Me.tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
            Me.Controls.Add(Me.tlbStandard)
        End With

        With Me.lblCliente
            .AutoSize = False
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Width = My.Computer.Screen.Bounds.Width * 0.5
            Me.Controls.Add(Me.lblCliente)
        End With

        With Me.lblAcconti
            .IndiceDescrizione = 1380
            .PosizioneRiga = Me.lblCliente.PosizioneRiga + 1
            .PosizioneColonna = 1
            Me.Controls.Add(Me.lblAcconti)
        End With

        With Me.gridAcconti_colData
            .IndiceDescrizione = 1205
            .DataField = "Data"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With

        With Me.gridAcconti_colImportoVersato
            .IndiceDescrizione = 1396
            .DataField = "Importo"
            ' The same Definisci_Limiti arguments are used for all three amount columns, with the
            ' decimals taken from the VAT rounding option.
            .Definisci_Limiti(999999, 0, Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.06
        End With

        With Me.gridAcconti_colImportoUtilizzato
            .IndiceDescrizione = 1397
            .DataField = "ImportoUtilizzato"
            .Definisci_Limiti(999999, 0, Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.06
            .Locked = True
        End With

        With Me.gridAcconti_colNote
            .IndiceDescrizione = 40
            .DataField = "Note"
            .Width = My.Computer.Screen.Bounds.Width * 0.25
        End With

        With Me.gridAcconti_colDeleteRow
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            .Locked = True
            .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        With Me.gridAcconti
            ' AllowAddNew lets the user enter new advances. AllowDelete is off, so rows can only
            ' be removed through the delete-button column, whose handler also corrects the
            ' balance.
            .MaxRow = 15
            .AllowAddNew = True
            .AllowDelete = False
            .PosizioneRiga = Me.lblAcconti.PosizioneRiga + 1
            .PosizioneColonna = 1
            .Columns.Add(Me.gridAcconti_colData)
            .Columns.Add(Me.gridAcconti_colImportoVersato)
            .Columns.Add(Me.gridAcconti_colImportoUtilizzato)
            .Columns.Add(Me.gridAcconti_colNote)
            .Columns.Add(Me.gridAcconti_colDeleteRow)
            .Splits(0).DisplayColumns(Me.gridAcconti_colDeleteRow).ButtonAlways = True
            .Splits(0).DisplayColumns(Me.gridAcconti_colDeleteRow).Style.ForegroundImage = Me.ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            Me.Controls.Add(Me.gridAcconti)
        End With

        With Me.dtAccontiGrid.Columns
            .Add("Data", GetType(Date))
            .Add("Importo", GetType(Double))
            .Add("ImportoUtilizzato", GetType(Double))
            .Add("Note", GetType(String))
        End With

        ' The balance adds each advance's Importo minus ImportoUtilizzato, then subtracts each
        ' unpaid instalment. For example, an advance of 100 with 30 used gives 70, and one unpaid
        ' instalment of 50 leaves 20, shown in green.
        Dim dSituazioneContabile As Double = 0
        For Each acconto As Configurazioni.AccontoClienteClass In Me.AccontiList
            Dim dr As DataRow = Me.dtAccontiGrid.Rows.Add()
            dr("Data") = acconto.Data
            ' A zero amount is left as DBNull so the cell shows blank. btnOK_Click then skips that
            ' property when it rebuilds the advance.
            If acconto.Importo > 0 Then dr("Importo") = acconto.Importo
            If acconto.ImportoUtilizzato > 0 Then dr("ImportoUtilizzato") = acconto.ImportoUtilizzato
            dr("Note") = acconto.Note
            dr = Nothing
            dSituazioneContabile += acconto.Importo - acconto.ImportoUtilizzato
        Next

        ' CurrentRows keeps rows removed through the delete button out of the view, while they
        ' stay in the table until AcceptChanges.
        Dim DataView_Acconti As New DataView(Me.dtAccontiGrid, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        Me.gridAcconti.SetDataBinding(DataView_Acconti, String.Empty, True)

        With Me.lblPagamenti
            .IndiceDescrizione = 1381
            .PosizioneRiga = Me.gridAcconti.PosizioneRiga + 1
            .PosizioneColonna = 1
            Me.Controls.Add(Me.lblPagamenti)
        End With

        With Me.gridPagamenti_colData
            .IndiceDescrizione = 804
            .DataField = "Data"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With

        With Me.gridPagamenti_colImporto
            .IndiceDescrizione = 805
            .DataField = "Importo"
            .Definisci_Limiti(999999, 0, Me.ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.06
        End With

        With Me.gridPagamenti_colNote
            .IndiceDescrizione = 1083
            .DataField = "Note"
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With

        With Me.gridPagamenti
            .MaxRow = 6
            ' This grid is display-only: no adding, no deleting, and every column locked. Payments
            ' therefore never change the balance after load.
            .AllowAddNew = False
            .AllowDelete = False
            .PosizioneRiga = Me.lblPagamenti.PosizioneRiga + 1
            .PosizioneColonna = 1
            .Columns.Add(Me.gridPagamenti_colData)
            .Columns.Add(Me.gridPagamenti_colImporto)
            .Columns.Add(Me.gridPagamenti_colNote)
            With .Splits(0)
                .DisplayColumns(Me.gridPagamenti_colData).Locked = True
                .DisplayColumns(Me.gridPagamenti_colImporto).Locked = True
                .DisplayColumns(Me.gridPagamenti_colNote).Locked = True
            End With
            Me.Controls.Add(Me.gridPagamenti)
        End With

        With Me.dtPagamentiGrid.Columns
            .Add("ID", GetType(Integer))
            .Add("Data", GetType(Date))
            .Add("Importo", GetType(Double))
            .Add("Note", GetType(String))
        End With
        For Each pagamento As Configurazioni.PagamentoClass In Me.PagamentiList
            ' Entries already marked paid are neither shown nor subtracted from the balance.
            If pagamento.Pagato = False Then
                Dim dr As DataRow = Me.dtPagamentiGrid.Rows.Add()
                dr("ID") = pagamento.ID
                dr("Data") = pagamento.DataScadenza
                dr("Importo") = pagamento.Importo
                dr("Note") = pagamento.Note
                dSituazioneContabile -= pagamento.Importo
            End If
        Next

        Dim DataView_Pagamenti As New DataView(Me.dtPagamentiGrid, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        Me.gridPagamenti.SetDataBinding(DataView_Pagamenti, String.Empty, True)

        With panelSituazioneContabile
            .PosizioneRiga = Me.gridPagamenti.PosizioneRiga + 1
            .BorderStyle = BorderStyle.None
            .Tag = "NOBORDER-SPACEMIN"
            Me.Controls.Add(Me.panelSituazioneContabile)
        End With

        With Me.lblSituazioneContabile
            .IndiceDescrizione = 1382
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.panelSituazioneContabile.Controls.Add(Me.lblSituazioneContabile)
        End With

        With Me.txtSituazioneContabile
            .AutoSize = False
            .PosizioneRiga = Me.lblSituazioneContabile.PosizioneRiga
            .PosizioneColonna = Me.lblSituazioneContabile.PosizioneColonna + 1
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Far
            .Text = dSituazioneContabile.ToString(Me.ConfigurazioniSoftware.GetFormatoNumeri())
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            ' Zero counts as non-negative and is shown in green; only a negative balance turns
            ' red.
            If dSituazioneContabile >= 0 Then
                .ForeColor = Color.Green
            Else
                .ForeColor = Color.Red
            End If
        End With
        Me.panelSituazioneContabile.Controls.Add(Me.txtSituazioneContabile)

        'BOTTONI
        With Me.btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = Me.panelSituazioneContabile.PosizioneRiga + 1
            Me.Controls.Add(Me.btnOK)
        End With

        With Me.btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = Me.btnOK.PosizioneRiga
            Me.Controls.Add(Me.btnAnnulla)
        End With

        Me.ConfiguraOggetti()
        Me.Visible = True
    End Sub
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter is turned into a Tab keystroke, so it moves focus to the next control instead of
        ' triggering a button.
        If e.KeyChar = ChrW(13) Then SendKeys.Send(ChrW(9))    'ENTER AS TAB
    End Sub
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The help topic is chosen by user language: Italian users get the Italian topic and every
        ' other language gets the English one. The toolbar HELP button opens the same topics.
        If e.KeyCode = Me.ConfigurazioniSoftware.Constants.Key.Help Then
            If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Me.ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti ed Acconti su Clienti")
            Else
                Me.ConfigurazioniSoftware.Help_Avvia("Client Payment")
            End If
            Exit Sub
        End If
    End Sub
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' ConfigurazioneStandardOggetti runs first, before any sizes are read here. The buttons are
    ''' then right-aligned to lblCliente's right edge, the form is sized from btnAnnulla, and each
    ''' main control is centred horizontally in that width.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' This appends the help key's enum name to the tooltip text already set on the help
        ' button.
        Me.tlbBtnHelp.ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString() & ")"

        Me.lblSituazioneContabile.Text &= " (" & Me.ConfigurazioniSoftware.CurrentOptions.Valuta & ")"

        ' btnAnnulla's right edge is lined up with lblCliente's right edge as it stands now,
        ' before lblCliente is re-centred a few lines below.
        Me.btnAnnulla.Left = Me.lblCliente.Left + Me.lblCliente.Width - Me.btnAnnulla.Width
        Me.btnOK.Left = Me.btnAnnulla.Left - Me.btnOK.Width - (30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        ' The form size comes from btnAnnulla's position plus margins scaled by the screen
        ' factors. Every Left computed below depends on this Width.
        Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        Me.lblCliente.Left = (Me.Width - Me.lblCliente.Width) / 2
        Me.lblAcconti.Left = (Me.Width - Me.lblAcconti.Width) / 2
        Me.gridAcconti.Left = (Me.Width - Me.gridAcconti.Width) / 2
        Me.lblPagamenti.Left = (Me.Width - Me.lblPagamenti.Width) / 2
        Me.gridPagamenti.Left = (Me.Width - Me.gridPagamenti.Width) / 2
        Me.panelSituazioneContabile.Left = (Me.Width - Me.panelSituazioneContabile.Width) / 2

        Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height
        Me.CenterToScreen()
    End Sub
#End Region

#Region " GRID ACCONTI "
    ''' <summary>
    ''' The balance label is updated before the new cell value is committed, working from the
    ''' difference between old and new values. Suppose the balance is 20 and Importo changes from
    ''' 100 to 150: 20 - 100 + 150 gives 70. ImportoUtilizzato works with the opposite signs. The
    ''' update itself is never cancelled.
    ''' </summary>
    Private Sub gridAcconti_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs)
        If e.Column.DataColumn Is Me.gridAcconti_colImportoVersato Then
            Dim dSituazioneContabile As Double = Double.Parse(Me.txtSituazioneContabile.Text)
            ' An empty OldValue means the cell was blank, so there is nothing to remove. Otherwise
            ' the Object is converted to Double implicitly for the subtraction.
            If e.OldValue.ToString.Length > 0 Then dSituazioneContabile -= e.OldValue
            ' A DBNull or empty new value adds nothing, so clearing a cell only removes its old
            ' contribution.
            If Me.gridAcconti_colImportoVersato.Value IsNot DBNull.Value AndAlso Me.gridAcconti_colImportoVersato.Value.ToString.Length > 0 Then dSituazioneContabile += Double.Parse(Me.gridAcconti_colImportoVersato.Value.ToString)
            With Me.txtSituazioneContabile
                .Text = dSituazioneContabile.ToString(Me.ConfigurazioniSoftware.GetFormatoNumeri())
                If (dSituazioneContabile >= 0) Then
                    .ForeColor = Color.Green
                Else
                    .ForeColor = Color.Red
                End If
            End With
        ElseIf e.Column.DataColumn Is Me.gridAcconti_colImportoUtilizzato Then
            ' The signs are reversed here: an amount already used lowers the balance, so its old
            ' value is added back and its new value subtracted.
            Dim dSituazioneContabile As Double = Double.Parse(Me.txtSituazioneContabile.Text)
            If e.OldValue.ToString.Length > 0 Then dSituazioneContabile += e.OldValue
            If Me.gridAcconti_colImportoUtilizzato.Value IsNot DBNull.Value AndAlso Me.gridAcconti_colImportoUtilizzato.Value.ToString.Length > 0 Then dSituazioneContabile -= Double.Parse(Me.gridAcconti_colImportoUtilizzato.Value.ToString)
            With Me.txtSituazioneContabile
                .Text = dSituazioneContabile.ToString(Me.ConfigurazioniSoftware.GetFormatoNumeri())
                If (dSituazioneContabile >= 0) Then
                    .ForeColor = Color.Green
                Else
                    .ForeColor = Color.Red
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Before the current row is deleted, its contribution is taken out of the balance. For
    ''' example, with a balance of 20, a row with 100 paid and 30 used gives 20 - 100 + 30 = -50,
    ''' shown in red. The label changes only if DeleteRow returns True.
    ''' </summary>
    Private Sub gridAcconti_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs)
        If e.Column.DataColumn Is Me.gridAcconti_colDeleteRow Then
            Dim dSituazioneContabile As Double = Double.Parse(Me.txtSituazioneContabile.Text)
            ' Blank or DBNull cells are skipped; an amount that is present is used through
            ' implicit conversion from Object.
            If Me.gridAcconti_colImportoVersato.Value IsNot DBNull.Value AndAlso Me.gridAcconti_colImportoVersato.Value.ToString.Length > 0 Then dSituazioneContabile -= Me.gridAcconti_colImportoVersato.Value
            If Me.gridAcconti_colImportoUtilizzato.Value IsNot DBNull.Value AndAlso Me.gridAcconti_colImportoUtilizzato.Value.ToString.Length > 0 Then dSituazioneContabile += Me.gridAcconti_colImportoUtilizzato.Value
            If Me.gridAcconti.DeleteRow(True) Then
                With Me.txtSituazioneContabile
                    .Text = dSituazioneContabile.ToString(Me.ConfigurazioniSoftware.GetFormatoNumeri())
                    If (dSituazioneContabile >= 0) Then
                        .ForeColor = Color.Green
                    Else
                        .ForeColor = Color.Red
                    End If
                End With
            End If
        End If
    End Sub
#End Region

#Region " FUNZIONI BARRA STANDARD "
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Only buttons tagged "HELP" do anything here. The only button added to this toolbar carries
    ''' that tag.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim ToolBarButton_Tag As String = e.Button.Tag.ToString
        If ToolBarButton_Tag = "HELP" Then
            If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Me.ConfigurazioniSoftware.Help_Avvia("Gestione Pagamenti ed Acconti su Clienti")
            Else
                Me.ConfigurazioniSoftware.Help_Avvia("Client Payment")
            End If
            Exit Sub
        End If
    End Sub
#End Region

    ''' <summary>
    ''' UpdateData commits a cell still being edited into dtAccontiGrid. AcceptChanges then removes
    ''' rows deleted through the grid, since reading a field of a Deleted row would throw during the
    ''' loop.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.gridAcconti.UpdateData()
        Me.dtAccontiGrid.AcceptChanges()
        Dim newList As New List(Of Configurazioni.AccontoClienteClass)
        For Each dr As DataRow In Me.dtAccontiGrid.Rows
            ' Rows without a date are dropped. For example, a new row holding only an amount and a
            ' note does not reach the new list.
            If dr("Data") IsNot DBNull.Value Then
                Dim acconto As New Configurazioni.AccontoClienteClass
                With acconto
                    .Data = CDate(dr("Data"))
                    If dr("Importo") IsNot DBNull.Value Then .Importo = CDbl(dr("Importo"))
                    If dr("ImportoUtilizzato") IsNot DBNull.Value Then .ImportoUtilizzato = CDbl(dr("ImportoUtilizzato"))
                    If dr("Note") IsNot DBNull.Value Then .Note = CStr(dr("Note"))
                End With
                newList.Add(acconto)
            End If
        Next
        ' The new list replaces the property before bSeleziona is set, so by the time the form
        ' closes with bSeleziona True, AccontiList already holds the edited advances.
        Me.AccontiList = newList
        Me.bSeleziona = True
        Me.Close()
    End Sub
End Class
