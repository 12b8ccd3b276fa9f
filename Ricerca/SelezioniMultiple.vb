' Lets the user choose either every entry or a ticked subset of clients or administrators, and
' hands the choice back through its properties. Before the form loads, the caller sets
' ConfigurazioniSoftware, TipoSelezione and any preselection: IDSelezioniOLD as comma-separated
' codes, KeySelezioni as keys, or a PossibleSelections list that replaces the loaded data.
' Form_Load builds the controls and calls FillTreeSelezioni to rebuild the tree from those inputs,
' and a change of sort order in the combo rebuilds it again. btnOK_Click writes the ticked nodes
' into IDSelezioni and KeySelezioni and sets HasSelezione, while Annulla closes without touching
' HasSelezione.
Imports Configurazioni
Imports FunzioniComuni

Public Class SelezioniMultiple
    Inherits Configurazioni.MyForm

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Private ReadOnly GestioneClienti As New Configurazioni.Clienti
    Private ReadOnly GestioneAmministratori As New Configurazioni.Amministratori

    Private ReadOnly optAll As New MyRadioButton
    Private ReadOnly optSeleziona As New MyRadioButton
    Private ReadOnly lblOrdinamento As New MyLabel
    Private ReadOnly cmbOrdinamento As New MyComboBox
    Private ReadOnly tvwSelezione As New MyTreeViewCheck
    Private ReadOnly btnOK As New MyButton : Private ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' Comma-separated codes to pre-tick. Blank pieces are skipped, and a non-empty value opens the
    ''' form in selection mode.
    ''' </summary>
    Private _IDSelezioniOLD As String = String.Empty
    Private _IDSelezioni As New List(Of Integer)
    Private _KeySelezioni As New List(Of String)
    ''' <summary>
    ''' Copy of the caller's KeySelezioni taken at load. FillTreeSelezioni empties KeySelezioni, so
    ''' every refill starts again from this snapshot.
    ''' </summary>
    Private ReadOnly _KeySelezioniOLD As New List(Of String)
    ''' <summary>
    ''' Only btnOK_Click sets this, so the caller can tell OK from a cancelled close.
    ''' </summary>
    Private _HasSelezione As Boolean = False
    ''' <summary>
    ''' When this list is non-empty, the Key of each item becomes a node's text and tag in place of
    ''' the loaded clients or administrators.
    ''' </summary>
    Private _PossibleSelections As New List(Of GenericListClass)

    Private _TipoSelezione As tTipoSelezione = tTipoSelezione.Cliente

    Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property
    Property IDSelezioniOLD As String
        Get
            Return _IDSelezioniOLD
        End Get
        Set(ByVal Value As String)
            _IDSelezioniOLD = Value
        End Set
    End Property
    Property IDSelezioni As List(Of Integer)
        Get
            Return _IDSelezioni
        End Get
        Set(ByVal Value As List(Of Integer))
            _IDSelezioni = Value
        End Set
    End Property
    Property KeySelezioni As List(Of String)
        Get
            Return _KeySelezioni
        End Get
        Set(ByVal Value As List(Of String))
            _KeySelezioni = Value
        End Set
    End Property

    Property HasSelezione As Boolean
        Get
            Return _HasSelezione
        End Get
        Set(ByVal Value As Boolean)
            _HasSelezione = Value
        End Set
    End Property
    Public Property PossibleSelections As List(Of GenericListClass)
        Get
            Return _PossibleSelections
        End Get
        Set(ByVal Value As List(Of GenericListClass))
            _PossibleSelections = Value
        End Set
    End Property

    Property TipoSelezione As tTipoSelezione
        Get
            Return _TipoSelezione
        End Get
        Set(ByVal Value As tTipoSelezione)
            _TipoSelezione = Value
        End Set
    End Property

    ''' <summary>
    ''' The alias members share the two underlying values, so each Select Case on TipoSelezione only
    ''' ever sees Cliente or Amministratore. For example, InitialsSelection behaves exactly like
    ''' Amministratore.
    ''' </summary>
    Enum tTipoSelezione
        Cliente = 0
        Amministratore = 1
        SoloClienti = Cliente
        SoloAmministratori = Amministratore
        InitialsSelection = Amministratore
        SelezionatoRagioneSociale = Cliente
        SelezionatoAmministratore = Amministratore
    End Enum

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' The handlers are attached before the Checked assignments below, so those assignments
        ' already run optSelezioni_CheckedChanged and set the visibility of the tree and the sort
        ' controls.
        AddHandler optAll.CheckedChanged, AddressOf optSelezioni_CheckedChanged
        AddHandler optSeleziona.CheckedChanged, AddressOf optSelezioni_CheckedChanged
        AddHandler cmbOrdinamento.SelectedValueChanged, AddressOf cmbOrdinamento_SelectedValueChanged
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' The form stays hidden while its controls are created and laid out, and is shown only
        ' after ConfiguraOggetti.
        Me.Visible = False
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        GestioneClienti.ConfigurazioniSoftware = ConfigurazioniSoftware
        GestioneAmministratori.ConfigurazioniSoftware = ConfigurazioniSoftware

        With optAll
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            .IndiceDescrizione = 986
            .Checked = True
        End With
        Me.Controls.Add(optAll)
        With optSeleziona
            .PosizioneRiga = optAll.PosizioneRiga + 1
            .PosizioneColonna = 1
            .Checked = False
        End With
        Me.Controls.Add(optSeleziona)

        With lblOrdinamento
            .IndiceDescrizione = 1153
            .PosizioneRiga = optSeleziona.PosizioneRiga
            .Visible = False
        End With
        Me.Controls.Add(lblOrdinamento)

        Dim Lista As New List(Of GenericListClass)
        Dim singleData As New GenericListClass
        With singleData
            .Key = "RagioneSociale" : .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(989)
            Lista.Add(singleData)
        End With
        singleData = New GenericListClass
        With singleData
            .Key = "Codice" : .Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(991)
            Lista.Add(singleData)
        End With
        With cmbOrdinamento
            .PosizioneRiga = lblOrdinamento.PosizioneRiga
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 100 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Visible = False
        End With
        Me.Controls.Add(cmbOrdinamento)

        With cmbOrdinamento
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            ' Binding the DataSource raises SelectedValueChanged, but the combo is still invisible
            ' at that point, so the handler does not refill. The first fill is the explicit call
            ' further down.
            .DataSource = Lista
            ' Restores the saved sort key. FillTreeSelezioni needs a selected value even in
            ' administrator mode, where the combo stays hidden.
            .SelectedValue = ConfigurazioniSoftware.CurrentOptions.Certificazioni_ClientiSorting
        End With

        With tvwSelezione
            .PosizioneRiga = optSeleziona.PosizioneRiga + 1
            .PosizioneColonna = 1
            .ImageList = ConfigurazioniSoftware.imlCheck
            .Width = My.Computer.Screen.Bounds.Width * 0.4
            .MaxVisibleNodes = 28
            .Visible = False
        End With
        Me.Controls.Add(tvwSelezione)

        ' Any preselection, whether codes or keys, opens the form with the tree visible instead of
        ' on the all-entries option.
        If IDSelezioniOLD.Length > 0 Then
            optSeleziona.Checked = True
        ElseIf KeySelezioni.Count > 0 Then
            optSeleziona.Checked = True
        End If
        ' The snapshot must be taken before FillTreeSelezioni, which clears KeySelezioni.
        _KeySelezioniOLD.AddRange(KeySelezioni)
        FillTreeSelezioni()

        With ConfigurazioniSoftware
            Select Case TipoSelezione
                Case tTipoSelezione.Cliente
                    Me.Text = .DescrizioniInLingua(1076) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
                    optSeleziona.Text = .DescrizioniInLingua(987)
                Case tTipoSelezione.Amministratore
                    Me.Text = .DescrizioniInLingua(1199) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
                    optSeleziona.Text = .DescrizioniInLingua(1200)
            End Select
        End With

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = tvwSelezione.PosizioneRiga + 1
        End With
        Me.Controls.Add(btnOK)
        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = btnOK.PosizioneRiga
        End With
        Me.Controls.Add(btnAnnulla)

        ' Runs after every control has been added, because the layout reads their final sizes and
        ' positions.
        ConfiguraOggetti()

        Me.Visible = True
    End Sub

    Private Sub Form_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Turns Enter into Tab, so pressing Enter moves focus to the next control instead of
        ' confirming.
        If e.KeyChar = ChrW(Keys.Return) Then
            SendKeys.Send(ChrW(Keys.Tab))
        End If
    End Sub

    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The result fields are plain members, and the caller reads them after this close.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' After the standard placement, puts the label and combo to the right of optSeleziona. The
    ''' right edge is the larger of the tree's and the combo's right edges. For example, with a
    ''' scale factor of 1, a tree spanning 10 to 410 and a combo ending at 380 give an edge of 410.
    ''' An 80-wide Annulla then starts at 330, an 80-wide OK at 220, and the form is 430 wide.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        lblOrdinamento.Left = optSeleziona.Left + optSeleziona.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        cmbOrdinamento.Left = lblOrdinamento.Left + lblOrdinamento.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Dim newWidth As Integer = tvwSelezione.Left + tvwSelezione.Width
        If cmbOrdinamento.Left + cmbOrdinamento.Width > newWidth Then newWidth = cmbOrdinamento.Left + cmbOrdinamento.Width

        btnAnnulla.Left = newWidth - btnAnnulla.Width : btnOK.Top = btnAnnulla.Top : btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo : Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo : Me.CenterToScreen()

    End Sub

    ''' <summary>
    ''' The sort controls apply only to clients. In administrator mode they stay hidden, which also
    ''' stops the combo's handler from refilling the tree.
    ''' </summary>
    Private Sub optSelezioni_CheckedChanged(sender As Object, e As EventArgs)
        Select Case TipoSelezione
            Case tTipoSelezione.Cliente
                lblOrdinamento.Visible = optSeleziona.Checked
                cmbOrdinamento.Visible = optSeleziona.Checked
        End Select
        tvwSelezione.Visible = optSeleziona.Checked
    End Sub
    Private Sub cmbOrdinamento_SelectedValueChanged(sender As Object, e As EventArgs)
        ' Visibility guards against the event raised while binding at load and in administrator
        ' mode.
        If cmbOrdinamento.Visible Then FillTreeSelezioni()
    End Sub
    ''' <summary>
    ''' Rebuilds the tree from scratch. Nodes whose tag matches a preselected code or key get the
    ''' "ON" image, and the working lists are used up as matches are found.
    ''' </summary>
    Private Sub FillTreeSelezioni()
        ' With no sort key selected, the tree is left unchanged.
        If cmbOrdinamento.SelectedValue Is Nothing Then Exit Sub

        IDSelezioni.Clear()
        ' For example, "12, ,7" yields 12 and 7. Each piece is converted to Integer as it is
        ' added, so a non-numeric piece fails here.
        For Each sID In IDSelezioniOLD.Split(CChar(","))
            If sID.Trim.Length > 0 Then
                IDSelezioni.Add(sID)
            End If
        Next
        KeySelezioni.Clear()
        ' Restored from the load-time copy, so changing the sort order keeps the original
        ' preselection rather than what the user has since ticked.
        KeySelezioni.AddRange(_KeySelezioniOLD)
        tvwSelezione.Nodes.Clear()

        Dim Cliente As ClienteClass, Node As MyTreeViewNodeCheck
        Select Case TipoSelezione
            Case tTipoSelezione.Cliente
                If PossibleSelections.Count = 0 Then
                    ' The selected combo key is passed as the sort order, so the nodes follow it.
                    For Each Cliente In GestioneClienti.Load(cmbOrdinamento.SelectedValue.ToString, False, False, True, 0, False)
                        Node = New MyTreeViewNodeCheck
                        Node.Tag = Cliente.Codice
                        Node.Text = Cliente.RagioneSociale & " (" & Cliente.Codice.ToString.TrimEnd & ")"
                        For Each ID In IDSelezioni
                            If Cliente.Codice = ID Then
                                Node.ImageKey = "ON"
                                Node.SelectedImageKey = "ON"
                                ' Removing the matched code means it can tick only one node.
                                ' Leaving the loop at once avoids enumerating a list that has just
                                ' changed.
                                IDSelezioni.Remove(ID)
                                Exit For
                            End If
                        Next
                        tvwSelezione.Nodes.Add(Node)
                    Next
                Else
                    ' Here matching is by key against KeySelezioni, and the integer codes are not
                    ' used.
                    For Each item In PossibleSelections
                        Node = New MyTreeViewNodeCheck
                        Node.Tag = item.Key
                        Node.Text = item.Key
                        For Each ID In KeySelezioni
                            If item.Key = ID Then
                                Node.ImageKey = "ON"
                                Node.SelectedImageKey = "ON"
                                KeySelezioni.Remove(ID)
                                Exit For
                            End If
                        Next
                        tvwSelezione.Nodes.Add(Node)
                    Next
                End If

            Case tTipoSelezione.Amministratore
                If PossibleSelections.Count = 0 Then
                    ' Administrators are identified by their description, which serves as both tag
                    ' and text, and matching runs against KeySelezioni.
                    For Each Amministratore In GestioneAmministratori.Load(False, False)
                        Node = New MyTreeViewNodeCheck
                        Node.Tag = Amministratore.Descrizione
                        Node.Text = Amministratore.Descrizione
                        For Each ID In KeySelezioni
                            If Amministratore.Descrizione = ID Then
                                Node.ImageKey = "ON"
                                Node.SelectedImageKey = "ON"
                                KeySelezioni.Remove(ID)
                                Exit For
                            End If
                        Next
                        tvwSelezione.Nodes.Add(Node)
                    Next
                Else
                    For Each item In PossibleSelections
                        Node = New MyTreeViewNodeCheck
                        Node.Tag = item.Key
                        Node.Text = item.Key
                        For Each ID In KeySelezioni
                            If item.Key = ID Then
                                Node.ImageKey = "ON"
                                Node.SelectedImageKey = "ON"
                                KeySelezioni.Remove(ID)
                                Exit For
                            End If
                        Next
                        tvwSelezione.Nodes.Add(Node)
                    Next
                End If
        End Select
        ' Codes and keys left over have no node the user could see or untick: they are dropped,
        ' so OK returns only the ticked nodes.
        IDSelezioni.Clear()
        KeySelezioni.Clear()

    End Sub

    Private Sub btnAnnulla_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub
    Private Sub btnOK_Click(sender As Object, e As EventArgs)

        ' The lists were emptied at the end of FillTreeSelezioni, so they are filled only from
        ' nodes showing the "ON" image.
        If optSeleziona.Checked Then
            Select Case TipoSelezione
                Case tTipoSelezione.Cliente
                    For Each Node As MyTreeViewNodeCheck In tvwSelezione.Nodes
                        If Node.ImageKey = "ON" Then
                            ' Nodes from the client load carry Codice as their tag and nodes from
                            ' PossibleSelections carry a key string, so the tag's runtime type
                            ' decides which list receives it.
                            If TypeOf Node.Tag Is Integer Then
                                IDSelezioni.Add(CInt(Node.Tag))
                            Else
                                KeySelezioni.Add(Node.Tag.ToString)
                            End If
                        End If
                    Next

                Case tTipoSelezione.Amministratore
                    For Each Node As MyTreeViewNodeCheck In tvwSelezione.Nodes
                        If Node.ImageKey = "ON" Then
                            KeySelezioni.Add(Node.Tag.ToString)
                        End If
                    Next
            End Select
        Else
            ' On the all-entries option, both lists come back empty.
            IDSelezioni.Clear()
            KeySelezioni.Clear()
        End If

        ' The combo is visible only for clients in selection mode, so only that case saves the
        ' chosen sort order to the options.
        If cmbOrdinamento.Visible Then
            With ConfigurazioniSoftware.CurrentOptions
                .Certificazioni_ClientiSorting = cmbOrdinamento.SelectedValue.ToString
                .Save()
            End With
        End If

        ' This is set both for a ticked subset and for the all-entries option.
        HasSelezione = True

        Me.Close()
    End Sub

End Class
