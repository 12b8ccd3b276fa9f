''' <summary>
''' A lookup dialog that lists the rows of dtCodiciIva in a one-column grid sorted by Descrizione
''' and lets the user pick one by typing, with the arrow keys, by clicking or by double clicking. A
''' single DataView feeds both the visible grid and an off-screen combo box. The combo's FindString
''' does the incremental prefix search, and its SelectedIndexChanged moves the grid row and records
''' oldRowSelected. OK, Enter or a left double click copies the DataRow at oldRowSelected into
''' RowCodiceIva and sets bSeleziona before closing. ConfigurazioniSoftware must be assigned before
''' the form loads, and the view is built over whatever table dtCodiciIva holds at that moment.
''' </summary>
Public Class CodiciIva
Inherits Configurazioni.MyForm

#Region "Dichiarazioni"

    ' Oggetto in cui sono memorizzate le configurazioni del software
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    ' Classe contenente le funzioni per formattare le stringhe
    Private ReadOnly FunzioniStringhe As New FunzioniComuni.FormattaStringhe

    ' In questa variabile è memorizzata la stringa di ricerca nel campo selezionato
    ' Intestazione del campo nel quale vengono ricercate gli articoli
    Private strRicerca As String = String.Empty
    ''' <summary>
    ''' Column name taken from dvRicerca.Sort by dvRicerca_ListChanged, with brackets and " DESC"
    ''' removed; it is the key for the heading in lblRicerca, and while it is empty
    ''' txtRicerca_KeyDown rejects typed characters and runs no search.
    ''' </summary>
    Private CampoRicerca As String

    ' Tabella contaenente tutti gli articoli
    Public dtCodiciIva As New DataTable

    ''' <summary>
    ''' Shared by the grid and the combo, so an index in the combo is the same row position in the
    ''' grid; its ListChanged event resets the search each time the sort changes.
    ''' </summary>
    Private WithEvents dvRicerca As DataView

#End Region

#Region "Property"

    ' Configurazioni del software
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set

        Get
            ConfigurazioniSoftware = _ConfigurazioniSoftware
        End Get
    End Property

#End Region

