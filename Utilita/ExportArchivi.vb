' Builds a dialog that lists the clients returned by Configurazioni.Clienti in a grid with a
' checkbox per row, and hands the checked rows to Excel.ExportGrid when OK is pressed. Form_Load
' wires the buttons and the help toolbar, then calls DefinizioneGrid to create the columns and
' fill dtArchivio, then calls ConfiguraOggetti to size and place the buttons and the form. The
' grid is bound to a DataView over dtArchivio. btnOK_Click swaps the visible columns for a fixed
' export set and filters that view on Seleziona, then restores both once the export dialog closes.
' ConfigurazioniSoftware and TipoArchivio must be set before the form loads, because Load reads
' both.
Imports System

Imports C1.Win.C1TrueDBGrid

Public Class ExportArchivi
    Inherits Configurazioni.MyForm

    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Private _TipoArchivio As UtilitaTipoArchivio = UtilitaTipoArchivio.Clienti

    ''' <summary>
    ''' The form owns this table. DefinizioneGrid fills it once during Load, and it is released in
    ''' Form_Disposed.
    ''' </summary>
    Private ReadOnly dtArchivio As New DataTable 'Variabile locale per gestire le origini dati delle griglie

    Private ReadOnly gridExport As New Configurazioni.MyDataGrid
    Private ReadOnly btnOK As New Configurazioni.MyButton, btnAnnulla As New Configurazioni.MyButton

    Private ReadOnly tlbStandard As New Configurazioni.MyBubbleBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyBubbleBarButton

    ''' <summary>
    ''' These checkbox columns are never touched by the visibility swap in btnOK_Click, which only
    ''' handles text and numeric columns, so they keep whatever visibility they had.
    ''' </summary>
    Private ReadOnly gridExport_colSeleziona As New Configurazioni.MyDataGridCheckBoxColumn, gridExport_colIsAttivo As New Configurazioni.MyDataGridCheckBoxColumn

    Private ReadOnly gridExport_colCodice As New Configurazioni.MyDataGridTextColumn, gridExport_colRagioneSociale As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colCitta As New Configurazioni.MyDataGridTextColumn, gridExport_colCodiceAlternativo As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colIndirizzo As New Configurazioni.MyDataGridTextColumn, gridExport_colRiferimento As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colAziendaPrivato As New Configurazioni.MyDataGridTextColumn, gridExport_colPartitaIva As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colCodiceFiscale As New Configurazioni.MyDataGridTextColumn, gridExport_colCap As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colProvincia As New Configurazioni.MyDataGridTextColumn, gridExport_colNazione As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colCellulare As New Configurazioni.MyDataGridTextColumn, gridExport_colTelefono As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colFax As New Configurazioni.MyDataGridTextColumn, gridExport_colEmail As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colNote As New Configurazioni.MyDataGridTextColumn, gridExport_colIva As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colStato As New Configurazioni.MyDataGridTextColumn, gridExport_colCodiceCofferweb As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colDest1 As New Configurazioni.MyDataGridTextColumn, gridExport_colDest2 As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colDest3 As New Configurazioni.MyDataGridTextColumn, gridExport_colDest4 As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colDest5 As New Configurazioni.MyDataGridTextColumn, gridExport_colDest6 As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colEmailPec As New Configurazioni.MyDataGridTextColumn, gridExport_colSitoWeb As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colBlackList As New Configurazioni.MyDataGridTextColumn, gridExport_colCEE As New Configurazioni.MyDataGridTextColumn,
                     gridExport_colIntrastat As New Configurazioni.MyDataGridTextColumn

#Region "Proprieta' modificabili"
    ''' <summary>
    ''' Must be assigned before the form is shown. Form_Load, DefinizioneGrid and the handlers all
    ''' dereference it with no Nothing check.
    ''' </summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property
    ''' <summary>
    ''' Read only once, by DefinizioneGrid during Load, so changing it after the form is shown has
    ''' no effect. Clienti is the default.
    ''' </summary>
    Public Property TipoArchivio As UtilitaTipoArchivio
        Get
            Return _TipoArchivio
        End Get
        Set(value As UtilitaTipoArchivio)
            _TipoArchivio = value
        End Set
    End Property

