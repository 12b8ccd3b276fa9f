' Modal wait form whose progress bar estimates its pace from the timings of a previous run. The
' caller fills OperationsInProgress with one label per operation and may fill
' LastExecutionProgress with the elapsed seconds recorded last time. The caller then calls
' WaitingStart, which blocks in ShowDialog while other code raises ActiveOperation as operations
' finish. Each timer tick advances the bar, records the elapsed seconds of newly finished
' operations and rescales the tick interval. When ActiveOperation reaches the operation count,
' three faster ticks fill the bar, and the new timings replace LastExecutionProgress for the next
' run.
Option Explicit On
Public Class Waiting
    Inherits MyForm
    Property ConfigurazioniSoftware As ConfigurazioniSoftware
    'Oggetti
    Private ReadOnly ProgressExport As New MyProgressBar()
    Private ReadOnly lblInProcess As New MyLabel()
    Private ReadOnly btnAnnulla As New MyButton()
    Private ReadOnly WaitingTimer As New Timer()
    'PROPERTIES
    Property LastExecutionProgress As List(Of Integer) = New List(Of Integer)

    Property ActiveExecutionProgress As List(Of Integer) = New List(Of Integer)

    Property OperationsInProgress As List(Of String) = New List(Of String)

    Property ActiveOperation As Integer = 0

    Property IsAlive As Boolean = True
'Var
Private StartingTime As Date
Private ExecutedTimes As Integer = 0
Private LastExecutedProcess As Integer = 0
Private ExecutedTimesEnd As Integer = 0

Sub New()
        InitializeComponent()
    End Sub
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        AddHandler WaitingTimer.Tick, AddressOf WaitingTimer_Tick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        ' Kept hidden while controls are laid out, then shown again after ConfiguraOggetti.
        Visible = False
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        With ProgressExport
            .Top = 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Width = 500 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Visible = True
        End With
        Controls.Add(ProgressExport)
        With lblInProcess
            .Top = ProgressExport.Top + ProgressExport.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = ProgressExport.Left
            .Width = ProgressExport.Width
            .Visible = True
        End With
        Controls.Add(lblInProcess)
        With btnAnnulla
            .Text = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla)
            .Visible = False
        End With
        Controls.Add(btnAnnulla)
        ' Must run after the controls are added, because it sizes the form from the button's final
        ' position.
        ConfiguraOggetti()
        Visible = True
    End Sub
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        btnAnnulla.Top = ProgressExport.Top + ProgressExport.Height + CInt(20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        btnAnnulla.Left = ProgressExport.Left + ProgressExport.Width - btnAnnulla.Width
        Width = btnAnnulla.Left + btnAnnulla.Width + CInt(20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Height = btnAnnulla.Top + btnAnnulla.Height + CInt(45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)
        CenterToScreen()
    End Sub

    ''' <summary>
    ''' Closing ends the ShowDialog in WaitingStart; the button is hidden at load.
    ''' </summary>
    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Close()
    End Sub
    '
    Public Sub WaitingStart()
        WaitingTimer.Interval = 1000
        If LastExecutionProgress.Count = 0 Then
            ' With no history, one estimate is seeded. For example, 4 operations give 25.
            LastExecutionProgress.Add(100 / OperationsInProgress.Count)
        End If
        ' Extrapolates the total from the last recorded time. For example, a seed of 25 with 4
        ' operations gives 25*4/1 = 100, and history [10,25,40] with 3 operations gives 40.
        ProgressExport.Maximum = Math.Max(1, LastExecutionProgress(LastExecutionProgress.Count - 1) * OperationsInProgress.Count / LastExecutionProgress.Count)
        ' 10% headroom (100 becomes 110), since each one-second tick adds about 1 to the bar.
        ProgressExport.Maximum *= 1.1
        ProgressExport.Value = 1
        WaitingTimer.Start()
        ' Recorded times are seconds counted from this moment.
        StartingTime = Now
        ' The timer was started first, so its ticks run inside this modal loop.
        Me.ShowDialog()
    End Sub
    '
    Private Sub WaitingTimer_Tick(sender As Object, e As EventArgs)
        ' All operations are done. Intervals of 1000, 500 and 333 ms each halve the remaining gap,
        ' and the third tick closes the form.
        If ActiveOperation = OperationsInProgress.Count Then
            ExecutedTimesEnd += 1
            WaitingTimer.Interval = 1000 / ExecutedTimesEnd
            ProgressExport.Value += (ProgressExport.Maximum - ProgressExport.Value) / 2
            If ExecutedTimesEnd >= 3 Then
                WaitingEnd()
            End If
        Else
            ' Stays 3 below Maximum so the bar never looks full before the work ends.
            If ProgressExport.Value < ProgressExport.Maximum - 3 Then ProgressExport.Value += 1
            If LastExecutedProcess < ActiveOperation Then
                ' Adds one cumulative elapsed time for each operation that finished since the last
                ' record.
                For i = ActiveExecutionProgress.Count To ActiveOperation - 1
                    ActiveExecutionProgress.Add(DateDiff(DateInterval.Second, StartingTime, Now))
                Next
                ' Scales the interval by the bar value divided by last run's time. For example,
                ' Value 30 and 20 recorded gives 1.5 times, so 1000 ms becomes 1500 ms and the bar
                ' slows when ahead. A zero entry divides by 10 instead, and with no entry the
                ' interval is left unchanged.
                If LastExecutionProgress.Count <= LastExecutedProcess OrElse LastExecutionProgress(LastExecutedProcess) = 0 Then
                    If LastExecutionProgress.Count > LastExecutedProcess Then WaitingTimer.Interval *= ProgressExport.Value / 10
                Else
                    If LastExecutionProgress.Count > LastExecutedProcess Then WaitingTimer.Interval *= ProgressExport.Value / LastExecutionProgress(LastExecutedProcess)
                End If
                LastExecutedProcess = ActiveOperation
            End If
        End If
        If IsAlive Then
            ExecutedTimes += 1
            ' Appends 1 to 5 dots, cycling each tick.
            lblInProcess.Text = OperationsInProgress(LastExecutedProcess) & New String(".", ExecutedTimes)
            If ExecutedTimes = 5 Then ExecutedTimes = 0
        End If
    End Sub
    Private Sub WaitingEnd()
        ProgressExport.Value = ProgressExport.Maximum
        WaitingTimer.Stop()
        For i = ActiveExecutionProgress.Count To ActiveOperation - 1
            ActiveExecutionProgress.Add(DateDiff(DateInterval.Second, StartingTime, Now))
        Next
        ' Shares the same list, so the caller can read it to store this run's timings.
        LastExecutionProgress = ActiveExecutionProgress
        IsAlive = False
        Close()
    End Sub


End Class
