' Lets the user enter a list of start dates, each with a rate, and then rewrites the invoice files
' kept under PercorsoFilesDB to match those rates. Form_Load builds the toolbar, the grid bound to
' dtRicalcolo (seeded with one row) and the buttons, and then ConfiguraOggetti sizes and centres
' the form around the grid. On OK the rates are sorted newest first and each GESTIONEFATTURE file
' is loaded. The period that covers its invoice month is then picked, and Configurazioni.Fatture
' recalculates the amounts and saves the table. ConfigurazioniSoftware must be set before the form
' loads, because loading, layout and help all read it.
Imports Configurazioni
Imports System.ComponentModel
Imports Microsoft.VisualBasic.CompilerServices

Public Class RicalcolaRitenuta
    Inherits MyForm

#Region "Variabili Private"
    ''' <summary>
    ''' Supplies descriptions, images, help, screen factors and the data path; it is assigned
    ''' through the property before the form is shown.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
#End Region

#Region "Object"
    ''' <summary>
    ''' Tabella che verrà utilizzata per ricalcolare le ritenute e le casse
    ''' </summary>
    ''' <remarks></remarks>
    Private dtRicalcolo As New DataTable
    ''' <summary>
    ''' Declared WithEvents so that gridRicalcolo_ButtonClick can handle the grid's button column
    ''' through Handles.
    ''' </summary>
    Private WithEvents gridRicalcolo As New MyDataGrid
    Private ReadOnly gridRicalcolo_colData As New MyDataGridTextColumn
    Private ReadOnly gridRicalcolo_colAliquota As New MyDataGridNumericColumn
    ''' <summary>
    ''' Per-row button column that removes its row; the grid has AllowDelete off, so this button is
    ''' how rows get deleted.
    ''' </summary>
    Private ReadOnly gridRicalcolo_colDeleteRow As New MyDataGridDeleteRowColumn
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton
    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton
#End Region

#Region "Property"
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property
#End Region

#Region "Form Evento"
    ''' <summary>
    ''' The order matters: the grid is built before the buttons, because the buttons take their row
    ''' from the grid, and ConfiguraOggetti runs last, because it lays out controls that must
    ''' already exist.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'recupera in modo interattivo i valori
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' Hidden while controls are added and resized, so the half-built layout is not drawn.
        Me.Visible = False

        With Me.ConfigurazioniSoftware
            'definizione oggetti standard
            .DefinizioneObjStd(Me, "")
            'titolo form
            Me.Text = .DescrizioniInLingua(1281) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & _
                      .Constants.Application.Versione & ")"
        End With
        With CType(tlbStandard, System.Windows.Forms.ToolBar)
            .Buttons.Add(tlbBtnHelp)
            .ImageList = Me.ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
            Me.Controls.Add(tlbStandard)
        End With

        ' Must run before btnAnnulla is placed, because btnAnnulla's PosizioneRiga is derived from
        ' the grid's.
        DefinizioneGrid()

        'annulla
        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = Me.gridRicalcolo.PosizioneRiga + 1
            Me.Controls.Add(btnAnnulla)
        End With

        'ok
        With btnOK
            .IndiceDescrizione = 47
            ' OK sits on the same row as Annulla; its horizontal position is set later in
            ' ConfiguraOggetti.
            .PosizioneRiga = btnAnnulla.PosizioneRiga
            Me.Controls.Add(btnOK)
        End With

        'configura
        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Turns Enter into Tab, so pressing Enter moves focus to the next control instead of
        ' confirming.
        If e.KeyChar = ChrW(System.Windows.Forms.Keys.Enter) Then System.Windows.Forms.SendKeys.Send(ChrW(System.Windows.Forms.Keys.Tab))
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Me.ConfigurazioniSoftware.Constants.Key.Help Then
            ' The help topic depends on the user's language: the Italian topic for ITALIANO, the
            ' English one for anything else.
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Eliminazione")
            Else
                ConfigurazioniSoftware.Help_Avvia("Delete")
            End If
        End If

    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' The form owns dtRicalcolo, so the table is released together with the form.
    ''' </summary>
    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        dtRicalcolo.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' Buttons are right-aligned to the grid's right edge, with OK to the left of Annulla and a
    ''' scaled 20-unit gap; the form's width and height then wrap around Annulla with scaled
    ''' margins.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        'configura tutti oggetti
        Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        'help : se premo "test" visualizzo ank'essa su statusbar 
        Me.tlbBtnHelp.ToolTipText &= " (" & Me.ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        'cancella
        Me.btnAnnulla.Left = Me.gridRicalcolo.Left + Me.gridRicalcolo.Width - Me.btnAnnulla.Width
        'salva
        Me.btnOK.Left = Me.btnAnnulla.Left - Me.btnOK.Width - 20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        'dimensione del form
        Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + 20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 45 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Pins the toolbar's tooltip area to the right edge of the now-final form width.
        Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
        Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

        'center form
        Me.CenterToScreen()

    End Sub

