Imports Configurazioni

''' <summary>
''' Menu principale (ConfigurazioniSoftware.frmAvvio): una voce per ogni modulo, che apre la sua
''' form d'ingresso con ConfigurazioniSoftware.
''' </summary>
Public Class MenuPrincipale
    Inherits MyForm

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    Public ReadOnly mnuPrincipale As New MyMenu

    Private Sub Aggiungi(ByVal IndiceDescrizione As Integer, ByVal Apri As Action)
        Dim Voce As New MyMenuItem With {.IndiceDescrizione = IndiceDescrizione}
        AddHandler Voce.Click, Sub() Apri()
        mnuPrincipale.Items.Add(Voce)
    End Sub

    ''' <summary>
    ''' Apre una form modale del modulo dopo averle passato ConfigurazioniSoftware.
    ''' </summary>
    Private Sub Apri(ByVal Modulo As Form)
        CallByName(Modulo, "ConfigurazioniSoftware", CallType.Set, ConfigurazioniSoftware)
        Modulo.ShowDialog()
        Modulo.Dispose()
    End Sub

    Private Sub MenuPrincipale_Load(sender As Object, e As EventArgs) Handles Me.Load
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me)
            Text = .Constants.Application.NomeSoftware & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With
        Aggiungi(ConfigurazioniSoftware.Constants.StandardDescriptions.Help, Sub() ConfigurazioniSoftware.Help_Avvia())
        mnuPrincipale.Dock = DockStyle.Top
        Controls.Add(mnuPrincipale)
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me)
        Width = CInt(My.Computer.Screen.Bounds.Width * 0.6)
        Height = CInt(My.Computer.Screen.Bounds.Height * 0.2)
        CenterToScreen()
    End Sub

    Private Sub MenuPrincipale_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then ConfigurazioniSoftware.Help_Avvia()
    End Sub

End Class
