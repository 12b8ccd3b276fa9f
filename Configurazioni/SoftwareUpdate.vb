' Asks a web service for the latest release of the software and, when it differs from the running
' one, asks the user and opens update pages in the browser. CheckForNewUpdates decides from the
' days since the last recorded check whether to contact the server. TestAggiornamento makes the
' request and shows the dialogs, and Salva_TestAggiornamento records the check time in the
' options. The result is the _HasUpdates field, which only TestAggiornamento sets.
' ConfigurazioniSoftware must be set first, since the texts, constants, user and options all come
' from it.
Imports Microsoft.VisualBasic.FileIO
Imports SystemIO = System.IO
Imports FunzioniComuni

Public Class SoftwareUpdate


#Region "Private"
    '*****************************************************************************************
    '*** Le seguenti variabili vengono settate nel costrutture della classe
    '*** principale e vengno loro inviate al momento della creazione della istanza della classe
    '*****************************************************************************************
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly FunzioniFiles As New GestioneFiles
    Private ReadOnly FunzioniWeb As New GestioneWeb
#End Region

    '*********************************************************************************************
    '** Properties
    '**********************************************************************************************
#Region "Properties"
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return Me._ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            Me._ConfigurazioniSoftware = value
        End Set
    End Property
    ''' <summary>
    ''' Set to True only when the user accepts an update; nothing here resets it, so later calls on
    ''' the same instance keep returning True.
    ''' </summary>
    Private _HasUpdates As Boolean = False
#End Region

    '*********************************************************************************************
    '*****************************  PROCEDURE E FUNZIONI  ****************************************
    '*********************************************************************************************

#Region "Public"

    ''' <summary>
    ''' Se richiamato con ForceCheck True forza il check della release corrente del software, altrimenti,
    ''' se la versione precedente è già verificata di recente, esce automaticamente
    ''' </summary>
    ''' <param name="ForceCheck"></param>
    ''' <remarks></remarks>
    Public Function CheckForNewUpdates(Optional ByVal ForceCheck As Boolean = False) As Boolean
        ' Any exception raised inside is caught and ignored, and the method then returns the
        ' current _HasUpdates.
        Try
            ' A forced check skips both the age test and the site availability test; the check
            ' date is stored only when the server answered.
            If ForceCheck Then
                If TestAggiornamento() Then
                    Salva_TestAggiornamento()
                End If

            Else
                ' Whole days since the last stored check. Over 180 days the check is required;
                ' from 11 to 180 days it runs silently, and only if the site is reachable; at 10
                ' days or less nothing happens. For example, a last check 30 days ago falls in the
                ' middle band.
                Dim giorni As Long = DateDiff(DateInterval.Day, Me.ConfigurazioniSoftware.CurrentOptions.DataTestAggiornamenti, Now)
                If giorni > 180 Then
                    If FunzioniWeb.WebSiteIsAvailable Then
                        If TestAggiornamento() Then
                            Salva_TestAggiornamento()
                        End If
                    Else
                        With Me.ConfigurazioniSoftware
Testrelease:
                            ' While the site is unreachable, the user is asked whether to retry.
                            ' Each failed retry shows a connection error and jumps back to this
                            ' question, so the loop ends only when the user answers No or the site
                            ' responds.
                            If MessageBox.Show(.DescrizioniInLingua(179) & Environment.NewLine & .DescrizioniInLingua(180) & Environment.NewLine & Environment.NewLine & .DescrizioniInLingua(181), .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                                If FunzioniWeb.WebSiteIsAvailable Then
                                    If TestAggiornamento() Then
                                    Else
                                        ' Shown when the site responded but the release request
                                        ' failed.
                                        MessageBox.Show(.DescrizioniInLingua(261), .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                                    End If
                                Else
                                    MessageBox.Show(.DescrizioniInLingua(.Constants.Messages.Connessione), .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    GoTo Testrelease
                                End If
                            End If
                        End With
                        ' The check date is stored here whatever the user answered, so the
                        ' required-check prompt does not return until another 180 days have
                        ' passed.
                        Salva_TestAggiornamento()
                    End If
                Else
                    If giorni > 10 AndAlso FunzioniWeb.WebSiteIsAvailable Then
                        If TestAggiornamento() Then
                            Salva_TestAggiornamento()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return _HasUpdates
    End Function


    Private Function TestAggiornamento() As Boolean
        ' Requests the current release for this software's name; the trimmed response text is
        ' taken as the release string.
        Dim WEBact As New WEBhtml("http://" & "shop." & "softwarehouse.example" & "/getrelease.php?software=" & Me.ConfigurazioniSoftware.Constants.Application.NomeSoftware)
        ' Spins until WEBact reports ready, holding the calling thread the whole time.
        Do
        Loop Until WEBact.IsReady
        Dim releaseweb As String
        ' A request error returns False, which callers take as an incomplete check, so they do not
        ' store the date.
        If Not IsNothing(WEBact.Exception) Then
            Return False
        Else
            releaseweb = WEBact.GetHtml.Trim
        End If

        With Me.ConfigurazioniSoftware
            ' Plain string inequality: any different text, older or newer, counts as an available
            ' update.
            If .Constants.Application.Release <> releaseweb Then
                If MessageBox.Show(.DescrizioniInLingua(182) & Environment.NewLine & .DescrizioniInLingua(183), .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    MessageBox.Show(.DescrizioniInLingua(184) & Environment.NewLine & .DescrizioniInLingua(185), .DescrizioniInLingua(.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    ' The localized page opens only for Italian; the update request below opens
                    ' for every language.
                    If .CurrentOptions.LinguaUtente = "ITALIANO" Then
                        Process.Start("http://" & .Constants.Site.WebUrl & "/it/" & .Constants.Application.NomeSoftware & "-aggiornamenti.htm?&Email=" & Uri.EscapeDataString(.CurrentUser.Mail) & "&Rel=" & Uri.EscapeDataString(.Constants.Application.Release & "to" & releaseweb))
                    End If


                    Dim sb As New System.Text.StringBuilder
                    sb.Append("http://" & .Constants.Site.WebUrl & "/update.php?")
                    sb.Append("p=" & .Constants.Application.NomeSoftware)
                    sb.Append("&Email=" & Uri.EscapeDataString(.CurrentUser.Mail))
                    ' The user's mail and the release pair are escaped with Uri.EscapeDataString;
                    ' running release A and web release B give Rel=AtoB.
                    sb.Append("&Rel=" & Uri.EscapeDataString(.Constants.Application.Release & "to" & releaseweb))

                    Process.Start(sb.ToString)

                    _HasUpdates = True
                End If
            End If
        End With

        ' True means the server answered, whether or not an update was found or accepted, so the
        ' caller records the check date.
        Return True
    End Function

    Private Sub Salva_TestAggiornamento()
        ' The current time becomes the new reference for the day count, and Save persists it at
        ' once.
        Me.ConfigurazioniSoftware.CurrentOptions.DataTestAggiornamenti = Now
        Me.ConfigurazioniSoftware.CurrentOptions.Save()
    End Sub
#End Region

End Class
