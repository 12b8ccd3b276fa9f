' Builds an About dialog entirely in code when it loads, laying out a logo, a bordered info panel
' of caption/value label pairs, web and mail links, update links and an OK button. All sizes are
' scaled by the screen width/height factors held in ConfigurazioniSoftware, and each control is
' placed relative to the one built before it, so the order of the blocks in the load handler
' matters. ConfigurazioniSoftware must be assigned before the form is shown, because every step
' reads it. SoftwareEnd tells whoever opened the dialog whether it was closed because updates were
' found.
Imports Configurazioni
Imports DevComponents.DotNetBar
Imports FunzioniComuni

Public Class About

    Inherits Configurazioni.MyForm

#Region "Componenti MDI"

    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' Must be set before the form loads: About_Load and every click handler dereference it with no
    ''' Nothing check, so an unset value fails with a NullReferenceException on the first use.
    ''' </summary>
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = value
        End Set
    End Property

    ''' <summary>
    ''' Queried twice for WebSiteIsAvailable: once at load, to decide whether the update-check link
    ''' is shown, and again on click, in case the connection has changed since.
    ''' </summary>
    Private ReadOnly FunzioniWeb As New GestioneWeb
    ''' <summary>
    ''' Shadows an inherited member of the same name. This PictureBox is the bordered container that
    ''' holds all the text labels and links, and its size is computed at the end of About_Load from
    ''' the controls inside it.
    ''' </summary>
    Private Shadows ReadOnly picInfo As New PictureBox

    Private ReadOnly lblSoftware As New MyLabel
    Private ReadOnly lblVersione As New MyLabel
    Private ReadOnly lblRelease As New MyLabel
    Private ReadOnly lblAzienda As New MyLabel

    Private ReadOnly txtVersione As New MyLabel
    Private ReadOnly txtRelease As New MyLabel
    Private ReadOnly txtAzienda As New MyLabel

    Private ReadOnly lblSito As New MyLabel
    Private ReadOnly lblMail As New MyLabel

    Private ReadOnly txtSito As New MyLinkLabel
    Private ReadOnly txtMail As New MyLinkLabel

    Private ReadOnly btnOK As New MyButton

    Private ReadOnly txtUpdates_Check As New MyLinkLabel
    Private ReadOnly txtUpdates_List As New MyLinkLabel

    Private _SoftwareEnd As Boolean = False
    ''' <summary>
    ''' Starts False and becomes True only in txtUpdates_Check_LinkClicked when new updates are
    ''' found. Closing with OK or Enter leaves it False.
    ''' </summary>
    Public Property SoftwareEnd() As Boolean
        Get
            Return _SoftwareEnd

        End Get
        Set(ByVal value As Boolean)
            _SoftwareEnd = value
        End Set
    End Property

#End Region

    Private Sub About_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The controls are created with New rather than declared WithEvents, so Handles clauses
        ' cannot be used and the handlers are attached here instead.
        AddHandler Me.txtUpdates_Check.LinkClicked, AddressOf txtUpdates_Check_LinkClicked
        AddHandler Me.txtUpdates_List.LinkClicked, AddressOf txtUpdates_List_LinkClicked
        AddHandler Me.btnOK.Click, AddressOf btnOK_Click

        ' The form stays hidden while controls are created and positioned. It is shown again only
        ' after sizing and centering at the end of this method.
        Me.Visible = False

        Me.ConfigurazioniSoftware.DefinizioneObjStd(Me, "")

        Me.Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(155)

        With Me.picLogo

            ' Every offset and size is multiplied by a screen factor. With a factor of 1.5, for
            ' example, the logo gets Top 30, Left 15 and a 300×300 size.
            .Top = 20 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Width = 200 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .Height = 200 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .SizeMode = PictureBoxSizeMode.Zoom
            .BorderStyle = BorderStyle.Fixed3D

            ' picLogo and picLogoWork share the same rectangle and exactly one of them is visible,
            ' depending on whether NomeSoftware equals the one name tested here.
            If Me.ConfigurazioniSoftware.Constants.Application.NomeSoftware = "obnodex4work" Then
                .Visible = False
            Else
                .Visible = True
            End If

        End With

        Me.Controls.Add(Me.picLogo)

        With Me.picLogoWork

            ' Copies picLogo's geometry, so this block must run after picLogo has been sized.
            .Top = Me.picLogo.Top
            .Left = Me.picLogo.Left
            .Width = Me.picLogo.Width
            .Height = Me.picLogo.Height
            .SizeMode = Me.picLogo.SizeMode
            .BorderStyle = Me.picLogo.BorderStyle

            If Me.ConfigurazioniSoftware.Constants.Application.NomeSoftware = "obnodex4work" Then
                .Visible = True
            Else
                .Visible = False
            End If

        End With

        Me.Controls.Add(Me.picLogoWork)

        With Me.picInfo

            .Top = Me.picLogo.Top
            ' Places the panel to the right of the logo with a scaled 20-unit gap. With a factor
            ' of 1.5 this gives 15 + 300 + 30 = 345.
            .Left = Me.picLogo.Left + Me.picLogo.Width + 20 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            .BorderStyle = BorderStyle.Fixed3D

        End With

        Me.Controls.Add(Me.picInfo)

        With Me.lblSoftware

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 20 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue
            ' Doubles the label's existing height and then scales it, so the result depends on the
            ' height the label has at this point.
            .Height = .Height * 2 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Text = Me.ConfigurazioniSoftware.Constants.Application.NomeSoftware
            .Top = 10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            ' The width is taken from the screen's height, not its width. On a screen 1080 pixels
            ' high this gives 918. Every full-width row below reuses this width.
            .Width = My.Computer.Screen.Bounds.Height * 0.85
            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundStyle.PaddingTop = 8

        End With

        Me.picInfo.Controls.Add(Me.lblSoftware)

        With Me.lblVersione

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 16 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.StandardDescriptions.Versione)
            ' Each row's Top is the previous row's Bottom plus a scaled gap, so inserting or
            ' reordering a row shifts every row that follows it.
            .Top = Me.lblSoftware.Top + Me.lblSoftware.Height + 20 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = Me.lblSoftware.Left
            ' Sets the caption column width, which lblRelease, lblAzienda, lblSito and lblMail all
            ' copy. On a 1080-pixel-high screen this is 540.
            .Width = My.Computer.Screen.Bounds.Height * 0.5
            .Height = .Height * 1.3
            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundStyle.PaddingTop = 8

        End With

        Me.picInfo.Controls.Add(Me.lblVersione)

        With Me.txtVersione

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 16 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue
            .Text = Me.ConfigurazioniSoftware.Constants.Application.Versione
            .Top = Me.lblVersione.Top
            .Left = Me.lblVersione.Left + Me.lblVersione.Width + 15 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
            ' Stretches the value so its right edge lines up with lblSoftware's right edge. With a
            ' factor of 1, a 1080-high screen gives Left = 10 + 540 + 15 = 565 and Width = 10 +
            ' 918 − 565 = 363. The other value labels copy this Left and Width.
            .Width = Me.lblSoftware.Left + Me.lblSoftware.Width - .Left
            .Height = Me.lblVersione.Height
            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundStyle.PaddingTop = 8

        End With

        Me.picInfo.Controls.Add(Me.txtVersione)

        With Me.lblRelease

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 16 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(168)
            .Top = Me.lblVersione.Top + Me.lblVersione.Height + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = Me.lblSoftware.Left
            .Width = Me.lblVersione.Width
            .Height = Me.lblVersione.Height
            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundStyle.PaddingTop = 8

        End With

        Me.picInfo.Controls.Add(Me.lblRelease)

        With Me.txtRelease

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 16 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue

            ' The release date shown is the last-write time of the running executable, found from
            ' MainDirectory and the assembly name. If no file exists at that path, FileInfo does
            ' not throw; LastWriteTime returns a fixed default time instead.
            Dim strRepositoryCompleto As String = Me.ConfigurazioniSoftware.MainDirectory & "\" & My.Application.Info.AssemblyName & ".exe"
            Dim fiSoftware As New IO.FileInfo(strRepositoryCompleto)

            .Text = Me.ConfigurazioniSoftware.Constants.Application.Release & " (" & fiSoftware.LastWriteTime.ToShortDateString & ")"
            .Top = Me.lblRelease.Top
            .Left = Me.txtVersione.Left
            .Width = Me.txtVersione.Width
            .Height = Me.lblVersione.Height

            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundStyle.PaddingTop = 8

        End With

        Me.picInfo.Controls.Add(Me.txtRelease)

        With Me.lblAzienda

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 16 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(156) 'Autore
            .Top = Me.lblRelease.Top + Me.lblRelease.Height + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = Me.lblSoftware.Left
            .Width = Me.lblVersione.Width
            .Height = Me.lblVersione.Height
            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundStyle.PaddingTop = 8

        End With

        Me.picInfo.Controls.Add(Me.lblAzienda)

        With Me.txtAzienda

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 16 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue
            .Text = "quasavan"
            .Top = Me.lblAzienda.Top
            .Left = Me.txtVersione.Left
            .Width = Me.txtVersione.Width
            .Height = Me.lblVersione.Height
            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundStyle.PaddingTop = 8

        End With

        Me.picInfo.Controls.Add(Me.txtAzienda)

        With Me.lblSito

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 14 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(157) 'Sito
            .Top = Me.lblAzienda.Top + Me.lblAzienda.Height + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = Me.lblSoftware.Left
            .Width = Me.lblVersione.Width
            ' Site and mail rows are 1.5 times the label's current height rather than copying
            ' lblVersione's height. lblMail, txtSito and txtMail copy this value.
            .Height = .Height * 1.5
            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundStyle.PaddingTop = 8

        End With

        Me.picInfo.Controls.Add(Me.lblSito)

        With Me.txtSito

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 14 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue
            .Text = "www.quasavan.com"
            .Cursor = Cursors.Hand
            .Top = Me.lblSito.Top
            .Left = Me.txtVersione.Left
            .Width = Me.txtVersione.Width
            .Height = Me.lblSito.Height
            .TextAlign = ContentAlignment.MiddleCenter
            ' Gives the link the same connection-error description that
            ' txtUpdates_Check_LinkClicked shows when the site cannot be reached.
            .MsgConnessione = Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Connessione)

            ' Only for the ITALIANO language does the site link get the "/it/" path appended;
            ' every other language gets the bare WebUrl.
            If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                .Links(0).LinkData = Me.ConfigurazioniSoftware.Constants.Site.WebUrl & "/it/"
            Else
                .Links(0).LinkData = Me.ConfigurazioniSoftware.Constants.Site.WebUrl
            End If

        End With


        Me.picInfo.Controls.Add(Me.txtSito)

        With Me.lblMail

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 14 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(165) 'Mail
            .Top = Me.lblSito.Top + Me.lblSito.Height + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = Me.lblSoftware.Left
            .Width = Me.lblVersione.Width
            .Height = Me.lblSito.Height
            .BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
            .BackgroundStyle.PaddingTop = 8

        End With

        Me.picInfo.Controls.Add(Me.lblMail)

        With Me.txtMail

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 14 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue
            .Text = "support@quasavan.com"
            .Cursor = Cursors.Hand
            .Top = Me.lblMail.Top
            .Left = Me.txtVersione.Left
            .Width = Me.txtVersione.Width
            .Height = Me.lblSito.Height
            .TextAlign = ContentAlignment.MiddleCenter
            ' The displayed address is a fixed string, while the link data comes from
            ' Constants.Site.WebSupport. Changing one does not change the other.
            .Links(0).LinkData = Me.ConfigurazioniSoftware.Constants.Site.WebSupport

        End With

        Me.picInfo.Controls.Add(Me.txtMail)

        With Me.txtUpdates_Check

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 14 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue
            .TextAlign = ContentAlignment.MiddleCenter
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1225)
            .Cursor = Cursors.Hand
            .Top = Me.lblMail.Top + Me.lblMail.Height + 15 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = Me.lblSoftware.Left
            .Width = Me.lblSoftware.Width
            .Height = .Height * 1.5

            ' The update-check link appears only when the site is reachable and the assistance
            ' check returns True. When the site is unreachable, CheckHasAssistenza is not called
            ' at all.
            If Me.FunzioniWeb.WebSiteIsAvailable = True Then

                Dim Assistenza As New AssistenzaSoftware
                Assistenza.ConfigurazioniSoftware = Me.ConfigurazioniSoftware

                ' A throwaway AssistenzaSoftware object is created only to run this check, using
                ' the same configuration object as the form.
                .Visible = Assistenza.CheckHasAssistenza()

                Assistenza = Nothing

            Else
                .Visible = False
            End If

        End With

        Me.picInfo.Controls.Add(Me.txtUpdates_Check)

        With Me.txtUpdates_List

            .AutoSize = False
            .Font = New Font("Trebuchet MS", 14 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo, FontStyle.Regular, GraphicsUnit.Point)
            .ForeColor = Color.Blue
            .TextAlign = ContentAlignment.MiddleCenter
            .Text = Me.ConfigurazioniSoftware.DescrizioniInLingua(1226)
            .Cursor = Cursors.Hand
            .Top = Me.txtUpdates_Check.Top + Me.txtUpdates_Check.Height + 5 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
            .Left = Me.lblSoftware.Left
            .Width = Me.lblSoftware.Width
            .Height = .Height * 1.5
            ' Hidden by default and made visible below only for the ITALIANO language, matching
            ' its click handler, which acts only for that language.
            .Visible = False

        End With

        Me.picInfo.Controls.Add(Me.txtUpdates_List)

        If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
            Me.txtUpdates_List.Visible = True
        End If


        ' The panel's width ends 10 scaled units past the widest row, lblSoftware. Its height ends
        ' after the last update link that can be shown for the current language. Even when
        ' txtUpdates_Check is hidden, its space is still counted in the height.
        Me.picInfo.Width = Me.lblSoftware.Left + Me.lblSoftware.Width + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        If Me.ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
            Me.picInfo.Height = Me.txtUpdates_List.Top + Me.txtUpdates_List.Height + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        Else
            Me.picInfo.Height = Me.txtUpdates_Check.Top + Me.txtUpdates_Check.Height + 10 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo
        End If


        ' The description index is set before ConfigurazioneStandardOggetti runs over the form.
        ' The button is positioned only after that call, so the layout uses whatever size the call
        ' leaves on the button.
        Me.btnOK.IndiceDescrizione = 159
        Me.Controls.Add(Me.btnOK)
        Me.ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)

        ' Right-aligns the button with the panel's right edge, a scaled 15 units below the panel.
        Me.btnOK.Left = Me.picInfo.Left + Me.picInfo.Width - Me.btnOK.Width
        Me.btnOK.Top = Me.picInfo.Top + Me.picInfo.Height + 15 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' The form size is derived from the button's bottom-right corner plus scaled margins, so
        ' the button sets both the width and height of the dialog.
        Me.Width = Me.btnOK.Left + Me.btnOK.Width + 30 * Me.ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = Me.btnOK.Top + Me.btnOK.Height + 45 * Me.ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        Me.CenterToScreen()
        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Enter (character 13) closes the dialog like OK does, leaving SoftwareEnd False.
    ''' </summary>
    Private Sub About_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        If e.KeyChar = ChrW(13) Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Checks reachability again at click time and stops with an error box if the site is down.
    ''' Otherwise it runs the update check with True passed in. With no updates it shows an
    ''' information message and stays open; with updates it sets SoftwareEnd and closes the dialog,
    ''' so the caller can react after the form returns.
    ''' </summary>
    Private Sub txtUpdates_Check_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)

        If Me.FunzioniWeb.WebSiteIsAvailable = False Then
            MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Connessione), _
                Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione), _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim SoftwareUpdates As New SoftwareUpdate() With {.ConfigurazioniSoftware = Me.ConfigurazioniSoftware}
        Dim HasUpdates As Boolean = SoftwareUpdates.CheckForNewUpdates(True)

        If Not HasUpdates Then

            MessageBox.Show(Me.ConfigurazioniSoftware.DescrizioniInLingua(261) _
                    , Me.ConfigurazioniSoftware.DescrizioniInLingua(Me.ConfigurazioniSoftware.Constants.Messages.Attenzione) _
                    , MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            Me.SoftwareEnd = True
            Me.Close()
        End If


    End Sub

    Private Sub txtUpdates_List_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ' NomeSoftware supplies the page name, so the link follows whatever name the configuration
        ' holds.
        With Me.ConfigurazioniSoftware

            If .CurrentOptions.LinguaUtente = "ITALIANO" Then
                ' Only the Italian page is opened, so the handler does nothing for other
                ' languages. The https scheme is added here, and the name forms the page: for
                ' "obnodex4work" the path ends in /it/obnodex4work-aggiornamenti.htm.
                System.Diagnostics.Process.Start("https://" & .Constants.Site.WebUrl & "/it/" & .Constants.Application.NomeSoftware & "-aggiornamenti.htm")
            End If

        End With

    End Sub

    ''' <summary>
    ''' Closes without touching SoftwareEnd, so it stays at its current value, which is False unless
    ''' an update was found earlier.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub
End Class
