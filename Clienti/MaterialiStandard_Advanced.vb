' Lets the user edit a description text of up to 500 characters and choose a set of months, then
' hands both back through public properties once the dialog closes. The caller sets
' ConfigurazioniSoftware, DescrizioneIntervento and MesiFatturazione before showing the form.
' Form_Load builds every control in code from those values, and ConfiguraOggetti then lays them
' out. Months travel as a comma-separated list of month IDs, where an empty string means all
' months. OK writes the edited values back and sets bSeleziona; Cancel closes without touching
' them.
Imports Configurazioni
Imports System.Windows.Forms
Partial Public Class MaterialiStandard_Advanced
    Inherits Configurazioni.MyForm

#Region " Proprietà "

    ''' <summary>
    ''' Set to True only by OK. After the form closes, this lets the caller tell a confirmed edit
    ''' from a cancel or a window close.
    ''' </summary>
    Public bSeleziona As Boolean = False
    ''' <summary>
    ''' Must be assigned before the form loads, because Form_Load, the key handlers and
    ''' ConfiguraOggetti all read texts, images, screen factors and help from it.
    ''' </summary>
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
        Get
            Return _ConfigurazioniSoftware
        End Get
    End Property

#Region " New "

    ''' <summary>
    ''' Seeds txtTesto on load and receives its text, with trailing spaces trimmed, when OK is
    ''' pressed.
    ''' </summary>
    Private _DescrizioneIntervento As String = String.Empty
    Public Property DescrizioneIntervento() As String
        Set(ByVal Value As String)
            _DescrizioneIntervento = Value
        End Set
        Get
            Return _DescrizioneIntervento
        End Get
    End Property
    ''' <summary>
    ''' Holds comma-separated month IDs such as "3, 5, ", where empty means every month. It is read
    ''' on load to check tree nodes and rewritten by OK.
    ''' </summary>
    Private _MesiFatturazione As String = String.Empty
    Public Property MesiFatturazione() As String
        Set(ByVal Value As String)
            _MesiFatturazione = Value
        End Set
        Get
            Return _MesiFatturazione
        End Get
    End Property


#End Region

#End Region

#Region " Metodi "

