' Shows a read-only list of every material with its stock quantity, sorted by description, and
' lets the user export it through the Excel export dialog or open help. The caller must set
' ConfigurazioniSoftware before showing the form, because Form_Load passes it to both data helpers
' and uses it for the title, toolbar images and screen scale factors. Form_Load builds the
' toolbar, then DefinizioneGrid creates the grid, the Annulla button is placed one row below it,
' ConfiguraOggetti sizes the form around them, and AggiornaGrid fills the grid last, all while the
' form is hidden.
Imports Configurazioni
Imports Ricerca
Imports C1.Win.C1TrueDBGrid
Imports System.ComponentModel

Public Class GiacenzeVisualizza
    Inherits Configurazioni.MyForm

#Region " Campi "

    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    Private ReadOnly btnAnnulla As New MyButton

    Private ReadOnly gridVisualizza As New MyDataGrid
    Private ReadOnly gridVisualizza_colArticolo As New MyDataGridTextColumn
    Private ReadOnly gridVisualizza_colQuantita As New MyDataGridNumericColumn

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
    Private ReadOnly tlbBtnExcel As New MyToolBarButton

    ''' <summary>
    ''' Both helpers receive ConfigurazioniSoftware in Form_Load before AggiornaGrid reads materials
    ''' from GestioneMateriali and each stock quantity from GestioneMovimenti.
    ''' </summary>
    Private ReadOnly GestioneMovimenti As New MaterialiMovimenti
    Private ReadOnly GestioneMateriali As New Configurazioni.Materiali

#End Region


#Region " Proprieta' "

    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

#End Region


#Region " Metodi e Funzioni"

#Region " Metodi della Form "

    Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        ' The form stays hidden while its controls are created, positioned and filled, and is made
        ' visible again only at the end of Form_Load.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua(1119) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) _
                      & " " & .Constants.Application.Versione & ")"
        End With

        GestioneMovimenti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneMateriali.ConfigurazioniSoftware = ConfigurazioniSoftware

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .Buttons.Add(tlbBtnExcel)
            .ImageList = ConfigurazioniSoftware.imlStandard
            'Help
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
            'Export Excel
            With tlbBtnExcel
                .ImageKey = "EXCEL"
                .IndiceDescrizione = 847
                .Tag = "EXCEL"
            End With
        End With
        Me.Controls.Add(tlbStandard)


        DefinizioneGrid()

        With btnAnnulla
            .IndiceDescrizione = 6 '"Annulla"
            ' Placing the button relative to the grid's row depends on DefinizioneGrid having run
            ' first.
            .PosizioneRiga = gridVisualizza.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        ' Sizing runs only after every control has been added, and the grid is filled after the
        ' layout is set.
        ConfiguraOggetti()
        AggiornaGrid()

        Me.Visible = True

    End Sub

    Private Sub Form_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        If e.KeyChar = ChrW(Keys.Enter) Then
            ' Enter is turned into Tab so focus moves to the next control.
            SendKeys.Send(vbTab)
        End If

    End Sub

    Private Sub Form_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            ' Only the exact value ITALIANO opens the Italian help topic; any other language opens
            ' the English one, here and in the toolbar handler.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Visualizzazione Giacenze Magazzino")
            Else
                ConfigurazioniSoftware.Help_Avvia("View Warehouse Stock")
            End If
        End If

    End Sub

    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        Dim Appo As Integer

        'Pulsante Annulla
        Appo = gridVisualizza.Width
        ' Worked example with a scale factor of 1: a grid 800 wide and a button 100 wide give
        ' button Left 720, form Width 840 and grid Left (840 - 800) / 2 = 20, so the button's
        ' right edge lines up with the grid's right edge at 820 and both side margins are 20.
        btnAnnulla.Left = Appo - btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        gridVisualizza.Left = (Me.Width - gridVisualizza.Width) / 2

        ' The toolbar tooltip area is pinned to the right edge of the final form width and given
        ' the toolbar's height.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(sender As System.Object, e As System.EventArgs)

        Me.Close()

    End Sub

    Private Sub DefinizioneGrid()

        With gridVisualizza_colArticolo
            .IndiceDescrizione = 1112 'Descrizione articolo
            .DataField = "Articolo"
            ' Column widths follow the screen, not the form: on a screen 1920 wide this column is
            ' 576 and the quantity column 192.
            .Width = My.Computer.Screen.Bounds.Width * 0.3
            .Locked = True
        End With
        With gridVisualizza_colQuantita
            .IndiceDescrizione = 1098 'descrizione quantita'
            .DataField = "Quantita"
            .Width = My.Computer.Screen.Bounds.Width * 0.1
            .Locked = True
        End With


        With gridVisualizza
            ' With both columns locked and adding and deleting turned off, the grid only displays
            ' data.
            .AllowAddNew = False
            .AllowDelete = False
            .MaxRow = 35
            .PosizioneRiga = 1
            .Columns.Add(gridVisualizza_colArticolo)
            .Columns.Add(gridVisualizza_colQuantita)
        End With
        Me.Controls.Add(gridVisualizza)

    End Sub

    Private Sub AggiornaGrid()

        ' The grid is hidden and unbound while the table is rebuilt, then rebound and shown again.
        gridVisualizza.Visible = False

        gridVisualizza.DataSource = Nothing

        'Definizione oggetti
        Dim tab As New DataTable
        Dim view As New DataView
        Dim colonne As DataColumnCollection

        With tab
            colonne = .Columns
            colonne.Add("Articolo", GetType(String))
            colonne.Add("Quantita", GetType(Double))


            Dim MaterialeClass As MaterialeClass
            Dim Quantita As Double
            ' One row per material returned by Load(0); the quantity comes from a separate lookup
            ' on the material code, while the row shows the description rather than the code.
            For Each MaterialeClass In GestioneMateriali.Load(0)
                Quantita = GestioneMovimenti.GetMaterialeQuantitaAMagazzino(MaterialeClass.Codice)
                With .Rows.Add
                    .Item("Articolo") = MaterialeClass.Descrizione
                    .Item("Quantita") = Quantita
                End With
            Next
        End With
        ' The view has no filter and sorts by Articolo, so the grid is ordered by description
        ' whatever order Load returns.
        view = New DataView(tab, String.Empty, "Articolo", DataViewRowState.CurrentRows)

        gridVisualizza.SetDataBinding(view, String.Empty, True)

        gridVisualizza.Visible = True

        Cursor = Cursors.Default

    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        Select Case e.Button.Tag.ToString
            'Elenco dei tag
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Visualizzazione Giacenze Magazzino")
                Else
                    ConfigurazioniSoftware.Help_Avvia("View Warehouse Stock")
                End If
            Case "EXCEL"
                ' The export dialog is handed this form's grid itself; this form stays hidden
                ' while the modal dialog is open, and the dialog is disposed before the form
                ' reappears.
                Dim Form As New Excel.ExportGrid
                Me.Visible = False
                Form.ConfigurazioniSoftware = ConfigurazioniSoftware
                Form.GridToExport = gridVisualizza
                Form.ShowDialog()
                Form.Dispose()
                Me.Visible = True
        End Select

    End Sub

#End Region

#End Region

End Class
