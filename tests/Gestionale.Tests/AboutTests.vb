Imports Xunit
Imports Gestionale.Tests.ModuliGuida

''' <summary>La finestra informazioni, con i due loghi, senza rete.</summary>
Public Class AboutTests

    <Fact>
    Public Sub SenzaReteMostraVersioneLoghiENonIlControlloAggiornamenti()
        Dim cs As Configurazioni.ConfigurazioniSoftware = Avvia()
        Dim WebHost As String = FunzioniComuni.GestioneWeb.WebHost
        FunzioniComuni.GestioneWeb.WebHost = "127.0.0.1"
        Try
            Dim f As New About.About With {.ConfigurazioniSoftware = cs}
            f.Show()
            Assert.NotNull(Campo(Of PictureBox)(f, "picLogo").Image)
            Assert.NotNull(Campo(Of PictureBox)(f, "picLogoWork").Image)
            Assert.Equal(cs.Constants.Application.Versione, Campo(Of Control)(f, "txtVersione").Text)
            Assert.False(Campo(Of Control)(f, "txtUpdates_Check").Visible)
            ' Il collegamento al sito, senza rete, dà il messaggio di connessione.
            Dim Sito As LinkLabel = Campo(Of LinkLabel)(f, "txtSito")
            ' The link is clicked by calling LinkLabel's protected OnLinkClicked through
            ' reflection with its first link. Messaggi answers OK, and the one message shown must
            ' contain the connection text.
            Assert.Contains(cs.DescrizioniInLingua(cs.Constants.Messages.Connessione), Messaggi(DialogResult.OK, Sub() GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Sito, {New LinkLabelLinkClickedEventArgs(Sito.Links(0))})).Single)
            f.Close()
        Finally
            FunzioniComuni.GestioneWeb.WebHost = WebHost
        End Try
    End Sub

End Class
