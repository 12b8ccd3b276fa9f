' Lets the user compose an invoice body text of up to 500 characters and append "special field"
' descriptions to it, chosen from a drop-down list filled by
' GlobalCollections.LoadParametriCorpoFattura. Form_Load builds every control, giving each a row
' and column, and then calls ConfiguraOggetti to set horizontal positions and the form size.
' ConfigurazioniSoftware must be assigned before the form loads, because Load uses it at once.
' After closing, the caller reads bSeleziona to learn whether OK was pressed and reads the text
' from the public txtTestoFattura.
Imports FunzioniComuni
Imports Configurazioni
Imports System.Windows.Forms
Imports System.Collections.Generic

Public Class CorpoFattura_Advanced


    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    'Oggetti a livello Form
    Private ReadOnly lblTestoFattura As New MyLabel
    ''' <summary>
    ''' Public so the caller can preset the text before showing the form and read it back after
    ''' closing.
    ''' </summary>
    Public ReadOnly txtTestoFattura As New MyTextBox
    Private ReadOnly panelCampiSpeciali As New MyPanel
    Private ReadOnly lblCampiSpeciali As New MyLabel
    Private ReadOnly cmbCampiSpeciali As New MyComboBox
    Private ReadOnly btnCampiSpeciali As New MyButton
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' Only btnOK_Click sets this to True, so closing with Annulla or the window's close box leaves
    ''' it False.
    ''' </summary>
    Public bSeleziona As Boolean = False

    'Collezione che compone il Campo Speciale
    Private GlobalParametriCorpoFattura As New List(Of GenericListClass)

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler btnCampiSpeciali.Click, AddressOf btnCampiSpeciali_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' The form stays hidden while controls are added and placed and is shown again at the end
        ' of Load.
        Me.Visible = False

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me)
            Me.Text = .DescrizioniInLingua(48) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        Dim Coll As New GlobalCollections
        Coll.ConfigurazioniSoftware = ConfigurazioniSoftware
        ' Only Descrizione is used from each item, and the list order becomes the combo order.
        GlobalParametriCorpoFattura = Coll.LoadParametriCorpoFattura()

        'lblTestoFattura
        With lblTestoFattura
            .IndiceDescrizione = 89
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            Me.Controls.Add(lblTestoFattura)
        End With

        'txtTestoFattura
        With txtTestoFattura
            .PosizioneRiga = lblTestoFattura.PosizioneRiga
            .PosizioneColonna = 2
            .Multiline = True
            .Definisci_MaxLenght(500)
            .Width = 500 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            ' The text box is made ten times its default single-line height.
            .Height = .Height * 10
            Me.Controls.Add(txtTestoFattura)
        End With

        With panelCampiSpeciali
            .PosizioneRiga = txtTestoFattura.PosizioneRiga
            Me.Controls.Add(panelCampiSpeciali)
        End With

        With lblCampiSpeciali
            .IndiceDescrizione = 134
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelCampiSpeciali.Controls.Add(lblCampiSpeciali)
        End With

        With cmbCampiSpeciali
            ' LenCodice ends as the longest trimmed description and becomes the combo's max
            ' length, e.g. "Data" and "Numero fattura" give 14; an empty list gives 0.
            Dim LenCodice As Integer = 0, p As GenericListClass
            For Each p In GlobalParametriCorpoFattura
                .Items.Add(p.Descrizione)
                If p.Descrizione.Trim.Length > LenCodice Then LenCodice = p.Descrizione.Trim.Length
            Next
            .PosizioneRiga = 2
            .PosizioneColonna = 1
            .Definisci_MaxLenght(LenCodice)
            .DropDownStyle = ComboBoxStyle.DropDownList
            panelCampiSpeciali.Controls.Add(cmbCampiSpeciali)
        End With

        With btnCampiSpeciali
            .IndiceDescrizione = 135
            .PosizioneRiga = 3
            panelCampiSpeciali.Controls.Add(btnCampiSpeciali)
        End With

        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = txtTestoFattura.PosizioneRiga + 1
            Me.Controls.Add(btnAnnulla)
        End With

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = btnAnnulla.PosizioneRiga
            Me.Controls.Add(btnOK)
        End With


        ' Must run after every control has been added, since it positions controls from the sizes
        ' and rows set above.
        ConfiguraOggetti()

        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Enter acts as Tab everywhere except in the multiline text box, where it still inserts a new
    ''' line.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If Me.ActiveControl IsNot txtTestoFattura Then
            If e.KeyChar = Chr(13) Then
                SendKeys.Send(Chr(9))
            End If
        End If
    End Sub

    Private Sub ConfiguraOggetti()

        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me)

        panelCampiSpeciali.Left = txtTestoFattura.Left + txtTestoFattura.Width + 10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        ' Centres the label and button under the combo, e.g. a combo 200 wide and a label 60 wide
        ' put the label 70 to the right of the combo's left edge.
        lblCampiSpeciali.Left = cmbCampiSpeciali.Left + (cmbCampiSpeciali.Width - lblCampiSpeciali.Width) / 2
        btnCampiSpeciali.Left = cmbCampiSpeciali.Left + (cmbCampiSpeciali.Width - btnCampiSpeciali.Width) / 2

        ' Annulla is aligned to the right edge of the panel, and OK sits 20 scaled units to its
        ' left.
        btnAnnulla.Left = panelCampiSpeciali.Left + panelCampiSpeciali.Width - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo


        ' The form gets a 20-unit right margin and 45 units below the buttons, both scaled by the
        ' screen factors.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        Me.CenterToScreen()
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnCampiSpeciali_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Does nothing when no item is chosen.
        If cmbCampiSpeciali.SelectedIndex <> -1 Then
            ' Appends the description at the end of the text, not at the caret, then clears the
            ' combo and puts the caret at the end so typing continues after the inserted field.
            txtTestoFattura.Text += cmbCampiSpeciali.Text
            cmbCampiSpeciali.SelectedIndex = -1
            With txtTestoFattura
                .Focus()
                .SelectionLength = 0
                .SelectionStart = .Text.Length
            End With
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        bSeleziona = True
        Me.Close()
    End Sub

End Class
