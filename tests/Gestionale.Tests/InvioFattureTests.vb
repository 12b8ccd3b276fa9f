Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports Xunit
Imports Configurazioni
Imports Gestionale.Tests.ModuliGuida

''' <summary>
''' Fatture per e-mail (InviaEmail, con gli allegati di InviaEmail_Allegati) a un server SMTP su 127.0.0.1 scritto qui, e XML della
''' fattura elettronica (FattureElettroniche), con le form aperte come le apre il menu della fatturazione.
''' </summary>
Public Class InvioFattureTests

    ''' <summary>Server SMTP minimo: una connessione alla volta; tiene il testo di ogni messaggio.</summary>
    Private NotInheritable Class ServerSmtp
        Implements IDisposable
        ''' <summary>
        ''' Port 0 lets the OS choose the port; the constructor reads it back into Porta for the
        ''' form's port field.
        ''' </summary>
        Private ReadOnly Ascolto As New TcpListener(IPAddress.Loopback, 0)
        ''' <summary>
        ''' Written by the background thread under SyncLock and read by the test after the send
        ''' finishes.
        ''' </summary>
        Public ReadOnly Messaggi As New List(Of String)
        Public ReadOnly Porta As Integer

        Sub New()
            Ascolto.Start()
            Porta = CType(Ascolto.LocalEndpoint, IPEndPoint).Port
            ' A background thread, so a listener still blocked in Accept cannot keep the test
            ' process alive.
            Call New Threading.Thread(AddressOf Servi) With {.IsBackground = True}.Start()
        End Sub

        ''' <summary>
        ''' Serves clients one after another. It sends the 220 greeting, answers each command with
        ''' 250, counts RCPT lines, refuses DATA with 503 until a recipient is given, and ends the
        ''' session on QUIT or when the client closes. Dispose stops the listener, which makes
        ''' AcceptTcpClient throw, and the empty Catch then ends the thread.
        ''' </summary>
        Private Sub Servi()
            Try
                Do
                    Using c = Ascolto.AcceptTcpClient(), s = c.GetStream(), r As New StreamReader(s), w As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                        w.WriteLine("220 localhost")
                        ' Destinatari is declared per connection, so a new session starts with no
                        ' recipients.
                        Dim Riga = r.ReadLine(), Destinatari = 0
                        Do While Riga IsNot Nothing AndAlso Not Riga.ToUpper.StartsWith("QUIT")
                            If Riga.ToUpper.StartsWith("RCPT") Then Destinatari += 1
                            If Riga.ToUpper = "DATA" AndAlso Destinatari = 0 Then
                                w.WriteLine("503 nessun destinatario")
                            ElseIf Riga.ToUpper = "DATA" Then
                                w.WriteLine("354 fine con .")
                                Dim Testo As New Text.StringBuilder
                                Riga = r.ReadLine()
                                ' The message ends at a line holding only "."; the lines before it
                                ' are stored as they were received.
                                Do Until Riga = "."
                                    Testo.AppendLine(Riga)
                                    Riga = r.ReadLine()
                                Loop
                                SyncLock Messaggi
                                    Messaggi.Add(Testo.ToString)
                                End SyncLock
                                w.WriteLine("250 ok")
                            Else
                                w.WriteLine("250 ok")
                            End If
                            Riga = r.ReadLine()
                        Loop
                        w.WriteLine("221 fine")
                    End Using
                Loop
            Catch
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Ascolto.Stop()
        End Sub
    End Class

    ' Allegati di un messaggio MIME: nome del file → contenuto (base64 decodificato).
    Private Shared Function Allegati(ByVal Messaggio As String) As Dictionary(Of String, Byte())
        ' Each match starts at a name= header parameter (quoted or not), skips the rest of that
        ' part's header lines up to the blank line, then captures base64 text and line breaks up
        ' to the first other character, such as the "--" of the next boundary. GroupBy keeps the
        ' first part for each name, and whitespace is removed before decoding because base64
        ' bodies are split into lines.
        Return Regex.Matches(Messaggio, "name=""?([^""\r\n;]+)""?[^\r\n]*\r?\n(?:[^\r\n]+\r?\n)*\r?\n([A-Za-z0-9+/=\r\n]+)").Cast(Of Match).
            GroupBy(Function(m) m.Groups(1).Value).ToDictionary(Function(g) g.Key, Function(g) Convert.FromBase64String(Regex.Replace(g.First.Groups(2).Value, "\s", "")))
    End Function

    Private Shared Function TestoPdf(ByVal Contenuto As Byte()) As String
        ' Runs pdftotext from PATH with -layout, with "-" as output so the text comes back on
        ' standard output.
        Dim f = Path.GetTempFileName()
        File.WriteAllBytes(f, Contenuto)
        Using p = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & f & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd()
        End Using
    End Function

    ' I dati della ditta (DatiUtente.xml) scritti con User.Write, come li fornisce chi prova il programma.
    Private Shared Sub DatiDitta(ByVal cs As ConfigurazioniSoftware)
        ' Write saves the company data; the test that restarts the program reads RagioneSociale
        ' back.
        With cs.CurrentUser
            .RagioneSociale = "Ditta Prova Srl" : .PartitaIva = "01234567890" : .Indirizzo = "Via Roma 1" : .CAP = "10100" : .Citta = "Torino" : .Provincia = "TO"
            .Write()
        End With
    End Sub

    ' Un cliente (codice progressivo) e le sue fatture di marzo 2024 con i totali dati.
    Private Shared Function Cliente(ByVal cs As ConfigurazioniSoftware, ByVal Nome As String, ByVal Mail As String, ByVal Amministratore As Integer, ByVal ParamArray Totali() As Double) As ClienteClass
        ' Saves the client before its Codice is read, since each invoice uses that code.
        Cliente = New ClienteClass With {.RagioneSociale = Nome, .MailFatture = Mail, .AmministratoreID = Amministratore, .PartitaIVA = "09876543210", .Indirizzo = "Via Po 3", .CAP = "10123", .Citta = "Torino", .Provincia = "TO"}
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(Cliente)
        Dim Archivio As New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}
        For Each Totale In Totali
            ' The number is the count of March invoices already stored plus one, so it runs on
            ' across clients in call order: Rossi 122 and 244 get 1 and 2, then Bianchi 61 gets 3.
            ' Math.Min keeps the day at 31 or less, so a 99th invoice still falls in March.
            Dim Numero = Archivio.Load(New Date(2024, 3, 1), New Date(2024, 3, 31)).Count + 1
            ' The net amount is the total divided by 1.22 and the VAT is the rest: 122 gives 100 +
            ' 22, all on one 22% line with VAT code 1.
            Archivio.Save(New List(Of DocumentoClass) From {New DocumentoClass With {.Data = New Date(2024, 3, Math.Min(Numero, 31)), .ID = Numero, .Numero = Numero, .ClienteCodice = Cliente.Codice,
                .ClienteRagioneSociale = Nome, .ClientePartitaIVA = Cliente.PartitaIVA, .ClienteIndirizzo = Cliente.Indirizzo, .ClienteCAP = Cliente.CAP, .ClienteCitta = Cliente.Citta, .ClienteProvincia = Cliente.Provincia,
                .Imponibile = Totale / 1.22, .ImportoIVA = Totale - Totale / 1.22, .TotaleFattura = Totale, .CorpoFattura = "Manutenzione impianto", .InterventiOrdinari = Totale / 1.22,
                .Importi = New List(Of DocumentoImportoClass) From {New DocumentoImportoClass With {.CodiceIva = 1, .AliquotaIVA = 22, .Imponibile = Totale / 1.22, .ImportoIVA = Totale - Totale / 1.22}}}})
        Next
    End Function

    ' La form dell'invio aperta sul marzo 2024, il raggruppamento scelto (ID 0-3) e Visualizza.
    Private Shared Function Invio(ByVal cs As ConfigurazioniSoftware, ByVal Raggruppamento As Integer) As Fatturazione.InviaEmail
        ' Month, year and grouping must be set before Visualizza, which loads the rows for that
        ' selection.
        Invio = New Fatturazione.InviaEmail With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True}
        Invio.Show()
        Campo(Of ComboBox)(Invio, "panelSelezione_cmbMese").SelectedValue = 3
        Campo(Of Control)(Invio, "panelSelezione_cmbAnno").Text = "2024"
        Campo(Of ComboBox)(Invio, "panelSelezione_cmbRaggruppamento").SelectedValue = Raggruppamento
        Visualizza(Invio)
    End Function

    Private Shared Sub Visualizza(ByVal f As Form)
        ' The click runs inside Messaggi answered with OK, like every click in these tests that
        ' may show a message.
        Messaggi(DialogResult.OK, Sub() Campo(Of Button)(f, "panelSelezione_btnVisualizza").PerformClick())
    End Sub

    ' Le righe della griglia: intestazione, fatture, e-mail.
    Private Shared Function Righe(ByVal f As Form) As String()
        ' Reads the DataView behind the grid, so only rows that pass its filter count. Each row
        ' becomes "heading|invoices|e-mail", for example "Bianchi Srl|3|" when the address is
        ' empty.
        Return Campo(Of DataView)(f, "dvFatture").Cast(Of DataRowView).Select(Function(r) r("Intestazione").ToString & "|" & r("Fatture").ToString & "|" & r("Email").ToString).ToArray
    End Function

    <Fact>
    Public Sub InviaLeFattureDelMesePerClienteConAllegatoEImpostazioniSalvate()
        Dim cs = Avvia()
        Cliente(cs, "Rossi Impianti Srl", "rossi@example.com", 0, 122, 244)
        Cliente(cs, "Bianchi Srl", "", 0, 61)

        ' Dal menu della fatturazione: senza i dati della ditta l'invio è rifiutato (messaggio 268).
        Dim Menu As New Fatturazione.Menu With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True}
        Menu.Show()
        Campo(Of RadioButton)(Menu, "optFattureSend").Checked = True
        ' The company data is not written yet, so the click gives only message 268.
        Assert.Equal({cs.DescrizioniInLingua(268)}, Messaggi(DialogResult.OK, Sub() Campo(Of Button)(Menu, "btnOK").PerformClick()))
        DatiDitta(cs)
        Dim Aperta As Form = Nothing
        ' ConFinestra catches the form the menu opens; a non-null Aperta proves the menu opens
        ' InviaEmail once the company data exists.
        ConFinestra(Of Fatturazione.InviaEmail)(Sub(f)
                                                   Aperta = f
                                                   f.Close()
                                               End Sub, Sub() Campo(Of Button)(Menu, "btnOK").PerformClick())
        Assert.NotNull(Aperta)
        Menu.Close()

        Using Server As New ServerSmtp
            ' Per codice cliente (ID 2): una riga e un PDF per cliente.
            Dim f = Invio(cs, 2)
            ' Grouped by client code, Rossi's invoices 1 and 2 share one row, and Bianchi's e-mail
            ' column is empty.
            Assert.Equal({"Rossi Impianti Srl|1, 2|rossi@example.com", "Bianchi Srl|3|"}, Righe(f))
            ' Visualizza already creates each row's PDF, named after the client code.
            Assert.True(File.Exists(cs.PercorsoFilesPdf & "1.pdf"))
            For Each Campo_Testo In {"panelSmtp_txtDominio|127.0.0.1", "panelSmtp_txtPorta|" & Server.Porta, "panelSmtp_txtSender|ufficio@dittaprova.it",
                                     "panelMessage_txtSubject|Fatture di marzo", "panelMessage_txtBody|Vi inviamo le fatture <<Fattura-NumeroData>> per <<Fattura-Importo>> euro."}
                Campo(Of Control)(f, Campo_Testo.Split("|"c)(0)).Text = Campo_Testo.Split("|"c)(1)
            Next
            ' InviaEmail_Allegati: un allegato in più per tutte le righe.
            Dim Listino = Path.Combine(cs.MainDirectory, "listino.txt")
            File.WriteAllText(Listino, "listino 2024")
            ConFinestra(Of Fatturazione.InviaEmail_Allegati)(Sub(a)
                                                                Campo(Of Control)(a, "txtFiles").Text = Listino
                                                                Campo(Of Button)(a, "btnOK").PerformClick()
                                                            End Sub, Sub() Campo(Of Button)(f, "btnAllegatiMultipli").PerformClick())

            ' Invia a tutti: una e-mail a Rossi con il PDF delle due fatture e il listino; Bianchi, senza indirizzo, è nell'errore.
            Campo(Of Button)(f, "btnSelectAll").PerformClick()
            ' A single message comes back; it starts with text 244 and has exactly one line break,
            ' so it spans two lines.
            Dim Esito = Messaggi(DialogResult.OK, Sub() Campo(Of Button)(f, "btnSendToAll").PerformClick()).Single
            Assert.StartsWith(cs.DescrizioniInLingua(244), Esito)
            Assert.Equal(2, Esito.Split(ChrW(10)).Length)
            ' Only one e-mail reaches the server: Bianchi has no address and is not sent.
            Dim Mail = Server.Messaggi.Single
            ' The regex allows the address with or without angle brackets.
            Assert.Matches("(?m)^To: <?rossi@example.com", Mail)
            Assert.Contains("Subject: Fatture di marzo", Mail)
            Dim Parti = Allegati(Mail)
            ' Keys are sorted because the order of MIME parts is not what is being tested.
            Assert.Equal({"1.pdf", "listino.txt"}, Parti.Keys.OrderBy(Function(k) k))
            Dim Pdf = TestoPdf(Parti("1.pdf"))
            For Each Atteso In {"Rossi Impianti Srl", "122.00", "244.00"}
                Assert.Contains(Atteso, Pdf)
            Next
            Assert.Equal("listino 2024", Text.Encoding.UTF8.GetString(Parti("listino.txt")))
            ' dtFatture keeps Rossi first, so IsSended is True for Rossi's row and False for
            ' Bianchi's.
            Assert.Equal({"True", "False"}, Campo(Of DataTable)(f, "dtFatture").Rows.Cast(Of DataRow).Select(Function(r) r("IsSended").ToString))
            ' Il mese cambiato senza Visualizza: alla chiusura l'invio resta registrato a marzo.
            Campo(Of ComboBox)(f, "panelSelezione_cmbMese").SelectedValue = 4
            f.Close()
            ' Takes the text from "Vi inviamo" up to the first "euro" that follows.
            Dim Corpo = Regex.Match(Mail, "Vi inviamo[\s\S]*?euro").Value
            ' <<Fattura-NumeroData>> expands to the number, text 717 and the short date in the
            ' current culture, for example "1 " + text 717 + " " + 01/03/2024.
            Assert.Contains("1 " & cs.DescrizioniInLingua(717) & " " & New Date(2024, 3, 1).ToShortDateString, Corpo)
            ' <<Fattura-Importo>> is the sum of the row's invoices, 122 + 244 = 366, formatted
            ' with the program's number format.
            Assert.Contains(366.0.ToString(cs.GetFormatoNumeri), Corpo)
        End Using

        ' Dopo un riavvio: impostazioni SMTP (DatiUtente.xml), testi (Parametri.xml) e l'invio registrato.
        Threading.Thread.Sleep(1100)
        ' Inizializza reloads the settings from disk, as a restart would.
        cs = Avvio.Programma.Inizializza()
        Assert.Equal({"127.0.0.1", "ufficio@dittaprova.it", "Ditta Prova Srl"}, {cs.CurrentUser.EmailSend_Dominio, cs.CurrentUser.EmailSend_Sender, cs.CurrentUser.RagioneSociale})
        ' The port was random, so only a positive value is checked.
        Assert.True(cs.CurrentUser.EmailSend_Porta > 0)
        ' SendingEmailSorting keeps the grouping last used, 2 (client code).
        Assert.Equal({"Fatture di marzo", "2"}, {cs.CurrentOptions.MailFattureOggetto, cs.CurrentOptions.SendingEmailSorting.ToString})
        Dim Inviate = New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}.InviiEmail_OpenTable(2024, 3)
        ' One send record for March, with Intestazione_0 holding Rossi's address and IsSended
        ' True.
        Assert.Equal({"rossi@example.com True"}, Inviate.Rows.Cast(Of DataRow).Select(Function(r) r("Intestazione_0").ToString & " " & r("IsSended").ToString))
        ' Riaperta, mostra solo le righe da inviare.
        Dim g = Invio(cs, 2)
        ' After reopening, the grid filters out Rossi's row, which was already sent.
        Assert.Equal({"Bianchi Srl|3|"}, Righe(g))
        ' Seleziona tutte segna solo le righe mostrate: Rossi, già inviato, non riparte senza fattura.
        Campo(Of Button)(g, "btnSelectAll").PerformClick()
        ' dtFatture still holds both rows; Select all sets IsSending only on the shown row
        ' (Bianchi, second), leaving Rossi False.
        Assert.Equal({"False", "True"}, Campo(Of DataTable)(g, "dtFatture").Rows.Cast(Of DataRow).Select(Function(r) r("IsSending").ToString))
        g.Close()
    End Sub

    <Fact>
    Public Sub RaggruppamentiEInvioPerNumeroRegistrato()
        Dim cs = Avvia()
        DatiDitta(cs)
        Dim Amministratori As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        Amministratori.LoadTable()
        ' The administrator goes into both the table (code, name) and the record with the e-mail;
        ' the row for ID 0 uses that e-mail.
        Amministratori.dtArchivio.Rows.Add(1, "Studio Verdi")
        Amministratori.SaveTable()
        Amministratori.Save(New AmministratoreClass With {.Codice = 1, .RagioneSociale = "Studio Verdi", .Mail = "verdi@example.com"})
        ' Aurora and Le Rose belong to administrator 1 and get invoices 1 and 2; Bianchi has none
        ' and gets 3 and 4.
        Cliente(cs, "Condominio Aurora", "aurora@example.com", 1, 100)
        Cliente(cs, "Condominio Le Rose", "", 1, 200)
        Cliente(cs, "Bianchi Srl", "bianchi@example.com", 0, 300, 400)

        ' ID 0 amministratore (o codice del cliente senza), 1 ragione sociale, 2 codice cliente, 3 numero.
        Dim Attese = {"Studio Verdi|1, 2|verdi@example.com;3|3, 4|bianchi@example.com",
                      "Condominio Aurora|1|aurora@example.com;Condominio Le Rose|2|;Bianchi Srl|3, 4|bianchi@example.com",
                      "Condominio Aurora|1|aurora@example.com;Condominio Le Rose|2|;Bianchi Srl|3, 4|bianchi@example.com",
                      "Condominio Aurora|1|aurora@example.com;Condominio Le Rose|2|;Bianchi Srl|3|bianchi@example.com;Bianchi Srl|4|bianchi@example.com"}
        For Id = 0 To 3
            Dim f = Invio(cs, Id)
            Assert.Equal(Attese(Id), String.Join(";", Righe(f)))
            f.Close()
        Next

        ' Per numero (ID 3): inviata la fattura 4, l'invio è registrato col numero e la riga non è più da inviare.
        Using Server As New ServerSmtp
            ' One row per invoice number; row index 3 is invoice 4.
            Dim f = Invio(cs, 3)
            Campo(Of Control)(f, "panelSmtp_txtDominio").Text = "127.0.0.1"
            Campo(Of Control)(f, "panelSmtp_txtSender").Text = "ufficio@dittaprova.it"
            Dim Griglia = Campo(Of MyDataGrid)(f, "gridFatture")
            ' Porta vuota: la porta predefinita, dove qui nessuno risponde, e il messaggio d'errore.
            Campo(Of Control)(f, "panelSmtp_txtPorta").Text = ""
            ' With the port empty, the default port is tried, nothing answers, and the only
            ' message starts with text 244.
            Assert.StartsWith(cs.DescrizioniInLingua(244), Messaggi(DialogResult.OK, Sub() ClicCella(Griglia, Campo(Of Object)(f, "gridFatture_colSend"), 3)).Single)
            Campo(Of Control)(f, "panelSmtp_txtPorta").Text = Server.Porta.ToString
            ' With the server's port, the same click shows only message 245, and one e-mail
            ' arrives.
            Assert.Equal({cs.DescrizioniInLingua(245)}, Messaggi(DialogResult.OK, Sub() ClicCella(Griglia, Campo(Of Object)(f, "gridFatture_colSend"), 3)))
            ' The PDF for one number is named year-number, here "2024-4.pdf".
            Assert.Contains("2024-4.pdf", Allegati(Server.Messaggi.Single).Keys)
            ' Il raggruppamento cambiato senza Visualizza: l'invio resta registrato col numero.
            Campo(Of ComboBox)(f, "panelSelezione_cmbRaggruppamento").SelectedValue = 2
            f.Close()
        End Using
        Dim Inviate = New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}.InviiEmail_OpenTable(2024, 3)
        Assert.Equal({"4 True"}, Inviate.Rows.Cast(Of DataRow).Select(Function(r) r("Intestazione_3").ToString & " " & r("IsSended").ToString))
        Dim g = Invio(cs, 3)
        ' Invoices 1 to 3 are still unsent, so three rows remain.
        Assert.Equal(3, Righe(g).Length)
        ' Value 1 of this filter, applied by Visualizza, shows only the sent row.
        Campo(Of ComboBox)(g, "cmbSelezioneInviate").SelectedValue = 1
        Visualizza(g)
        Assert.Equal({"Bianchi Srl|4|bianchi@example.com"}, Righe(g))
        g.Close()
    End Sub

    <Fact>
    Public Sub UnPdfPerOgniRigaMostrata()
        Dim cs = Avvia()
        DatiDitta(cs)
        ' Due intestazioni con gli stessi primi 30 caratteri: ogni riga ha il suo PDF, con le sue fatture.
        Cliente(cs, "Condominio Residenziale Le Palme Nord", "nord@example.com", 0, 100)
        Cliente(cs, "Condominio Residenziale Le Palme Sud", "sud@example.com", 0, 200)
        Dim f = Invio(cs, 1)
        Dim Pdf = Campo(Of DataTable)(f, "dtFatture").Rows.Cast(Of DataRow).Select(Function(r) r("FileName").ToString).ToArray
        ' Two distinct file names, and the first PDF holds the first client's name.
        Assert.Equal(2, Pdf.Distinct.Count)
        Assert.Contains("Le Palme Nord", TestoPdf(File.ReadAllBytes(Pdf(0))))
        f.Close()
        ' 101 righe per numero con il limite di 100: l'ultima mostrata ha anch'essa il suo PDF.
        Cliente(cs, "Bianchi Srl", "bianchi@example.com", 0, Enumerable.Repeat(10.0, 99).ToArray)
        f = Invio(cs, 3)
        ' The grid shows 100 of the 101 rows, and each shown row, the last one too, has a PDF on
        ' disk.
        Assert.Equal(100, Righe(f).Length)
        Assert.All(Campo(Of DataView)(f, "dvFatture").Cast(Of DataRowView), Sub(r) Assert.True(File.Exists(r("FileName").ToString)))
        f.Close()
    End Sub

    <Fact>
    Public Sub AttoDiNotorietaPerIClientiScelti()
        Dim cs = Avvia()
        DatiDitta(cs)
        cs.CurrentUser.TitolareCognomeNome = "Mario Rossi"
        For Each Modello In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Doc"), "*.doc")
            ' Copies the .doc templates from the test output's Doc folder into the program's
            ' document folder.
            File.Copy(Modello, cs.PercorsoFilesDoc & Path.GetFileName(Modello))
        Next
        Cliente(cs, "Condominio Aurora", "aurora@example.com", 0, 100)
        Cliente(cs, "Bianchi Srl", "bianchi@example.com", 0, 300)
        Dim f = Invio(cs, 2)

        ' Scelta multipla (Ricerca.SelezioniMultiple) del solo Bianchi, poi l'atto di notorietà di marzo in PDF.
        Dim Scelta = Sub(Testi As List(Of String))
                         Testi.AddRange(ConFinestra(Of Form)(Sub(d)
                                                                 If TypeOf d Is Fatturazione.InviaEmail_Allegati Then
                                                                     Campo(Of RadioButton)(d, "optAttoNotorieta").Checked = True
                                                                     Campo(Of Button)(d, "btnAttoNotorieta_Avanzate").PerformClick()
                                                                     Campo(Of Button)(d, "btnOK").PerformClick()
                                                                 ElseIf TypeOf d Is Ricerca.SelezioniMultiple Then
                                                                     Campo(Of RadioButton)(d, "optSeleziona").Checked = True
                                                                     Campo(Of TreeView)(d, "tvwSelezione").Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Bianchi Srl").ImageKey = "ON"
                                                                     Campo(Of Button)(d, "btnOK").PerformClick()
                                                                 ElseIf TypeOf d Is StampeAggiuntive.Certificazioni Then
                                                                     Campo(Of DateTimePicker)(d, "txtDataDa").Value = New Date(2024, 3, 1)
                                                                     Campo(Of DateTimePicker)(d, "txtDataA").Value = New Date(2024, 3, 31)
                                                                     Campo(Of Button)(d, "btnOK").PerformClick()
                                                                 ElseIf Not TypeOf d Is WordExport.ExportData Then
                                                                     Dim Messaggio = d.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                                                     Testi.Add(CStr(Messaggio?.GetValue(d)))
                                                                     d.DialogResult = DialogResult.OK
                                                                 End If
                                                             End Sub, Sub() Campo(Of Button)(f, "btnAllegatiMultipli").PerformClick()))
                     End Sub
        ' Senza LibreOffice il PDF non si fa: l'errore è mostrato e nessuna riga ha allegati.
        Dim Errori As New List(Of String)
        Scelta(Errori)
        ' With no converter on PATH, one of the messages mentions NotSupportedException, and the
        ' Allegati column stays empty in every row.
        Assert.Contains(Errori, Function(t) t IsNot Nothing AndAlso t.Contains("NotSupportedException"))
        Assert.All(Campo(Of DataTable)(f, "dtFatture").Rows.Cast(Of DataRow), Sub(r) Assert.Equal("", r("Allegati").ToString))

        ' Con un convertitore (finto: copia il documento) l'atto di Bianchi si allega alla sua riga.
        Dim Bin = Path.Combine(cs.MainDirectory, "bin")
        Directory.CreateDirectory(Bin)
        ' The fake libreoffice copies its sixth argument to doc.pdf in the folder given as its
        ' fifth, so the PDF is really the filled document.
        File.WriteAllText(Path.Combine(Bin, "libreoffice"), "#!/bin/sh" & vbLf & "cp ""$6"" ""$5/doc.pdf""" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(Bin, "libreoffice")).WaitForExit()
        Dim PathPrima = Environment.GetEnvironmentVariable("PATH")
        ' Putting Bin first on PATH makes it found before any real converter; Finally restores
        ' PATH for the tests that follow.
        Environment.SetEnvironmentVariable("PATH", Bin & ":" & PathPrima)
        Try
            Scelta(New List(Of String))
        Finally
            Environment.SetEnvironmentVariable("PATH", PathPrima)
        End Try
        ' The attachment name is the client's heading in lower case plus " (Atto Notorieta).pdf".
        Dim Atto = cs.PercorsoFilesPdf & "bianchi srl (Atto Notorieta).pdf"
        ' Aurora's row has nothing; Bianchi's has the file name in Allegati and the full path in
        ' AllegatiComplete.
        Assert.Equal({"|", "bianchi srl (Atto Notorieta).pdf|" & Atto}, Campo(Of DataTable)(f, "dtFatture").Rows.Cast(Of DataRow).Select(Function(r) r("Allegati").ToString & "|" & r("AllegatiComplete").ToString))
        ' The PDF is a copy of the filled document, so it opens as a Word package: holder and
        ' Bianchi are present, and Aurora, who was not chosen, is absent.
        Using d = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(Atto, False)
            Dim Testo = d.MainDocumentPart.Document.Body.InnerText
            Assert.Contains("Mario Rossi", Testo)
            Assert.Contains("Bianchi Srl", Testo)
            Assert.DoesNotContain("Aurora", Testo)
        End Using
        f.Close()
    End Sub

    <Fact>
    Public Sub FatturaElettronicaXmlDellaFatturaScelta()
        Dim cs = Avvia()
        DatiDitta(cs)
        For Each Modello In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Doc"), "FatturaElettronica*.txt")
            File.Copy(Modello, cs.PercorsoFilesDoc & Path.GetFileName(Modello))
        Next
        Dim Pagamento As New PagamentoConfiguraClass With {.Descrizione = "Bonifico 30 gg", .PagamentoTipo = "MP05"}
        ' LoadTable comes before Save; the payment saved here is the one invoice d refers to
        ' through PagamentoConfigurazione 1.
        With New Configurazioni.PagamentiConfigura With {.ConfigurazioniSoftware = cs}
            .LoadTable()
            .Save(Pagamento)
        End With
        ' No totals are passed, so only the client is saved, with no invoices.
        Dim c = Cliente(cs, "Rossi Impianti Srl", "", 0)
        ' Due righe a IVA 22% e 10%, con due rate.
        Dim d As New DocumentoClass With {.Data = New Date(2024, 3, 5), .ID = 1, .Numero = 7, .ClienteCodice = c.Codice, .ClienteRagioneSociale = c.RagioneSociale, .ClientePartitaIVA = c.PartitaIVA,
            .ClienteIndirizzo = c.Indirizzo, .ClienteCAP = c.CAP, .ClienteCitta = c.Citta, .ClienteProvincia = c.Provincia, .Imponibile = 1100, .ImportoIVA = 230, .TotaleFattura = 1330,
            .PagamentoConfigurazione = 1, .PagamentiRiferimenti = New List(Of String) From {"2024-4", "2024-5"},
            .Materiali = New List(Of FatturaMaterialeClass) From {
                New FatturaMaterialeClass With {.MaterialeDescrizione = "Manutenzione impianto", .MaterialeQuantita = 1, .MaterialeImportoUnitario = 1000, .MaterialeImportoTotale = 1000, .MaterialeCodiceIva = 1},
                New FatturaMaterialeClass With {.MaterialeDescrizione = "Ricambi", .MaterialeQuantita = 2, .MaterialeImportoUnitario = 50, .MaterialeImportoTotale = 100, .MaterialeCodiceIva = 2}},
            .Importi = New List(Of DocumentoImportoClass) From {
                New DocumentoImportoClass With {.CodiceIva = 1, .AliquotaIVA = 22, .Imponibile = 1000, .ImportoIVA = 220},
                New DocumentoImportoClass With {.CodiceIva = 2, .AliquotaIVA = 10, .Imponibile = 100, .ImportoIVA = 10}}}
        ' E una senza rate, con la ritenuta del 4%.
        Dim Rit As New DocumentoClass With {.Data = New Date(2024, 3, 20), .ID = 2, .Numero = 8, .ClienteCodice = c.Codice, .ClienteRagioneSociale = c.RagioneSociale, .ClientePartitaIVA = c.PartitaIVA,
            .Imponibile = 1000, .ImportoIVA = 220, .Ritenuta = 40, .TotaleFattura = 1180, .CorpoFattura = "Canone marzo", .InterventiOrdinari = 1000,
            .Importi = New List(Of DocumentoImportoClass) From {New DocumentoImportoClass With {.CodiceIva = 1, .AliquotaIVA = 22, .Imponibile = 1000, .ImportoIVA = 220, .AliquotaRitenuta = 4, .ImportoRitenuta = 40}}}
        Call New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}.Save(New List(Of DocumentoClass) From {d, Rit})
        ' Instalments are linked to invoice ID 1 and its date; invoice 2 gets none.
        Call New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.Save(New List(Of PagamentoClass) From {
            New PagamentoClass With {.DataFattura = d.Data, .DocumentoID = 1, .DataScadenza = New Date(2024, 4, 4), .Importo = 665},
            New PagamentoClass With {.DataFattura = d.Data, .DocumentoID = 1, .DataScadenza = New Date(2024, 5, 4), .Importo = 665}})

        ' Dal menu della fatturazione ("Fatture elettroniche"): la ricerca di marzo, poi ogni fattura aperta.
        Dim Menu As New Fatturazione.Menu With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True}
        Menu.Show()
        Dim Aperte As New List(Of String), Xmls As New List(Of XDocument)
        ' Every form the menu opens passes through this handler and is logged in Aperte. Clicking
        ' the open column of each row opens GestioneManuale and writes FE-Send.xml, which is read
        ' right away because the next invoice writes the same file.
        ConFinestra(Of Form)(Sub(f)
                                 Aperte.Add(f.GetType.Name)
                                 If TypeOf f Is Fatturazione.FattureElettroniche Then
                                     Campo(Of DateTimePicker)(f, "panelLimiti_txtDataDa").Value = New Date(2024, 3, 1)
                                     Campo(Of DateTimePicker)(f, "panelLimiti_txtDataA").Value = New Date(2024, 3, 31)
                                     Campo(Of Button)(f, "btnVisualizza").PerformClick()
                                     For Riga = 0 To 1
                                         ClicCella(Campo(Of MyDataGrid)(f, "gridFatture"), Campo(Of Object)(f, "gridFatture_colOpen"), Riga)
                                         Xmls.Add(XDocument.Load(cs.PercorsoFilesXML & "FE-Send.xml"))
                                     Next
                                 End If
                                 f.Close()
                             End Sub, Sub()
                                          Campo(Of RadioButton)(Menu, "optFattureElettroniche").Checked = True
                                          Campo(Of Button)(Menu, "btnOK").PerformClick()
                                      End Sub)
        Menu.Close()
        Assert.Equal({"FattureElettroniche", "GestioneManuale", "GestioneManuale"}, Aperte)

        Dim Xml = Xmls(0)
        ' V returns the values of every descendant with that name, in document order.
        Dim V = Function(Nome As String) Xml.Descendants(Nome).Select(Function(x) x.Value).ToArray
        ' Both IdCodice elements hold the company's VAT number; the client's number appears only
        ' as CodiceFiscale.
        Assert.Equal({"01234567890", "01234567890"}, V("IdCodice"))
        Assert.Equal({"Ditta Prova Srl", "Rossi Impianti Srl"}, V("Denominazione"))
        Assert.Equal({"09876543210"}, V("CodiceFiscale"))
        ' The number is written as number/year and amounts with two decimals and a point.
        Assert.Equal({"TD01", "2024-03-05", "7/2024", "1330.00"}, {V("TipoDocumento")(0), V("Data")(0), V("Numero")(0), V("ImportoTotaleDocumento")(0)})
        Assert.Equal({"Manutenzione impianto", "Ricambi"}, V("Descrizione"))
        Assert.Equal({"22.00 1000.00 220.00", "10.00 100.00 10.00"}, Xml.Descendants("DatiRiepilogo").Select(Function(r) r.Element("AliquotaIVA").Value & " " & r.Element("ImponibileImporto").Value & " " & r.Element("Imposta").Value))
        ' I totali dell'XML: riepiloghi = totale documento = rate.
        Dim Somma = Function(Nome As String) V(Nome).Sum(Function(x) Double.Parse(x, Globalization.CultureInfo.InvariantCulture))
        ' The summaries add to the total: 1000 + 220 + 100 + 10 = 1330, and the two instalments
        ' also add to 1330.
        Assert.Equal(1330.0, Somma("ImponibileImporto") + Somma("Imposta"))
        Assert.Equal(1330.0, Somma("ImportoPagamento"))
        ' MP05 comes from the saved payment type; the first due date is the first instalment's.
        Assert.Equal({"TP01", "MP05", "2024-04-04"}, {V("CondizioniPagamento")(0), V("ModalitaPagamento")(0), V("DataScadenzaPagamento")(0)})
        Assert.Empty(V("DatiRitenuta"))
        ' Senza rate niente DatiPagamento; la ritenuta nei dati generali.
        Xml = Xmls(1)
        ' For invoice 8, Descrizione comes from CorpoFattura, and the withholding carries RT02,
        ' 40.00 and 4.00.
        Assert.Equal({"8/2024", "1180.00", "Canone marzo", "RT02 40.00 4.00"}, {V("Numero")(0), V("ImportoTotaleDocumento")(0), V("Descrizione")(0), String.Join(" ", V("TipoRitenuta")(0), V("ImportoRitenuta")(0), V("AliquotaRitenuta")(0))})
        ' Invoice 2 has no saved instalments, so DatiPagamento is left out.
        Assert.Empty(V("DatiPagamento"))
    End Sub

End Class
