' Drives the search forms as their callers open them and checks what they return. Each test fills
' an archive through the Configurazioni classes and opens a Ricerca form on the same
' ConfigurazioniSoftware. It then imitates the user: Digita types through the text box's protected
' key handlers, Premi clicks a button found by its caption, and Evento calls other protected
' handlers directly. Assertions read the grid's row count or current row, the form's result
' properties, and the sort or search type stored in Opzioni afterwards. Controlli is the shared
' lookup behind every control the tests touch.
Imports System.Reflection
Imports Xunit
Imports Configurazioni

''' <summary>
''' Le finestre di ricerca (007) aperte come le aprono i chiamanti, con archivi veri: la ricerca
''' digitata restringe o sposta la lista, OK restituisce la riga, Annulla nulla.
''' </summary>
Public Class RicercaTests

    ''' <summary>
    ''' Raises an event by calling the control's own protected OnXxx method with e as its only
    ''' argument. It climbs from the runtime type until some class declares a non-public instance
    ''' method of that name, so the method must exist somewhere in the chain.
    ''' </summary>
    Private Shared Sub Evento(ByVal Oggetto As Object, ByVal Metodo As String, ByVal e As EventArgs)
        Dim Tipo As Type = Oggetto.GetType
        ' With DeclaredOnly each step looks only at the members of that one class. The loop
        ' therefore stops at the nearest class that declares or overrides the handler, never at a
        ' base class that an override hides.
        Do Until Tipo.GetMethod(Metodo, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly) IsNot Nothing
            Tipo = Tipo.BaseType
        Loop
        Tipo.GetMethod(Metodo, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly).Invoke(Oggetto, {e})
    End Sub

    ''' <summary>Tasti come dalla tastiera: KeyDown, KeyPress e il carattere se la form lo lascia passare.</summary>
    Private Shared Sub Digita(ByVal f As Form, ByVal Testo As String)
        ' Controlli lists direct children before their descendants, so this is the form's first
        ' MyTextBox in that order; it is used as a plain TextBox.
        Dim Casella As TextBox = Controlli(Of MyTextBox)(f).First
        For Each c As Char In Testo
            ' The key code is the upper-cased character's code read as a Keys value. For example
            ' 'e' becomes 'E' = 69 = Keys.E, and '2' = 50 = Keys.D2. Punctuation takes whatever
            ' Keys value shares its code, so '%' (37) arrives as Keys.Left.
            Evento(Casella, "OnKeyDown", New KeyEventArgs(CType(AscW(Char.ToUpper(c)), Keys)))
            Dim e As New KeyPressEventArgs(c)
            Evento(Casella, "OnKeyPress", e)
            ' The character reaches the box only if the KeyPress handler left Handled False. It is
            ' appended to whatever text is already there, so a second Digita on the same form
            ' continues the first.
            If Not e.Handled Then Casella.Text &= c
        Next
    End Sub

    ''' <summary>
    ''' Recursive search of the control tree. The matches among Padre's direct children come first,
    ''' then each child's subtree in turn. A T nested inside another T is included too.
    ''' </summary>
    Private Shared Function Controlli(Of T As Control)(ByVal Padre As Control) As List(Of T)
        ' Assigning to the function name fills the implicit return value. The call with type
        ' arguments below is a recursive call, not this variable.
        Controlli = Padre.Controls.OfType(Of T).ToList
        For Each c As Control In Padre.Controls
            Controlli.AddRange(Controlli(Of T)(c))
        Next
    End Function

    ''' <summary>
    ''' First throws when the form holds no MyDataGrid; each form tested here has at least one.
    ''' </summary>
    Private Shared Function Griglia(ByVal f As Form) As MyDataGrid
        Return Controlli(Of MyDataGrid)(f).First
    End Function

    ''' <summary>
    ''' Matches the caption exactly ("OK", "Annulla") and throws if no button carries it.
    ''' </summary>
    Private Shared Sub Premi(ByVal f As Form, ByVal Testo As String)
        Controlli(Of Button)(f).First(Function(b) b.Text = Testo).PerformClick()
    End Sub

    ''' <summary>
    ''' Adds an empty row first, then sets columns from alternating name/value arguments. For
    ''' example "Codice", 1, "RagioneSociale", "Studio Alfa" sets two columns at i = 0 and i = 2.
    ''' Column order does not matter, but an odd argument count runs past the array.
    ''' </summary>
    Private Shared Function Riga(ByVal Tabella As DataTable, ByVal ParamArray NomiValori() As Object) As DataRow
        Dim r As DataRow = Tabella.Rows.Add()
        For i As Integer = 0 To NomiValori.Length - 1 Step 2
            r(CStr(NomiValori(i))) = NomiValori(i + 1)
        Next
        Return r
    End Function

    ''' <summary>
    ''' A new Opzioni instance is loaded on every call, so each assertion sees the options as they
    ''' are at that moment, after the form has closed.
    ''' </summary>
    Private Shared Function Opzioni(ByVal cs As ConfigurazioniSoftware) As Configurazioni.Opzioni
        Opzioni = New Configurazioni.Opzioni With {.ConfigurazioniSoftware = cs}
        Opzioni.Load()
    End Function

    <Fact>
    Public Sub Clienti_FiltroInizioAnnullaEOpzioniSalvate()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}
        For Each Nome As String In {"Rossi Mario", "Bianchi Srl", "Verdi Spa", "Rossetti Anna"}
            Archivio.Save(New ClienteClass With {.RagioneSociale = Nome, .Citta = "Roma"})
        Next
        ' Come Fatturazione GestioneManuale.Calcoli TrovaCodiceCliente.
        Dim Nuova = Function() New Ricerca.Clienti With {.ConfigurazioniSoftware = cs, .ShowIfNotAttivo = False, .GestioneClienti = New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}, .VisualizzaToolBar = False}
        ' Nuova builds a fresh form with its own Clienti instance each time, so each block starts
        ' from what the previous form left in the options.
        Dim f As Ricerca.Clienti = Nuova()
        f.Show()
        Assert.Equal(4, Griglia(f).RowCount)
        ' With the starting search type, "ROSSI" keeps only "Rossi Mario"; "Rossetti Anna" does
        ' not contain that text.
        Digita(f, "ROSSI")
        Assert.Equal(1, Griglia(f).RowCount)
        Premi(f, "OK")
        Assert.True(f.bSeleziona)
        Assert.Equal("Rossi Mario", f.RowCliente("RagioneSociale"))

        f = Nuova()
        f.Show()
        Controlli(Of MyComboBox)(f).First(Function(c) c.ValueMember = "ID").SelectedValue = CInt(RicercaTipoEnum.Inizio)
        Digita(f, "VE")
        ' In Inizio mode typing does not narrow the list: all 4 rows stay, and OK below returns
        ' "Verdi Spa", the row the search moved to.
        Assert.Equal(4, Griglia(f).RowCount)
        Premi(f, "OK")
        Assert.Equal("Verdi Spa", f.RowCliente("RagioneSociale"))

        f = Nuova()
        f.Show()
        ' The Inizio choice made on the previous form comes back on a new one.
        Assert.Equal(CInt(RicercaTipoEnum.Inizio), Controlli(Of MyComboBox)(f).First(Function(c) c.ValueMember = "ID").SelectedValue)
        Premi(f, "Annulla")
        Assert.False(f.bSeleziona)
        Assert.Null(f.RowCliente)
        ' Cancelling still stores the search type and sort; both are read back through a fresh
        ' Opzioni.
        Assert.Equal(RicercaTipoEnum.Inizio, Opzioni(cs).RicercaClienteTipo)
        Assert.Equal("RagioneSociale", Opzioni(cs).RicercaClienteSort)

        ' Senza più archivi si trova anche un cliente che ne ha uno; [ e % si cercano come testo.
        Archivio.Save(New ClienteClass With {.RagioneSociale = "Gialli [50%]", .ArchivioRiferimento = "Nord"})
        f = Nuova()
        f.Show()
        Controlli(Of MyComboBox)(f).First(Function(c) c.ValueMember = "ID").SelectedValue = CInt(RicercaTipoEnum.Contiene)
        ' "[" and "%" are matched as literal characters, so only "Gialli [50%]" remains, even
        ' though it was saved with an archive.
        Digita(f, "GIALLI [50%")
        Assert.Equal(1, Griglia(f).RowCount)
        Assert.Equal("1", ModuliGuida.Campo(Of Control)(f, "txtRecord").Text)
        f.Close()
        ' Con gli archivi, l'archivio scelto resta dopo un cambio di ordinamento.
        cs.CurrentOptions.ClientiGestioneMultiArchivio = True
        f = Nuova()
        f.Show()
        ' The archive combo is the one whose items include "Nord". The next line switches the sort
        ' combo, found by ValueMember "Key", to "Citta", and the chosen archive must survive that
        ' change.
        Controlli(Of MyComboBox)(f).First(Function(c) c.Items.Contains("Nord")).Text = "Nord"
        Controlli(Of MyComboBox)(f).First(Function(c) c.ValueMember = "Key").SelectedValue = "Citta"
        Assert.Equal(1, Griglia(f).RowCount)
        Assert.Equal("1", ModuliGuida.Campo(Of Control)(f, "txtRecord").Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub Amministratori_FiltroENuovo()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        Archivio.LoadTable()
        ' The three rows go straight into dtArchivio and are written with SaveTable. A second
        ' Amministratori instance then loads them for the form.
        Riga(Archivio.dtArchivio, "Codice", 1, "RagioneSociale", "Studio Alfa")
        Riga(Archivio.dtArchivio, "Codice", 2, "RagioneSociale", "Beta Gestioni")
        Riga(Archivio.dtArchivio, "Codice", 3, "RagioneSociale", "Gamma Srl")
        Archivio.SaveTable()
        ' Come Amministratori Scheda.vb RicercaCodice.
        Dim f As New Ricerca.Amministratori With {.ConfigurazioniSoftware = cs, .GestioneAmministratori = New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}, .CodiceEvidenziato = 2}
        f.Show()
        Assert.Equal(3, Griglia(f).RowCount)
        Digita(f, "GAM")
        ' "GAM" narrows the three rows to "Gamma Srl"; OK then returns Codice 3, not the
        ' highlighted code 2.
        Assert.Equal(1, Griglia(f).RowCount)
        Premi(f, "OK")
        Assert.True(f.bSeleziona)
        Assert.Equal(3, f.RowRicerca("Codice"))
        Assert.Equal("Descrizione", Opzioni(cs).RicercaAmministratoreSort)

        f = New Ricerca.Amministratori With {.ConfigurazioniSoftware = cs, .GestioneAmministratori = Archivio}
        f.Show()
        ' The Nuovo key on the form itself closes the search as selected but with no row; a caller
        ' reads that as a request for a new record.
        Evento(f, "OnKeyDown", New KeyEventArgs(cs.Constants.Key.Nuovo))
        Assert.True(f.bSeleziona)
        Assert.Null(f.RowRicerca)
        ' Come Fatturazione RicercaAvanzata: senza "nuovo" il tasto non chiude la ricerca senza riga.
        f = New Ricerca.Amministratori With {.ConfigurazioniSoftware = cs, .GestioneAmministratori = Archivio, .ShowNewButton = False}
        f.Show()
        ' With ShowNewButton False the same key leaves bSeleziona False, and the form stays open
        ' for the typing below.
        Evento(f, "OnKeyDown", New KeyEventArgs(cs.Constants.Key.Nuovo))
        Assert.False(f.bSeleziona)
        ' [ si cerca come testo.
        Digita(f, "[")
        ' No name contains "[", so the list becomes empty instead of the text being read as a
        ' pattern.
        Assert.Equal(0, Griglia(f).RowCount)
        f.Close()
    End Sub

    <Fact>
    Public Sub Fornitori_Filtro()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New Configurazioni.Fornitori With {.ConfigurazioniSoftware = cs}
        ' This table is not loaded first, so the columns Save needs are declared here by hand,
        ' typed where the values are not text.
        With Archivio.dtArchivio.Columns
            .Add("Codice", GetType(Integer))
            For Each Nome As String In "RagioneSociale CodiceFiscale PartitaIVA Indirizzo CAP Citta Provincia Telefono Fax Riferimento Mail Note PagamentoDescrizione".Split(" "c)
                .Add(Nome)
            Next
            .Add("IvaPers", GetType(Boolean)) : .Add("IvaAliquota", GetType(Double)) : .Add("Ritenuta", GetType(Boolean)) : .Add("PagamentoConfigurazione", GetType(Integer))
        End With
        For Each Nome As String In {"Edilizia Nord", "Ferramenta Sud", "Idraulica Est"}
            Archivio.Save(New FornitoreClass With {.RagioneSociale = Nome})
        Next
        ' Come Fornitori Scheda.vb RicercaFornitore.
        Dim Gestione As New Configurazioni.Fornitori With {.ConfigurazioniSoftware = cs}
        Gestione.LoadTable()
        ' The form receives the table loaded by a second Fornitori instance, which reads back the
        ' three suppliers saved above.
        Dim f As New Ricerca.Fornitori With {.ConfigurazioniSoftware = cs, .dtFornitori = Gestione.dtArchivio, .FornitoreEvidenziato = 1}
        f.Show()
        ' "SUD" keeps only "Ferramenta Sud"; OK returns it and the RagioneSociale sort is stored.
        Digita(f, "SUD")
        Assert.Equal(1, Griglia(f).RowCount)
        Premi(f, "OK")
        Assert.Equal("Ferramenta Sud", f.RowRicerca("RagioneSociale"))
        Assert.Equal("RagioneSociale", Opzioni(cs).RicercaFornitoreSort)
        ' [ si cerca come testo.
        f = New Ricerca.Fornitori With {.ConfigurazioniSoftware = cs, .dtFornitori = Gestione.dtArchivio}
        f.Show()
        Digita(f, "[")
        Assert.Equal(0, Griglia(f).RowCount)
        f.Close()
    End Sub

    <Fact>
    Public Sub Dipendenti_DalMenuPrincipale()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New Configurazioni.Dipendenti With {.ConfigurazioniSoftware = cs}
        Archivio.Load()
        Riga(Archivio.dtArchivio, "Codice", 1, "Cognome", "Rossi", "Nome", "Mario")
        Riga(Archivio.dtArchivio, "Codice", 2, "Cognome", "Bianchi", "Nome", "Anna")
        Riga(Archivio.dtArchivio, "Codice", 3, "Cognome", "Verdi", "Nome", "Luca")
        Archivio.SaveTable()
        ' The search is opened from the real main menu. The menu item is clicked only after the
        ' timer starts, so the tick handler can drive the form from inside the message loop the
        ' click enters.
        Dim Menu As Avvio.MenuPrincipale = CType(cs.frmAvvio, Avvio.MenuPrincipale)
        Menu.Show()
        Dim Aperta As Ricerca.Dipendenti = Nothing, Righe As Integer, Giri As Integer
        Using Timer As New Timer With {.Interval = 200}
            ' Each tick looks for an open, visible Ricerca.Dipendenti; while there is none it
            ' waits for the next tick.
            AddHandler Timer.Tick, Sub()
                                       Giri += 1
                                       Dim f As Ricerca.Dipendenti = Application.OpenForms.OfType(Of Ricerca.Dipendenti).FirstOrDefault
                                       If f Is Nothing OrElse Not f.Visible Then
                                           ' After 50 ticks, about 10 seconds at 200 ms each, a
                                           ' search form that exists but is still hidden is
                                           ' closed. A form that does not exist yet is simply
                                           ' waited for.
                                           If Giri > 50 AndAlso f IsNot Nothing Then f.Close()
                                           Return
                                       End If
                                       ' Stopped before the form is driven, so the typing and the
                                       ' OK click happen exactly once.
                                       Timer.Stop()
                                       Aperta = f
                                       ' Read before typing: the unfiltered list should hold all 3
                                       ' employees.
                                       Righe = Griglia(f).RowCount
                                       Digita(f, "VER")
                                       Premi(f, "OK")
                                   End Sub
            Timer.Start()
            Menu.mnuPrincipale.Items.Cast(Of ToolStripItem).First(Function(v) v.Text = "Dipendenti").PerformClick()
        End Using
        Menu.Close()
        Assert.Equal(3, Righe)
        Assert.True(Aperta.bSeleziona)
        Assert.Equal("Verdi", Aperta.RowDipendente("Cognome"))
        Assert.Equal("Cognome", Opzioni(cs).RicercaDipendenteSort)
        ' Nella ricerca immediata [ e % si cercano come testo.
        Riga(Archivio.dtArchivio, "Codice", 4, "Cognome", "Neri [50%]", "Nome", "Ugo")
        Dim d As New Ricerca.Dipendenti With {.ConfigurazioniSoftware = cs, .dtDipendenti = Archivio.dtArchivio}
        d.Show()
        ' Immediata mode is selected through the combo whose ValueMember is "ID", the same combo
        ' used for Inizio and Contiene above.
        Controlli(Of MyComboBox)(d).First(Function(c) c.ValueMember = "ID").SelectedValue = CInt(RicercaTipoEnum.Immediata)
        ' "I [50%" appears only in "Neri [50%]", so one row remains when the brackets and percent
        ' sign are taken literally.
        Digita(d, "I [50%")
        Assert.Equal(1, Griglia(d).RowCount)
        d.Close()
    End Sub

    <Fact>
    Public Sub Preventivi_Filtro()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New Configurazioni.Preventivi With {.ConfigurazioniSoftware = cs}
        Archivio.LoadTable()
        Riga(Archivio.dtArchivio, "ID", 1, "Data", #3/1/2024#, "RagioneSociale", "Condominio Aurora", "Citta", "Roma")
        Riga(Archivio.dtArchivio, "ID", 2, "Data", #3/2/2024#, "RagioneSociale", "Condominio Sole", "Citta", "Milano")
        Archivio.SaveTable()
        ' Come Preventivi Gestione.vb RicercaPreventivo.
        Dim f As New Ricerca.Preventivi With {.ConfigurazioniSoftware = cs, .GestionePreventivi = New Configurazioni.Preventivi With {.ConfigurazioniSoftware = cs}, .PreventivoEvidenziato = 1}
        f.Show()
        ' The two quotes saved above both show before any typing; "SOLE" then keeps only ID 2.
        Assert.Equal(2, Griglia(f).RowCount)
        Digita(f, "SOLE")
        Assert.Equal(1, Griglia(f).RowCount)
        Premi(f, "OK")
        Assert.True(f.bSeleziona)
        Assert.Equal(2, f.RowPreventivo("ID"))
        Assert.Equal("RagioneSociale", Opzioni(cs).RicercaPreventivoSort)
        ' Ordinati per data, il testo cercato si confronta con la data scritta.
        Dim d As New Ricerca.Preventivi With {.ConfigurazioniSoftware = cs, .GestionePreventivi = New Configurazioni.Preventivi With {.ConfigurazioniSoftware = cs}}
        d.Show()
        ' Sorting by Data makes the typed text match the date as written. "2024" appears in both
        ' dates, so both rows stay.
        Controlli(Of MyComboBox)(d).First(Function(c) c.ValueMember = "Key").SelectedValue = "Data"
        Digita(d, "2024")
        Assert.Equal(2, Griglia(d).RowCount)
        ' [ si cerca come testo.
        Digita(d, "[")
        Assert.Equal(0, Griglia(d).RowCount)
        d.Close()
    End Sub

    <Fact>
    Public Sub CodiciIva_InizioDescrizione()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New Configurazioni.CodiciIva With {.ConfigurazioniSoftware = cs}
        Archivio.LoadTable()
        Riga(Archivio.dtArchivio, "Codice", 1, "Descrizione", "Aliquota ordinaria")
        Riga(Archivio.dtArchivio, "Codice", 2, "Descrizione", "Esente art. 10")
        Riga(Archivio.dtArchivio, "Codice", 3, "Descrizione", "Ridotta")
        Archivio.SaveTable()
        ' Come CodiciIva Archivio.vb RicercaCodice.
        Dim Gestione As New Configurazioni.CodiciIva With {.ConfigurazioniSoftware = cs}
        Gestione.LoadTable()
        Dim f As New Ricerca.CodiciIva With {.ConfigurazioniSoftware = cs, .dtCodiciIva = Gestione.dtArchivio}
        f.Show()
        Digita(f, "ES")
        ' The three descriptions sort as "Aliquota ordinaria", "Esente art. 10", "Ridotta". "ES"
        ' moves the current row to index 1 without filtering.
        Assert.Equal(1, Griglia(f).Row)
        Premi(f, "OK")
        Assert.True(f.bSeleziona)
        Assert.Equal("Esente art. 10", f.RowCodiceIva("Descrizione"))
    End Sub

    <Fact>
    Public Sub Fatture_SoloDocumentiDelTipoEInizio()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}
        Dim Tabella As DataTable = Archivio.LoadTable(3, 2024)
        Riga(Tabella, "ID", 1, "Data", #3/5/2024#, "Numero", 1, "CodiceCliente", 1, "RagioneSociale", "Rossi Mario", "IsDdt", False, "NotaAccredito", False, "IsProForma", False)
        Riga(Tabella, "ID", 2, "Data", #3/6/2024#, "Numero", 2, "CodiceCliente", 2, "RagioneSociale", "Verdi Spa", "IsDdt", False, "NotaAccredito", False, "IsProForma", False)
        ' The third row is a delivery note; its other flags are left at their column defaults.
        Riga(Tabella, "ID", 3, "Data", #3/7/2024#, "Numero", 1, "CodiceCliente", 3, "RagioneSociale", "Bianchi Srl", "IsDdt", True)
        Archivio.SaveTable(Tabella, 3, 2024)
        ' Come Fatturazione ParametriRicerca.vb btnOK_Click.
        Dim f As New Ricerca.Fatture With {.ConfigurazioniSoftware = cs, .dtFatture = New Configurazioni.Fatture With {.ConfigurazioniSoftware = cs}.LoadTable(3, 2024), .IsDdt = False}
        f.Show()
        ' The form was opened with IsDdt False, so the delivery note is left out and 2 of the 3
        ' documents show. Typing "VE" below selects "Verdi Spa", ID 2.
        Assert.Equal(2, Griglia(f).RowCount)
        Digita(f, "VE")
        Premi(f, "OK")
        Assert.True(f.bSeleziona)
        Assert.Equal(2, f.RowFattura("ID"))
    End Sub

    <Fact>
    Public Sub FattureFornitore_OrdinaPerDescrizioneEInizio()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Archivio As New FattureFornitori With {.ConfigurazioniSoftware = cs}
        Archivio.Save(New List(Of FatturaFornitoreClass) From {
            New FatturaFornitoreClass With {.IDFornitore = 4, .ID = 1, .DataFattura = #1/10/2024#, .NumeroFattura = "A1", .Descrizione = "Cemento", .TotaleFattura = 100},
            New FatturaFornitoreClass With {.IDFornitore = 4, .ID = 2, .DataFattura = #2/10/2024#, .NumeroFattura = "A2", .Descrizione = "Mattoni", .TotaleFattura = 50}})
        ' Come Pagamenti ParametriRicercaFornitore.vb btnOK_Click.
        Dim Tabella As New DataTable
        With Tabella.Columns
            .Add("ID", GetType(Integer)) : .Add("Data", GetType(Date)) : .Add("Numero") : .Add("FornitoreID", GetType(Integer)) : .Add("Descrizione") : .Add("Importo", GetType(Double))
        End With
        ' Only supplier 4's invoices, with no date limit, are copied into a table shaped like the
        ' caller's. Riga fills the columns by name, not in column order.
        For Each r As FatturaFornitoreClass In New FattureFornitori With {.ConfigurazioniSoftware = cs}.GetFattureForFornitore(4, Date.MinValue)
            Riga(Tabella, "ID", r.ID, "Data", r.DataFattura, "FornitoreID", r.IDFornitore, "Numero", r.NumeroFattura, "Descrizione", r.Descrizione, "Importo", r.TotaleFattura)
        Next
        Dim f As New Ricerca.FattureFornitore With {.ConfigurazioniSoftware = cs, .dtFatture = Tabella}
        f.Show()
        Dim g As MyDataGrid = Griglia(f)
        ' A left click on the header (row -1) of the column whose DataField is "Descrizione" sorts
        ' by description. "MA" then reaches "Mattoni", invoice A2.
        Evento(g, "OnColumnHeaderMouseClick", New DataGridViewCellMouseEventArgs(g.Columns.IndexOf(g.Columns.Cast(Of C1.Win.C1TrueDBGrid.C1DataColumn).First(Function(c) c.DataField = "Descrizione")), -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
        Digita(f, "MA")
        Premi(f, "OK")
        Assert.Equal("A2", f.RowFattura("Numero"))
    End Sub

    <Fact>
    Public Sub MaterialiEPagamentiConfigura_Inizio()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Materiali As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Materiali.LoadTable()
        Riga(Materiali.dtArchivio, "Codice", 1, "Descrizione", "Cavo coassiale", "ImportoUnitario", 2.5, "CodiceIva", 1)
        Riga(Materiali.dtArchivio, "Codice", 2, "Descrizione", "Presa TV", "ImportoUnitario", 4.0, "CodiceIva", 1)
        Materiali.SaveTable()
        Dim Gestione As New Configurazioni.Materiali With {.ConfigurazioniSoftware = cs}
        Gestione.LoadTable()
        ' Come Materiali Archivio.vb RicercaMateriale.
        Dim m As New Ricerca.Materiali With {.ConfigurazioniSoftware = cs, .dtMateriali = Gestione.dtArchivio}
        m.Show()
        ' "PR" reaches "Presa TV", code 2, among the two materials.
        Digita(m, "PR")
        Premi(m, "OK")
        Assert.Equal(2, m.RowMateriale("Codice"))

        Dim Pagamenti As New Configurazioni.PagamentiConfigura With {.ConfigurazioniSoftware = cs}
        Pagamenti.LoadTable()
        For Each Descrizione As String In {"Rimessa diretta", "Bonifico 30 gg"}
            Pagamenti.Save(New PagamentoConfiguraClass With {.Descrizione = Descrizione, .PagamentoTipo = "BB"})
        Next
        Dim Configura As New Configurazioni.PagamentiConfigura With {.ConfigurazioniSoftware = cs}
        Configura.LoadTable()
        ' Come Pagamenti Configura.vb RicercaPagamentoConfigura.
        Dim p As New Ricerca.PagamentiConfigura With {.ConfigurazioniSoftware = cs, .dtPagamentiConfigura = Configura.dtArchivio}
        p.Show()
        ' "RI" reaches "Rimessa diretta" among the two payment terms saved through
        ' PagamentiConfigura.
        Digita(p, "RI")
        Premi(p, "OK")
        Assert.True(p.bSeleziona)
        Assert.Equal("Rimessa diretta", p.RowPagamento("Descrizione"))
    End Sub

    <Fact>
    Public Sub SelezioniMultiple_ClientiEAmministratoriDagliArchivi()
        Dim cs As ConfigurazioniSoftware = Avvia()
        Dim Clienti As New Configurazioni.Clienti With {.ConfigurazioniSoftware = cs}
        For Each Nome As String In {"Rossi Mario", "Bianchi Srl", "Verdi Spa"}
            Clienti.Save(New ClienteClass With {.RagioneSociale = Nome})
        Next
        Dim Amministratori As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = cs}
        Amministratori.LoadTable()
        Riga(Amministratori.dtArchivio, "Codice", 1, "RagioneSociale", "Studio Alfa")
        Riga(Amministratori.dtArchivio, "Codice", 2, "RagioneSociale", "Beta Gestioni")
        Amministratori.SaveTable()

        ' Clicks the first root node whose text starts with Testo through the tree's protected
        ' mouse handler. Only top-level nodes are searched.
        Dim Spunta = Sub(f As Form, Testo As String)
                         Dim Albero As MyTreeViewCheck = Controlli(Of MyTreeViewCheck)(f).First
                         Dim Nodo As TreeNode = Albero.Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(Testo))
                         Evento(Albero, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(Nodo, MouseButtons.Left, 1, 0, 0))
                     End Sub
        Dim s As New Ricerca.SelezioniMultiple With {.ConfigurazioniSoftware = cs, .TipoSelezione = Ricerca.SelezioniMultiple.tTipoSelezione.SoloClienti, .IDSelezioniOLD = "3, 9"}
        s.Show()
        ' One root node per client. The preselection "3, 9" includes a code with no node.
        Assert.Equal(3, Controlli(Of MyTreeViewCheck)(s).First.Nodes.Count)
        Spunta(s, "Bianchi")
        Premi(s, "OK")
        Assert.True(s.HasSelezione)
        ' {2, 3} means the preselected 3 stays checked, 9 is dropped because it has no node, and
        ' clicking "Bianchi" adds 2.
        Assert.Equal({2, 3}, s.IDSelezioni.OrderBy(Function(i) i))
        Assert.Equal("RagioneSociale", Opzioni(cs).Certificazioni_ClientiSorting)

        s = New Ricerca.SelezioniMultiple With {.ConfigurazioniSoftware = cs, .TipoSelezione = Ricerca.SelezioniMultiple.tTipoSelezione.SoloAmministratori}
        ' Codici e voci senza nodo nell'albero non tornano come scelti.
        s.KeySelezioni.AddRange({"Studio Alfa", "Gamma Srl"})
        s.Show()
        Spunta(s, "Beta")
        Premi(s, "OK")
        ' "Gamma Srl" was preset but has no node, so it is dropped; "Studio Alfa" stays and the
        ' clicked "Beta Gestioni" is added.
        Assert.Equal({"Beta Gestioni", "Studio Alfa"}, s.KeySelezioni.OrderBy(Function(k) k))
    End Sub

End Class
