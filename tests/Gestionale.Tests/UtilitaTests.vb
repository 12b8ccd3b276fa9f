Imports System.IO
Imports System.Reflection
Imports Configurazioni
Imports Xunit

''' <summary>
''' Utilità: la finestra come la apre il menu principale, guidata dai suoi controlli.
''' </summary>
Public Class UtilitaTests

    Private Shared Function Campo(Of T)(Oggetto As Object, Nome As String) As T
        Return CType(Oggetto.GetType.GetField(Nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Oggetto), T)
    End Function

    Private Shared Function Apri(cs As ConfigurazioniSoftware) As Utilita.Utilita
        Dim Finestra As New Utilita.Utilita With {.ConfigurazioniSoftware = cs, .VisualizzaPagamenti = True}
        Finestra.Show()
        Return Finestra
    End Function

    Private Shared Sub Spunta(Finestra As Object, ParamArray Nomi() As String)
        For Each Nome In Nomi
            Campo(Of CheckBox)(Finestra, Nome).CheckState = CheckState.Checked
        Next
    End Sub

    Private Shared Sub Clic(Finestra As Object, Nome As String)
        Campo(Of Button)(Finestra, Nome).PerformClick()
    End Sub

    ''' <summary>Come ConRisposta, ma con una risposta per ogni finestra modale, nell'ordine.</summary>
    Private Shared Function ConRisposte(Azione As Action, ParamArray Risposte() As DialogResult) As List(Of String)
        Return ConFinestre(Azione, Nothing, False, Risposte)
    End Function

    Private Shared Function Documento(Data As Date, Numero As Integer, Optional Ddt As Boolean = False) As DocumentoClass
        Dim Importo As New DocumentoImportoClass With {.CodiceIva = 1, .Imponibile = 1000, .AliquotaIVA = 22, .ImportoIVA = 220, .AliquotaRitenuta = 4, .ImportoRitenuta = 40}
        Return New DocumentoClass With {.Data = Data, .Numero = Numero, .IsDdt = Ddt, .ClienteRagioneSociale = "Rossi",
                                        .Importi = New List(Of DocumentoImportoClass) From {Importo}, .TotaleFattura = 1220}
    End Function

    Private Shared Sub Salva(cs As ConfigurazioniSoftware, ParamArray Documenti() As DocumentoClass)
        For Each D In Documenti
            Dim Archivio As New Fatture With {.ConfigurazioniSoftware = cs}
            D.ID = Archivio.GetFreeID(D.Data.Year, D.Data.Month)
            Archivio.Save(New List(Of DocumentoClass) From {D})
        Next
    End Sub

    Private Shared Function Documenti(cs As ConfigurazioniSoftware) As List(Of DocumentoClass)
        Return New Fatture With {.ConfigurazioniSoftware = cs}.Load(#1/1/2024#, #12/31/2024#)
    End Function

    Private Shared Function FileDati(cs As ConfigurazioniSoftware) As String()
        Dim Dati = Path.Combine(cs.MainDirectory, "Dati")
        Return Directory.GetFiles(Dati, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(Dati.Length + 1)).Where(Function(f) f <> "LOG.xml").OrderBy(Function(f) f, StringComparer.Ordinal).ToArray
    End Function

    <Fact>
    Public Sub MenuApreUtilitaConIPagamenti()
        Dim cs = Avvia()
        Dim Menu = CType(cs.frmAvvio, Avvio.MenuPrincipale)
        Menu.Show()
        Dim Voce = Menu.mnuPrincipale.Items.Cast(Of ToolStripItem).First(Function(v) v.Text = "Utilità")
        Dim Testi = ConRisposta(DialogResult.Cancel, Sub() Voce.PerformClick())
        Assert.Single(Testi)
        Assert.StartsWith("Utilità", Testi(0))
        Assert.Contains("|Pagamenti|", Testi(0))
        Menu.Close()
    End Sub

    <Fact>
    Public Sub EliminaArchiviSoloDeiClientiConDueConferme()
        Dim cs = Avvia()
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(New ClienteClass With {.RagioneSociale = "Rossi"})
        Salva(cs, Documento(#3/10/2024#, 1))
        Dim Visite As New Visite With {.ConfigurazioniSoftware = cs}
        Visite.SaveOne(New VisitaClass With {.Data = #3/5/2024#, .ClienteID = 1})
        Visite.SaveVisiteDipendenti(#3/5/2024#, 1, New List(Of VisitaDipendenteClass) From {New VisitaDipendenteClass With {.IDDipendente = 1}})
        Call New Configurazioni.Pagamenti With {.ConfigurazioniSoftware = cs}.Save(New List(Of PagamentoClass) From {New PagamentoClass With {.DataScadenza = #3/31/2024#, .Importo = 100}})
        Call New PagamentiFornitori With {.ConfigurazioniSoftware = cs}.Save(New List(Of PagamentoFornitoreClass) From {New PagamentoFornitoreClass With {.FornitoreID = 1, .DataScadenza = #3/31/2024#, .Importo = 50}})
        Call New FattureFornitori With {.ConfigurazioniSoftware = cs}.Save(New List(Of FatturaFornitoreClass) From {New FatturaFornitoreClass With {.IDFornitore = 1, .ID = 1, .DataFattura = #3/1/2024#}})
        Call New MaterialiMovimenti With {.ConfigurazioniSoftware = cs}.Save(New List(Of MaterialeMovimentoClass) From {New MaterialeMovimentoClass With {.MaterialeCodice = 1, .MovimentoData = #3/1/2024#, .Quantita = 1}})
        Dim Prima = FileDati(cs)
        Assert.Contains("2024/GestionePagamenti 03.xml", Prima)

        Dim F = Apri(cs)
        Spunta(F, "chkClienti", "chkVisite", "chkVisiteAll", "chkDocumenti", "chkFatture", "chkPagamenti", "chkPagamentiAll")
        Assert.Single(ConRisposta(DialogResult.No, Sub() Clic(F, "btnOK")))
        Assert.Equal(Prima, FileDati(cs))
        Assert.Equal(2, ConRisposta(DialogResult.Yes, Sub() Clic(F, "btnOK")).Count)
        Assert.Equal({"2024/GestionePagamenti_Fornitori 03.xml", "2024/GestioneVisite_Dipendenti 03.xml", "Fornitori/00001.xml", "Magazzino/00001.xml"},
                     Prima.Except({"Clienti.xml", "2024/GestioneFatture 03.xml", "2024/GestioneVisite 03.xml", "2024/GestionePagamenti 03.xml"}).ToArray)
        Assert.Equal(Prima.Except({"Clienti.xml", "2024/GestioneFatture 03.xml", "2024/GestioneVisite 03.xml", "2024/GestionePagamenti 03.xml"}), FileDati(cs))
        F.Close()
    End Sub

    <Fact>
    Public Sub EliminaDocumentiDelPeriodoEDelTipoScelti()
        Dim cs = Avvia()
        Salva(cs, Documento(#2/29/2024#, 1), Documento(#3/1/2024#, 2), Documento(#3/31/2024#, 3), Documento(#3/12/2024#, 1, Ddt:=True), Documento(#4/1/2024#, 4))
        Dim F = Apri(cs)
        Spunta(F, "chkDocumenti", "chkFatture")
        Campo(Of DateTimePicker)(F, "txtDocumentiDataDa").Value = #3/1/2024#
        Campo(Of DateTimePicker)(F, "txtDocumentiDataA").Value = #3/31/2024#
        ConRisposta(DialogResult.No, Sub() Clic(F, "btnDocumentiElimina"))
        Assert.Equal(5, Documenti(cs).Count)
        ConRisposta(DialogResult.Yes, Sub() Clic(F, "btnDocumentiElimina"))
        Assert.Equal({"29/02 1 False", "12/03 1 True", "01/04 4 False"},
                     Documenti(cs).Select(Function(d) d.Data.ToString("dd/MM") & " " & d.Numero & " " & d.IsDdt).ToArray)
        F.Close()
    End Sub

    <Fact>
    Public Sub BackupERipristinoRiportanoUnaFatturaEliminata()
        Dim cs = Avvia()
        Salva(cs, Documento(#3/10/2024#, 1))
        Dim Cartella = Path.Combine(Path.GetTempPath, "backup-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Cartella)
        ' La finestra di scelta della cartella parte dall'ultimo percorso di backup: OK lo sceglie.
        cs.CurrentOptions.PercorsoBackup = Cartella
        ConRisposte(Sub() Clic(Apri(cs), "btnBackup"), DialogResult.OK)
        Dim Copia = Path.Combine(Cartella, cs.Constants.Application.NomeSoftware)
        Assert.Equal(File.ReadAllText(cs.PercorsoFilesDB & "2024\GestioneFatture 03.xml"), File.ReadAllText(Path.Combine(Copia, "2024", "GestioneFatture 03.xml")))
        Assert.Contains(Cartella, File.ReadAllText(cs.PercorsoFilesXML & "Parametri.xml"))

        Dim Fattura = Documenti(cs).Single
        Fattura.Elimina = True
        Call New Fatture With {.ConfigurazioniSoftware = cs}.Save(New List(Of DocumentoClass) From {Fattura})
        Assert.Empty(Documenti(cs))
        Assert.Equal(3, ConRisposte(Sub() Clic(Apri(cs), "btnRestore"), DialogResult.OK, DialogResult.No, DialogResult.OK).Count)
        Assert.Empty(Documenti(cs))
        ConRisposte(Sub() Clic(Apri(cs), "btnRestore"), DialogResult.OK, DialogResult.Yes, DialogResult.OK)
        Assert.Equal(1, Documenti(cs).Single.Numero)
        Directory.Delete(Cartella, True)
    End Sub

    <Fact>
    Public Sub InvioArchiviArrivaAlServerFtp()
        Dim cs = Avvia()
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(New ClienteClass With {.RagioneSociale = "Rossi"})
        Dim Porta = PortaLibera()
        Dim Server = Path.Combine(Path.GetTempPath, "ftp-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(Server, cs.Constants.Site.ArchiviPath))
        Dim Ftp = Process.Start(New ProcessStartInfo("/usr/bin/python3", $"-m pyftpdlib -i 127.0.0.1 -p {Porta} -w -d ""{Server}"" -u assistenza -P segreta") With {.UseShellExecute = False, .RedirectStandardError = True})
        Ftp.BeginErrorReadLine()
        ' Il controllo del sito prova la porta 80 di WebHost.
        Dim Sito As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 80)
        Dim WebHost = FunzioniComuni.GestioneWeb.WebHost
        Try
            Sito.Start()
            FunzioniComuni.GestioneWeb.WebHost = "127.0.0.1"
            ' Il server viene dall'opzione FTP ARCHIVI di Parametri.xml.
            cs.CurrentOptions.FtpArchivi = $"ftp://assistenza:segreta@127.0.0.1:{Porta}"
            cs.CurrentOptions.Save()
            cs.CurrentOptions.FtpArchivi = String.Empty
            cs.CurrentOptions.Load()
            For i = 1 To 50
                Try
                    Using c As New Net.Sockets.TcpClient("127.0.0.1", Porta)
                    End Using
                    Exit For
                Catch
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Dim Testi = ConRisposta(DialogResult.Yes, Sub() Clic(Apri(cs), "btnInvioArchivio"))
            Assert.Equal(File.ReadAllText(cs.PercorsoFilesDB & "Clienti.xml"), File.ReadAllText(Path.Combine(Server, cs.Constants.Site.ArchiviPath, "trialuser", "Clienti.xml")))
            Assert.Equal(2, Testi.Count)
        Finally
            FunzioniComuni.GestioneWeb.WebHost = WebHost
            Sito.Stop()
            Ftp.Kill()
            Ftp.WaitForExit()
            Directory.Delete(Server, True)
        End Try
    End Sub

    Private Shared Function PortaLibera() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        PortaLibera = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function

    <Fact>
    Public Sub ArchivioInterventiMaterialiEliminaLeRigheScelte()
        Dim cs = Avvia()
        Dim Materiali As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Materiali.LoadTable()
        Materiali.dtArchivio.Rows.Add(1, "Bulloni", 2.5, 1)
        Materiali.dtArchivio.Rows.Add(2, "Viti", 1.5, 1)
        Materiali.SaveTable()
        Dim F = Apri(cs)
        Spunta(F, "chkAltro")
        Assert.Contains(ConRisposta(DialogResult.Cancel, Sub() Clic(F, "btnAltro_InterventiMateriali")), Function(t) t.StartsWith("Archivio interventi materiali"))

        Dim Griglia As New Utilita.Eliminazione_Grid With {.ConfigurazioniSoftware = cs, .TipoArchivio = "MATERIALI"}
        Griglia.Show()
        Dim Grid = Campo(Of MyDataGrid)(Griglia, "_gridArchivio")
        Assert.Equal(2, Grid.RowCount)
        ' Un clic sul bottone di eliminazione della prima riga, confermato.
        Grid.Row = 0
        ConRisposta(DialogResult.Yes, Sub() GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Grid, {New DataGridViewCellEventArgs(3, 0)}))
        Clic(Griglia, "btnOK")
        Dim Dopo As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Assert.Equal({"Viti"}, Dopo.Load(0).Select(Function(m) m.Descrizione).ToArray)
        F.Close()
    End Sub

    ''' <summary>Fatture del 2024 a 1000 più IVA 22% e ritenuta 4%, prima e dopo il 15 aprile.</summary>
    Private Shared Function FattureRicalcolo(cs As ConfigurazioniSoftware) As ConfigurazioniSoftware
        Dim Codici As New Configurazioni.CodiciIva With {.ConfigurazioniSoftware = cs}
        Codici.LoadTable()
        Codici.dtArchivio.Rows.Add(1, "IVA", "I", "IVA <<K1>>%", True, 22, False, "")
        Codici.SaveTable()
        Salva(cs, Documento(#3/20/2024#, 1), Documento(#4/14/2024#, 2), Documento(#4/15/2024#, 3), Documento(#5/2/2024#, 4))
        Return cs
    End Function

    Private Shared Sub Ricalcola(Finestra As Form, DataDa As Date, Aliquota As Double)
        Finestra.Show()
        Campo(Of DataTable)(Finestra, "dtRicalcolo").Rows.Add(DataDa, Aliquota)
        Clic(Finestra, "btnOK")
    End Sub

    <Fact>
    Public Sub RicalcoloIvaDallaDataDiInizioDellAliquota()
        Dim cs = FattureRicalcolo(Avvia())
        Dim F = Apri(cs)
        Spunta(F, "chkAltro")
        Assert.Contains(ConRisposta(DialogResult.Cancel, Sub() Clic(F, "btnAltro_RicalcolaIva")), Function(t) t.StartsWith("Ricalcola IVA"))
        Ricalcola(New Utilita.RicalcolaIva With {.ConfigurazioniSoftware = cs}, #4/15/2024#, 25)
        Assert.Equal({"22 220 1260", "22 220 1260", "25 250 1290", "25 250 1290"},
                     Documenti(cs).Select(Function(d) d.Importi(0).AliquotaIVA & " " & d.Importi(0).ImportoIVA & " " & d.TotaleFattura).ToArray)
        F.Close()
    End Sub

    <Fact>
    Public Sub RicalcoloRitenutaDallaDataDiInizioDellAliquota()
        Dim cs = FattureRicalcolo(Avvia())
        Dim F = Apri(cs)
        Spunta(F, "chkAltro")
        Assert.Contains(ConRisposta(DialogResult.Cancel, Sub() Clic(F, "btnAltro_RicalcolaRitenuta")), Function(t) t.StartsWith("Ricalcola ritenuta"))
        Ricalcola(New Utilita.RicalcolaRitenuta With {.ConfigurazioniSoftware = cs}, #4/15/2024#, 2)
        Assert.Equal({"4 40", "4 40", "2 20", "2 20"},
                     Documenti(cs).Select(Function(d) d.Importi(0).AliquotaRitenuta & " " & d.Importi(0).ImportoRitenuta).ToArray)
        F.Close()
    End Sub

    <Fact>
    Public Sub EsportaClientiScriveUnXlsx()
        Dim cs = Avvia()
        Call New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}.Save(New ClienteClass With {.RagioneSociale = "Rossi ""Bar""", .Citta = "Pisa"})
        Dim F = Apri(cs)
        Assert.Contains(ConRisposta(DialogResult.Cancel, Sub() Clic(F, "btnExportArchivi")), Function(t) t.StartsWith("Esporta archivi"))
        Dim Esporta As New Utilita.ExportArchivi With {.ConfigurazioniSoftware = cs, .TipoArchivio = Utilita.UtilitaTipoArchivio.Clienti}
        Esporta.Show()
        ConRisposta(DialogResult.OK, Sub() Clic(Esporta, "btnOK"))
        Application.OpenForms.OfType(Of SpreadsheetGear.Windows.Forms.WorkbookDesigner).ToList.ForEach(Sub(w) w.Close())
        Using Wb As New ClosedXML.Excel.XLWorkbook(Directory.GetFiles(cs.PercorsoFilesDoc, "*.xlsx").Single)
            Dim Celle = Wb.Worksheet(1).CellsUsed.Select(Function(c) c.GetString).ToList
            Assert.Contains("Rossi 'Bar'", Celle)
        End Using
        F.Close()
    End Sub

End Class
