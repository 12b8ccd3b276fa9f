''' <summary>
''' Lets the user edit a schedule of VAT rates keyed by start date, then rewrites every invoice file
''' under the data folder to match it. Form_Load builds the toolbar, the grid bound to dtRicalcolo
''' (seeded with three date/rate rows) and the OK and cancel buttons, then sizes the form around
''' them. ConfigurazioniSoftware must be assigned before the form loads, because nearly every step
''' reads it. On OK, btnOK_Click commits the grid edits, sorts the schedule newest first, and for
''' each invoice file picks the rate whose start month is at or before the invoice month. It passes
''' that rate to Fatture.AllineamentoImporti and saves the table back.
''' </summary>
Public Class RicalcolaIva
    Inherits Configurazioni.MyForm

#Region " Funzioni e Subroutine Generali "

    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            ConfigurazioniSoftware = _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Aggiunta handlers per gestire i click sui bottoni
        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while controls are added and laid out, so the user never sees it
        ' half built.
        Me.Visible = False

        With ConfigurazioniSoftware

            'Tale linea di definizione è necessaria per editare il testo delle descrizioni
            'tramite il tool Lecturis.
            .DefinizioneObjStd(Me, "")

            'Visualizzo il testo sulla testata della maschera nella lingua dell'utente
            Me.Text = .DescrizioniInLingua(1270) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

        End With

        ' Collegamenti gestione toolbar e trasformazione funzioni in bottoni
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
        End With

        With tlbBtnHelp
            .ImageKey = "HELP"
            .IndiceDescrizione = 146
            .Tag = "HELP"
        End With

        ' Inserimento della toolbar all'interno della maschera
        Me.Controls.Add(tlbStandard)

        'Definizione Oggetti
        DefinizioneGrid()

        ' DefinizioneGrid has already set the grid to row 1, so both buttons land on row 2, just
        ' below the grid.
        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = gridRicalcolo.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)
        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = btnAnnulla.PosizioneRiga
        End With
        Me.Controls.Add(btnOK)

        ' Runs only after every control has been added, because it reads their final widths and
        ' positions to place the buttons and size the form.
        ConfiguraOggetti()

        Me.Visible = True

    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Enter is turned into Tab, so pressing Enter moves focus to the next field.
        If e.KeyChar = ChrW(Keys.Return) Then SendKeys.Send(ControlChars.Tab)

    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Opens the same help topic as the toolbar button, choosing the Italian topic name only
        ' when the user language is exactly "ITALIANO".
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("Eliminazione")
            Else
                ConfigurazioniSoftware.Help_Avvia("Delete")
            End If
        End If

    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Disposing here also raises Disposed, which releases the schedule table.
        Me.Dispose()

    End Sub

    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        dtRicalcolo.Dispose()

    End Sub

    Private Sub ConfiguraOggetti()

        With ConfigurazioniSoftware

            ' Condizioni Standard per tutti gli oggetti
            .ConfigurazioneStandardOggetti(Me, Nothing)

            ' Cambio tooltip al bottone help
            With tlbBtnHelp
                .ToolTipText = .ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
            End With

            ' riposizionamento bottoni
            btnAnnulla.Left = gridRicalcolo.Left + gridRicalcolo.Width - btnAnnulla.Width
            btnOK.Left = btnAnnulla.Left - btnOK.Width - (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)


            ' riposizionamento maschera
            Me.Width = btnAnnulla.Left + btnAnnulla.Width + (20 * .Constants.Screen.Width_FattoreMoltiplicativo)
            Me.Height = btnAnnulla.Top + btnAnnulla.Height + (45 * .Constants.Screen.Height_FattoreMoltiplicativo)

            ' riposizionamento toolbar
            tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
            tlbStandard.ToolTip.Height = tlbStandard.Height

            Me.CenterToScreen()

        End With

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.Dispose()

    End Sub

    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        Dim strTag As String

        ' Buttons are told apart by their Tag. Only "HELP" is handled, matching the tag set in
        ' Form_Load.
        strTag = e.Button.Tag.ToString
        Select Case strTag

            Case "HELP"

                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    ConfigurazioniSoftware.Help_Avvia("Eliminazione")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Delete")
                End If


        End Select

    End Sub

#End Region

#Region " Funzioni e Subroutine Gestione Dati Maschera "

    ' dichiarazione oggetti

    Dim dtRicalcolo As New DataTable

    ' Grid di Dettaglio
    Private WithEvents gridRicalcolo As New Configurazioni.MyDataGrid
    Private ReadOnly gridRicalcolo_colData As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridRicalcolo_colAliquota As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridRicalcolo_colDeleteRow As New Configurazioni.MyDataGridDeleteRowColumn

    ' bottoni
    Private ReadOnly btnOK, btnAnnulla As New Configurazioni.MyButton

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

    ''' <summary>
    ''' Column DataField names must match the dtRicalcolo column names created below, or the grid
    ''' shows empty columns.
    ''' </summary>
    Private Sub DefinizioneGrid()

        With gridRicalcolo_colData
            .IndiceDescrizione = 1271
            .DataField = "DataDa"
            .NumberFormat = "Short Date"
            .EnableDateTimeEditor = True
            .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Centro
            ' Column widths are fractions of the screen width, 15% for the date and 20% for the
            ' rate, so the grid and form scale with the display.
            .Width = My.Computer.Screen.Bounds.Width * 0.15
        End With

        With gridRicalcolo_colAliquota
            .IndiceDescrizione = 1272
            .DataField = "Aliquota"
            .Definisci_Limiti(99, 0, 2)
            .Width = My.Computer.Screen.Bounds.Width * 0.2
        End With

        ' Inizializzazione delle griglie
        With gridRicalcolo
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            ' Normal row deletion is off. Rows are removed only through the delete-row column
            ' button handled in gridRicalcolo_ButtonClick.
            .AllowDelete = False
            .AllowAddNew = True
            .VScrollBar.Style = C1.Win.C1TrueDBGrid.ScrollBarStyleEnum.Automatic
            .MaxRow = 5
            .Columns.Add(gridRicalcolo_colData)
            .Columns.Add(gridRicalcolo_colAliquota)
            .Columns.Add(gridRicalcolo_colDeleteRow)
            With .Splits(0)
                .DisplayColumns(gridRicalcolo_colDeleteRow).ButtonAlways = True
                .DisplayColumns(gridRicalcolo_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            End With
        End With

        Me.Controls.Add(gridRicalcolo)

        ' Creazione delle Tabelle
        With dtRicalcolo
            With .Columns
                .Add("DataDa", GetType(Date))
                .Add("Aliquota", GetType(Double))
            End With

            ' Seeds the schedule with three start dates and their rates, which the user can edit
            ' before pressing OK.
            With .Rows.Add
                .Item("DataDa") = New Date(2000, 1, 1, New System.Globalization.GregorianCalendar)
                .Item("Aliquota") = 20
            End With
            With .Rows.Add
                .Item("DataDa") = New Date(2011, 9, 17, New System.Globalization.GregorianCalendar)
                .Item("Aliquota") = 21
            End With
            With .Rows.Add
                .Item("DataDa") = New Date(2013, 10, 1, New System.Globalization.GregorianCalendar)
                .Item("Aliquota") = 22
            End With

        End With

        ' Binding happens after the rows exist, so the grid opens showing the seeded schedule.
        gridRicalcolo.SetDataBinding(dtRicalcolo, String.Empty, True)

    End Sub

    Private Sub gridRicalcolo_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridRicalcolo.ButtonClick

        If e.Column.DataColumn Is gridRicalcolo_colDeleteRow Then gridRicalcolo.DeleteRow(True)

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.Cursor = Cursors.WaitCursor

        ' Pushes any cell still being edited into the table. AcceptChanges then drops deleted
        ' rows, so the view below sees only the rows left standing.
        Me.gridRicalcolo.UpdateData()
        dtRicalcolo.AcceptChanges()

        ' Blank new rows are excluded by the filter, and sorting newest first lets the loop below
        ' stop at the first start date that applies.
        Dim dvRicalcolo As New DataView(dtRicalcolo, "DataDa IS NOT NULL", "DataDa DESC", DataViewRowState.CurrentRows)

        Dim BaseFatture As New Configurazioni.Fatture
        BaseFatture.ConfigurazioniSoftware = ConfigurazioniSoftware

        Dim aryPaths As String()
        aryPaths = System.IO.Directory.GetDirectories(ConfigurazioniSoftware.PercorsoFilesDB)

        For Each strDir As String In aryPaths

            Dim aryFiles As String() = System.IO.Directory.GetFiles(strDir)

            For Each strFile As String In aryFiles
                ' Only names longer than 15 characters that begin with "GESTIONEFATTURE" in any
                ' letter case are processed. A name of exactly 15 characters is skipped.
                If System.IO.Path.GetFileName(strFile).Length > 15 AndAlso
                        System.IO.Path.GetFileName(strFile).Substring(0, 15).ToUpper() = "GESTIONEFATTURE" Then
                    Dim dsTemp As New DataSet
                    Dim dtTemp As New DataTable

                    dsTemp.ReadXml(strFile)
                    dtTemp = dsTemp.Tables(0)

                    ' The table is detached from the DataSet before the DataSet is disposed, so
                    ' dtTemp stays usable on its own.
                    dsTemp.Tables.Clear()
                    dsTemp.Dispose()

                    ' The whole file gets one invoice date, taken from the Data column of its
                    ' first row.
                    Dim datDataFattura As Date = DirectCast(dtTemp.Rows(0).Item("Data"), Date)
                    Dim dblAliquota As Double = 0
                    Dim datDataDaOld As Date = Nothing

                    For intCont As Integer = 0 To dvRicalcolo.Count - 1
                        Dim drvRicalcolo As DataRowView = dvRicalcolo(intCont)
                        Dim datDataDaRow As Date = DirectCast(drvRicalcolo("DataDa"), Date)
                        ' Both dates are cut to the first of their month, so the comparison works
                        ' by month. Example: start 2011-09-17 becomes 2011-09-01, and an invoice
                        ' dated 2011-09-05 becomes 2011-09-01, so the rate applies.
                        Dim datDa As New Date(datDataDaRow.Year, datDataDaRow.Month, 1)
                        Dim datFattura As New Date(datDataFattura.Year, datDataFattura.Month, 1)
                        If datFattura >= datDa Then
                            ' This is a changeover month, provided an older row exists. In the
                            ' seeded data, an invoice from 2011-09 matches the 2011-09-17 row, so
                            ' AllineamentoImporti receives 20 as the older rate, along with the
                            ' full start date and the new rate of 21.
                            If datDa.Month = datFattura.Month AndAlso
                                    datDa.Year = datFattura.Year AndAlso
                                    intCont < dvRicalcolo.Count - 1 Then
                                ' Data Successiva
                                dblAliquota = DirectCast(dvRicalcolo(intCont + 1).Item("Aliquota"), Double)
                                datDataDaOld = DirectCast(dvRicalcolo(intCont + 1).Item("DataDa"), Date)
                                BaseFatture.AllineamentoImporti(dtTemp,
                                                            dblAliquota, 0,
                                                            datDataDaRow, DirectCast(drvRicalcolo("Aliquota"), Double), 0)
                            Else
                                ' The invoice month is after the row's start month, or the row is
                                ' the oldest. In this case only the row's rate is passed, with
                                ' zeros and no date. Example: an invoice from 2012-03 gets 21.
                                BaseFatture.AllineamentoImporti(dtTemp,
                                                            0, 0,
                                                            Nothing, DirectCast(drvRicalcolo("Aliquota"), Double), 0)
                            End If
                            ' The recalculated month is written back to its file.
                            BaseFatture.SaveTable(dtTemp, datDataFattura.Month, datDataFattura.Year)
                            ' Only the newest applicable row is used. A file dated before every
                            ' row is never recalculated or saved.
                            Exit For
                        End If
                    Next

                End If
            Next
        Next

        Me.Cursor = Cursors.Default

        ' Closing raises FormClosing, which disposes the form.
        Me.Close()


    End Sub

#End Region

End Class
