' Lets the user print the customer report either for every customer or for a subset picked in a
' tree grouped by administrator, in a chosen sort order. Stampe_Load builds all controls in code,
' fills the tree from GestioneClienti sorted by administrator then name, and ConfiguraOggetti then
' positions everything relative to the sizes already set. Each tree node stores a code in Tag and
' its tick state as the "ON"/"OFF" image key. btnOK_Click reads those back, reloads customers in
' the chosen order and hands the filtered list and OutputStampa to the report form.
' ConfigurazioniSoftware and GestioneClienti must both be set before the form loads.
Imports Configurazioni

Public Class Stampe

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Read twice: by Stampe_Load to build the tree, and by btnOK_Click to fetch the records in the
    ''' chosen order.
    ''' </summary>
    Public GestioneClienti As Configurazioni.Clienti
    Private ReadOnly optAll As New MyRadioButton
    Private ReadOnly optSeleziona As New MyRadioButton
    Private ReadOnly tvwClienti As New TreeView
    Private ReadOnly lblOrdinamento As New MyLabel
    Private ReadOnly cmbOrdinamento As New MyComboBox
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' Passed unchanged to the report form's TipoDiStampa when OK is pressed.
    ''' </summary>
    Private _OutputStampa As Reports.ReportConfig_New.valTipoDiStampa

    Public Sub New()
        MyBase.New()

        '        Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    Private Sub Stampe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The controls are created in code rather than declared WithEvents, so their handlers are
        ' attached here instead of with Handles.
        AddHandler optAll.CheckedChanged, AddressOf optStampe_CheckedChanged
        AddHandler optSeleziona.CheckedChanged, AddressOf optStampe_CheckedChanged
        AddHandler tvwClienti.NodeMouseClick, AddressOf tvwClienti_NodeMouseClick
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click

        ' The form stays hidden while controls are added and laid out, and is shown again only
        ' after ConfiguraOggetti has sized and centred it.
        Visible = False

        With ConfigurazioniSoftware

            .DefinizioneObjStd(Me, "")

            Me.Text = .DescrizioniInLingua(985) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"

        End With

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
            .IndiceDescrizione = 987
            .Checked = False
        End With
        Me.Controls.Add(optSeleziona)

        With tvwClienti
            .ImageList = ConfigurazioniSoftware.imlCheck
            .Height = 478 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Width = My.Computer.Screen.Bounds.Width * 0.5
            ' Hidden at start because optAll begins checked; optStampe_CheckedChanged shows the
            ' tree only while optSeleziona is checked.
            .Visible = False
        End With
        Me.Controls.Add(tvwClienti)

        Dim Amministratore As New TreeNode
        With New Configurazioni.Amministratori
            .ConfigurazioniSoftware = ConfigurazioniSoftware

            ' The -1 start value makes the first customer open an administrator node, unless that
            ' customer's AmministratoreID is itself -1. Because Load is sorted by AmministratoreID
            ' first, a new parent is started at each change of ID. For example, IDs 3, 3, 5 give
            ' two parents holding two and one customers.
            Dim AmministratoreID As Integer = -1
            For Each objCliente As ClienteClass In GestioneClienti.Load("AmministratoreID, RagioneSociale", False, True, False, 0, False)
                If objCliente.AmministratoreID <> AmministratoreID Then
                    Dim objClasse = .GetAmministratore_ByParameter(objCliente.AmministratoreID, "", "", "", "", "")
                    Amministratore = tvwClienti.Nodes.Add(objClasse.Descrizione)
                    ' The administrator's code is stored too, but btnOK_Click reads only
                    ' second-level nodes, so these tags never reach the report.
                    Amministratore.Tag = objClasse.Codice
                    Amministratore.SelectedImageKey = "OFF"
                    Amministratore.ImageKey = "OFF"
                    AmministratoreID = objCliente.AmministratoreID
                End If
                Dim Cliente As New TreeNode
                Cliente.Tag = objCliente.Codice
                Cliente.Text = objCliente.RagioneSociale
                Cliente.SelectedImageKey = "OFF"
                Cliente.ImageKey = "OFF"
                Amministratore.Nodes.Add(Cliente)
            Next
        End With
        tvwClienti.ExpandAll()

        With lblOrdinamento
            .IndiceDescrizione = 988
            .PosizioneColonna = 1
        End With
        Me.Controls.Add(lblOrdinamento)

        ' Sort choices: Key is the sort string later passed to GestioneClienti.Load, and
        ' Descrizione is the localised text shown in the combo.
        Dim ritorno As New List(Of GenericListClass)

        Dim objRecord As New GenericListClass
        objRecord.Key = "RagioneSociale"
        objRecord.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(989)
        ritorno.Add(objRecord)

        objRecord = New GenericListClass
        objRecord.Key = "AmministratoreID, RagioneSociale"
        objRecord.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(990)
        ritorno.Add(objRecord)

        objRecord = New GenericListClass
        objRecord.Key = "Codice"
        objRecord.Descrizione = ConfigurazioniSoftware.DescrizioniInLingua(991)
        ritorno.Add(objRecord)

        With cmbOrdinamento
            .PosizioneRiga = lblOrdinamento.PosizioneRiga
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' The combo's width is fitted to the longest description.
            Dim MaxLen As Integer = 0
            For Each obj As GenericListClass In ritorno
                If obj.Descrizione.Length > MaxLen Then
                    MaxLen = obj.Descrizione.Length
                End If
            Next
            .Definisci_MaxLenght(MaxLen)
        End With
        Me.Controls.Add(cmbOrdinamento)

        With cmbOrdinamento
            .ValueMember = "Key"
            .DisplayMember = "Descrizione"
            ' ValueMember and DisplayMember are set before DataSource so the binding picks them
            ' up. SelectedIndex 0 makes sorting by RagioneSociale the default.
            .DataSource = ritorno
            .SelectedIndex = 0
        End With

        btnOK.IndiceDescrizione = 47
        Me.Controls.Add(btnOK)

        btnAnnulla.IndiceDescrizione = 6
        Me.Controls.Add(btnAnnulla)

        ' Must run after every control has been added, because it places controls using sizes
        ' assigned by ConfigurazioneStandardOggetti.
        ConfiguraOggetti()

        Visible = True

    End Sub

    Private Sub Stampe_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        If e.KeyChar = ChrW(Keys.Enter) Then
            ' Enter behaves like Tab and moves focus to the next control.
            System.Windows.Forms.SendKeys.Send(ChrW(Keys.Tab))
        End If
    End Sub

    Private Sub Stampe_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The form is disposed on close, so a closed instance cannot be shown again.
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Stacks the controls top to bottom: options, then tree, then sort row, then buttons. The
    ''' buttons are right-aligned to whichever reaches further, the combo or the tree, and the form
    ''' is sized around the Cancel button. Gaps are scaled by the screen multiplication factors.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With lblOrdinamento
            .Left = optSeleziona.Left
        End With

        With cmbOrdinamento
            .Left = lblOrdinamento.Left + lblOrdinamento.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        With tvwClienti
            .Left = optSeleziona.Left
            .Top = optSeleziona.Top + optSeleziona.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        End With

        With lblOrdinamento
            .Top = tvwClienti.Top + tvwClienti.Height + 10 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        End With

        With cmbOrdinamento
            ' Centres the combo vertically on the label; for a label 30 high and a combo 22 high,
            ' the offset is 4.
            .Top = lblOrdinamento.Top + CInt((lblOrdinamento.Height - cmbOrdinamento.Height) / 2)
        End With

        Dim MaxWidth As Integer = cmbOrdinamento.Left + cmbOrdinamento.Width
        If tvwClienti.Left + tvwClienti.Width > MaxWidth Then
            MaxWidth = tvwClienti.Left + tvwClienti.Width
        End If

        With btnAnnulla
            .Top = cmbOrdinamento.Top + cmbOrdinamento.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = MaxWidth - .Width
        End With

        With btnOK
            .Top = btnAnnulla.Top
            .Left = btnAnnulla.Left - .Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        End With

        With Me
            .Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        End With

        Me.CenterToScreen()

    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    Private Sub optStampe_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        tvwClienti.Visible = optSeleziona.Checked
    End Sub

    ''' <summary>
    ''' Flips the clicked node between "OFF" and "ON" and copies its new key to its children and
    ''' grandchildren. Clicking an administrator therefore sets all of its customers to match,
    ''' whatever their own state. Clicking a customer does not change its parent. A key other than
    ''' "ON" or "OFF" is left as is, but is still copied down.
    ''' </summary>
    Private Sub tvwClienti_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs)

        Dim Node As TreeNode = e.Node

        If Node.ImageKey = "OFF" Then
            Node.ImageKey = "ON"
            Node.SelectedImageKey = "ON"
        ElseIf Node.ImageKey = "ON" Then
            Node.ImageKey = "OFF"
            Node.SelectedImageKey = "OFF"
        End If
        For Each myNodeFiglio As TreeNode In Node.Nodes
            myNodeFiglio.ImageKey = Node.ImageKey
            myNodeFiglio.SelectedImageKey = Node.ImageKey
            For Each myNodeNipote As TreeNode In myNodeFiglio.Nodes
                myNodeNipote.ImageKey = Node.ImageKey
                myNodeNipote.SelectedImageKey = Node.ImageKey
            Next
        Next

        Node = Nothing

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)

        Me.Cursor = Cursors.WaitCursor

        ' With optAll every customer code is taken, ignoring tick state; with optSeleziona only
        ' customers marked "ON" are taken.
        Dim myClientiIDs As New List(Of Integer)
        For Each Amministratori As TreeNode In tvwClienti.Nodes
            For Each objCliente As TreeNode In Amministratori.Nodes
                If objCliente.Tag IsNot Nothing Then
                    If optAll.Checked = True Then
                        myClientiIDs.Add(objCliente.Tag)
                    ElseIf optSeleziona.Checked = True Then
                        If objCliente.ImageKey = "ON" Then
                            myClientiIDs.Add(objCliente.Tag)
                        End If
                    End If
                End If
            Next
        Next

        Dim myClienteToPrint As New List(Of ClienteClass)
        ' Walks the full customer list in the combo's sort order and keeps those whose Codice was
        ' collected, so the report follows the chosen order rather than the tree's order.
        For Each objRecord As ClienteClass In GestioneClienti.Load(cmbOrdinamento.SelectedValue.ToString, False, False, True, 0, False)
            For Each ClienteINT As Integer In myClientiIDs
                If ClienteINT = objRecord.Codice Then
                    myClienteToPrint.Add(objRecord)
                    ' The matched code is removed so later records search a shorter list. Exit For
                    ' leaves the loop before the enumerator moves on, because moving on after the
                    ' list has changed would throw. If two records share a Codice, only the first
                    ' is kept.
                    myClientiIDs.Remove(ClienteINT)
                    Exit For
                End If
            Next
        Next

        With New Reports.ReportConfig_New

            .ConfigurazioniSoftware = Me.ConfigurazioniSoftware

            .ReportName = "CLIENTI"

            .ClientiToPrint = myClienteToPrint

            .TipoDiStampa = OutputStampa

            ' ShowDialog blocks until the report form closes, so Dispose and the cursor reset run
            ' only afterwards.
            .ShowDialog()

            .Dispose()

        End With

        Me.Cursor = Cursors.Default

    End Sub

    Public Property OutputStampa As Reports.ReportConfig_New.valTipoDiStampa
        Get
            Return _OutputStampa
        End Get
        Set(value As Reports.ReportConfig_New.valTipoDiStampa)
            ' Assigning the value already held returns early without changing anything.
            If value = _OutputStampa Then Exit Property
            _OutputStampa = value
        End Set
    End Property

End Class
