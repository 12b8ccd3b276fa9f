Imports Configurazioni

Namespace Global.StampeAggiuntive

    ''' <summary>
    ''' Atto di notorietà per i clienti o gli amministratori scelti (allegato dell'invio fatture via e-mail): chiede il periodo
    ''' delle fatture e le date da dichiarare, poi lo fa scrivere da WordExport.ExportData
    ''' (AttoNotorietaRun) in SavingPathFixed. Dopo ShowDialog, IDsClienti ha per chiave (cliente
    ''' o amministratore, come TipoSelezione) i file scritti, separati da ", ".
    ''' </summary>
    Public Class Certificazioni
        Inherits MyForm

        Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        ''' <summary>
        ''' Passed unchanged to ExportData as SavingPath.
        ''' </summary>
        Public Property SavingPathFixed As String = String.Empty
        Public Property ExportFormat As Document.tDocumentExport
        ''' <summary>
        ''' Both key lists are handed over as they are, together with TipoSelezione, and this form
        ''' never reads them.
        ''' </summary>
        Public Property KeysClienti As New List(Of GenericListClass)
        Public Property KeysAmministratori As New List(Of GenericListClass)
        Public Property TipoSelezione As Ricerca.SelezioniMultiple.tTipoSelezione
        ''' <summary>
        ''' The same list instance is given to ExportData as IDs, so whatever the export adds to it
        ''' is visible to the caller after ShowDialog returns.
        ''' </summary>
        Public Property IDsClienti As New List(Of GenericListClass)

        Private ReadOnly txtDataDa As New MyDateBox
        Private ReadOnly txtDataA As New MyDateBox
        Private ReadOnly txtDataVersamentoIva As New MyDateBox
        Private ReadOnly txtDataVersamentoDipendenti As New MyDateBox
        Private ReadOnly txtDataCertificazione As New MyDateBox
        Private ReadOnly btnOK As New MyButton
        Private ReadOnly btnAnnulla As New MyButton

        Private Sub Form_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            AddHandler btnOK.Click, AddressOf btnOK_Click
            AddHandler btnAnnulla.Click, Sub() Close()
            ' The form stays hidden while its controls are created and measured. It is centred and
            ' shown again at the end of Load.
            Visible = False
            With ConfigurazioniSoftware
                .DefinizioneObjStd(Me, "")
                Text = .DescrizioniInLingua(1175) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
            End With
            ' Di norma le fatture del mese corrente.
            txtDataDa.Value = New Date(Now.Year, Now.Month, 1)
            ' The end date is the last day of the start month, whatever its length. For example, a
            ' start on the 1st of February gives the 1st of March minus one day.
            txtDataA.Value = txtDataDa.Value.AddMonths(1).AddDays(-1)
            Dim Riga As Integer = 0
            ' Each tuple pairs a description index for the label with its date box. Riga counts
            ' rows from 1, with labels in column 1 and boxes in column 2.
            For Each Campo In {Tuple.Create(808, txtDataDa), Tuple.Create(809, txtDataA), Tuple.Create(1531, txtDataVersamentoIva), Tuple.Create(1532, txtDataVersamentoDipendenti), Tuple.Create(1533, txtDataCertificazione)}
                Riga += 1
                Controls.Add(New MyLabel With {.IndiceDescrizione = Campo.Item1, .PosizioneRiga = Riga, .PosizioneColonna = 1})
                Campo.Item2.PosizioneRiga = Riga
                Campo.Item2.PosizioneColonna = 2
                Controls.Add(Campo.Item2)
            Next
            btnAnnulla.IndiceDescrizione = 6
            ' The buttons go on the row after the last date box, and OK shares that row.
            btnAnnulla.PosizioneRiga = Riga + 1
            Controls.Add(btnAnnulla)
            btnOK.IndiceDescrizione = 47
            btnOK.PosizioneRiga = btnAnnulla.PosizioneRiga
            Controls.Add(btnOK)

            With ConfigurazioniSoftware
                .ConfigurazioneStandardOggetti(Me, Nothing)
                ' Annulla's right edge lines up with the date boxes' right edge, and OK sits 20
                ' screen-scaled units to its left. Both are set after
                ' ConfigurazioneStandardOggetti, so they use the positions it has assigned.
                btnAnnulla.Left = txtDataA.Left + txtDataA.Width - btnAnnulla.Width
                btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - 20 * .Constants.Screen.Width_FattoreMoltiplicativo)
                ' The width and height add 20 and 45 scaled units of margin beyond the Annulla
                ' button.
                Width = CInt(btnAnnulla.Left + btnAnnulla.Width + 20 * .Constants.Screen.Width_FattoreMoltiplicativo)
                Height = CInt(btnAnnulla.Top + btnAnnulla.Height + 45 * .Constants.Screen.Height_FattoreMoltiplicativo)
            End With
            CenterToScreen()
            Visible = True
        End Sub

        Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
            If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then ConfigurazioniSoftware.Help_Avvia("")
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
            Using Esporta As New WordExport.ExportData
                With Esporta
                    .ConfigurazioniSoftware = ConfigurazioniSoftware
                    .ExportTemplate = WordExport.constExportTemplate.AttoNotorieta
                    ' Only PDF maps to the Pdf format; any other ExportFormat value exports as
                    ' Word.
                    .ExportFormat = If(ExportFormat = Document.tDocumentExport.PDF, WordExport.constExportFormat.Pdf, WordExport.constExportFormat.Word)
                    .SavingPath = SavingPathFixed
                    ' Date drops any time part, so the period runs from midnight to midnight.
                    .FromDate = txtDataDa.Value.Date
                    .ToDate = txtDataA.Value.Date
                    .DataVersamentoIva = txtDataVersamentoIva.Value.Date
                    .DataVersamentoDipendenti = txtDataVersamentoDipendenti.Value.Date
                    .DataCertificazione = txtDataCertificazione.Value.Date
                    .KeysClienti = KeysClienti
                    .KeysAmministratori = KeysAmministratori
                    .TipoSelezione = TipoSelezione
                    ' AttoNotorietaRun rende in IDs i file scritti.
                    .IDs = IDsClienti
                    ' ShowDialog blocks until the export window closes. Its result is not checked,
                    ' so this form closes whether or not anything was written.
                    .ShowDialog()
                End With
            End Using
            Close()
        End Sub

    End Class

End Namespace