#Region "Dichiarazione Oggetti"

    ' DataGrid in cui sono visualizzati i dati degli orderni
    Private WithEvents gridRicerca As New Configurazioni.MyDataGrid

    Private ReadOnly gridRicerca_colDescrizione As New Configurazioni.MyDataGridTextColumn

    ' Label che contiene l'intestazione dell'oggetto nel quale si desidera effettuare la ricerca massiva
    Private ReadOnly lblRicerca As New Configurazioni.MyLabel

    ' Textbox in cui viene scritta la stringa di ricerca
    Private WithEvents txtRicerca As New Configurazioni.MyTextBox
    ' Oggetto contenente i valori che ci interessa ricercare
    Private WithEvents cmbRicerca As New Configurazioni.MyComboBox

    ' Indica qual era la riga selezionata precedentemente
    Private oldRowSelected As Integer = 0

    ''' <summary>
    ''' Caption for the record count; txtRecord beside it shows dvRicerca.Count, which is read only
    ''' once, at load.
    ''' </summary>
    Private ReadOnly lblRecord As New Configurazioni.MyLabel
    Private ReadOnly txtRecord As New Configurazioni.MyLabel

    ' Toolbar
    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    ''' <summary>
    ''' Its Tag "HELP" is the key that tlbStandard_ButtonClick switches on.
    ''' </summary>
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

    ' Collezione in cui sono memorizzate le diverse intestazioni dell'oggetto che consente di effettuare le ricerche 
    Private ReadOnly collIntestazioni As New Dictionary(Of String, String)

    ' Pulsante OK
    Private ReadOnly btnOK As New Configurazioni.MyButton

    ' Pulsante Annulla
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

#End Region

#Region "Variabili"

    ' Indica se il valore inserito per la ricerca è un valore non di controllo
    Private bAccettaChar As Boolean
    ' Variabile che indica se devo ricercare un articolo
    Private bRicerca As Boolean

#End Region

    ' Indica se è stato selezionato un articolo
    Public bSeleziona As Boolean = False

    ' In questa variabile viene memorizzata la riga che rappresenta l'articolo selezionato
    Public RowCodiceIva As DataRow

#Region "Form_Load"

    ''' <summary>
    ''' Controls are positioned relative to ones placed earlier, so the order matters: txtRicerca
    ''' before the grid, the grid before btnAnnulla, and btnAnnulla before btnOK and the record
    ''' labels; the form stays hidden while this layout runs.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' Imposto le proprietà del form
        Me.Visible = False

        With Me.ConfigurazioniSoftware
            .DefinizioneObjStd(Me, String.Empty)

            Me.Text = .DescrizioniInLingua(766) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With


        ' TOOLBAR
        With tlbStandard.Buttons
            .Add(tlbBtnHelp)
            ' Imposto le immagini usatein Toolbar & ToolTipText
            tlbStandard.ImageList = Me.ConfigurazioniSoftware.imlStandard

            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
        End With

        Me.Controls.Add(tlbStandard)

        ' Created with no filter and no sort; the sort is set only after the grid is bound, near
        ' the end of this method.
        Me.dvRicerca = New DataView(dtCodiciIva, String.Empty, String.Empty, DataViewRowState.CurrentRows)

        '*********************************************
        ' Textbox rictrova articolo 
        '********************************************* 
        With txtRicerca
            .Top = 40 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = 300 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            Me.Controls.Add(txtRicerca)
        End With

        '*********************************************
        ' Label inserimento testo ricerca
        '********************************************* 
        With lblRicerca
            .Text = String.Empty
            ' Centres the label vertically on the textbox; for a textbox 20 high and a label 14
            ' high the label sits 3 below the textbox top.
            .Top = txtRicerca.Top + (txtRicerca.Height - .Height) / 2
        End With

        Me.Controls.Add(lblRicerca)

        '*********************************************
        ' ComboBox in cui memorizzo gli articoli presenti nell'ordine
        '********************************************* 
        With cmbRicerca
            ' Placed off-screen so it is never seen but still works, bound to the view, as the
            ' search engine behind txtRicerca.
            .Top = -1000
            .Left = -1000
            .DataSource = Me.dvRicerca
        End With

        Me.Controls.Add(cmbRicerca)

        ' Definizione DataGrid
        DefinizioneGrid()

        Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        tlbBtnHelp.ToolTipText = tlbBtnHelp.ToolTipText & " (" & Me.ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        '*********************************************
        ' Pulsante Annulla
        '********************************************* 
        With btnAnnulla
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' btnAnnulla goes just below the grid with its right edge aligned to the grid's right
            ' edge.
            .Top = gridRicerca.Top + gridRicerca.Height + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = gridRicerca.Left + gridRicerca.Width - .Width
        End With

        Me.Controls.Add(btnAnnulla)

        '*********************************************
        ' Pulsante OK
        '********************************************* 
        With btnOK
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.OK)
            .Top = btnAnnulla.Top
            ' OK sits to the left of Annulla on the same row, separated by a gap of 30 scaled
            ' units.
            .Left = btnAnnulla.Left - .Width - 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        Me.Controls.Add(btnOK)

        '*********************************************
        ' Label numero record trovati
        '********************************************* 
        With lblRecord
            .Top = btnAnnulla.Top + (btnAnnulla.Height - .Height) / 2
            .Left = gridRicerca.Left
            .AutoSize = True
            .BackgroundStyle.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(767) ' Numero record trovati
        End With
        Me.Controls.Add(lblRecord)

        '*********************************************
        ' Testo numero record trovati
        '********************************************* 
        With txtRecord
            .Top = lblRecord.Top
            ' The count is written once here and is not refreshed by any later change to the view.
            .Left = lblRecord.Left + lblRecord.Width + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .AutoSize = True
            .Text = dvRicerca.Count.ToString
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Me.Controls.Add(txtRecord)
        '*********************************************
        ' Altezza e larghezza form
        '********************************************* 
        Me.Width = gridRicerca.Width + 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' The form height ends 35 scaled units below the buttons, which are the lowest controls.
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 35 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width

        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()

        ' Associo al datagrid la tabella da mostrare e il campo ordinamento delle righe
        gridRicerca.SetDataBinding(dvRicerca, String.Empty, True)
        dvRicerca.Sort = "Descrizione"
        dvRicerca_ListChanged(Nothing, Nothing)

        Me.Visible = True
    End Sub

#End Region

#Region "Form_KeyDown"

    ''' <summary>
    ''' The help key opens the Italian topic only when the user language is exactly "ITALIANO", and
    ''' the English topic for any other value.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Me.ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Ricerca Articoli")
            Else
                ConfigurazioniSoftware.Help_Avvia("Item Search")
            End If
        End If
    End Sub