#End Region

#Region "Form - Load UnLoad Resize etc ..."
    ''' <summary>
    ''' The order matters. DefinizioneGrid must run before the buttons are created, because their
    ''' PosizioneRiga is derived from the grid's row. ConfiguraOggetti must run last, because it
    ''' measures the grid and the buttons after standard configuration. The form stays hidden while
    ''' this happens, so the user never sees the partial layout.
    ''' </summary>
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        Me.Visible = False

        ' Standard object setup runs before the title and toolbar are filled in.
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        With ConfigurazioniSoftware
            Me.Text = .DescrizioniInLingua(1477) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        'DefinizioneBarra - Inizio

        tlbBtnHelp.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Help) & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        tlbBtnHelp.Image = ConfigurazioniSoftware.ToolbarImageList.Item("HELP")
        tlbStandard.MenuBarTab.Buttons.Add(tlbBtnHelp)

        AddHandler tlbBtnHelp.Click, AddressOf tlbBtnHelp_Click

        Me.Controls.Add(tlbStandard)

        'DefinizioneBarra - Fine

        DefinizioneGrid()

        'creazione dei bottoni - Inizio

        With btnAnnulla
            .IndiceDescrizione = 6
            ' Places the buttons on the row just below the grid. OK shares Annulla's row, so both
            ' sit side by side.
            .PosizioneRiga = gridExport.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnAnnulla)

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = btnAnnulla.PosizioneRiga
        End With
        Me.Controls.Add(btnOK)

        'creazione dei bottoni - Fine

        ConfiguraOggetti()

        Me.Visible = True
    End Sub

    Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter (character 13) is turned into a Tab keystroke, so pressing Enter moves focus to
        ' the next control instead of triggering a default action.
        If (e.KeyChar = Convert.ToChar(13)) Then
            SendKeys.Send(Convert.ToChar(9))
        End If
    End Sub

    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The configured help key does the same thing as the toolbar help button, because both go
        ' through FunzioniToolbar("HELP").
        If (e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help) Then
            FunzioniToolbar("HELP")
        End If
    End Sub

    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing the form disposes it, which raises Disposed and so releases dtArchivio.
        Me.Dispose()
    End Sub

    Private Sub Form_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        dtArchivio.Dispose()
    End Sub

    ''' <summary>
    ''' Lays out from right to left, starting at the grid's right edge. For example, with a grid at
    ''' Left 10 and Width 800, both buttons 100 wide and a width factor of 1: Annulla.Left = 810 -
    ''' 100 = 710, OK.Left = 710 - 100 - 20 = 590, and Me.Width = 710 + 100 + 20 = 830. The height
    ''' adds a margin of 45 times the height factor below Annulla.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ' Must run before the arithmetic below, because the button sizes and the grid size it
        ' reads are only final after standard configuration.
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        btnAnnulla.Left = (gridExport.Left + gridExport.Width) - btnAnnulla.Width

        btnOK.Left = CInt(btnAnnulla.Left - btnOK.Width - (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))

        Me.Width = CInt(btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))

        Me.Height = CInt(btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo))

        ' Keeps the toolbar tooltip aligned to the new right edge of the form and as tall as the
        ' toolbar.
        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub
#End Region

#Region "GestioneBottoni"
    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        ' Disposing directly closes the form without running the export. Disposed then releases
        ' dtArchivio.
        Me.Dispose()
    End Sub

    Private Sub tlbBtnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        FunzioniToolbar("HELP")
    End Sub
    ''' <summary>
    ''' Dispatches on a string code. Only "HELP" is handled, and any other code does nothing. The
    ''' help topic name is chosen by comparing the user's language with "ITALIANO"; every other
    ''' language gets the second topic.
    ''' </summary>
    Private Sub FunzioniToolbar(ByVal CodiceFunzione As String)
        Select Case CodiceFunzione
            Case "HELP"
                If (ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO") Then
                    ConfigurazioniSoftware.Help_Avvia("Eliminazione")
                Else
                    ConfigurazioniSoftware.Help_Avvia("Delete")
                End If
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Only the Clienti case builds columns and rows. For any other TipoArchivio, dtArchivio gets
    ''' no columns, so the grid is bound to an empty view.
    ''' </summary>
    Private Sub DefinizioneGrid()

        Dim DataView As DataView

        Select Case TipoArchivio
            Case UtilitaTipoArchivio.Clienti
                ' These columns take a literal Caption and start hidden. They appear only while
                ' btnOK_Click switches to the export column set, where the literal caption serves
                ' as the header.
                With gridExport_colAziendaPrivato
                    .DataField = "AziendaPrivato"
                    .Caption = "azienda_privato" : .Visibile = False
                End With
                With gridExport_colCodiceCofferweb
                    .DataField = "CodiceCofferweb"
                    .Caption = "CodiceCofferweb" : .Visibile = False
                End With
                With gridExport_colPartitaIva
                    .Caption = "partita_iva" : .DataField = "PartitaIva" : .Visibile = False
                End With
                With gridExport_colCodiceFiscale
                    .Caption = "codice_fiscale" : .DataField = "CodiceFiscale" : .Visibile = False
                End With
                With gridExport_colCap
                    .Caption = "cap" : .DataField = "Cap" : .Visibile = False
                End With
                With gridExport_colProvincia
                    .Caption = "provincia" : .DataField = "Provincia" : .Visibile = False
                End With
                With gridExport_colNazione
                    .Caption = "nazione" : .DataField = "Nazione" : .Visibile = False
                End With
                'Destinazioni
                With gridExport_colDest1
                    .Caption = "Dest1" : .DataField = "Dest1" : .Visibile = False
                End With
                With gridExport_colDest2
                    .Caption = "Dest2" : .DataField = "Dest2" : .Visibile = False
                End With
                With gridExport_colDest3
                    .Caption = "Dest3" : .DataField = "Dest3" : .Visibile = False
                End With
                With gridExport_colDest4
                    .Caption = "Dest4" : .DataField = "Dest4" : .Visibile = False
                End With
                With gridExport_colDest5
                    .Caption = "Dest5" : .DataField = "Dest5" : .Visibile = False
                End With
                With gridExport_colDest6
                    .Caption = "Dest6" : .DataField = "Dest6" : .Visibile = False
                End With
                'altri dati
                With gridExport_colCellulare
                    .Caption = "Cellulare" : .DataField = "Cellulare" : .Visibile = False
                End With
                With gridExport_colTelefono
                    .Caption = "telefono" : .DataField = "Telefono" : .Visibile = False
                End With
                With gridExport_colFax
                    .Caption = "fax" : .DataField = "Fax" : .Visibile = False
                End With
                With gridExport_colEmail
                    .Caption = "email" : .DataField = "Email" : .Visibile = False
                End With
                With gridExport_colEmailPec
                    .Caption = "emailPec" : .DataField = "EmailPec" : .Visibile = False
                End With
                With gridExport_colSitoWeb
                    .Caption = "SitoWeb" : .DataField = "SitoWeb" : .Visibile = False
                End With
                With gridExport_colNote
                    .Caption = "note" : .DataField = "Note" : .Visibile = False
                End With
                With gridExport_colIva
                    .Caption = "tassa_riferimento" : .DataField = "Iva" : .Visibile = False
                End With
                With gridExport_colStato
                    .Caption = "stato" : .DataField = "Stato" : .Visibile = False
                End With
                'Cofferweb
                With gridExport_colBlackList
                    .Caption = "BlackList" : .DataField = "BlackList" : .Visibile = False
                End With
                With gridExport_colCEE
                    .Caption = "CEE" : .DataField = "CEE" : .Visibile = False
                End With
                With gridExport_colIntrastat
                    .Caption = "Intrastat" : .DataField = "Intrastat" : .Visibile = False
                End With

                ' The columns shown on screen use IndiceDescrizione rather than a literal Caption,
                ' and their widths are fractions of the screen width. On a 1920-pixel-wide screen,
                ' 0.05 gives 96 pixels and 0.2 gives 384.
                With gridExport_colCodice
                    .IndiceDescrizione = 29 : .DataField = "Codice" : .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Dx
                    .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
                End With

                With gridExport_colCodice
                    .IndiceDescrizione = 29 : .DataField = "Codice" : .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Dx
                    .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
                End With
                With gridExport_colCodiceAlternativo
                    .IndiceDescrizione = 1335 : .DataField = "CodiceAlternativo" : .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sx
                    .Width = CInt(My.Computer.Screen.Bounds.Width * 0.1)
                End With
                With gridExport_colRagioneSociale
                    .IndiceDescrizione = 30 : .DataField = "RagioneSociale" : .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sx
                    .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
                End With
                With gridExport_colCitta
                    .IndiceDescrizione = 34 : .DataField = "Citta" : .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sx
                    .Width = CInt(My.Computer.Screen.Bounds.Width * 0.1)
                End With
                With gridExport_colIndirizzo
                    .IndiceDescrizione = 32 : .DataField = "Indirizzo" : .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sx
                    .Width = CInt(My.Computer.Screen.Bounds.Width * 0.12)
                End With
                With gridExport_colRiferimento
                    .IndiceDescrizione = 37 : .DataField = "Riferimento" : .Allineamento = Configurazioni.MyDataGridTextColumn.valAllineamento.Sx
                    .Width = CInt(My.Computer.Screen.Bounds.Width * 0.2)
                End With

                ' The order of the Columns.Add calls sets the column order in the grid. That order
                ' differs from dtArchivio's column order, which does not matter because each grid
                ' column binds by DataField name.
                With gridExport
                    .PosizioneRiga = 1
                    .PosizioneColonna = 1
                    .AllowDelete = False
                    .AllowAddNew = False
                    .MaxRow = 35
                    .Columns.Add(gridExport_colSeleziona)
                    .Columns.Add(gridExport_colAziendaPrivato)
                    .Columns.Add(gridExport_colCodice)
                    .Columns.Add(gridExport_colCodiceCofferweb)
                    .Columns.Add(gridExport_colCodiceAlternativo)
                    .Columns.Add(gridExport_colRagioneSociale)
                    .Columns.Add(gridExport_colPartitaIva)
                    .Columns.Add(gridExport_colCodiceFiscale)
                    .Columns.Add(gridExport_colCap)
                    .Columns.Add(gridExport_colIndirizzo)
                    .Columns.Add(gridExport_colCitta)
                    .Columns.Add(gridExport_colProvincia)
                    .Columns.Add(gridExport_colNazione)
                    .Columns.Add(gridExport_colDest1)
                    .Columns.Add(gridExport_colDest2)
                    .Columns.Add(gridExport_colDest3)
                    .Columns.Add(gridExport_colDest4)
                    .Columns.Add(gridExport_colDest5)
                    .Columns.Add(gridExport_colDest6)
                    .Columns.Add(gridExport_colRiferimento)
                    .Columns.Add(gridExport_colCellulare)
                    .Columns.Add(gridExport_colTelefono)
                    .Columns.Add(gridExport_colFax)
                    .Columns.Add(gridExport_colEmail)
                    .Columns.Add(gridExport_colEmailPec)
                    .Columns.Add(gridExport_colSitoWeb)
                    .Columns.Add(gridExport_colNote)
                    .Columns.Add(gridExport_colIva)
                    .Columns.Add(gridExport_colStato)
                    .Columns.Add(gridExport_colBlackList)
                    .Columns.Add(gridExport_colCEE)
                    .Columns.Add(gridExport_colIntrastat)
                    .Columns.Add(gridExport_colIsAttivo)
                End With

                Me.Controls.Add(gridExport)

                ' One pair of ValueItem objects is shared by both checkbox columns. It maps the
                ' strings "True" and "False" to the ON and OFF images, so the Boolean values in
                ' Seleziona and IsAttivo display as check images.
                Dim vI As New ValueItem, vO As New ValueItem

                vI.Value = True.ToString
                vI.DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("ON")

                vO.Value = False.ToString
                vO.DisplayValue = ConfigurazioniSoftware.imlCheck.Images.Item("OFF")

                With gridExport_colSeleziona
                    .IndiceDescrizione = 1222
                    .DataField = "Seleziona"
                    .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
                    .ValueItems.Values.Add(vI)
                    .ValueItems.Values.Add(vO)
                End With

                With gridExport_colIsAttivo
                    .IndiceDescrizione = 1478
                    .DataField = "IsAttivo"
                    .Width = CInt(My.Computer.Screen.Bounds.Width * 0.05)
                    .ValueItems.Values.Add(vI)
                    .ValueItems.Values.Add(vO)
                End With

                ' Every DataField given to a grid column above needs a column here with the same
                ' name, otherwise that grid column has nothing to bind to.
                With dtArchivio
                    With .Columns
                        .Add("Seleziona", GetType(Boolean))
                        .Add("Codice", GetType(Integer))
                        .Add("CodiceCofferweb", GetType(String))
                        .Add("CodiceAlternativo", GetType(String))
                        .Add("RagioneSociale", GetType(String))
                        .Add("Citta", GetType(String))
                        .Add("Indirizzo", GetType(String))
                        'destinazioni
                        .Add("Dest1", GetType(String))
                        .Add("Dest2", GetType(String))
                        .Add("Dest3", GetType(String))
                        .Add("Dest4", GetType(String))
                        .Add("Dest5", GetType(String))
                        .Add("Dest6", GetType(String))
                        .Add("Riferimento", GetType(String))
                        .Add("IsAttivo", GetType(Boolean))
                        .Add("AziendaPrivato", GetType(Integer))
                        .Add("PartitaIva", GetType(String))
                        .Add("CodiceFiscale", GetType(String))
                        .Add("Cap", GetType(String))
                        .Add("Provincia", GetType(String))
                        .Add("Nazione", GetType(String))
                        .Add("Cellulare", GetType(String))
                        .Add("Telefono", GetType(String))
                        .Add("Fax", GetType(String))
                        .Add("Email", GetType(String))
                        .Add("EmailPec", GetType(String))
                        .Add("SitoWeb", GetType(String))
                        .Add("Note", GetType(String))
                        .Add("Iva", GetType(String))
                        .Add("Stato", GetType(Integer))
                        .Add("BlackList", GetType(Integer))
                        .Add("CEE", GetType(Integer))
                        .Add("Intrastat", GetType(Integer))
                    End With

                    Dim drItem As DataRow
                    Dim objClienti As New Configurazioni.Clienti With {.ConfigurazioniSoftware = ConfigurazioniSoftware},
                        objAmministratori As New Configurazioni.Amministratori With {.ConfigurazioniSoftware = ConfigurazioniSoftware}

                    ' One row per loaded client. Seleziona starts at True, so every row is
                    ' exported unless the user unchecks it.
                    For Each objCliente As Configurazioni.ClienteClass In objClienti.Load("", False, False, True, 0, False)
                        drItem = .Rows.Add()
                        With objCliente
                            drItem("Seleziona") = True
                            drItem("IsAttivo") = .IsAttivo
                            ' ClienteTipo 1 becomes AziendaPrivato 2, and any other value,
                            ' including 0, becomes 1.
                            Select Case .ClienteTipo
                                Case 1
                                    drItem("AziendaPrivato") = 2
                                Case Else
                                    drItem("AziendaPrivato") = 1
                            End Select
                            ' The code is offset by 7000, and CodiceCofferweb prefixes that offset
                            ' value with "C". For example, client code 12 gives Codice 7012 and
                            ' CodiceCofferweb "C7012".
                            drItem("Codice") = .Codice + 7000
                            drItem("CodiceCofferweb") = "C" & drItem("Codice").ToString.Trim
                            drItem("CodiceAlternativo") = .CodiceAlternativo
                            ' Double quotes are replaced with single quotes. The same is done for
                            ' the administrator name and for Note.
                            drItem("RagioneSociale") = .RagioneSociale.Replace(Chr(34), Chr(39))
                            drItem("Citta") = .Citta
                            drItem("Indirizzo") = .Indirizzo
                            ' Riferimento is only filled when there is an administrator ID above
                            ' 0. Otherwise it stays DBNull.
                            If (.AmministratoreID > 0) Then
                                drItem("Riferimento") = objAmministratori.GetAmministratore_ByParameter(.AmministratoreID, "", "", "", "", "").RagioneSociale.Replace(Chr(34), Chr(39))
                            End If
                            ' "PartitaIVA" and "CAP" differ in case from the column names
                            ' "PartitaIva" and "Cap". DataRow lookup by name falls back to a
                            ' case-insensitive match, so they still resolve to those columns.
                            drItem("PartitaIVA") = .PartitaIVA
                            drItem("CodiceFiscale") = .CodiceFiscale
                            drItem("CAP") = .CAP
                            drItem("Provincia") = .Provincia
                            ' The same fixed value is written for every row, whatever the client's
                            ' own data says.
                            drItem("Nazione") = 105
                            ' These fields have no source on the client object, so every row gets
                            ' an empty string here. BlackList, CEE and Intrastat likewise get 0.
                            drItem("Cellulare") = String.Empty
                            drItem("Telefono") = .Telefono
                            drItem("Fax") = .Fax
                            drItem("Email") = .Mail
                            drItem("Note") = .Note.Replace(Chr(34), Chr(39))
                            drItem("Dest1") = String.Empty
                            drItem("Dest2") = String.Empty
                            drItem("Dest3") = String.Empty
                            drItem("Dest4") = String.Empty
                            drItem("Dest5") = String.Empty
                            drItem("Dest6") = String.Empty
                            drItem("EmailPec") = String.Empty
                            drItem("SitoWeb") = String.Empty
                            ' A client with a personalised rate exports its own AliquotaIVA. Every
                            ' other client gets the global rate from CurrentOptions.
                            If (.HasIvaPersonalizzata = True) Then
                                drItem("Iva") = .AliquotaIVA
                            Else
                                drItem("Iva") = ConfigurazioniSoftware.CurrentOptions.AliquotaIVA
                            End If
                            ' Stato mirrors IsAttivo as a number: 1 when active, 0 when not.
                            If (.IsAttivo = True) Then
                                drItem("Stato") = 1
                            Else
                                drItem("Stato") = 0
                            End If
                            'Cofferweb
                            drItem("BlackList") = 0
                            drItem("CEE") = 0
                            drItem("Intrastat") = 0
                        End With
                    Next
                End With
        End Select

        ' The view starts with no filter and no sort. btnOK_Click casts DataSource back to
        ' DataView in order to set RowFilter, so the grid must stay bound to a DataView.
        DataView = New DataView(dtArchivio, String.Empty, String.Empty, DataViewRowState.CurrentRows)
        gridExport.SetDataBinding(DataView, String.Empty, True)

    End Sub

    ''' <summary>
    ''' The form is hidden while the export dialog runs, and the grid is changed in place in three
    ''' steps. First, the DataField of each visible text or numeric column is recorded, and every
    ''' such column is hidden. Then the fixed export set is made visible and the rows are filtered.
    ''' Last, after the dialog closes, the filter is cleared and visibility is restored from the
    ''' recorded list.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs)

        Me.Visible = False

        Dim lstCampiVisible As New List(Of String)

        For Each _Colonna As C1DataColumn In gridExport.Columns
            If (TypeOf _Colonna Is Configurazioni.MyDataGridTextColumn) Then
                With CType(_Colonna, Configurazioni.MyDataGridTextColumn)
                    If (.Visibile = True) Then
                        lstCampiVisible.Add(.DataField)
                    End If
                    .Visibile = False
                End With
            ElseIf (TypeOf _Colonna Is Configurazioni.MyDataGridNumericColumn) Then
                With CType(_Colonna, Configurazioni.MyDataGridNumericColumn)
                    If (.Visibile = True) Then
                        lstCampiVisible.Add(.DataField)
                    End If
                    .Visibile = False
                End With
            End If
        Next

        ' This is the export column set. CodiceAlternativo is not in it, so that column stays
        ' hidden during the export even though it is visible on screen.
        gridExport_colAziendaPrivato.Visibile = True
        gridExport_colCodice.Visibile = True
        gridExport_colRagioneSociale.Visibile = True
        gridExport_colPartitaIva.Visibile = True
        gridExport_colCodiceFiscale.Visibile = True
        gridExport_colCap.Visibile = True
        gridExport_colIndirizzo.Visibile = True
        gridExport_colCitta.Visibile = True
        gridExport_colProvincia.Visibile = True
        gridExport_colNazione.Visibile = True
        gridExport_colRiferimento.Visibile = True
        gridExport_colCellulare.Visibile = True
        gridExport_colTelefono.Visibile = True
        gridExport_colFax.Visibile = True
        gridExport_colEmail.Visibile = True
        gridExport_colNote.Visibile = True
        gridExport_colIva.Visibile = True
        gridExport_colStato.Visibile = True
        gridExport_colCodiceCofferweb.Visibile = True
        gridExport_colDest1.Visibile = True
        gridExport_colDest2.Visibile = True
        gridExport_colDest3.Visibile = True
        gridExport_colDest4.Visibile = True
        gridExport_colDest5.Visibile = True
        gridExport_colDest6.Visibile = True
        gridExport_colEmailPec.Visibile = True
        gridExport_colSitoWeb.Visibile = True
        gridExport_colBlackList.Visibile = True
        gridExport_colCEE.Visibile = True
        gridExport_colIntrastat.Visibile = True

        ' A filter made of just the Boolean column name keeps only the rows whose Seleziona is
        ' True, so unchecked clients are left out of the export.
        CType(gridExport.DataSource, DataView).RowFilter = "Seleziona"

        ' The export dialog is shown modally and receives the grid itself, so it sees the
        ' temporary column visibility and row filter set above. It is disposed as soon as it
        ' closes.
        With New Excel.ExportGrid
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GridToExport = gridExport
            .HasImmediateRun = True
            .ShowDialog()
            .Dispose()
        End With

        ' Clears the filter so that the unchecked rows show again.
        CType(gridExport.DataSource, DataView).RowFilter = String.Empty

        For Each _Colonna As C1DataColumn In gridExport.Columns
            If (TypeOf _Colonna Is Configurazioni.MyDataGridTextColumn) Then
                With CType(_Colonna, Configurazioni.MyDataGridTextColumn)
                    ' A column becomes visible again only if its DataField was recorded as visible
                    ' before the export. Every other text or numeric column stays hidden, which
                    ' returns the grid to the layout it had before OK was pressed.
                    .Visibile = lstCampiVisible.Contains(.DataField)
                End With
            ElseIf (TypeOf _Colonna Is Configurazioni.MyDataGridNumericColumn) Then
                With CType(_Colonna, Configurazioni.MyDataGridNumericColumn)
                    .Visibile = lstCampiVisible.Contains(.DataField)
                End With
            End If
        Next

        Me.Visible = True
    End Sub
End Class
