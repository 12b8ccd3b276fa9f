Imports System.Reflection
Imports Xunit
Imports Configurazioni

''' <summary>
''' xUnit tests that drive the warehouse forms the way a user would. Private controls are read
''' through reflection and private handlers are invoked directly. Windows that open during an action
''' are handled in callbacks, and saved data is checked by reading it back through fresh
''' Configurazioni objects.
''' </summary>
Public Class MaterialiTests

    ''' <summary>
    ''' Matches non-public instance members only; both Campo and Esegui use it to reach the forms'
    ''' private controls and handlers.
    ''' </summary>
    Private Const Privato As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' The exact name is tried first, so it wins if both names exist. If neither field exists, If
    ''' yields Nothing and GetValue throws NullReferenceException.
    ''' </summary>
    Private Shared Function Campo(Of T)(ByVal Oggetto As Object, ByVal Nome As String) As T
        ' WithEvents fields are kept as _Nome.
        Return DirectCast(If(Oggetto.GetType.GetField(Nome, Privato), Oggetto.GetType.GetField("_" & Nome, Privato)).GetValue(Oggetto), T)
    End Function

    Private Shared Sub Esegui(ByVal Oggetto As Object, ByVal Tipo As Type, ByVal Metodo As String, ParamArray Argomenti() As Object)
        ' The declaring type is passed apart from Oggetto so that a protected base member, such as
        ' DataGridView.OnCellClick, can be found. Arguments must match the handler's parameters in
        ' number and order, which is why the toolbar and button handlers get Nothing as sender.
        Tipo.GetMethod(Metodo, Privato).Invoke(Oggetto, Argomenti)
    End Sub

    ''' <summary>Runs Azione; each modal window that opens meanwhile goes once to Agisci.</summary>
    Private Shared Sub ConFinestre(ByVal Agisci As Action(Of Form), ByVal Azione As Action)
        ' Queued, so that the timer keeps ticking while Agisci waits on a nested window.
        TestAmbiente.ConFinestre(Azione, Function(Finestra)
                                             ' BeginInvoke only posts Agisci to the window's
                                             ' message queue, so this callback returns at once and
                                             ' Agisci runs later on the UI thread.
                                             Finestra.BeginInvoke(Agisci, Finestra)
                                             Return True
                                         End Function, True)
    End Sub

    ''' <summary>Clicks an in-cell button of a movements grid.</summary>
    Private Shared Sub ClickCella(ByVal Grid As MyDataGrid, ByVal Riga As Integer, ByVal Colonna As Object)
        ' Colonna arrives as Object and is cast to the grid library's column type. A column not in
        ' the grid gives -1, and the next line then throws.
        Dim Indice As Integer = Grid.Columns.IndexOf(DirectCast(Colonna, C1.Win.C1TrueDBGrid.C1DataColumn))
        ' Moving the current cell before raising the click mirrors a real click, which selects the
        ' cell first.
        Grid.CurrentCell = Grid.Rows(Riga).Cells(Indice)
        Esegui(Grid, GetType(DataGridView), "OnCellClick", New DataGridViewCellEventArgs(Indice, Riga))
    End Sub

    Private Shared Function Toolbar(ByVal Finestra As Form, ByVal Bottone As String) As Action
        ' The click is deferred so it can serve as the action run inside ConFinestre; the toolbar
        ' button is looked up by its field name.
        Return Sub() Esegui(Finestra, Finestra.GetType, "tlbStandard_ButtonClick", Nothing, New ToolBarButtonClickEventArgs(Campo(Of ToolBarButton)(Finestra, Bottone)))
    End Function

    ''' <summary>EXCEL with a file chosen in Mono's save window; returns the sheet's used cells, row by row.</summary>
    Private Shared Function Esporta(ByVal Finestra As Form, ByVal cs As ConfigurazioniSoftware) As String()
        ' The workbook is written into the configured document folder under a fixed name, and the
        ' same path is read back below.
        Dim Percorso As String = cs.PercorsoFilesDoc & "export.xlsx"
        ConFinestre(Sub(w)
                        ' Only windows whose private owner field holds a FileDialog are filled in.
                        ' Through ?. any other window yields Nothing, fails the TypeOf test and is
                        ' left alone.
                        Dim Dialogo As Object = w.GetType.GetField("owner", Privato)?.GetValue(w)
                        If Not TypeOf Dialogo Is FileDialog Then Return
                        ' Typing the path into the name box and clicking the save button is what a
                        ' user does in that window.
                        CType(GetType(FileDialog).GetField("fileNameComboBox", Privato).GetValue(Dialogo), ComboBox).Text = Percorso
                        CType(GetType(FileDialog).GetField("openSaveButton", Privato).GetValue(Dialogo), Button).PerformClick()
                    End Sub, Toolbar(Finestra, "tlbBtnExcel"))
        ' ToList takes a copy first, because closing a window changes Application.OpenForms while
        ' it is being walked.
        Application.OpenForms.OfType(Of SpreadsheetGear.Windows.Forms.WorkbookDesigner).ToList.ForEach(Sub(w) w.Close())
        Using Wb As New ClosedXML.Excel.XLWorkbook(Percorso)
            ' Each used row becomes the text of its used cells joined by "|". Empty cells are
            ' skipped, so a row of Tubo rame and 7 reads "Tubo rame|7".
            Return Wb.Worksheet(1).RowsUsed().Select(Function(r) String.Join("|", r.CellsUsed().Select(Function(c) c.GetString()))).ToArray
        End Using
    End Function

    Private Shared Function Colonna(ByVal Grid As MyDataGrid, ByVal Nome As String) As Object()
        ' Values come from the bound DataView in its current row order, not from the drawn grid. A
        ' DataSource that is not a DataView throws InvalidCastException.
        Return DirectCast(Grid.DataSource, DataView).Cast(Of DataRowView).Select(Function(r) r(Nome)).ToArray
    End Function

    Private Shared Sub NuovaIva(ByVal cs As ConfigurazioniSoftware, ByVal Descrizione As String)
        Dim Iva As New Configurazioni.CodiciIva With {.ConfigurazioniSoftware = cs}
        Iva.LoadTable()
        ' LoadTable must run before Save. The code is stored with the standard 22 rate.
        Iva.Save(New CodiceIvaClass With {.Descrizione = Descrizione, .HasAliquotaStandard = True, .AliquotaIva = 22})
    End Sub

    ''' <summary>A fresh install with one material (code 1), one VAT code and one employee.</summary>
    Private Shared Function Installazione() As ConfigurazioniSoftware
        Dim cs As ConfigurazioniSoftware = Avvia()
        NuovaIva(cs, "IVA 22%")
        Dim Archivio As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Archivio.LoadTable()
        ' Material code 1 is the one Registra selects and the movement tests read back.
        Archivio.dtArchivio.Rows.Add(1, "Tubo rame", 12.5, 1, "")
        Archivio.SaveTable()
        Dim Dip As New Configurazioni.Dipendenti With {.ConfigurazioniSoftware = cs}
        Dip.Load()
        ' Employee code 3 is the one the employee view filters on and the saved movements are
        ' expected to carry.
        With Dip.dtArchivio.Rows.Add()
            .Item("Codice") = 3 : .Item("Cognome") = "Bianchi" : .Item("Nome") = "Luca"
        End With
        Dip.SaveTable()
        Return cs
    End Function

    ''' <summary>Records a movement through Materiali.Movimenti as the menu opens it.</summary>
    Private Shared Function Registra(ByVal cs As ConfigurazioniSoftware, ByVal Tipo As Integer, ByVal Quantita As String, Optional ByVal Dipendente As Boolean = False) As List(Of String)
        Dim Gm As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Gm.LoadTable()
        Dim f As New Materiali.Movimenti With {.ConfigurazioniSoftware = cs, .VisualizzaDipendenti = True, .GestioneMateriali = Gm}
        f.Show()
        Campo(Of MyComboBox)(f, "cmbMovimentoTipo").SelectedValue = Tipo
        Campo(Of MyTextBox)(f, "txtMovimentoTipoDescrizione").Text = "Movimento " & Tipo
        Campo(Of MyComboBox)(f, "cmbMateriale").SelectedValue = 1
        Campo(Of MyNumericBox)(f, "txtMovimentoQuantita").Text = Quantita
        ' Index 0 is the employee added by Installazione, so the movement is expected to carry
        ' code 3.
        If Dipendente Then Campo(Of MyComboBox)(f, "cmbDipendente").SelectedIndex = 0
        ' The messages shown while saving are the result: an empty list means the movement was
        ' accepted. The window closes only after they are collected.
        Registra = ConRisposta(DialogResult.OK, Sub() Campo(Of MyButton)(f, "btnEsegui").PerformClick())
        f.Close()
    End Function

    Private Shared Function Movimenti(ByVal cs As ConfigurazioniSoftware, ByVal Tipo As Materiali.MovimentiVisualizzazioneTipo, ByVal Filtro As Integer) As Materiali.MovimentiVisualizza
        Dim f As New Materiali.MovimentiVisualizza With {.ConfigurazioniSoftware = cs, .VisualizzazioneTipo = Tipo, .VisualizzaDipendenti = True}
        f.Show()
        ' The filter takes a material code or an employee code, depending on VisualizzazioneTipo,
        ' and btnVisualizza then fills the grid.
        Campo(Of MyComboBox)(f, "panelLimiti_cmbFiltro").SelectedValue = Filtro
        Campo(Of MyButton)(f, "btnVisualizza").PerformClick()
        Return f
    End Function

    <Fact>
    Public Sub MenuDalMenuPrincipaleApreOgniForma()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Principale As Avvio.MenuPrincipale = DirectCast(cs.frmAvvio, Avvio.MenuPrincipale)
        Principale.Show()
        Dim Titoli As New List(Of String)
        ConFinestre(Sub(f)
                        If TypeOf f Is Materiali.Menu Then
                            ' Titles are cut before " (". A title without it gives IndexOf -1, and
                            ' Substring then throws.
                            Titoli.Add(f.Text.Substring(0, f.Text.IndexOf(" (")))
                            ' Each option plus OK opens another window while the menu is still
                            ' open; that window comes back into this same callback, so Titoli
                            ' follows the option order.
                            For Each Opzione In {"optArchivio", "optMovimenti", "optMovimenti_ForMateriale", "optMovimenti_ForDipendente", "optGiacenze"}
                                Campo(Of MyRadioButton)(f, Opzione).Checked = True
                                Esegui(f, f.GetType, "btnOK_Click", Nothing, EventArgs.Empty)
                            Next
                        Else
                            ' Views of the same type share a title, so VisualizzazioneTipo is
                            ' appended to tell them apart, as in "Movimenti di magazzino
                            ' Articolo".
                            Titoli.Add(f.Text.Substring(0, f.Text.IndexOf(" (")) & If(TypeOf f Is Materiali.MovimentiVisualizza, " " & CType(f, Materiali.MovimentiVisualizza).VisualizzazioneTipo.ToString, ""))
                        End If
                        f.Close()
                    End Sub, Sub() Principale.mnuPrincipale.Items.Cast(Of ToolStripItem).Single(Function(v) v.Text = "Magazzino").PerformClick())
        Assert.Equal({"Magazzino", "Archivio materiali", "Movimenti di magazzino", "Movimenti di magazzino Articolo", "Movimenti di magazzino Dipendente", "Giacenze di magazzino"}, Titoli)
        Principale.Close()
    End Sub

    <Fact>
    Public Sub ArchivioSalvaCercaAssegnaEdElimina()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Clienti As New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}
        Clienti.LoadTable()
        With Clienti.dtArchivio.Rows.Add()
            ' Customer 7 is saved in the currently selected archive, so it appears in the
            ' customers tree and in Load(7) below.
            .Item("Codice") = 7 : .Item("RagioneSociale") = "Rossi Srl" : .Item("IsNotAttivo") = False
            .Item("ArchivioRiferimento") = cs.CurrentOptions.ClientiGestioneMultiArchivio_ArchivioSelecetd
        End With
        Clienti.SaveTable()
        Dim Gm As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Gm.LoadTable()
        Dim f As New Materiali.Archivio With {.ConfigurazioniSoftware = cs, .GestioneMateriali = Gm}
        f.Show()
        ' CodiciIva.Archivio from the VAT button: a code saved there shows up in the combo afterwards.
        ConFinestre(Sub(w)
                        ' Every window that opens is closed, but only the VAT archive gets a code
                        ' saved; with no other VAT code, that code is number 1.
                        If TypeOf w Is CodiciIva.Archivio Then NuovaIva(cs, "IVA 10%")
                        w.Close()
                    End Sub, Sub() Campo(Of MyButton)(f, "btnCodiciIva").PerformClick())
        Dim Iva As MyComboBox = Campo(Of MyComboBox)(f, "cmbCodiceIva")
        ' The combo is expected to hold just the code saved from the VAT window.
        Assert.Equal(1, Iva.Items.Count)
        For Each Descrizione In {"Tubo rame", "Raccordo"}
            Esegui(f, f.GetType, "FunzioniToolbar", "NUOVO")
            Campo(Of MyTextBox)(f, "txtDescrizione").Text = Descrizione
            Campo(Of MyNumericBox)(f, "txtImportoUnitario").Text = "12"
            Iva.SelectedValue = 1
            If Descrizione = "Tubo rame" Then
                ' Only Tubo rame is limited to chosen customers; Raccordo keeps the form's default
                ' choice.
                Campo(Of MyRadioButton)(f, "optSeleziona").Checked = True
                Dim Albero As MyTreeViewCheck = Campo(Of MyTreeViewCheck)(f, "tvwClienti")
                ' A left click on the first node ticks customer 7, the only customer in the tree.
                Esegui(Albero, GetType(TreeView), "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(Albero.Nodes(0), MouseButtons.Left, 1, 0, 0))
            End If
            Esegui(f, f.GetType, "FunzioniToolbar", "SALVA")
        Next
        ' A duplicate description is refused with the form's message.
        Esegui(f, f.GetType, "FunzioniToolbar", "NUOVO")
        Campo(Of MyTextBox)(f, "txtDescrizione").Text = "Raccordo"
        Assert.Contains("Descrizione già presente", String.Join("", ConRisposta(DialogResult.OK, Sub() Esegui(f, f.GetType, "FunzioniToolbar", "SALVA"))))
        Dim Riletti As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        ' Customer 7 sees both materials, while customer 8 sees only Raccordo, because Tubo rame
        ' was limited to customer 7.
        Assert.Equal({"Raccordo", "Tubo rame"}, Riletti.Load(7).Select(Function(m) m.Descrizione))
        Assert.Equal({"Raccordo"}, Riletti.Load(8).Select(Function(m) m.Descrizione))
        Assert.Equal(12.0, Riletti.GetMateriale("Tubo rame").ImportoUnitario)
        Assert.Equal(1, Riletti.GetMateriale("Tubo rame").CodiceIva)
        ' Ricerca.Materiali: pick "Tubo rame" (second in description order), then delete it and its movements.
        Call New MaterialiMovimenti With {.ConfigurazioniSoftware = cs}.Save(New List(Of MaterialeMovimentoClass) From {New MaterialeMovimentoClass With {.MovimentoTipo = 1, .MaterialeCodice = 1, .Quantita = 5, .MovimentoData = Now}})
        ConFinestre(Sub(w)
                        ' Index 1 is the second entry in description order, which is Tubo rame
                        ' after Raccordo.
                        Campo(Of MyComboBox)(w, "cmbRicerca").SelectedIndex = 1
                        Esegui(w, w.GetType, "btnOK_Click", Nothing, EventArgs.Empty)
                    End Sub, Sub() Esegui(f, f.GetType, "FunzioniToolbar", "TROVA"))
        Assert.Equal("Tubo rame", Campo(Of MyTextBox)(f, "txtDescrizione").Text)
        Assert.True(Campo(Of MyRadioButton)(f, "optSeleziona").Checked)
        ConRisposta(DialogResult.Yes, Sub() Esegui(f, f.GetType, "FunzioniToolbar", "ELIMINA"))
        f.Close()
        Riletti = New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Assert.Equal({"Raccordo"}, Riletti.Load(0).Select(Function(m) m.Descrizione))
        ' Deleting the material also removes its movement file 00001.xml.
        Assert.False(IO.File.Exists(cs.PercorsoFilesMagazzino & "00001.xml"))
    End Sub

    <Fact>
    Public Sub MovimentoScrittoInMagazzinoEQuantitaMancanteSegnalata()
        Dim cs As ConfigurazioniSoftware = Installazione()
        Assert.Empty(Registra(cs, 1, "10"))
        ' Type 3 with the employee selected stores DipendenteCodice 3; the purchase above, with no
        ' employee, stores 0.
        Assert.Empty(Registra(cs, 3, "4", Dipendente:=True))
        ' With an empty quantity the form shows a message and saves nothing, so only two movements
        ' are read back.
        Dim Messaggi As List(Of String) = Registra(cs, 3, "")
        Assert.Contains("Inserire la quantità.", String.Join("", Messaggi))
        Dim Letti As List(Of MaterialeMovimentoClass) = New MaterialiMovimenti With {.ConfigurazioniSoftware = cs}.GetMovimentiForMateriale(1)
        Assert.Equal({1, 3}, Letti.Select(Function(m) m.MovimentoTipo))
        Assert.Equal({10.0, 4.0}, Letti.Select(Function(m) m.Quantita))
        Assert.Equal({0, 3}, Letti.Select(Function(m) m.DipendenteCodice))
        Assert.True(IO.File.Exists(cs.PercorsoFilesMagazzino & "00001.xml"))
    End Sub

    <Fact>
    Public Sub MovimentiConProgressivoModificaEliminaEdExcel()
        Dim cs As ConfigurazioniSoftware = Installazione()
        Registra(cs, 1, "10")
        Registra(cs, 3, "3", Dipendente:=True)
        Registra(cs, 2, "2", Dipendente:=True)
        Dim f As Materiali.MovimentiVisualizza = Movimenti(cs, Materiali.MovimentiVisualizzazioneTipo.Articolo, 1)
        Dim Grid As MyDataGrid = Campo(Of MyDataGrid)(f, "gridVisualizza")
        Assert.Equal({"Acquisto", "Scarico", "Carico"}, Colonna(Grid, "Tipo"))
        ' Running balance: purchase 10 gives 10, unload 3 gives 7, load 2 gives 9.
        Assert.Equal({10.0, 7.0, 9.0}, Colonna(Grid, "Progressivo"))
        Assert.Equal("Bianchi Luca", Colonna(Grid, "Dipendente")(1))
        ' Edit the unload to 4 in Materiali.Movimenti.
        ConFinestre(Sub(w)
                        Campo(Of MyNumericBox)(w, "txtMovimentoQuantita").Text = "4"
                        Campo(Of MyButton)(w, "btnEsegui").PerformClick()
                        w.Close()
                    End Sub, Sub() ClickCella(Grid, 1, Campo(Of Object)(f, "gridVisualizza_colModifica")))
        ' Changing the unload to 4 recomputes every later row: 10, 6, then 6+2=8.
        Assert.Equal({10.0, 6.0, 8.0}, Colonna(Grid, "Progressivo"))
        ConRisposta(DialogResult.Yes, Sub() ClickCella(Grid, 2, Campo(Of Object)(f, "gridVisualizza_colDeleteRow")))
        ' Deleting the load row leaves 10 and 6.
        Assert.Equal({10.0, 6.0}, Colonna(Grid, "Progressivo"))
        ' Per employee the balance is what the employee holds.
        Registra(cs, 2, "1", Dipendente:=True)
        Dim d As Materiali.MovimentiVisualizza = Movimenti(cs, Materiali.MovimentiVisualizzazioneTipo.Dipendente, 3)
        ' For employee 3 the signs flip: the unload of 4 gives 4 held, and the load of 1 gives 3.
        Assert.Equal({4.0, 3.0}, Colonna(Campo(Of MyDataGrid)(d, "gridVisualizza"), "Progressivo"))
        d.Close()
        Dim Foglio As String() = Esporta(f, cs)
        ' Header row plus the two movements still shown for material 1.
        Assert.Equal(3, Foglio.Length)
        Assert.Contains("|Acquisto|", Foglio(1))
        f.Close()
    End Sub

    <Fact>
    Public Sub GiacenzeDopoIlRiavvioEdExcel()
        Dim cs As ConfigurazioniSoftware = Installazione()
        Registra(cs, 1, "10")
        Registra(cs, 3, "3")
        Threading.Thread.Sleep(1100)
        ' A fresh configuration, as at program start, so the stock below comes from stored data,
        ' not from memory.
        cs = Avvio.Programma.Inizializza()
        Dim f As New Materiali.GiacenzeVisualizza With {.ConfigurazioniSoftware = cs}
        f.Show()
        Dim Grid As MyDataGrid = Campo(Of MyDataGrid)(f, "gridVisualizza")
        Assert.Equal({"Tubo rame"}, Colonna(Grid, "Articolo"))
        Assert.Equal({7.0}, Colonna(Grid, "Quantita"))
        ' One header row plus one material row; 10 bought less 3 unloaded leaves 7.
        Assert.Equal({"Articolo|Quantità", "Tubo rame|7"}, Esporta(f, cs))
        f.Close()
        Dim m As Materiali.MovimentiVisualizza = Movimenti(cs, Materiali.MovimentiVisualizzazioneTipo.Articolo, 1)
        Assert.Equal({10.0, 7.0}, Colonna(Campo(Of MyDataGrid)(m, "gridVisualizza"), "Progressivo"))
        m.Close()
    End Sub

    <Fact>
    Public Sub GiacenzaDopoAcquistoCaricoEScarico()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Quando As Date = Now
        Dim Gestione As New MaterialiMovimenti With {.ConfigurazioniSoftware = cs}
        Dim Giacenza = Function(Tipo As Materiali.EnumMovimentoTipo, Quantita As Double, Data As Date) As Double
                           Gestione.Save(New List(Of MaterialeMovimentoClass) From {New MaterialeMovimentoClass With {.MovimentoTipo = Tipo, .MaterialeCodice = 1, .Quantita = Quantita, .MovimentoData = Data}})
                           ' A new MaterialiMovimenti reads the stock, so the value comes from
                           ' what Save stored.
                           Return New MaterialiMovimenti With {.ConfigurazioniSoftware = cs}.GetMaterialeQuantitaAMagazzino(1)
                       End Function
        ' Same date and time, as movements recorded in one Materiali.Movimenti session.
        Assert.Equal(10.0, Giacenza(Materiali.EnumMovimentoTipo.Acquisto, 10, Quando))
        ' Movements sharing one timestamp all count: 10-3=7, then 7+2=9.
        Assert.Equal(7.0, Giacenza(Materiali.EnumMovimentoTipo.Scarico, 3, Quando))
        Assert.Equal(9.0, Giacenza(Materiali.EnumMovimentoTipo.Carico, 2, Quando))
        ' A purchase restarts the count from its quantity.
        Assert.Equal(4.0, Giacenza(Materiali.EnumMovimentoTipo.Acquisto, 4, Quando.AddMinutes(1)))
        ' After the later purchase resets the stock to 4, unloading 1 leaves 3.
        Assert.Equal(3.0, Giacenza(Materiali.EnumMovimentoTipo.Scarico, 1, Quando.AddMinutes(2)))
    End Sub

End Class