#Region " Windows stuff "
    Private ReadOnly panelTesto As New MyPanel
    Private ReadOnly lblTesto As New MyLabel
    Private ReadOnly txtTesto As New MyTextBox
    Private ReadOnly lblCampiSpeciali As New MyLabel
    Private ReadOnly cmbCampiSpeciali As New MyComboBox
    Private ReadOnly btnCampiSpeciali As New MyButton


    Private ReadOnly panelMesi As New MyPanel
    Private ReadOnly lblMesi As New MyLabel
    ''' <summary>
    ''' Each node's Tag holds a month ID. A node counts as checked when its ImageKey is "ON", and
    ''' both the loader and btnOK_Click rely on that convention.
    ''' </summary>
    Private ReadOnly tvwMesi As New MyTreeViewCheck



    'ToolBar
    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

    'Buttons
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The controls are declared without WithEvents, so their Click handlers cannot use Handles
        ' and are wired here instead.
        AddHandler Me.btnCampiSpeciali.Click, AddressOf btnCampiSpeciali_Click
        AddHandler Me.btnOK.Click, AddressOf btnOK_Click
        AddHandler Me.btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while controls are created and positioned, and is shown again only
        ' after ConfiguraOggetti has finished the layout.
        Me.Visible = False

        Dim gc As GlobalCollections
        Dim Appoggio As List(Of Integer)

        With ConfigurazioniSoftware
            'Aggiorno descrizioni con quelle in lingua
            .DefinizioneObjStd(Me, "")

            ' The caption is localized text 1079 followed by the localized version label and the
            ' application version in brackets.
            Me.Text = .DescrizioniInLingua(1079) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With CType(Me.tlbStandard, ToolBar)
            .Buttons.Add(Me.tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard

            With Me.tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
        End With
        Me.Controls.Add(Me.tlbStandard)


        Me.panelTesto.PosizioneRiga = 1
        Me.Controls.Add(Me.panelTesto)

        With Me.lblTesto
            .IndiceDescrizione = 1080
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.panelTesto.Controls.Add(Me.lblTesto)
        ' txtTesto

        With Me.txtTesto
            .PosizioneRiga = Me.lblTesto.PosizioneRiga
            .PosizioneColonna = Me.lblTesto.PosizioneColonna + 1
            .Multiline = True
            .Text = Me.DescrizioneIntervento
            .Definisci_MaxLenght(500)
            ' Making the box five times the single-line height leaves room for several lines of
            ' the multiline text.
            .Height = .Height * 5
            .Width = 300 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        End With
        Me.panelTesto.Controls.Add(Me.txtTesto)
        ' lblCampiSpeciali

        With Me.lblCampiSpeciali
            .IndiceDescrizione = 134
            .PosizioneRiga = Me.lblTesto.PosizioneRiga
        End With
        Me.panelTesto.Controls.Add(Me.lblCampiSpeciali)
        ' cmbCampiSpeciali

        gc = New GlobalCollections
        gc.ConfigurazioniSoftware = ConfigurazioniSoftware

        With Me.cmbCampiSpeciali
            .PosizioneRiga = Me.lblTesto.PosizioneRiga
            .PosizioneColonna = Me.txtTesto.PosizioneColonna + 1
            Dim lMaxLen As Integer = 0
            ' These are the special fields that can be inserted into the text; DropDownList below
            ' limits the user to these entries.
            For Each plGeneric As GenericListClass In gc.LoadParametriCorpoFattura(True)
                .Items.Add(plGeneric.Descrizione)
                If plGeneric.Descrizione.Trim.Length > lMaxLen Then lMaxLen = plGeneric.Descrizione.Trim.Length
            Next
            .Definisci_MaxLenght(15)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        Me.panelTesto.Controls.Add(Me.cmbCampiSpeciali)
        ' btnCampiSpeciali

        With Me.btnCampiSpeciali
            .IndiceDescrizione = 135
            .PosizioneRiga = Me.lblTesto.PosizioneRiga
        End With
        Me.panelTesto.Controls.Add(Me.btnCampiSpeciali)


        Me.panelMesi.PosizioneRiga = Me.panelTesto.PosizioneRiga + 1
        Me.Controls.Add(Me.panelMesi)
        ' lblMesi

        With Me.lblMesi
            .IndiceDescrizione = 1081
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Me.panelMesi.Controls.Add(Me.lblMesi)

        ' tvwMesi
        Appoggio = New List(Of Integer)
        ' For example, "3, 5, " splits into "3", " 5" and " ". The trailing blank piece is
        ' skipped, and Integer.Parse accepts the leading space of " 5", but a non-numeric piece
        ' throws.
        If (Me.MesiFatturazione.Length > 0) Then
            Dim Array() As String
            Array = Me.MesiFatturazione.Split(","c)
            For Each Temp As String In Array
                If Temp.TrimEnd.Length > 0 Then
                    Appoggio.Add(Integer.Parse(Temp))
                End If
            Next

        End If
        With Me.tvwMesi
            .PosizioneRiga = Me.lblMesi.PosizioneRiga
            .PosizioneColonna = Me.lblMesi.PosizioneColonna + 1
            .ImageList = ConfigurazioniSoftware.imlCheck
            For Each plGeneric As GenericListClass In ConfigurazioniSoftware.GlobalMesi
                Dim Temp As New MyTreeViewNodeCheck
                Temp.Text = plGeneric.Descrizione
                Temp.Tag = plGeneric.ID
                ' With an empty list every month starts checked. ImageKey and SelectedImageKey are
                ' set together so a selected node still shows its checked image.
                If Appoggio.Contains(plGeneric.ID) OrElse Me.MesiFatturazione.Length = 0 Then
                    Temp.ImageKey = "ON"
                    Temp.SelectedImageKey = "ON"
                End If
                .Nodes.Add(Temp)
            Next
        End With
        Me.panelMesi.Controls.Add(Me.tvwMesi)

        ' btnOK

        With Me.btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = Me.panelMesi.PosizioneRiga + 1
        End With
        Me.Controls.Add(Me.btnOK)
        ' btnAnnulla
        With Me.btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = Me.btnOK.PosizioneRiga
        End With
        Me.Controls.Add(Me.btnAnnulla)

        ' Layout reads sizes and positions of the controls, so it runs only after all of them have
        ' been added.
        Me.ConfiguraOggetti()
        Me.Visible = True

    End Sub


#Region " KeyDown "
    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Pressing the configured help key opens the help through ConfigurazioniSoftware.
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("")
            Else
                ConfigurazioniSoftware.Help_Avvia("")
            End If
        End If

    End Sub
#End Region

#Region " KeyPress "
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        ' Enter is turned into Tab, so it moves focus to the next control instead of confirming.
        If (e.KeyChar = ControlChars.Cr) Then
            SendKeys.Send(vbTab)
        End If

    End Sub
#End Region

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closes without writing the properties, which leaves bSeleziona False.
        Me.Close()
    End Sub

#End Region

    Private Sub ConfiguraOggetti()
        'ConfiguraistrutturaStandard
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With Me

            ' ridefinizione tooltip pulsante help
            With Me.tlbBtnHelp
                ' Appends the help key's name in brackets to the tooltip, so users see which key
                ' opens help.
                .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
            End With

            'Configurazione toobar layout

            Me.panelTesto.Left = 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            Me.panelMesi.Left = Me.panelTesto.Left
            ' arrontamento errori
            Me.lblCampiSpeciali.Left = Me.cmbCampiSpeciali.Left + ((Me.cmbCampiSpeciali.Width - Me.lblCampiSpeciali.Width) / 2)
            Me.btnCampiSpeciali.Left = Me.cmbCampiSpeciali.Left + ((Me.cmbCampiSpeciali.Width - Me.btnCampiSpeciali.Width) / 2)
            Me.lblCampiSpeciali.Top = Me.cmbCampiSpeciali.Top - Me.lblCampiSpeciali.Height - 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            ' The button sits below the combo top by the label's height plus the same scaled gap.
            Me.btnCampiSpeciali.Top = Me.cmbCampiSpeciali.Top + Me.lblCampiSpeciali.Height + 20 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

            ' The right edge of Annulla lines up with the right edge of panelTesto, and OK sits to
            ' its left with a scaled gap. The form width then extends a scaled margin beyond
            ' Annulla.
            Me.btnAnnulla.Left = Me.panelTesto.Left + Me.panelTesto.Width - Me.btnAnnulla.Width
            Me.btnOK.Left = Me.btnAnnulla.Left - Me.btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            ' arrontamento errori
            Me.Width = Me.btnAnnulla.Left + Me.btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

            ' arrontamento errori
            Me.Height = Me.btnAnnulla.Top + Me.btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

            ' Keeps the toolbar tooltip area flush with the form's right edge and as tall as the
            ' toolbar.
            Me.tlbStandard.ToolTip.Left = Me.Width - Me.tlbStandard.ToolTip.Width
            Me.tlbStandard.ToolTip.Height = Me.tlbStandard.Height

        End With

        ' Posizionamento form

        Me.CenterToScreen()

    End Sub

#End Region

#Region " Click "

#Region " Campi Speciali "
    Private Sub btnCampiSpeciali_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs)
        ' Does nothing when no special field is selected.
        If Not DirectCast(Me.cmbCampiSpeciali, ComboBox).SelectedIndex = -1 Then
            With Me.txtTesto
                ' The field text is always appended at the end, not at the caret. Clearing the
                ' selection afterwards means the same field must be picked again to insert it
                ' twice.
                .Text = .Text & (Me.cmbCampiSpeciali).Text
                DirectCast(Me.cmbCampiSpeciali, ComboBox).SelectedIndex = -1
                'Resto il cursore in fondo al testo e ci metto il focus
                With CType(Me.txtTesto, TextBox)
                    .Focus()
                    .SelectionLength = 0
                    ' Places the caret after the inserted text, so typing continues from there.
                    .SelectionStart = .Text.Length
                End With
            End With
        End If
    End Sub
