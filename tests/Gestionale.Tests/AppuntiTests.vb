Imports Xunit
Imports Configurazioni
Imports Gestionale.Tests.ModuliGuida

''' <summary>Gestione appunti dal menu; segnalazione degli appunti scaduti all'avvio.</summary>
Public Class AppuntiTests

    ''' <summary>
    ''' Letti reads one month, passing Giorno's month as both bounds together with its year, so a
    ''' date spread needs one call per month.
    ''' </summary>
    Private Shared Function Letti(ByVal cs As ConfigurazioniSoftware, ByVal Giorno As Date) As List(Of AppuntoClass)
        Return New Configurazioni.Appunti With {.ConfigurazioniSoftware = cs}.Load(Giorno.Month, Giorno.Month, Giorno.Year, True)
    End Function

    <Fact>
    Public Sub AppuntoScrittoSalvatoERiletto()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim f As New Appunti.Gestione With {.ConfigurazioniSoftware = cs}
        f.Show()
        ' Visualizza fills the grid. Row 0 is then edited through the underlying DataTable instead
        ' of the grid cells.
        Campo(Of Button)(f, "btnVisualizza").PerformClick()
        With Campo(Of DataTable)(f, "dtAppuntiGrid").Rows(0)
            .Item("Nota") = "Chiamare Rossi"
            .Item("DataSegnalazione") = Today
        End With
        Toolbar(f, "SALVA")
        f.Close()
        ' Single fails if the save wrote anything besides the one note.
        Dim Letto As AppuntoClass = Letti(cs, Today).Single
        Assert.Equal("Chiamare Rossi", Letto.Nota)
        Assert.True(Letto.DaSegnalare)
        Assert.Equal(Today, Letto.DataSegnalazione)
    End Sub

    ''' <summary>
    ''' All'avvio il menu segnala gli appunti dovuti (non quelli futuri); la scelta data a ciascuno
    ''' (non riproporre, domani, un giorno scelto) è salvata alla chiusura.
    ''' </summary>
    <Fact>
    Public Sub SegnalazioneAllAvvioRiproponeLeDate()
        Dim cs As ConfigurazioniSoftware = Avvia()
        ' A date five days ahead is the custom date given to the third note.
        Dim Scelto As Date = Today.AddDays(5)
        Call New Configurazioni.Appunti With {.ConfigurazioniSoftware = cs}.Save(New List(Of AppuntoClass) From {
            New AppuntoClass With {.Nota = "Zero", .DataSegnalazione = Today, .DaSegnalare = True},
            New AppuntoClass With {.Nota = "Uno", .DataSegnalazione = Today, .DaSegnalare = True},
            New AppuntoClass With {.Nota = "Due", .DataSegnalazione = Today, .DaSegnalare = True},
            New AppuntoClass With {.Nota = "Futuro", .DataSegnalazione = Today.AddDays(1), .DaSegnalare = True}})
        Dim Segnalati As New List(Of String)
        Dim Menu As Avvio.MenuPrincipale = DirectCast(cs.frmAvvio, Avvio.MenuPrincipale)
        ' Showing the menu opens one Segnalazione window per due note. The handler picks the combo
        ' option at the note's position: "Zero" gets 0, "Uno" gets 1, and "Due" gets 2 together
        ' with the chosen date.
        ConFinestra(Of Appunti.Segnalazione)(Sub(s)
                                                  Segnalati.Add(s.AppuntoVisualizzato.Nota)
                                                  Dim Scelta As Integer = {"Zero", "Uno", "Due"}.ToList.IndexOf(s.AppuntoVisualizzato.Nota)
                                                  Campo(Of ComboBox)(s, "cmbRiproponi").SelectedIndex = Scelta
                                                  If Scelta = 2 Then Campo(Of DateTimePicker)(s, "txtRiproponiData").Value = Scelto
                                                  Campo(Of Button)(s, "btnOK").PerformClick()
                                              End Sub, Sub() Menu.Show())
        Menu.Close()
        ' The note dated tomorrow is not shown, so only the three notes due today appear, in the
        ' order saved.
        Assert.Equal({"Zero", "Uno", "Due"}, Segnalati)

        ' Today, tomorrow and today+5 can fall in different months near a month end. Each distinct
        ' first-of-month is therefore read and the results merged.
        Dim Mesi = {Today, Today.AddDays(1), Scelto}.Select(Function(d) New Date(d.Year, d.Month, 1)).Distinct
        Dim Tutti = Mesi.SelectMany(Function(m) Letti(cs, m)).ToList
        ' Da gives the dates of notes still flagged for signalling. An empty result means the note
        ' will not be proposed again.
        Dim Da = Function(Nota As String) Tutti.Where(Function(a) a.Nota = Nota AndAlso a.DaSegnalare).Select(Function(a) a.DataSegnalazione).ToArray
        Assert.Empty(Da("Zero"))
        Assert.Equal({Today.AddDays(1)}, Da("Uno"))
        Assert.Equal({Scelto}, Da("Due"))
        Assert.Equal({Today.AddDays(1)}, Da("Futuro"))
    End Sub

End Class
