Imports System.Management
Imports FunzioniComuni
Imports System.Windows.Forms

Public Class AssistenzaSoftware
    ''' <summary>
    ''' Supplies the paths, the current user's license and trial records, constants and localized
    ''' messages. It must be set before CheckHasAssistenza runs.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly GestioneLicenza As New Licenza
    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    Private ReadOnly FunzioniFiles As New GestioneFiles

    ''' <summary>
    ''' Set to True by CheckHasAssistenza when fi.txt still holds "td" after an online check;
    ''' nothing in this class sets it back to False.
    ''' </summary>
    Public Property HasCompleteSetupTest As Boolean = False

    ''' <summary>
    ''' Decides whether the maintenance contract still covers the user. It reads the stored check
    ''' record and, based on the days remaining and the days since the last check, decides whether
    ''' to query the web service. It then parses the month-year expiry reply, may prompt for renewal
    ''' and stores a new record. The result is False on a failed request, on a "NO SOFTWARE" or "NO
    ''' USER" reply, or on an expired contract, and True otherwise.
    ''' </summary>
    Public Function CheckHasAssistenza() As Boolean
        Dim DateFineValiditaFromButton4 As Date

        Dim ResetTrialInstallDate As Boolean = True
        Dim Alert As Boolean = False

        With ConfigurazioniSoftware
            'se ho scaricato l'aggiornamento
            If FunzioniFiles.File.TestaEsistenza(.MainDirectory & "\fi.txt") AndAlso
                System.IO.File.ReadAllText(.MainDirectory & "\fi.txt").ToLower = "td" Then
                ' A marker file fi.txt whose content, lowercased, equals "td" forces the online
                ' check whatever the schedule below says.
                Alert = True
            End If

            ' A user without an e-mail is never checked and is treated as covered.
            If .CurrentUser.Mail.Length = 0 Then
                Return True
            End If

            GestioneLicenza.ConfigurazioniSoftware = ConfigurazioniSoftware

            ' The default last-check date is ten years back. With no stored record, the gap in
            ' days exceeds every threshold below, so an online check always follows.
            Dim CurrentDateButton4 As Date = DateAdd(DateInterval.Year, -10, Now.Date)

            Dim DaysAlreadyPassedButton4 As Integer = 300
            Dim NextDaysControlButton4 As Integer = 300

            'recupero la data dell'ultimo controllo
            If .CurrentUser.License.DataUltimoTestAssistenza.Length > 0 Then
                ' The stored record is the string built at the end of this method: an encoded date
                ' followed by two three-digit fields.
                CurrentDateButton4 =
                    GestioneLicenza.ControlStringToData(.CurrentUser.License.DataUltimoTestAssistenza,
                                                        Licenza.TipoDalmenoControl.DataControlloAssistenza)
                'recupero il numero giorni trascorsi dall'ultimo controllo
                Try
                    ' The first three of the last six characters hold the days to contract end
                    ' saved last time; for example, a suffix "045120" gives 45 here and 120 below.
                    ' Text that is not numeric gives 0, which forces a check.
                    DaysAlreadyPassedButton4 =
                        Integer.Parse(
                            FunzioniStringhe.Stringa_Destra(.CurrentUser.License.DataUltimoTestAssistenza, 6).
                                Substring(0, 3))
                Catch ex As Exception
                    DaysAlreadyPassedButton4 = 0
                End Try

                'recupero il valore dell'ultimo controllo e controllo eventuali cosazzi
                If DaysAlreadyPassedButton4 < 0 Then
                    DaysAlreadyPassedButton4 = 0
                End If
                ' The last three characters hold the NextDaysControlButton4 saved last time. This
                ' parse is not inside a Try, so text that is not numeric throws out of the method.
                NextDaysControlButton4 =
                    Integer.Parse(FunzioniStringhe.Stringa_Destra(.CurrentUser.License.DataUltimoTestAssistenza, 3))
            End If

            'cambioa la data in modo che non venga utilizzata una data futura
            If CurrentDateButton4 > Now Then
                ' A stored check date later than now sets the value to 0, which forces a check
                ' below.
                DaysAlreadyPassedButton4 = 0
            End If

            ' The fewer days that remained at the last check, the sooner the service is queried
            ' again. Under 10 it is queried always; under 30 after more than 5 days; under 60
            ' after more than 10; under 120 after more than 20; otherwise after more than 40. For
            ' example, 45 days remaining with the last check 12 days ago raises the alert.
            Select Case DaysAlreadyPassedButton4
                Case Is < 10
                    Alert = True
                Case Is < 30
                    If DateDiff(DateInterval.Day, CurrentDateButton4, Now) > 5 Then
                        Alert = True
                    End If
                Case Is < 60
                    If DateDiff(DateInterval.Day, CurrentDateButton4, Now) > 10 Then
                        Alert = True
                    End If
                Case Is < 120
                    If DateDiff(DateInterval.Day, CurrentDateButton4, Now) > 20 Then
                        Alert = True
                    End If
                Case Else
                    If DateDiff(DateInterval.Day, CurrentDateButton4, Now) > 40 Then
                        Alert = True
                    End If
            End Select

            ' Without an alert, no request is made, the record is left unchanged and the method
            ' returns True.
            If Alert Then
                'se è un aggiornamento
                Dim isUpdate As Boolean = True
                'recupero i serialNumber dell'hard disk e della scheda madre
                Dim SerialNumbers As List(Of String) = GetSerialNumbers()
                'stringa base per il controllo di assistenza
                Dim StringaWeb As String = "http://shop.example/verificaassistenza.php?user=" &
                                           .CurrentUser.Mail.ToLower

                ' Only the mb= and hd= entries that have text after the prefix become query
                ' parameters. The user= entry from GetSerialNumbers matches neither prefix and is
                ' not sent.
                For Each StringaAppoggio In SerialNumbers
                    If StringaAppoggio.StartsWith("mb=") Then
                        If StringaAppoggio.Length > 3 Then StringaWeb &= "&" & StringaAppoggio
                    ElseIf StringaAppoggio.StartsWith("hd=") Then
                        If StringaAppoggio.Length > 3 Then StringaWeb &= "&" & StringaAppoggio
                    End If
                Next

                'carico la stringa esplicativa del contratto e capisco quanti giorni mancano alla scadenza del contratto di manutenzione
                Dim ProgObj As New WEBhtml(StringaWeb & "&software=" & .Constants.Application.NomeSoftware & "&release=" _
                                           & .Constants.Application.Release)
                ' Blocks the calling thread, polling IsReady with an empty loop until the request
                ' finishes.
                Do While Not ProgObj.IsReady
                Loop

                Dim StringaControllo As String
                If IsNothing(ProgObj.Exception) Then
                    StringaControllo = ProgObj.GetHtml.Trim
                Else
                    ' A failed request returns False before anything is written, so the stored
                    ' record keeps its old values.
                    Return False
                End If

                'se la stringa di controllo inizia con il nome del software, dopo si va a capo ed in seguito
                'ci sono le informazioni, allora tolgo il nome del software
                If StringaControllo.StartsWith(.Constants.Application.NomeSoftware) Then
                    ' Drops the software name plus the two characters of the line break that
                    ' follows it, leaving only the data.
                    StringaControllo = StringaControllo.Substring(.Constants.Application.NomeSoftware.Length + 2)
                End If

                'se l'utente non ha acquistato nessuna assistenza,
                If StringaControllo = "NO SOFTWARE" OrElse StringaControllo = "NO USER" Then
                    'se ho scaricato l'aggiornamento allora rimetto il precedente setup per l'utente
                    If FunzioniFiles.File.TestaEsistenza(.MainDirectory & "\fi.txt") Then
                        ' The marker is overwritten with "OK" and then deleted before returning
                        ' False.
                        System.IO.File.WriteAllText(.MainDirectory & "\fi.txt", "OK")
                        FunzioniFiles.File.Delete(.MainDirectory & "\fi.txt")
                    End If
                    Return False
                End If

                If isUpdate AndAlso StringaControllo.Length > 0 Then
                    Dim ContoSplit As Integer = 0
                    Dim TempMese As Integer
                    Dim tempAnno As Integer

                    For Each StringaSplit As String In StringaControllo.Split("-"c)
                        Select Case ContoSplit

                            Case 0
                                TempMese = Integer.Parse(StringaSplit)
                            Case 1
                                tempAnno = Integer.Parse(StringaSplit)
                            Case 2
                                If StringaSplit.ToUpper.StartsWith("REDIRECT") Then
                                    Dim RedirectUrl As String = StringaControllo.Split("-"c)(2).Substring(9)
                                    If RedirectUrl.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse
                                       RedirectUrl.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
                                        Process.Start(RedirectUrl)
                                    End If
                                End If
                        End Select
                        ContoSplit += 1
                    Next

                    ' The contract ends on the last day of the replied month; for example, month 4
                    ' ends on day 30. A month or year outside the valid range makes the Date
                    ' constructor throw.
                    DateFineValiditaFromButton4 = New Date(tempAnno, TempMese, Date.DaysInMonth(tempAnno, TempMese))
                    Dim NewDaysToEndContract As Integer = CInt(DateDiff(DateInterval.Day, Now(), DateFineValiditaFromButton4))

                    ' An expired contract stores 0 days and makes the method return False.
                    If NewDaysToEndContract < 0 Then
                        'segno che non ho il contratto di manutenzione

                        NewDaysToEndContract = 0
                        ResetTrialInstallDate = False
                    ElseIf NewDaysToEndContract > 120 Then
                        ' With more than 120 days left, no message is shown and the schedule value
                        ' goes back to 300.
                        NextDaysControlButton4 = 300
                    Else
                        Dim Messaggio As String
                        Dim NewNextDaysControl As Boolean = False

                        Messaggio = "Il tuo contratto di manutenzione scadrà fra " & NewDaysToEndContract.ToString &
                                    " giorni." & Environment.NewLine & Environment.NewLine &
                                    "Per poter continuare a ricevere gratuitamente gli aggiornamenti di " &
                                    .Constants.Application.NomeSoftware &
                                    " e il supporto via email, devi rinnovare il contratto di manutenzione e supporto." &
                                    Environment.NewLine & Environment.NewLine &
                                    "Vuoi collegarti ora al sito per il rinnovo o per maggiori informazioni?"

                        ' The prompt appears only when the days left fall to or below the next
                        ' band under the last saved value, and the shown count becomes the new
                        ' saved value. For example, with 300 saved and 85 days left, the user is
                        ' prompted and 85 is saved. A later check at 80 days falls in the "> 60"
                        ' band, where 80 is not at or below 60, so no prompt appears. At 55 days
                        ' the user is prompted again. Below 30, each further drop prompts.
                        Select Case NextDaysControlButton4
                            Case Is > 90
                                If NewDaysToEndContract <= 90 Then
                                    NextDaysControlButton4 = NewDaysToEndContract
                                    NewNextDaysControl = True
                                End If
                            Case Is > 60
                                If NewDaysToEndContract <= 60 Then
                                    NextDaysControlButton4 = NewDaysToEndContract
                                    NewNextDaysControl = True
                                End If
                            Case Is > 30
                                If NewDaysToEndContract <= 30 Then
                                    NextDaysControlButton4 = NewDaysToEndContract
                                    NewNextDaysControl = True
                                End If
                            Case Is > NewDaysToEndContract
                                NextDaysControlButton4 = NewDaysToEndContract
                                NewNextDaysControl = True
                        End Select

                        ' Answering Yes opens the renewal page built by ConfigurazioniSoftware for
                        ' this license.
                        If NewNextDaysControl AndAlso
                           MessageBox.Show(Messaggio, .DescrizioniInLingua(.Constants.Messages.Attenzione),
                                           MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                           MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                            Process.Start(ConfigurazioniSoftware.GetSoftwareRequestsPage(GestioneLicenza,
                                                                                         RequestTypeEnum.
                                                                                             RinnovoAssistenza))
                        End If
                    End If

                    ' The marker is tested again after the reply. An expired contract keeps it and
                    ' warns the user; a valid one removes it so later calls no longer force a
                    ' check through it.
                    If FunzioniFiles.File.TestaEsistenza(.MainDirectory & "\fi.txt") AndAlso
                        System.IO.File.ReadAllText(.MainDirectory & "\fi.txt").ToLower = "td" Then
                        Me.HasCompleteSetupTest = True

                        If Not ResetTrialInstallDate Then
                            ' Decodes the trial's stored install date, adds one minute and encodes
                            ' it again with the same control type before it is saved.
                            .CurrentUser.Trial.DataInstallazione =
                                GestioneLicenza.DataToControlString(
                                    DateAdd(DateInterval.Minute, 1,
                                            GestioneLicenza.ControlStringToData(.CurrentUser.Trial.DataInstallazione,
                                                                                Licenza.TipoDalmenoControl.
                                                                                    DataAttivazione)),
                                    Licenza.TipoDalmenoControl.DataAttivazione)
                            .CurrentUser.Trial.Write()
                            If MessageBox.Show("Hai Scaricato un Aggiornamento ma NON hai più Diritto al Contratto di Manutenzione!" &
                                               Environment.NewLine & "Per Utilizzare Nuovamente il Software Devi Rinnovare il Contratto!!!" &
                                               Environment.NewLine & Environment.NewLine &
                                               "Vuoi collegarti ora al sito per il rinnovo o per maggiori informazioni?",
                                               .DescrizioniInLingua(.Constants.Messages.Attenzione),
                                               MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                               MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                                Process.Start(ConfigurazioniSoftware.GetSoftwareRequestsPage(GestioneLicenza,
                                                                                             RequestTypeEnum.
                                                                                                 RinnovoAssistenza))
                            End If
                        Else
                            ' Overwrites the marker with "OK" and then deletes it.
                            System.IO.File.WriteAllText(.MainDirectory & "\fi.txt", "OK")
                            FunzioniFiles.File.Delete(.MainDirectory & "\fi.txt")
                        End If
                    End If

                    ' The new record is today's encoded date followed by the days to contract end
                    ' and the schedule value, each padded to three digits. For example, 45 and 300
                    ' give the suffix "045300", the layout read back at the start.
                    .CurrentUser.License.DataUltimoTestAssistenza =
                        GestioneLicenza.DataToControlString(Now.Date, Licenza.TipoDalmenoControl.DataControlloAssistenza) &
                        NewDaysToEndContract.ToString.PadLeft(3, "0"c) & NextDaysControlButton4.ToString.PadLeft(3, "0"c)

                    .CurrentUser.License.Write()
                End If

            End If

            Return ResetTrialInstallDate
        End With
    End Function

    ''' <summary>
    ''' Queries WMI for motherboard and disk serial numbers and returns three strings in this order:
    ''' user=, mb= and hd=. Each serial is trimmed and has "&amp;" replaced by "%26" for use in a
    ''' query string. Serials from several boards or disks are joined with no separator. Any WMI
    ''' error is swallowed, which leaves the entry as the prefix alone.
    ''' </summary>
    Private Function GetSerialNumbers() As List(Of String)
        Dim SerialNumbers As New List(Of String)

        Dim mos As New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
        Dim Utentestring As String = "user="
        Dim MBstring As String = "mb="
        Dim HDstring As String

        Try
            For Each mbo As ManagementObject In mos.Get()
                MBstring &= mbo("SerialNumber").ToString.Trim.Replace("&", "%26")
                Utentestring &= mbo("SerialNumber").ToString.Trim.Replace("&", "%26")
            Next
        Catch ex As Exception
        End Try

        ' The disk query names the root\CIMV2 namespace explicitly; the board query above uses the
        ' searcher's default scope.
        mos = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_DiskDrive")
        HDstring = "hd="

        Try
            For Each mo As ManagementObject In mos.Get()
                HDstring &= mo("SerialNumber").ToString.Trim.Replace("&", "%26")
                Utentestring &= mo("SerialNumber").ToString.Trim.Replace("&", "%26")
            Next
        Catch ex As Exception
        End Try

        SerialNumbers.Add(Utentestring)
        SerialNumbers.Add(MBstring)
        SerialNumbers.Add(HDstring)

        Return SerialNumbers
    End Function
End Class
