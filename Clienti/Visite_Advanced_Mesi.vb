' Lets the user pick months from a checkable tree built from ConfigurazioniSoftware.GlobalMesi.
' The caller sets ConfigurazioniSoftware and MesiIntervento before showing the form. On load, the
' comma-separated month IDs in MesiIntervento decide which nodes start with the "ON" image, and an
' empty string means every month. OK writes the checked nodes back into MesiIntervento and sets
' bSeleziona, while Annulla closes without changing either. ConfiguraOggetti runs only after every
' control is added, because it places the buttons relative to the panel's position and width.
Imports Configurazioni

Public Class Visite_Advanced_Mesi
    Inherits MyForm

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    Private ReadOnly panelMesi As New MyPanel
    Private ReadOnly lblMesi As New MyLabel
    Private ReadOnly tvwMesi As New MyTreeViewCheck

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    ''' <summary>
    ''' Stays False unless OK is pressed, so the caller can tell a confirmation from a cancel or a
    ''' plain close.
    ''' </summary>
    Public bSeleziona As Boolean = False
    ''' <summary>
    ''' Holds comma-separated month IDs, such as "3, 7, ", and an empty string stands for all
    ''' months.
    ''' </summary>
    Private _MesiIntervento As String = String.Empty
    Public Property MesiIntervento() As String
        Get
            Return _MesiIntervento
        End Get
        Set(ByVal value As String)
            _MesiIntervento = value
        End Set
    End Property

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' Keeps the form hidden while controls are built, and the end of Form_Load shows it again.
        Me.Visible = False

        ' ConfigurazioniSoftware must already be set when the form loads, since it is used from
        ' here on.
        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, "")

            Me.Text = .DescrizioniInLingua(1301) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        'toolbar
        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
            Me.Controls.Add(tlbStandard)
        End With

        panelMesi.PosizioneRiga = 1
        Me.Controls.Add(panelMesi)

        With lblMesi
            .IndiceDescrizione = 1081
            .PosizioneRiga = 1
            .PosizioneColonna = 1
            panelMesi.Controls.Add(lblMesi)
        End With

        Dim Mesi_ID_List As New List(Of Integer)
        If MesiIntervento.Length > 0 Then
            Dim listIntMese As String() = MesiIntervento.Split(",")
            For Each IntervalloMese In listIntMese
                ' Skips blank pieces, such as the empty tail left by the trailing ", " that
                ' btnOK_Click writes.
                If IntervalloMese.TrimEnd.Length > 0 Then

                    ' Integer.Parse accepts the leading space left after splitting on ",", but a
                    ' non-numeric piece raises an exception here.
                    Mesi_ID_List.Add(Integer.Parse(IntervalloMese))
                End If
            Next
        End If

        With tvwMesi
            .PosizioneRiga = lblMesi.PosizioneRiga
            .PosizioneColonna = lblMesi.PosizioneColonna + 1
            .ImageList = ConfigurazioniSoftware.imlCheck

            For Each Mese As GenericListClass In ConfigurazioniSoftware.GlobalMesi
                Dim NodoMese As New MyTreeViewNodeCheck
                With NodoMese
                    .Text = Mese.Descrizione
                    .Tag = Mese.ID
                    ' An empty MesiIntervento checks every node, which matches the way btnOK_Click
                    ' stores a full selection.
                    If Mesi_ID_List.Contains(Mese.ID) OrElse MesiIntervento.Length = 0 Then
                        .ImageKey = "ON"
                        .SelectedImageKey = "ON"
                    End If
                End With
                .Nodes.Add(NodoMese)
            Next
        End With
        panelMesi.Controls.Add(tvwMesi)

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = panelMesi.PosizioneRiga + 1
            Me.Controls.Add(btnOK)
        End With

        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = btnOK.PosizioneRiga
            Me.Controls.Add(btnAnnulla)
        End With

        ConfiguraOggetti()

        Me.Visible = True
    End Sub

    Private Sub Form_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                ConfigurazioniSoftware.Help_Avvia("")
            Else
                ConfigurazioniSoftware.Help_Avvia("")
            End If
        End If
    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Turns Enter into a simulated Tab, so focus moves to the next control.
        If e.KeyChar = Chr(System.Windows.Forms.Keys.Enter) Then SendKeys.Send(Chr(System.Windows.Forms.Keys.Tab))
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        With tlbBtnHelp
            .ToolTipText &= " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"
        End With

        ' Margins are multiplied by the screen factor so the spacing scales with the display.
        panelMesi.Left = 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' Right-aligns Annulla with the panel's edge, then places OK to its left with a scaled
        ' 30-unit gap.
        btnAnnulla.Left = panelMesi.Left + panelMesi.Width - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        ' The form's size is taken from the Annulla button's far edge and bottom plus a scaled
        ' margin, so the buttons must be placed first.
        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        tlbStandard.ToolTip.Left = Me.Width - tlbStandard.ToolTip.Width
        tlbStandard.ToolTip.Height = tlbStandard.Height

        Me.CenterToScreen()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim CurrentMesi As String = String.Empty
        Dim CurrentMesiAll As Boolean = True

        For Each MeseNode As MyTreeViewNodeCheck In tvwMesi.Nodes
            ' The "ON" image key is the checked state, and Tag holds the month ID assigned during
            ' load.
            If MeseNode.ImageKey = "ON" Then
                CurrentMesi &= DirectCast(MeseNode.Tag, Integer) & ", "
            Else
                CurrentMesiAll = False
            End If
        Next

        ' If every node is ON, an empty string is stored, so "all months" keeps a single form.
        ' Months 3 and 7 alone give "3, 7, ", and Form_Load ignores the trailing separator when
        ' reading it back.
        If CurrentMesiAll = True Then
            MesiIntervento = String.Empty
        Else
            MesiIntervento = CurrentMesi
        End If

        bSeleziona = True

        Me.Close()
    End Sub

End Class