#Region "Button"
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Dispose()
    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        ' HELP is the only tag handled; any other button does nothing.
        Select Case e.Button.Tag.ToString
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Eliminazione")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Delete")
                End If
        End Select

    End Sub
#End Region

#Region "GRID"
    Private Sub DefinizioneGrid()

        'colonne
        With gridRicalcolo_colData
            .IndiceDescrizione = 1271 '"Data"
            .DataField = "DataDa"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = MyDataGridTextColumn.valAllineamento.Center
            ' Widths follow the screen size: on a 1920-pixel-wide screen the date column gets 288
            ' and the rate column 384.
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With

        With gridRicalcolo_colAliquota
            .IndiceDescrizione = 1272 '"Aliquota"
            .DataField = "Aliquota"
            .Definisci_Limiti(99, 0, 2)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With


        'parametri
        With gridRicalcolo
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            ' Built-in deletion is off, so rows can be removed only through the delete column.
            .AllowDelete = False
            .AllowAddNew = True
            .VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.Standard
            .MaxRow = 5 '5 : massimo numero visibile di righe

            .Columns.Add(gridRicalcolo_colData)
            .Columns.Add(gridRicalcolo_colAliquota)

            .Columns.Add(gridRicalcolo_colDeleteRow)
            With .Splits(0)
                .DisplayColumns(gridRicalcolo_colDeleteRow).ButtonAlways = True
                .DisplayColumns(gridRicalcolo_colDeleteRow).Style.ForegroundImage = Me.ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            End With
            Me.Controls.Add(gridRicalcolo)

        End With

        ' Column names match the DataField values set on the grid columns above, which is how the
        ' grid binds to them.
        With dtRicalcolo
            With .Columns
                .Add("DataDa", GetType(System.DateTime))
                .Add("Aliquota", GetType(System.Double))
            End With

            ' Seeds the grid with one starting period, so the list is not empty when the form
            ' opens.
            With .Rows.Add()
                .Item("DataDa") = New DateTime(2007, 1, 1, New System.Globalization.GregorianCalendar)
                .Item("Aliquota") = 4
            End With

        End With

        ' Passing True keeps the columns defined above instead of letting the grid generate its
        ' own from the table.
        gridRicalcolo.SetDataBinding(dtRicalcolo, String.Empty, True)

    End Sub

    Private Sub gridRicalcolo_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridRicalcolo.ButtonClick
        ' Only clicks on the delete column remove a row; other button clicks are ignored.
        If e.Column.DataColumn Is Me.gridRicalcolo_colDeleteRow Then
            Me.gridRicalcolo.DeleteRow(True)
        End If
    End Sub
#End Region