#End Region


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Temp As String = String.Empty
        Dim TreeNode As MyTreeViewNodeCheck
        ' This stays True unless some node is unchecked, so a tree with no nodes also stores an
        ' empty string.
        Dim bTutti As Boolean = True
        ' The typed loop variable works because only MyTreeViewNodeCheck nodes are ever added to
        ' tvwMesi.
        For Each TreeNode In Me.tvwMesi.Nodes
            If TreeNode.ImageKey = "ON" Then
                ' Each checked ID is followed by ", ". For example, with months 1 and 4 checked,
                ' the result is "1, 4, ", which the loader's split parses back.
                Temp &= DirectCast(TreeNode.Tag, Integer) & ", "
            Else
                bTutti = False
            End If
        Next

        ' When every month is checked, an empty string is stored, which the loader reads as "all
        ' months". If no month is checked, "0, " is stored: 0 is no month, so no node is checked
        ' on reopening and the material is billed for no month.
        If bTutti Then
            Me.MesiFatturazione = String.Empty
        Else
            Me.MesiFatturazione = If(Temp.Length > 0, Temp, "0, ")

        End If
        ' Trailing spaces are dropped before the text is returned to the caller.
        Me.DescrizioneIntervento = Me.txtTesto.Text.TrimEnd
        bSeleziona = True
        Me.Close()

    End Sub
#End Region

End Class