#End Region

#Region "Form_FormClosing"

    ''' <summary>
    ''' Grid and combo are unbound before the view is disposed so that neither is left pointing at a
    ''' disposed source.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        ' Pullisco data binding 
        gridRicerca.DataSource = Nothing

        cmbRicerca.DataSource = Nothing

        ' Dispongo DataView
        Me.dvRicerca.Dispose()

        MyBase.Dispose()

    End Sub

#End Region

#Region "btnAnnulla_click"

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

#End Region

#Region "DefinizioneGrid"

    ''' <summary>
    ''' Defines the single Descrizione column and stores its translated heading in collIntestazioni
    ''' under its DataField; that entry is the only heading dvRicerca_ListChanged can look up, so
    ''' Descrizione is the only sort field it can handle.
    ''' </summary>
    Private Sub DefinizioneGrid()
        ' COLONNE DEL DATAGRID

        With gridRicerca_colDescrizione
            .IndiceDescrizione = 764
            .DataField = "Descrizione"

            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sinistra
            .Width = 600 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo


            ' Dictionary.Add throws on a duplicate key, so this method can run only once per form
            ' instance.
            collIntestazioni.Add(.DataField, Me.ConfigurazioniSoftware.DescrizioniInLingua(.IndiceDescrizione))
        End With

        ' DATAGRID	
        With gridRicerca
            ' Depends on txtRicerca.Top, which Form_Load sets before calling this method.
            .Top = txtRicerca.Top + txtRicerca.Height + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Height = 600 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

            ' Read-only grid; AllowSort lets a header click change dvRicerca.Sort, which fires
            ' ListChanged and restarts the search on the new field.
            .AllowAddNew = False
            .EditActive = False
            .AllowSort = True

            .MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
            .FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat

            .Columns.Add(gridRicerca_colDescrizione)


            .Splits(0).DisplayColumns(gridRicerca_colDescrizione).Locked = True
        End With

        Me.Controls.Add(gridRicerca)

    End Sub

#End Region

#Region "gridRicerca_GotFocus"

    ''' <summary>
    ''' Focus is sent back to txtRicerca so that keystrokes always go through its KeyDown and
    ''' KeyPress handlers, even after the grid is clicked.
    ''' </summary>
    Private Sub gridRicerca_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRicerca.GotFocus, txtRicerca.GotFocus
        txtRicerca.Focus()
    End Sub

#End Region

#Region "gridRicerca_Click"

    ''' <summary>
    ''' Copies the clicked grid row to the combo; this works because both use the same view order,
    ''' and the resulting SelectedIndexChanged stores oldRowSelected so OK returns the clicked row.
    ''' </summary>
    Private Sub gridRicerca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridRicerca.Click
        If gridRicerca.Row <> cmbRicerca.SelectedIndex Then
            cmbRicerca.SelectedIndex = gridRicerca.Row
        End If
    End Sub

#End Region