#Region "Button"
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ordinati As DataView

        ' UpdateData commits any edit still open in the grid, and AcceptChanges drops removed
        ' rows, so the view built next sees only current rows; rows without a date are filtered
        ' out and the rest are sorted newest first.
        Me.Cursor = Cursors.WaitCursor
        'prima esco da tutte le modifiche dalla griglia
        Me.gridRicalcolo.UpdateData()
        'accetto le 'modifiche'
        Me.dtRicalcolo.AcceptChanges()
        'ottengo i dati ordinati per data da decrescente
        ordinati = New DataView(Me.dtRicalcolo, "DataDa IS NOT NULL", "DataDa DESC", DataViewRowState.CurrentRows)

        ' One Fatture instance is shared by every file; it needs ConfigurazioniSoftware before
        ' AllineamentoImporti and SaveTable are called.
        Dim GestioneFatture As New Configurazioni.Fatture
        GestioneFatture.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

        ' Only the direct subfolders of PercorsoFilesDB are scanned, not the folder itself or
        ' anything deeper.
        For Each folder As String In System.IO.Directory.GetDirectories(Me.ConfigurazioniSoftware.PercorsoFilesDB)
            For Each Nomefile As String In System.IO.Directory.GetFiles((folder))
                ' The name must be longer than 15 characters and start with GESTIONEFATTURE in any
                ' letter case.
                If System.IO.Path.GetFileName(Nomefile).Length > 15 _
                   AndAlso System.IO.Path.GetFileName(Nomefile).Substring(0, 15).ToUpper = "GESTIONEFATTURE" Then
                    Dim ds As New DataSet
                    Dim dtFattura As New DataTable
                    Dim aliquotaCorrente As Double
                    Dim dataDaCorrente As DateTime

                    ds.ReadXml(Nomefile)
                    dtFattura = ds.Tables(0)
                    ' Detaches the table from the DataSet, so dtFattura stands on its own once the
                    ' set is disposed.
                    ds.Tables.Clear()
                    ds.Dispose()
                    ' The invoice date is read from the first row, so each matching file must
                    ' contain at least one row with a Data value.
                    Dim dataFattura As DateTime = dtFattura.Rows(0).Item("Data")

                    aliquotaCorrente = 0
                    dataDaCorrente = DateTime.MinValue

                    For Counter As Integer = 0 To ordinati.Count - 1
                        Dim dv As DataRowView = ordinati.Item(Counter)
                        Dim DataDa As DateTime = dv.Item("DataDa")
                        Dim dt1 As New DateTime(DataDa.Year, DataDa.Month, 1)
                        Dim dt2 As New DateTime(dataFattura.Year, dataFattura.Month, 1)
                        ' Dates are compared by month only. The first period, newest first, that
                        ' starts in or before the invoice month is used, and the loop then exits;
                        ' if no period qualifies, the file is left unsaved.
                        If dt2 >= dt1 Then
                            ' Example: periods 15/06/2010 at 5 and 01/01/2007 at 4, with an
                            ' invoice dated 20/06/2010. Both fall in June 2010, so the older rate
                            ' 4 is passed along with 15/06/2010 and the new rate 5. An invoice
                            ' dated 10/03/2009 skips the June 2010 period and is recalculated with
                            ' rate 4 alone. The same single-rate path is taken when the starting
                            ' month matches but the period is the oldest one.
                            If dt1.Month = dt2.Month AndAlso dt1.Year = dt2.Year Then
                                If Counter < ordinati.Count - 1 Then
                                    aliquotaCorrente = ordinati.Item(Counter + 1).Item("Aliquota")
                                    dataDaCorrente = ordinati.Item(Counter + 1).Item("DataDa")
                                    'ricalcola
                                    GestioneFatture.AllineamentoImporti(dtFattura, 0, aliquotaCorrente, DataDa, 0, dv.Item("Aliquota"))
                                    GestioneFatture.SaveTable(dtFattura, dataFattura.Month, dataFattura.Year)
                                    Exit For
                                End If
                            End If
                            'ricalcola
                            GestioneFatture.AllineamentoImporti(dtFattura, 0, 0, DateTime.MinValue, 0, dv.Item("Aliquota"))
                            GestioneFatture.SaveTable(dtFattura, dataFattura.Month, dataFattura.Year)
                            Exit For
                        End If
                    Next

                End If
            Next
        Next

        ' Close raises FormClosing, which disposes the form and, through Disposed, dtRicalcolo as
        ' well.
        Me.Cursor = Cursors.Default
        'chiude il form
        Me.Close()

    End Sub
#End Region

End Class
