' A window that runs one export, chosen by ExportTemplate, through an ExportToWord instance and
' shows its progress. Callers set the public properties (dates, IDs, selection keys, saving path,
' format and ConfigurazioniSoftware) before the form loads, because Form_Load reads them.
' Form_Load lays out the progress bar, label and cancel button, then calls the matching Run
' method. The exporter raises three events, wired in the constructor: the start event sets the
' bar's maximum, each record moves the bar and label on, and the end event fills the bar and
' closes the window.
Option Strict Off
Option Explicit On

Imports Configurazioni

Public Class ExportData
    Inherits MyForm

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' These controls are built in code, not by the designer, and are placed and added to Controls
    ''' in Form_Load.
    ''' </summary>
    Dim ProgressExport As New MyProgressBar
    Dim lblInProcess As New MyLabel
    Dim btnAnnulla As New MyButton

    Private WithEvents WordExportClass As New ExportToWord

    Public Property ExportTemplate As constExportTemplate
    Public Property ExportFormat As constExportFormat = constExportFormat.Word

    Public Property FromDate As Date
    Public Property ToDate As Date

    Public Property SavingPath As String = String.Empty

    Public Property DataVersamentoIva As Date
    Public Property DataVersamentoDipendenti As Date
    Public Property DataCertificazione As Date

    Public Property IDs As New List(Of GenericListClass)
    Public Property TipoSelezione As Ricerca.SelezioniMultiple.tTipoSelezione = Nothing

    Public Property KeysClienti As New List(Of GenericListClass)
    Public Property KeysAmministratori As New List(Of GenericListClass)

    Public Property TipoArchivio As Integer

    Public Sub New()
        InitializeComponent()

        ' The handlers are attached here, before Load calls any Run method, so events raised
        ' during the export reach the progress bar and label.
        AddHandler WordExportClass.IniziaElaborazione, AddressOf ProgressStart
        AddHandler WordExportClass.ContinuaElaborazione, AddressOf ProgressAddOne
        AddHandler WordExportClass.ElaborazioneTerminata, AddressOf ProgressProcessEnd

    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim MyCtrl As Control

        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while its controls are positioned and is shown again just before
        ' the export starts.
        Visible = False

        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")


        '*******************************************
        'QUI SI MODIFICANO I VALORI COSTANTI DI PROPRIETà DEGLI OGGETTI
        '*******************************************

        ' BARRA DI PROGRESSIONE ESPORTAZIONE
        MyCtrl = ProgressExport
        ' Every offset is multiplied by a screen scaling factor; with a factor of 1.5 the bar sits
        ' at top 30 and left 15, and is 750 wide.
        MyCtrl.Top = CInt(20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        MyCtrl.Left = CInt(10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        MyCtrl.Width = CInt(500 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        MyCtrl.Visible = True
        Controls.Add(ProgressExport)

        ' LABEL IN PRODUZIONE ESPORTAZIONE
        MyCtrl = lblInProcess
        ' This places the label 10 scaled units below the bar; a bar at top 20 and 23 high with a
        ' factor of 1 puts the label at 53.
        MyCtrl.Top = CInt(ProgressExport.Top + ProgressExport.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        MyCtrl.Left = ProgressExport.Left
        MyCtrl.Width = ProgressExport.Width
        Controls.Add(lblInProcess)

        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            ' The button is added hidden; its Click handler, attached above, closes the form.
            .Visible = False

            Controls.Add(btnAnnulla)
        End With

        ' This must run after the controls are added, because the form's size is worked out from
        ' the button's final position.
        ConfiguraOggetti()

        Visible = True
        With ConfigurazioniSoftware
            ' Only these six templates start an export; any other value runs nothing, and the
            ' window stays open with an empty bar.
            Select Case ExportTemplate
                Case constExportTemplate.Preventivo
                    ' The title is the localized description followed by the localized word for
                    ' version and the application version, in parentheses.
                    Text = .DescrizioniInLingua(1149) &
                           " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

                    With WordExportClass
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        .PreventivoRun(IDs, SavingPath)
                    End With
                Case constExportTemplate.EstrattoConto_Cliente, constExportTemplate.EstrattoConto_Amministratore
                    Text = .DescrizioniInLingua(1172) &
                           " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

                    With WordExportClass
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        ' Both statement variants share one method, which receives ExportTemplate
                        ' to tell the customer case from the administrator case.
                        .EstrattoContoRun(FromDate, SavingPath, ExportFormat, ExportTemplate)
                    End With
                Case constExportTemplate.RegistroFatture
                    Text = .DescrizioniInLingua(1304) &
                           " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

                    With WordExportClass
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        .RegistroFattureRun(FromDate, ToDate, SavingPath, ExportFormat)
                    End With
                Case constExportTemplate.Certificazioni
                    Text = .DescrizioniInLingua(1174) &
                           " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

                    With WordExportClass
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        .CertificazioniRun(FromDate, TipoArchivio, SavingPath, ExportFormat)
                    End With
                Case constExportTemplate.AttoNotorieta
                    Text = .DescrizioniInLingua(1175) &
                           " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

                    With WordExportClass
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        ' For this template and the next one, the format is set as a property on
                        ' the exporter instead of being passed as an argument.
                        .ExportFormat = ExportFormat
                        .AttoNotorietaRun(FromDate, ToDate,
                                          DataVersamentoIva, DataVersamentoDipendenti, DataCertificazione,
                                          SavingPath, IDs, KeysClienti, KeysAmministratori,
                                          TipoSelezione)
                    End With
                Case constExportTemplate.DipendentiTesserino
                    Text = .DescrizioniInLingua(1191) &
                           " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

                    With WordExportClass
                        .ConfigurazioniSoftware = ConfigurazioniSoftware
                        .ExportFormat = ExportFormat
                        .DipendentiTesserinoRun(IDs, SavingPath)
                    End With
            End Select
        End With
    End Sub

    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' The button sits 20 scaled units below the bar, and its right edge lines up with the
        ' bar's right edge.
        btnAnnulla.Top = ProgressExport.Top + ProgressExport.Height + CInt(20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        btnAnnulla.Left = ProgressExport.Left + ProgressExport.Width - btnAnnulla.Width

        ' The form is sized to enclose the button, plus margins of 20 scaled units across and 45
        ' down.
        Width = btnAnnulla.Left + btnAnnulla.Width + CInt(20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Height = btnAnnulla.Top + btnAnnulla.Height + CInt(45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)

        CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' This runs when the exporter announces how many records it will process; the bar restarts at
    ''' zero on each run.
    ''' </summary>
    Private Sub ProgressStart(MaxRecord As Integer)
        ProgressExport.Maximum = MaxRecord
        ProgressExport.Value = 0
    End Sub

    Private Sub ProgressAddOne(ExecuteRecord As String)
        lblInProcess.Text = ConfigurazioniSoftware.DescrizioniInLingua(1173) & " " & ExecuteRecord
        ' The guard keeps Value from going past Maximum if more records arrive than were
        ' announced; the bar then just stays full.
        If ProgressExport.Maximum > ProgressExport.Value Then ProgressExport.Value += 1
        ' The bar and the label are repainted at once for every record, instead of waiting for the
        ' next normal paint.
        ProgressExport.Refresh()
        lblInProcess.Refresh()
    End Sub

    Private Sub ProgressProcessEnd()
        ' The bar is filled first, so it shows complete even if fewer steps arrived than
        ' announced, and then the window closes.
        ProgressExport.Value = ProgressExport.Maximum
        Me.Close()
    End Sub

End Class