#Region "dvRicerca_ListChanged"

    Private Sub dvRicerca_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles dvRicerca.ListChanged
        If Me.gridRicerca.DataSource IsNot Nothing Then
            Dim strCampoRicerca As String

            ' Example: Sort "[Descrizione] DESC" loses its last 5 characters to become
            ' "[Descrizione]", then the bracket step below gives "Descrizione".
            If FunzioniStringhe.Stringa_Destra(Me.dvRicerca.Sort, 5).ToUpper = " DESC" Then
                strCampoRicerca = dvRicerca.Sort.ToString.Substring(0, dvRicerca.Sort.ToString.Length - 5)
            Else
                strCampoRicerca = dvRicerca.Sort.ToString
            End If

            ' Assumes a non-empty sort string, which holds because Form_Load sets the sort before
            ' the grid's data source is used here.
            If strCampoRicerca.Substring(0, 1) = "[" Then
                strCampoRicerca = strCampoRicerca.Substring(1, strCampoRicerca.Length - 2)
            End If

            CampoRicerca = strCampoRicerca

            lblRicerca.Text = collIntestazioni(CampoRicerca)
            With txtRicerca
                ' A new sort restarts the search from empty text.
                .Visible = False
                .Text = String.Empty
                .Visible = True
            End With

            ' Centres label plus textbox over the grid; with a factor of 1, grid Left 10, Width
            ' 600, a label 100 wide and a textbox 300 wide, the label goes to (610-100-300-10)/2 =
            ' 100 and the textbox to 100+100+10 = 210.
            lblRicerca.Left = (gridRicerca.Width + gridRicerca.Left - lblRicerca.Width - txtRicerca.Width - 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo) / 2
            txtRicerca.Left = lblRicerca.Left + lblRicerca.Width + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            With cmbRicerca
                ' FindString matches against the DisplayMember, so the prefix search always runs
                ' on the current sort column, in the view's sorted order.
                .DisplayMember = strCampoRicerca
                ' After a re-sort the first row is selected, which through SelectedIndexChanged
                ' also sets the grid row and oldRowSelected.
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With

            Me.gridRicerca.AllowColSelect = False
        End If
    End Sub

#End Region

