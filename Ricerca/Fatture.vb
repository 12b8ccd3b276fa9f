' Shows the rows of the caller-supplied dtFatture that match the IsDdt flag and lets the user pick
' one. Form_Load lays out the controls and binds one DataView to both the visible grid and a
' hidden combo box. It then sorts by RagioneSociale and preselects the row whose Numero equals
' FatturaEvidenziata. Typing in txtRicerca runs an incremental search: KeyDown decides whether the
' key counts, KeyPress calls FindString on the hidden combo, and the combo's SelectedIndexChanged
' moves the grid and records oldRowSelected. A change of the view's sort makes the sorted column
' the search field, and OK returns the row at oldRowSelected through RowFattura and bSeleziona.
Imports FunzioniComuni
Imports Configurazioni

Public Class Fatture

    ''' <summary>
    ''' Supplies localized descriptions, image lists, screen scale factors and help. Form_Load
    ''' dereferences it at once, so it must be assigned before the form is shown.
    ''' </summary>
    Overloads Property ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    ''' <summary>
    ''' Text the incremental search looks for. KeyDown copies the box text into it, and KeyPress
    ''' appends the typed character.
    ''' </summary>
    Private strRicerca As String = String.Empty
    ''' <summary>
    ''' Numero of the row to preselect on load. If no row matches, the selection stays on row 0,
    ''' which ListChanged picks.
    ''' </summary>
    Property FatturaEvidenziata As Integer = 0

    ''' <summary>
    ''' Source table. The filter needs an IsDdt column, the preselection needs Numero, and the grid
    ''' needs each bound DataField.
    ''' </summary>
    Public dtFatture As New DataTable

    ''' <summary>
    ''' Declared WithEvents so that every ListChanged of the view, including a change of Sort,
    ''' reaches dvRicerca_ListChanged.
    ''' </summary>
    Private WithEvents dvRicerca As DataView
    ''' <summary>
    ''' Name of the column the typed text is matched against. It is always the current sort column,
    ''' stripped of brackets and " DESC".
    ''' </summary>
    Dim CampoRicerca As String
    ''' <summary>
    ''' Set by KeyDown and read by the following KeyPress. When False, KeyPress marks the character
    ''' handled, so it never enters the box.
    ''' </summary>
    Dim bAccettaChar As Boolean
    ''' <summary>
    ''' When True, KeyPress runs a FindString lookup. It keeps its last value until KeyDown sets it
    ''' again.
    ''' </summary>
    Dim bRicerca As Boolean

    Private ReadOnly gridRicerca_colData As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colNumero As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colClienteCodice As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colRagioneSociale As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colCitta As New MyDataGridTextColumn
    Private ReadOnly gridRicerca_colIsNotaCredito As New MyDataGridCheckBoxColumn
    Private ReadOnly gridRicerca_colIsProForma As New MyDataGridCheckBoxColumn

    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnExcel As New MyToolBarButton

    ''' <summary>
    ''' Last valid combo index. Grid and combo share dvRicerca, so this is also the view position
    ''' btnOK_Click reads, and the fallback when a search finds nothing.
    ''' </summary>
    Private oldRowSelected As Integer = 0
    ''' <summary>
    ''' Maps each grid DataField to its localized header. ListChanged looks up CampoRicerca here,
    ''' and the Dictionary indexer throws for a sort column that was never registered.
    ''' </summary>
    Private ReadOnly collIntestazioni As New Dictionary(Of String, String)

    ''' <summary>
    ''' Result flags for the caller after the form closes. Only btnOK_Click sets bSeleziona to True
    ''' and fills RowFattura.
    ''' </summary>
    Public bSeleziona As Boolean = False
    Public RowFattura As DataRow

    ''' <summary>
    ''' Read during Form_Load to choose the row filter and whether the two check-box columns exist,
    ''' so it must be set before showing.
    ''' </summary>
    Property IsDdt As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim strFilter As String
        Dim i As Integer

        ' Both the grid's and the text box's GotFocus go to gridRicerca_GotFocus, which pushes
        ' focus back to txtRicerca so every key reaches the search handlers.
        AddHandler Me.tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler Me.gridRicerca.GotFocus, AddressOf gridRicerca_GotFocus
        AddHandler Me.gridRicerca.Click, AddressOf gridRicerca_Click
        AddHandler Me.gridRicerca.MouseDoubleClick, AddressOf gridRicerca_MouseDoubleClick
        AddHandler Me.txtRicerca.GotFocus, AddressOf gridRicerca_GotFocus
        AddHandler Me.txtRicerca.KeyDown, AddressOf txtRicerca_KeyDown
        AddHandler Me.txtRicerca.KeyPress, AddressOf txtRicerca_KeyPress
        AddHandler Me.btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler Me.btnOK.Click, AddressOf btnOK_Click

        ' The form stays hidden while controls are created and positioned, and is shown only after
        ' centering and preselection at the end of this method.
        Me.Visible = False

        ' Definizioni Standard Oggetti
        ' *****************************************

        Call ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        ' The caption joins a localized title with the localized word for version and the
        ' application version string.
        Me.Text = ConfigurazioniSoftware.DescrizioniInLingua(132) & " (" & ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Versione) & " " & ConfigurazioniSoftware.Constants.Application.Versione & ")"

        With Me.tlbStandard
            With .Buttons
                .Add(Me.tlbBtnHelp)
                .Add(Me.tlbBtnExcel)
            End With

            .ImageList = Me.ConfigurazioniSoftware.imlStandard

            With Me.tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With

            With Me.tlbBtnExcel
                .ImageKey = "EXCEL"
                .IndiceDescrizione = 847
                .Tag = "EXCEL"
            End With

            Me.Controls.Add(Me.tlbStandard)
        End With

        ' Ricerca
        ' *****************************************
        strFilter = String.Empty
        ' The filter treats IsDdt as a boolean expression. With IsDdt False, only rows whose IsDdt
        ' column is False are kept.
        If IsDdt Then
            strFilter = "[IsDdt]"
        Else
            strFilter = "NOT [IsDdt]"
        End If

        ' CurrentRows leaves deleted rows out. No sort is given here; it is applied after the grid
        ' is bound.
        dvRicerca = New DataView(Me.dtFatture, strFilter, String.Empty, DataViewRowState.CurrentRows)

        ' With nothing to list, the form closes before any layout is built (posted: from
        ' Form_Load it cannot close before it is shown), and bSeleziona stays False.
        If dvRicerca.Count = 0 Then
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            Exit Sub
        End If

        With Me.txtRicerca
            ' Layout values are design units multiplied by the screen scale factors, so positions
            ' grow with the factor.
            .Top = 40 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 300 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            Me.Controls.Add(Me.txtRicerca)
        End With

        With Me.lblRicerca
            .Text = String.Empty
            ' Centers the label vertically on the box. For example, a box height of 20 and a label
            ' height of 14 put the label 3 units below the box top.
            .Top = Me.txtRicerca.Top + (Me.txtRicerca.Height - .Height) / 2
        End With
        Me.Controls.Add(Me.lblRicerca)

        ' The combo is never shown. It is bound to the same view, so its indices equal view and
        ' grid row indices, and it serves only as the FindString engine and the selection holder.
        With Me.cmbRicerca
            .Visible = False
            .DataSource = Me.dvRicerca
        End With
        Me.Controls.Add(Me.cmbRicerca)

        ' Definizione della griglia
        ' *****************************************

        Call DefinizioneGrid()

        ' Configurazione Standard Oggetti
        ' *****************************************

        Call ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With Me.tlbBtnHelp
            .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        With Me.btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' Annulla sits just below the grid, right-aligned with it, and OK is placed to its
            ' left with a scaled 30-unit gap.
            .Top = Me.gridRicerca.Top + Me.gridRicerca.Height + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = Me.gridRicerca.Left + Me.gridRicerca.Width - .Width
        End With
        Me.Controls.Add(Me.btnAnnulla)

        With Me.btnOK
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = Me.btnAnnulla.Top
            .Left = Me.btnAnnulla.Left - .Width - 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With
        Me.Controls.Add(Me.btnOK)

        With Me.lblRecord
            .Top = Me.btnAnnulla.Top + (Me.btnAnnulla.Height - .Height) / 2
            .Left = Me.gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(749)
        End With
        Me.Controls.Add(Me.lblRecord)

        With Me.txtRecord
            .Top = Me.lblRecord.Top
            .Left = Me.lblRecord.Left + Me.lblRecord.Width + 5 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .AutoSize = True
            ' Row count after filtering, computed once at load and not refreshed afterwards.
            .Text = dvRicerca.Count.ToString
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Me.Controls.Add(Me.txtRecord)

        ' The form size derives from the grid width and the bottom of the buttons, plus scaled
        ' margins.
        Me.Width = Me.gridRicerca.Width + 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 35 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The toolbar tooltip is pinned to the right edge and matched to the toolbar height.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        ' Posiziona al centro dello schermo
        ' *****************************************
        Me.CenterToScreen()

        ' ************************************************************
        ' ************************************************************

        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)
        ' Setting Sort raises ListChanged on the view, so the search is configured for the
        ' RagioneSociale column.
        dvRicerca.Sort = "RagioneSociale"
        ' Called directly as well, so the label, search field and row-0 selection follow this
        ' sort. The handler never reads its arguments, so Nothing is acceptable.
        dvRicerca_ListChanged(Nothing, Nothing)

        ' i counts every sorted row, including those with a null Numero, so it equals the combo
        ' index. A match at the third sorted row gives SelectedIndex 2, and SelectedIndexChanged
        ' then moves the grid. DirectCast requires Numero to hold Integer values.
        i = 0
        For Each rigaRicerca As DataRowView In dvRicerca
            If rigaRicerca("Numero") IsNot DBNull.Value Then
                If DirectCast(rigaRicerca("Numero"), Integer) = Me.FatturaEvidenziata Then
                    Me.cmbRicerca.SelectedIndex = i
                    Exit For
                End If
            End If
            i = i + 1
        Next

        Me.Visible = True
    End Sub

    ''' <summary>
    ''' The Italian help topic is used only when LinguaUtente is exactly "ITALIANO"; any other
    ''' language gets the English topic. The toolbar HELP button uses the same rule.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura")
            Else
                ConfigurazioniSoftware.Help_Avvia("Invoice Search")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every close path, including OK, Annulla and the automatic close when the list is
    ''' empty. Both bound controls release the view before it is disposed. RowFattura keeps pointing
    ''' at a row of dtFatture, which disposing the view does not affect.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.gridRicerca.DataSource = Nothing
        Me.cmbRicerca.DataSource = Nothing
        Me.dvRicerca.Dispose()
        Me.Dispose()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each column gets a localized header index, a field and a width as a fraction of the screen
    ''' width: RagioneSociale at 0.35 of 1920 pixels is 672. Every field is registered in
    ''' collIntestazioni, whose Add throws on a duplicate key, so this must run once per form.
    ''' </summary>
    Private Sub DefinizioneGrid()
        With Me.gridRicerca_colData
            .IndiceDescrizione = 133
            .DataField = "Data"
            .NumberFormat = "Short Date"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.05
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With Me.gridRicerca_colNumero
            .IndiceDescrizione = 98
            .DataField = "Numero"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.08
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With Me.gridRicerca_colClienteCodice
            .IndiceDescrizione = 29
            .DataField = "CodiceCliente"
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With Me.gridRicerca_colRagioneSociale
            .IndiceDescrizione = 30
            .DataField = "RagioneSociale"
            .Allineamento = MyDataGridTextColumn.valAllineamento.StringaSinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.35
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        With Me.gridRicerca_colCitta
            .IndiceDescrizione = 34
            .DataField = "Citta"
            .Allineamento = MyDataGridTextColumn.valAllineamento.StringaSinistra
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        If Me.IsDdt = False Then
            ' Maps the stored values' string forms to images: "True" to ON and "False" to OFF. The
            ' null item matches the text VariantType.Null.ToString yields and shows no image. Both
            ' check-box columns share the same three items.
            Dim vi_Null As New C1.Win.C1TrueDBGrid.ValueItem
            Dim vi_Checked As New C1.Win.C1TrueDBGrid.ValueItem
            Dim vi_Unchecked As New C1.Win.C1TrueDBGrid.ValueItem
            With vi_Null
                .Value = VariantType.Null.ToString
                .DisplayValue = Nothing
            End With
            With vi_Checked
                .Value = True.ToString
                .DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("ON")
            End With
            With vi_Unchecked
                .Value = False.ToString
                .DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("OFF")
            End With

            With Me.gridRicerca_colIsNotaCredito
                .IndiceDescrizione = 1004
                .DataField = "NotaAccredito"
                .Width = My.Computer.Screen.Bounds.Width * 0.03
                .ValueItems.Values.Add(vi_Null)
                .ValueItems.Values.Add(vi_Checked)
                .ValueItems.Values.Add(vi_Unchecked)
                .Locked = True
                Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
            End With

            With Me.gridRicerca_colIsProForma
                .IndiceDescrizione = 1024
                .DataField = "IsProForma"
                .Width = My.Computer.Screen.Bounds.Width * 0.03
                .ValueItems.Values.Add(vi_Null)
                .ValueItems.Values.Add(vi_Checked)
                .ValueItems.Values.Add(vi_Unchecked)
                .Locked = True
                Me.collIntestazioni.Add(.DataField, ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
            End With
        End If

        With Me.gridRicerca
            .Top = Me.txtRicerca.Top + Me.txtRicerca.Height + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Height = 600 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True
            .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat

            ' Column order: Data and Numero, then the two check-box columns only when IsDdt is
            ' False, then the customer fields. Locking every display column on split 0 makes the
            ' grid selection-only.
            .Columns.Add(Me.gridRicerca_colData)
            .Columns.Add(Me.gridRicerca_colNumero)
            If Me.IsDdt = False Then .Columns.Add(Me.gridRicerca_colIsNotaCredito)
            If Me.IsDdt = False Then .Columns.Add(Me.gridRicerca_colIsProForma)
            .Columns.Add(Me.gridRicerca_colClienteCodice)
            .Columns.Add(Me.gridRicerca_colRagioneSociale)
            .Columns.Add(Me.gridRicerca_colCitta)

            .Splits(0).DisplayColumns.Item(Me.gridRicerca_colData).Locked = True
            .Splits(0).DisplayColumns.Item(Me.gridRicerca_colNumero).Locked = True
            If Me.IsDdt = False Then .Splits(0).DisplayColumns.Item(Me.gridRicerca_colIsNotaCredito).Locked = True
            If Me.IsDdt = False Then .Splits(0).DisplayColumns.Item(Me.gridRicerca_colIsProForma).Locked = True
            .Splits(0).DisplayColumns.Item(Me.gridRicerca_colClienteCodice).Locked = True
            .Splits(0).DisplayColumns.Item(Me.gridRicerca_colRagioneSociale).Locked = True
            .Splits(0).DisplayColumns.Item(Me.gridRicerca_colCitta).Locked = True
        End With
        Me.Controls.Add(Me.gridRicerca)
    End Sub

    ''' <summary>
    ''' For EXCEL, this form hides while the export dialog runs modally and reappears after it
    ''' closes. The exporter receives the live grid, so it sees the current sort and columns.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(sender As System.Object, e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim fExport As Excel.ExportGrid

        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Fattura")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Invoice Search")
                End If

            Case "EXCEL"
                fExport = New Excel.ExportGrid

                Me.Visible = False

                fExport.ConfigurazioniSoftware = Me.ConfigurazioniSoftware
                fExport.GridToExport = Me.gridRicerca
                fExport.ShowDialog()

                Me.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Redirects focus from either control to txtRicerca, so the grid never keeps the keyboard.
    ''' Arrow keys are therefore handled by txtRicerca_KeyDown, not by the grid.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Me.txtRicerca.Focus()
    End Sub

    ''' <summary>
    ''' Copies the clicked grid row into the combo. Both share dvRicerca, so the indices coincide,
    ''' and SelectedIndexChanged then records oldRowSelected.
    ''' </summary>
    Private Sub gridRicerca_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Me.gridRicerca.Row <> Me.cmbRicerca.SelectedIndex Then
            Me.cmbRicerca.SelectedIndex = Me.gridRicerca.Row
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until the grid has a DataSource. Derives the search column from Sort: "[Citta]
    ''' DESC" loses " DESC", giving "[Citta]", then its brackets, giving "Citta". It then clears the
    ''' box, relabels it, sets the combo DisplayMember so FindString searches that column, and
    ''' selects row 0.
    ''' </summary>
    Private Sub dvRicerca_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        Dim CampoOrdinamento As String

        If Me.gridRicerca.DataSource IsNot Nothing Then
            If Me.FunzioniStringhe.Stringa_Destra(Me.dvRicerca.Sort, 5).ToUpper = " DESC" Then
                CampoOrdinamento = Me.dvRicerca.Sort.ToString.Substring(0, Me.dvRicerca.Sort.ToString.Length - 5)
            Else
                CampoOrdinamento = Me.dvRicerca.Sort.ToString
            End If
            If CampoOrdinamento.Substring(0, 1) = "[" Then CampoOrdinamento = CampoOrdinamento.Substring(1, CampoOrdinamento.Length - 2)
            Me.CampoRicerca = CampoOrdinamento

            With Me.lblRicerca
                .Text = Me.collIntestazioni(Me.CampoRicerca)
            End With

            With Me.txtRicerca
                .Visible = False
                .Text = String.Empty
                .Visible = True

                ' Centers the label-plus-box pair over the grid. Grid left 10 and width 800, label
                ' 100, box 300 and gap 10 give label left (810-100-300-10)/2 = 200 and box left
                ' 310.
                Me.lblRicerca.Left = ((Me.gridRicerca.Width + Me.gridRicerca.Left) - Me.lblRicerca.Width - .Width - (10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)) / 2
                .Left = Me.lblRicerca.Left + Me.lblRicerca.Width + (10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
            End With

            With Me.cmbRicerca
                .DisplayMember = CampoOrdinamento
                If .Items.Count > 0 Then .SelectedIndex = 0
            End With

            Me.gridRicerca.AllowColSelect = False
        End If
    End Sub

    ''' <summary>
    ''' Enter confirms through btnOK_Click. Up and Down step the combo by one within bounds, and the
    ''' handler is called explicitly so the grid and oldRowSelected follow. Escape and the arrows
    ''' only block the character.
    ''' </summary>
    Private Sub txtRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            Me.bAccettaChar = False
        ElseIf e.KeyCode = Keys.Enter Then
            Me.bAccettaChar = False
            Me.btnOK_Click(Me.btnOK, e)
        ElseIf e.KeyCode = Keys.Up Then
            Me.bAccettaChar = False
            If cmbRicerca.SelectedIndex > 0 Then
                Me.cmbRicerca.SelectedIndex -= 1
                cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        ElseIf e.KeyCode = Keys.Down Then
            Me.bAccettaChar = False
            If cmbRicerca.SelectedIndex < Me.cmbRicerca.Items.Count - 1 Then
                Me.cmbRicerca.SelectedIndex += 1
                cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        Else
            Me.bAccettaChar = True
            ' For the Data and Numero columns, typing is disabled: the character is swallowed and
            ' no lookup runs. Other columns search as text.
            Select Case Me.CampoRicerca.ToUpper
                Case "DATA", "NUMERO"
                    Me.bAccettaChar = False
                    Me.bRicerca = False
                Case Else
                    Select Case e.KeyCode
                        ' Backspace trims the box manually and searches with the shorter text.
                        ' bAccettaChar is False, so KeyPress marks the key handled and the box
                        ' does not apply it a second time.
                        Case Keys.Back
                            Me.bRicerca = True
                            Me.bAccettaChar = False
                            If txtRicerca.Text.Length > 0 Then
                                Me.txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                                Me.strRicerca = Me.txtRicerca.Text
                            End If
                        Case Else
                            Me.bRicerca = True
                            Me.bAccettaChar = True
                            ' KeyPress fires before the character reaches the box, so the
                            ' search string is completed there from the typed character.
                            Me.strRicerca = Me.txtRicerca.Text
                    End Select
            End Select
        End If

        ' The caret is kept at the end so that the appended KeyChar matches what the box will
        ' show.
        Me.txtRicerca.Focus()
        Me.txtRicerca.SelectionStart = Me.txtRicerca.Text.Length
    End Sub

    ''' <summary>
    ''' Example: the box holds "RO" and the user types "S". strRicerca becomes "ROS", and FindString
    ''' returns the first combo item whose display text starts with it, ignoring case. On no match,
    ''' the previous row is reselected, but the character still enters the box.
    ''' </summary>
    Private Sub txtRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim X As Integer

        If Me.bAccettaChar = False Then
            e.Handled = True
        End If

        If Me.bRicerca Then
            If Me.bAccettaChar Then Me.strRicerca = Me.txtRicerca.Text & e.KeyChar
            X = Me.cmbRicerca.FindString(strRicerca)
            If X = -1 Then
                If oldRowSelected <> -1 Then Me.cmbRicerca.SelectedIndex = oldRowSelected
            Else
                Me.cmbRicerca.SelectedIndex = X
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the last valid selection and routes the key through the same search logic as the
    ''' text box.
    ''' </summary>
    Private Sub cmbRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbRicerca.KeyDown
        cmbRicerca.SelectedIndex = oldRowSelected
        Me.txtRicerca_KeyDown(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbRicerca.KeyPress
        Me.txtRicerca_KeyPress(txtRicerca, e)
    End Sub

    ''' <summary>
    ''' The only place oldRowSelected is updated. An index of -1 (no selection) is ignored, so the
    ''' last valid row is kept.
    ''' </summary>
    Private Sub cmbRicerca_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbRicerca.SelectedIndexChanged
        Dim NewRow As Integer = cmbRicerca.SelectedIndex

        If NewRow <> -1 Then
            Me.gridRicerca.Row = NewRow
            oldRowSelected = NewRow
        End If
    End Sub

    ''' <summary>
    ''' A left double-click on the grid confirms the current row exactly as OK does.
    ''' </summary>
    Private Sub gridRicerca_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            btnOK_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Takes the row at oldRowSelected in the view's current sort order and returns its underlying
    ''' DataRow. If nothing moved the selection, that is row 0. Close then runs Form_FormClosing.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.RowFattura = dvRicerca.Item(oldRowSelected).Row
        Me.bSeleziona = True

        Me.Close()
    End Sub

End Class
