Imports Xunit
Imports Configurazioni
Imports Gestionale.Tests.ModuliGuida

''' <summary>Opzioni generali e banche (Parametri), opzioni avanzate (Parametri_Advanced), come li apre il menu.</summary>
Public Class OpzioniTests

    ''' <summary>
    ''' Shown non-modally, so the form's load code runs and the test can then read and set its
    ''' private controls while the form stays open.
    ''' </summary>
    Private Shared Function Apri(ByVal cs As ConfigurazioniSoftware) As Opzioni.Parametri
        Apri = New Opzioni.Parametri With {.ConfigurazioniSoftware = cs}
        Apri.Show()
    End Function

    ''' <summary>
    ''' A fresh Configurazioni.Opzioni is loaded through cs, so the assertions check what the form
    ''' saved rather than the values still held by the form.
    ''' </summary>
    Private Shared Function Riletti(ByVal cs As ConfigurazioniSoftware) As Configurazioni.Opzioni
        Riletti = New Configurazioni.Opzioni With {.ConfigurazioniSoftware = cs}
        Riletti.Load()
    End Function

    ''' <summary>
    ''' Each saved bank becomes "Descrizione IBAN" in load order, for example "Banca Uno IT01".
    ''' </summary>
    Private Shared Function Banche(ByVal cs As ConfigurazioniSoftware) As IEnumerable(Of String)
        Return New Configurazioni.Banche With {.ConfigurazioniSoftware = cs}.Load.Select(Function(b) b.Descrizione & " " & b.IBAN)
    End Function

    <Fact>
    Public Sub OpzioneEBancheSalvateEliminateRilette()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim f As Opzioni.Parametri = Apri(cs)
        ' The original text is kept so it can be put back after the blank value has been rejected.
        Dim Testo As String = Campo(Of Control)(f, "txtTestoFattura").Text
        Campo(Of Control)(f, "txtTestoFattura").Text = " "
        ' A text of a single space must be refused: pressing OK produces exactly one message,
        ' answered OK, and its text contains language description 162. Single fails if zero or
        ' several messages appear.
        Assert.Contains(cs.DescrizioniInLingua(162), Messaggi(DialogResult.OK, Sub() Campo(Of Button)(f, "btnOK").PerformClick()).Single)
        Campo(Of Control)(f, "txtTestoFattura").Text = Testo
        Campo(Of Control)(f, "txtValuta").Text = "CHF"
        ' Rows.Add fills the columns in order. The first column is left DBNull and the others get
        ' a description and an IBAN.
        Campo(Of DataTable)(f, "dtBanche").Rows.Add(DBNull.Value, "Banca Uno", "IT01")
        Campo(Of DataTable)(f, "dtBanche").Rows.Add(DBNull.Value, "Banca Due", "IT02")
        Campo(Of Button)(f, "btnOK").PerformClick()
        Assert.Equal("CHF", Riletti(cs).Valuta)
        Assert.Equal({"Banca Uno IT01", "Banca Due IT02"}, Banche(cs))

        ' Una banca eliminata nella griglia sparisce da Banche.xml.
        Dim g As Opzioni.Parametri = Apri(cs)
        ' Row 0 is Banca Uno because it was added first. The delete cell asks for confirmation,
        ' and Messaggi answers Yes.
        Messaggi(DialogResult.Yes, Sub() ClicCella(Campo(Of MyDataGrid)(g, "gridBanche"), Campo(Of Object)(g, "gridBanche_colDeleteRow"), 0))
        Campo(Of Button)(g, "btnOK").PerformClick()
        Assert.Equal({"Banca Due IT02"}, Banche(cs))
    End Sub

    <Fact>
    Public Sub OpzioniAvanzateSalvateERilette()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim f As Opzioni.Parametri = Apri(cs)
        ' The handler runs inside the modal loop of Parametri_Advanced. It edits the controls kept
        ' in the form's "Campi" dictionary, keyed by option name, and its OK closes the dialog so
        ' the btnAvanzate click can return.
        ConFinestra(Of Opzioni.Parametri_Advanced)(Sub(a)
                                                        Dim Campi = Campo(Of Dictionary(Of String, Control))(a, "Campi")
                                                        Campi("DicituraIvaStandard").Text = "Esente art. 10"
                                                        Campi("CopieProforma").Text = "3"
                                                        DirectCast(Campi("ProformaStampaSoloTotale"), CheckBox).Checked = False
                                                        Campo(Of Button)(a, "btnOK").PerformClick()
                                                    End Sub, Sub() Campo(Of Button)(f, "btnAvanzate").PerformClick())
        ' After the advanced dialog closes, the main options form must still be open.
        Assert.True(f.Visible)
        f.Close()
        With Riletti(cs)
            Assert.Equal("Esente art. 10", .DicituraIvaStandard)
            Assert.Equal(3, .CopieProforma)
            Assert.False(.ProformaStampaSoloTotale)
        End With
    End Sub

End Class