#Region "txtRicerca_KeyDown"

    ''' <summary>
    ''' Navigation keys move the selection and set bAccettaChar False, so the matching KeyPress adds
    ''' no character; every other key prepares a search for KeyPress to run.
    ''' </summary>
    Private Sub txtRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRicerca.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.bAccettaChar = False
        ElseIf e.KeyCode = Keys.Enter Then
            Me.bAccettaChar = False
            ' Enter confirms whatever row is selected at that moment.
            btnOK_Click(btnOK, e)
        ElseIf e.KeyCode = Keys.Up Then
            Me.bAccettaChar = False
            ' Bounds checks keep the index between 0 and Items.Count-1; the handler call then
            ' syncs the grid row and oldRowSelected.
            If cmbRicerca.SelectedIndex > 0 Then
                cmbRicerca.SelectedIndex -= 1
                Me.cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        ElseIf e.KeyCode = Keys.Down Then
            Me.bAccettaChar = False
            If cmbRicerca.SelectedIndex < cmbRicerca.Items.Count - 1 Then
                cmbRicerca.SelectedIndex += 1
                Me.cmbRicerca_SelectedIndexChanged(Nothing, Nothing)
            End If
        Else
            Me.bAccettaChar = True

            Select Case CampoRicerca.ToUpper
                ' With no search field set, characters are refused and no search runs.
                Case ""
                    Me.bAccettaChar = False
                    Me.bRicerca = False
                Case Else
                    Select Case e.KeyCode
                        ' Backspace is handled here rather than by the textbox: the last character
                        ' is removed, for example "IVA" becomes "IV", and bAccettaChar False makes
                        ' KeyPress suppress the native backspace while it searches with the
                        ' shortened text.
                        Case Keys.Back
                            Me.bRicerca = True
                            Me.bAccettaChar = False
                            If txtRicerca.Text.Length > 0 Then
                                txtRicerca.Text = txtRicerca.Text.Substring(0, txtRicerca.Text.Length - 1)
                                strRicerca = txtRicerca.Text
                            End If
                        Case Else
                            Me.bRicerca = True
                            Me.bAccettaChar = True
                            ' KeyDown runs before the character reaches the textbox, so strRicerca
                            ' is completed in KeyPress as the current text plus the typed character.
                            strRicerca = txtRicerca.Text
                    End Select
            End Select
        End If

        ' Keeps focus and puts the caret at the end so the next character is appended.
        txtRicerca.Focus()
        txtRicerca.SelectionStart = txtRicerca.Text.Length
    End Sub

    ''' <summary>
    ''' Completes the work prepared in txtRicerca_KeyDown: the keystroke is suppressed when
    ''' bAccettaChar is False, and when bRicerca is set the combo is searched for the first item
    ''' starting with strRicerca.
    ''' </summary>
    Private Sub txtRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRicerca.KeyPress
        If bAccettaChar = False Then
            e.Handled = True
        End If

        If Me.bRicerca Then
            Dim iIndexRicerca As Integer

            ' Control characters are not appended, so strRicerca keeps whatever value KeyDown gave
            ' it.
            If bAccettaChar AndAlso Not Char.IsControl(e.KeyChar) Then
                strRicerca = txtRicerca.Text & e.KeyChar
            End If

            iIndexRicerca = cmbRicerca.FindString(strRicerca)

            ' When nothing matches, for example a typed "Z" with no such description, the
            ' previously selected row is restored while the typed text stays in the textbox.
            If iIndexRicerca = -1 Then
                If oldRowSelected <> -1 AndAlso oldRowSelected < cmbRicerca.Items.Count Then
                    cmbRicerca.SelectedIndex = oldRowSelected ' Rimetto la vecchia riga selezionata
                End If
            Else
                cmbRicerca.SelectedIndex = iIndexRicerca
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keys reaching the combo first put back the previous selection, then go through the same
    ''' logic as the textbox, so both controls behave alike.
    ''' </summary>
    Private Sub cmbRicerca_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbRicerca.KeyDown
        cmbRicerca.SelectedIndex = oldRowSelected ' Rimetto la vecchia riga selezionata
        txtRicerca_KeyDown(txtRicerca, e)
    End Sub

    Private Sub cmbRicerca_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbRicerca.KeyPress
        txtRicerca_KeyPress(txtRicerca, e)
    End Sub

    ''' <summary>
    ''' An index of -1 is ignored, so oldRowSelected always keeps the last real row, and btnOK_Click
    ''' relies on it.
    ''' </summary>
    Private Sub cmbRicerca_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRicerca.SelectedIndexChanged
        Dim iRow As Integer

        iRow = cmbRicerca.SelectedIndex

        If iRow <> -1 Then
            gridRicerca.Row = iRow 'Mi posiziono sulla riga selezionata nel combobox

            oldRowSelected = iRow
        End If
    End Sub

#End Region

#Region "tlbButton_Clck"

    ''' <summary>
    ''' Buttons are told apart by their Tag; only "HELP" is handled.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
        Dim strChiave As String

        strChiave = e.Button.Tag.ToString()
        Select Case strChiave
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Ricerca Articoli")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Item Search")
                End If
        End Select

    End Sub

#End Region

#Region "MouseDoubleClick"

    ' Quando si fa il doppio click si assegna l'ordine selezionato
    Private Sub gridRicerca_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridRicerca.MouseDoubleClick
        ' Only a left double click confirms; other buttons are ignored.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            btnOK_Click(sender, e)
        End If
    End Sub

#End Region

#Region "btnOK_click"

    ''' <summary>
    ''' oldRowSelected is a position in the view's current sort order, and .Row returns the
    ''' underlying DataRow of dtCodiciIva; bSeleziona lets the caller tell a confirmed choice from
    ''' Annulla or a plain close.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        RowCodiceIva = Me.dvRicerca.Item(oldRowSelected).Row


        Me.bSeleziona = True

        Me.Close()
    End Sub

#End Region

End Class
