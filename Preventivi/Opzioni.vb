' Builds, entirely in code, an options dialog for quotes: signature logo and document template,
' printed logo and background (each either reusing the invoice setting, stored as the marker
' "<<FATTURA>>", or a custom file), output folder, and footer (custom text with font and
' alignment, an image, or the invoice footer). Form_Load creates and places every control, fills
' the combos from the logo and document folders and picks the saved values; ConfiguraOggetti then
' computes final positions and the form size. The host must assign ConfigurazioniSoftware before
' showing the form, because its CurrentOptions supplies every initial value and btnOK_Click writes
' the controls back and saves them. The browse buttons copy a chosen image into the logo folder
' and select it, while the radio and footer-type handlers decide which controls are enabled or
' visible.
Imports Configurazioni, FunzioniComuni

Public Class Opzioni

#Region "[Member Variables]"
    ''' <summary>
    ''' Shared settings object read by Form_Load, by every handler and by btnOK_Click; it must be
    ''' set before the form loads, or the first access in Form_Load raises NullReferenceException.
    ''' </summary>
    Private _ConfigurazioniSoftware As ConfigurazioniSoftware
#End Region

#Region "[Properties]"
    Public Property ConfigurazioniSoftware() As ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property

    Private _PreventivoID As Integer = 0
    Public Property PreventivoID() As Integer
        Get
            Return _PreventivoID
        End Get
        Set(ByVal Value As Integer)
            _PreventivoID = Value
        End Set
    End Property
#End Region

#Region "[Eventi Form]"
    ''' <summary>
    ''' Runs in a fixed order: hide the form, attach handlers, build and fill the controls, lay them
    ''' out, set the radio buttons from the saved options, show the form, and then apply the radio
    ''' handlers.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The form stays hidden while controls are built; both radio handlers test Visible and do
        ' nothing until it is set back to True near the end, so the Checked assignments made below
        ' do not run them too early.
        Visible = False

        ' Handlers are attached here because the controls are fields created in code; btnLogoFirma
        ' and btnPiedePreventivoImmagine have their own handlers, while btnLogoPreventivo and
        ' btnSfondoPreventivo share btnLoghi_Click, which tells them apart by sender.
        AddHandler btnLogoFirma.Click, AddressOf btnLogoFirma_Click

        ' Both buttons of a pair go to the same handler, so one switch can run it more than once;
        ' it reads only the current Checked state of the Fattura button, so the last run sees the
        ' final state.
        AddHandler optLogoPreventivo_Fattura.CheckedChanged, AddressOf optLogoPreventivo_CheckedChanged
        AddHandler optLogoPreventivo_Personalizzato.CheckedChanged, AddressOf optLogoPreventivo_CheckedChanged
        AddHandler btnLogoPreventivo.Click, AddressOf btnLoghi_Click
        AddHandler optSfondoPreventivo_Fattura.CheckedChanged, AddressOf optSfondoPreventivo_CheckedChanged
        AddHandler optSfondoPreventivo_Personalizzato.CheckedChanged, AddressOf optSfondoPreventivo_CheckedChanged
        AddHandler btnSfondoPreventivo.Click, AddressOf btnLoghi_Click

        AddHandler btnPath.Click, AddressOf btnPath_Click


        ' Attached before SelectedIndex is assigned further down, so that assignment already runs
        ' the handler and shows the footer controls that match the saved footer type.
        AddHandler cmbPiedePreventivoTipo.SelectedIndexChanged, AddressOf cmbPiedePreventivoTipo_SelectedIndexChanged
        ' Name and size share one handler that rebuilds the footer text box font from both; while
        ' loading, setting the font name runs it with an empty size and skips, and setting the
        ' size then applies the saved font.
        AddHandler cmbPiedePreventivoFontSizes.SelectedIndexChanged, AddressOf cmbPiedePreventivoFont_SelectedIndexChanged
        AddHandler cmbPiedePreventivoFontNames.SelectedIndexChanged, AddressOf cmbPiedePreventivoFont_SelectedIndexChanged
        AddHandler btnPiedePreventivoImmagine.Click, AddressOf btnPreventivoPiedeImmagine_Click

        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        With ConfigurazioniSoftware
            .DefinizioneObjStd(Me, String.Empty)
            ' The caption is description 54 followed by the localized version word and the
            ' application version in brackets.
            Text = .DescrizioniInLingua(54) & " (" & .DescrizioniInLingua(.Constants.StandardDescriptions.Versione) & " " & .Constants.Application.Versione & ")"
        End With

        With lblWord
            .IndiceDescrizione = 1149
            ' Row numbers chain from the control above (previous row plus one), so inserting a row
            ' means updating the PosizioneRiga references that follow it.
            .PosizioneRiga = 1
            Controls.Add(lblWord)
        End With

        With panelWord
            .PosizioneRiga = lblWord.PosizioneRiga + 1

            Controls.Add(panelWord)

            With lblLogoFirma
                .IndiceDescrizione = 1133
                .PosizioneRiga = 1
                .PosizioneColonna = 1
                panelWord.Controls.Add(lblLogoFirma)
            End With

            With cmbLogoFirma
                .PosizioneRiga = lblLogoFirma.PosizioneRiga
                .PosizioneColonna = 2
                ' Width is a fraction of the primary screen width; for example, 15% of 1920 pixels
                ' gives 288, and the Double result is converted to Integer on assignment.
                .Width = My.Computer.Screen.Bounds.Width * 0.15
                .DropDownStyle = ComboBoxStyle.DropDownList
                ' The leading empty item lets the user choose no file; Text reads empty both when
                ' that item is chosen and when no saved name matched a file.
                .Items.Add(String.Empty)

                ' Every file in the logo folder is listed by bare name, whatever its extension;
                ' GetFiles throws if the folder is missing, and that exception propagates out of
                ' Form_Load.
                Dim Files() As String = IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                For Each strItem As String In Files
                    .Items.Add(IO.Path.GetFileName(strItem))
                    ' The saved value is compared with the bare file name, so it is selected only
                    ' when it was stored without a folder; assigning Text on a drop-down list
                    ' selects the item with that text.
                    If ConfigurazioniSoftware.CurrentOptions.TimbroFirmaLogo = IO.Path.GetFileName(strItem) Then
                        .Text = ConfigurazioniSoftware.CurrentOptions.TimbroFirmaLogo
                    End If
                Next

            End With
            panelWord.Controls.Add(cmbLogoFirma)

            With btnLogoFirma
                .PosizioneRiga = lblLogoFirma.PosizioneRiga
                .IndiceDescrizione = 922
                .AutoSize = True
                panelWord.Controls.Add(btnLogoFirma)
            End With

            With lblTemplate
                .IndiceDescrizione = 1071
                .PosizioneRiga = lblLogoFirma.PosizioneRiga + 1
                .PosizioneColonna = 1
                panelWord.Controls.Add(lblTemplate)
            End With


            With cmbTemplate
                .PosizioneRiga = lblTemplate.PosizioneRiga
                .PosizioneColonna = lblTemplate.PosizioneColonna + 1
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Width = My.Computer.Screen.Bounds.Width * 0.15
                .Items.Add(String.Empty)
                ' Templates are read from the document folder rather than the logo folder, and are
                ' matched by bare name like the signature logo.
                Dim Files() As String = IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesDoc)
                For Each strItem As String In Files
                    .Items.Add(IO.Path.GetFileName(strItem))
                    If ConfigurazioniSoftware.CurrentOptions.Preventivo_Template = IO.Path.GetFileName(strItem) Then
                        .Text = ConfigurazioniSoftware.CurrentOptions.Preventivo_Template
                    End If

                Next

            End With
            panelWord.Controls.Add(cmbTemplate)
        End With

        With lblPrinter
            .IndiceDescrizione = 1387
            .PosizioneRiga = panelWord.PosizioneRiga + 1
            Controls.Add(lblPrinter)
        End With

        With panelPrinter
            .PosizioneRiga = lblPrinter.PosizioneRiga + 1
            Controls.Add(panelPrinter)


            ' The printer section is split into four borderless sub-panels; the logo radio pair
            ' and the background radio pair sit in different containers, which keeps them as two
            ' independent groups instead of four mutually exclusive buttons.
            With panelPrinter_Logo_Row1
                .PosizioneRiga = 1
                .Tag = "NOBORDER-SPACEMIN"
                .BorderStyle = BorderStyle.None
                panelPrinter.Controls.Add(panelPrinter_Logo_Row1)

                With lblLogoPreventivo
                    .IndiceDescrizione = 1388
                    .PosizioneRiga = 1
                    .PosizioneColonna = 1
                    panelPrinter_Logo_Row1.Controls.Add(lblLogoPreventivo)
                End With

                With optLogoPreventivo_Fattura
                    .PosizioneRiga = lblLogoPreventivo.PosizioneRiga
                    .PosizioneColonna = lblLogoPreventivo.PosizioneColonna + 1
                    .IndiceDescrizione = 1389 'FATTURA
                    panelPrinter_Logo_Row1.Controls.Add(optLogoPreventivo_Fattura)
                End With

                With optLogoPreventivo_Personalizzato
                    .PosizioneRiga = optLogoPreventivo_Fattura.PosizioneRiga
                    .PosizioneColonna = optLogoPreventivo_Fattura.PosizioneColonna + 1
                    .IndiceDescrizione = 1390 'PERSONALIZZATO
                    panelPrinter_Logo_Row1.Controls.Add(optLogoPreventivo_Personalizzato)
                End With
            End With

            With panelPrinter_Logo_Row2
                .PosizioneRiga = panelPrinter_Logo_Row1.PosizioneRiga + 1
                .Tag = "NOBORDER-SPACEMIN"
                .BorderStyle = BorderStyle.None
                panelPrinter.Controls.Add(panelPrinter_Logo_Row2)


                ' Width is 20% of the screen; the background combo later copies this width so the
                ' two file rows line up.
                With cmbLogoPreventivo
                    .PosizioneRiga = 1
                    .PosizioneColonna = 1
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    .Width = My.Computer.Screen.Bounds.Width * 0.2
                    .Items.Add(String.Empty)

                    Dim Files() As String = IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                    For Each strItem As String In Files
                        .Items.Add(IO.Path.GetFileName(strItem))
                        If ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo = IO.Path.GetFileName(strItem) Then
                            .Text = ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo
                        End If
                    Next
                End With
                panelPrinter_Logo_Row2.Controls.Add(cmbLogoPreventivo)

                With btnLogoPreventivo
                    .IndiceDescrizione = 922
                    .PosizioneRiga = cmbLogoPreventivo.PosizioneRiga
                    .PosizioneColonna = cmbLogoPreventivo.PosizioneColonna + 1
                    .AutoSize = True
                    panelPrinter_Logo_Row2.Controls.Add(btnLogoPreventivo)
                End With


                With lblIntestazionePrint
                    .IndiceDescrizione = 742
                    .PosizioneRiga = lblLogoPreventivo.PosizioneRiga
                    .PosizioneColonna = btnLogoPreventivo.PosizioneColonna + 1
                    panelPrinter_Logo_Row2.Controls.Add(lblIntestazionePrint)
                End With

                With chkIntestazionePrint
                    .PosizioneRiga = lblIntestazionePrint.PosizioneRiga
                    .PosizioneColonna = lblIntestazionePrint.PosizioneColonna + 1
                    ' Starts from the quote's own header flag; when the invoice logo is in use,
                    ' Form_Load and optLogoPreventivo_CheckedChanged overwrite it with the invoice
                    ' flag.
                    .Checked = ConfigurazioniSoftware.CurrentOptions.Preventivo_StampaIntestazione
                    panelPrinter_Logo_Row2.Controls.Add(chkIntestazionePrint)
                End With
            End With

            With panelPrinter_Sfondo_Row1
                .PosizioneRiga = panelPrinter_Logo_Row2.PosizioneRiga + 1
                .Tag = "NOBORDER-SPACEMIN"
                .BorderStyle = BorderStyle.None
                panelPrinter.Controls.Add(panelPrinter_Sfondo_Row1)

                With lblSfondoPreventivo
                    .IndiceDescrizione = 961
                    .PosizioneRiga = 1
                    .PosizioneColonna = 1
                    panelPrinter_Sfondo_Row1.Controls.Add(lblSfondoPreventivo)
                End With

                With optSfondoPreventivo_Fattura
                    .PosizioneRiga = lblSfondoPreventivo.PosizioneRiga
                    .PosizioneColonna = lblSfondoPreventivo.PosizioneColonna + 1
                    .IndiceDescrizione = 1389 'FATTURA
                    panelPrinter_Sfondo_Row1.Controls.Add(optSfondoPreventivo_Fattura)
                End With

                With optSfondoPreventivo_Personalizzato
                    .PosizioneRiga = optSfondoPreventivo_Fattura.PosizioneRiga
                    .PosizioneColonna = optSfondoPreventivo_Fattura.PosizioneColonna + 1
                    .IndiceDescrizione = 1390 'PERSONALIZZATO
                    panelPrinter_Sfondo_Row1.Controls.Add(optSfondoPreventivo_Personalizzato)
                End With
            End With

            With panelPrinter_Sfondo_Row2
                .PosizioneRiga = panelPrinter_Sfondo_Row1.PosizioneRiga + 1
                .Tag = "NOBORDER-SPACEMIN"
                .BorderStyle = BorderStyle.None
                panelPrinter.Controls.Add(panelPrinter_Sfondo_Row2)

                With cmbSfondoPreventivo
                    .PosizioneRiga = 1
                    .PosizioneColonna = 1
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    .Items.Add(String.Empty)

                    Dim Files() As String = IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                    For Each strItem As String In Files
                        .Items.Add(IO.Path.GetFileName(strItem))
                        ' The background is saved and matched as the bare file name, like the
                        ' signature logo and template above.
                        If ConfigurazioniSoftware.CurrentOptions.Preventivo_Sfondo = IO.Path.GetFileName(strItem) Then
                            .Text = ConfigurazioniSoftware.CurrentOptions.Preventivo_Sfondo
                        End If
                    Next
                    ' Set after the items are added, copying the logo combo width so both file
                    ' rows have equal width.
                    .Width = cmbLogoPreventivo.Width
                End With
                panelPrinter_Sfondo_Row2.Controls.Add(cmbSfondoPreventivo)

                With btnSfondoPreventivo
                    .IndiceDescrizione = 922
                    .PosizioneRiga = cmbSfondoPreventivo.PosizioneRiga
                    .PosizioneColonna = cmbSfondoPreventivo.PosizioneColonna + 1
                    .AutoSize = True
                    panelPrinter_Sfondo_Row2.Controls.Add(btnSfondoPreventivo)
                End With
            End With
        End With

        With lblPath
            .IndiceDescrizione = 933 'Directory: 
            .PosizioneRiga = panelPrinter.PosizioneRiga + 1
            .PosizioneColonna = 1
            Controls.Add(lblPath)
        End With

        With txtPath
            .PosizioneRiga = lblPath.PosizioneRiga
            .PosizioneColonna = lblPath.PosizioneColonna + 1
            .Width = My.Computer.Screen.Bounds.Width * 0.3
            .Text = ConfigurazioniSoftware.CurrentOptions.Preventivo_Path
            ' When no output folder is saved, the box falls back to the PDF folder; it is
            ' disabled, so only btnPath_Click can change it.
            If .Text.Length = 0 Then .Text = ConfigurazioniSoftware.PercorsoFilesPdf
            .Enabled = False
            Controls.Add(txtPath)
        End With

        With btnPath
            .IndiceDescrizione = 934 'Scegli Directory...
            .AutoSize = True
            .PosizioneRiga = lblPath.PosizioneRiga
            .PosizioneColonna = txtPath.PosizioneColonna + 1
            Controls.Add(btnPath)
        End With

        With panelPiedePreventivo
            .Tag = "NOBORDER-SPACEMIN"
            .BorderStyle = BorderStyle.None
            .PosizioneRiga = lblPath.PosizioneRiga + 1
            Controls.Add(panelPiedePreventivo)

            With lblPiedePreventivo
                .IndiceDescrizione = 924
                .PosizioneRiga = 1
                .PosizioneColonna = 1
                panelPiedePreventivo.Controls.Add(lblPiedePreventivo)
            End With

            ' The order of the items fixes what each index means here, in
            ' cmbPiedePreventivoTipo_SelectedIndexChanged and in btnOK_Click: 0 is custom text, 1
            ' is image only, 2 is the same footer as the invoice.
            With cmbPiedePreventivoTipo
                .PosizioneRiga = lblPiedePreventivo.PosizioneRiga
                .PosizioneColonna = lblPiedePreventivo.PosizioneColonna + 1
                .DropDownStyle = ComboBoxStyle.DropDownList
                .Width = My.Computer.Screen.Bounds.Width * 0.1
                panelPiedePreventivo.Controls.Add(cmbPiedePreventivoTipo)

                With .Items
                    .Add(ConfigurazioniSoftware.DescrizioniInLingua(1402)) 'Testo personalizzato
                    .Add(ConfigurazioniSoftware.DescrizioniInLingua(1403)) 'Solo immagine
                    .Add(ConfigurazioniSoftware.DescrizioniInLingua(1389)) '(FATTURA)
                End With

                ' The invoice marker takes priority over a stored image path, and a non-empty
                ' image path gives index 1; anything else, including an empty footer, gives custom
                ' text (0).
                If ConfigurazioniSoftware.CurrentOptions.PiedePreventivo = "<<FATTURA>>" Then
                    .SelectedIndex = 2
                ElseIf ConfigurazioniSoftware.CurrentOptions.PreventivoPiedeImmagine.Length > 0 Then
                    .SelectedIndex = 1
                Else
                    .SelectedIndex = 0
                End If

            End With

            With txtPiedePreventivo
                .PosizioneRiga = lblPiedePreventivo.PosizioneRiga
                .PosizioneColonna = cmbPiedePreventivoTipo.PosizioneColonna + 1
                .Multiline = True
                .Definisci_MaxLenght(5000)
                ' Doubles the height the box has at this point, because Multiline lets it show
                ' more than one line.
                .Height = .Height * 2

                ' Starts at 65% of the screen width; ConfiguraOggetti later shrinks it to make
                ' room for the alignment and font panels to its right.
                .Width = My.Computer.Screen.Bounds.Width * 0.65
                panelPiedePreventivo.Controls.Add(txtPiedePreventivo)
            End With

            With panelPiedePreventivoAllineamento
                .PosizioneRiga = txtPiedePreventivo.PosizioneRiga
                panelPiedePreventivo.Controls.Add(panelPiedePreventivoAllineamento)

                With lblPiedePreventivoAllineamento
                    .IndiceDescrizione = 1318
                    .PosizioneRiga = 1
                    .PosizioneColonna = 1
                    panelPiedePreventivoAllineamento.Controls.Add(lblPiedePreventivoAllineamento)
                End With

                With cmbPiedePreventivoAllineamento
                    .PosizioneRiga = 2
                    .PosizioneColonna = 1
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    .Width = My.Computer.Screen.Bounds.Width * 0.07
                    panelPiedePreventivoAllineamento.Controls.Add(cmbPiedePreventivoAllineamento)

                    With .Items
                        .Add(ConfigurazioniSoftware.DescrizioniInLingua(1319)) 'Sinistra
                        .Add(ConfigurazioniSoftware.DescrizioniInLingua(1320)) 'Centro
                        .Add(ConfigurazioniSoftware.DescrizioniInLingua(1321)) 'Destra
                    End With

                    ' The stored alignment is used directly as the index, so 0, 1 and 2 mean the
                    ' three items above in order; a stored value outside -1 to 2 makes
                    ' SelectedIndex raise ArgumentOutOfRangeException.
                    .SelectedIndex = ConfigurazioniSoftware.CurrentOptions.PiedePreventivoAllineamento
                End With
            End With

            With panelPiedePreventivoFont
                .PosizioneRiga = txtPiedePreventivo.PosizioneRiga
                panelPiedePreventivo.Controls.Add(panelPiedePreventivoFont)

                With lblPiedePreventivoFont
                    .IndiceDescrizione = 1166 'Font
                    .PosizioneRiga = 1
                    panelPiedePreventivoFont.Controls.Add(lblPiedePreventivoFont)
                End With

                With cmbPiedePreventivoFontNames
                    .PosizioneRiga = 2
                    .PosizioneColonna = 1
                    .Definisci_MaxLenght(15)
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    panelPiedePreventivoFont.Controls.Add(cmbPiedePreventivoFontNames)

                    ' Lists every installed font family by name, in the order FontFamily.Families
                    ' returns them; the saved name is selected only if it matches one of these
                    ' exactly.
                    For Each sFont As FontFamily In FontFamily.Families
                        .Items.Add(sFont.Name)
                    Next
                    .Text = ConfigurazioniSoftware.CurrentOptions.PiedePreventivoFontName
                End With

                With cmbPiedePreventivoFontSizes
                    .PosizioneRiga = cmbPiedePreventivoFontNames.PosizioneRiga
                    .PosizioneColonna = cmbPiedePreventivoFontNames.PosizioneColonna + 1
                    ' A fixed 30 units scaled by the screen width factor, unlike the percentage
                    ' widths used elsewhere.
                    .Width = 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    panelPiedePreventivoFont.Controls.Add(cmbPiedePreventivoFontSizes)

                    With .Items
                        ' Sizes are kept as text: " 8" and " 9" carry a leading space, so a saved
                        ' size must contain that space to be selected again, while the numeric
                        ' conversion in the font handler ignores it.
                        .Add(" 8")
                        .Add(" 9")
                        .Add("10")
                        .Add("11")
                        .Add("12")
                        .Add("14")
                        .Add("16")
                        .Add("18")
                        .Add("22")
                        .Add("24")
                        .Add("26")
                        .Add("36")
                        .Add("48")
                        .Add("72")
                    End With
                    .Text = ConfigurazioniSoftware.CurrentOptions.PiedePreventivoFontSize
                End With
            End With

            ' Shares row 1 with the footer text box; cmbPiedePreventivoTipo_SelectedIndexChanged
            ' never shows both at once, so they do not overlap on screen.
            With panelPiedePreventivoImmagine
                .PosizioneRiga = 1
                panelPiedePreventivo.Controls.Add(panelPiedePreventivoImmagine)

                With cmbPiedePreventivoImmagine
                    .PosizioneRiga = 1
                    .PosizioneColonna = 1
                    .DropDownStyle = ComboBoxStyle.DropDownList

                    .Items.Add(String.Empty)

                    Dim Files() As String = IO.Directory.GetFiles(ConfigurazioniSoftware.PercorsoFilesLoghi)
                    For Each strItem As String In Files
                        .Items.Add(IO.Path.GetFileName(strItem))
                        ' Unlike the other file settings, the footer image is stored as the logo
                        ' folder path followed by the file name; if the folder path is P and the
                        ' value is P & "piede.png", cutting off P.Length characters leaves
                        ' "piede.png", which is then selected.
                        If ConfigurazioniSoftware.CurrentOptions.PreventivoPiedeImmagine = ConfigurazioniSoftware.PercorsoFilesLoghi & IO.Path.GetFileName(strItem) Then
                            .Text = ConfigurazioniSoftware.CurrentOptions.PreventivoPiedeImmagine.Substring(ConfigurazioniSoftware.PercorsoFilesLoghi.Length)
                        End If
                    Next
                    .Width = My.Computer.Screen.Bounds.Width * 0.3
                    panelPiedePreventivoImmagine.Controls.Add(cmbPiedePreventivoImmagine)
                End With

                With btnPiedePreventivoImmagine
                    .IndiceDescrizione = 922
                    .AutoSize = True
                    .PosizioneRiga = cmbPiedePreventivoImmagine.PosizioneRiga
                    .PosizioneColonna = cmbPiedePreventivoImmagine.PosizioneColonna + 1
                    panelPiedePreventivoImmagine.Controls.Add(btnPiedePreventivoImmagine)
                End With
            End With

        End With

        With btnOK
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.OK
            .PosizioneRiga = panelPiedePreventivo.PosizioneRiga + 1
            Controls.Add(btnOK)
        End With

        With btnAnnulla
            .IndiceDescrizione = ConfigurazioniSoftware.Constants.StandardDescriptions.Annulla
            .PosizioneRiga = btnOK.PosizioneRiga
            Controls.Add(btnAnnulla)
        End With

        ' Called only after every control is added and sized, because it reads their final widths
        ' and positions to work out the form size.
        ConfiguraOggetti()


        ' The radio buttons are set while the form is still hidden, so their handlers do nothing
        ' yet; the direct calls after Visible = True then fill the combos and lock or unlock the
        ' related controls.
        With ConfigurazioniSoftware.CurrentOptions
            ' With the invoice marker, the logo combo and the header checkbox show the invoice
            ' values; the handler call at the end applies them again.
            If .Preventivo_Logo = "<<FATTURA>>" Then
                optLogoPreventivo_Fattura.Checked = True
                Me.cmbLogoPreventivo.Text = .LogoFattura
                Me.chkIntestazionePrint.Checked = .StampaIntestazioneInFattura
            Else
                optLogoPreventivo_Personalizzato.Checked = True
            End If

            If .Preventivo_Sfondo = "<<FATTURA>>" Then
                optSfondoPreventivo_Fattura.Checked = True
                Me.cmbSfondoPreventivo.Text = .Preventivo_Sfondo
            Else
                optSfondoPreventivo_Personalizzato.Checked = True
            End If

            ' The footer text is loaded in every case, including the invoice marker, where the
            ' footer type keeps the box hidden.
            Me.txtPiedePreventivo.Text = .PiedePreventivo
        End With


        ' From here on the radio handlers take effect; they are called with Nothing arguments,
        ' which is possible because neither of them reads sender or e.
        Visible = True

        optLogoPreventivo_CheckedChanged(Nothing, Nothing)
        optSfondoPreventivo_CheckedChanged(Nothing, Nothing)
    End Sub

    Private Sub Form_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter moves focus forward by sending a Tab, except in the multiline footer box, where
        ' it is left to the box.
        If e.KeyChar = ChrW(Keys.Return) Then
            If ActiveControl IsNot txtPiedePreventivo Then SendKeys.Send(vbTab)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Closes without writing to CurrentOptions, so all edits are discarded, although images
    ''' already copied into the logo folder by the browse buttons remain there.
    ''' </summary>
    Private Sub btnAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Standard configuration comes first, then explicit Left and Width values assigned after it,
    ''' then the form size taken from the right-most edge, and finally the sections and the form are
    ''' centred.
    ''' </summary>
    Private Sub ConfiguraOggetti()
        ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)


        ' Places the signature browse button 10 scaled units to the right of its combo.
        btnLogoFirma.Left = cmbLogoFirma.Left + cmbLogoFirma.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        panelWord.Left = lblPath.Left
        ' All four printer rows get the same 20-unit indent, so the radio rows and the file rows
        ' start at one x position.
        panelPrinter_Logo_Row1.Left = 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        panelPrinter_Logo_Row2.Left = panelPrinter_Logo_Row1.Left
        panelPrinter_Sfondo_Row1.Left = panelPrinter_Logo_Row1.Left
        panelPrinter_Sfondo_Row2.Left = panelPrinter_Logo_Row1.Left

        ' The printer panel is wide enough for the wider of the two logo rows plus an equal margin
        ' on each side; with factor 1, indent 20 and row widths 400 and 450, it becomes max(440,
        ' 490) = 490.
        panelPrinter.Width = panelPrinter_Logo_Row1.Left * 2 + panelPrinter_Logo_Row1.Width
        panelPrinter.Width = Math.Max(panelPrinter.Width, panelPrinter_Logo_Row2.Left * 2 + panelPrinter_Logo_Row2.Width)


        With txtPiedePreventivo
            ' The text box gives up the width of the alignment and font panels plus 30 scaled
            ' units, 20 of which are the two 10-unit gaps set just below; with factor 1, box 1248
            ' and panels 90 and 200, it becomes 1248 - 320 = 928.
            .Width -= CInt(panelPiedePreventivoAllineamento.Width + panelPiedePreventivoFont.Width + (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo))
        End With
        panelPiedePreventivoAllineamento.Left = txtPiedePreventivo.Left + txtPiedePreventivo.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        panelPiedePreventivoFont.Left = panelPiedePreventivoAllineamento.Left + panelPiedePreventivoAllineamento.Width + (10 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        ' Trace: names combo at Left 5, sizes combo at Left 155 with width 30, label width 40
        ' gives 5 + CInt((185 - 40) / 2) = 5 + CInt(72.5) = 5 + 72 = 77, since CInt rounds halves
        ' to even.
        lblPiedePreventivoFont.Left = cmbPiedePreventivoFontNames.Left + CInt((cmbPiedePreventivoFontSizes.Left + cmbPiedePreventivoFontSizes.Width - lblPiedePreventivoFont.Width) / 2.0)
        panelPiedePreventivoImmagine.Left = txtPiedePreventivo.Left


        ' The right edge is the largest right side among the path button and the three sections;
        ' the Word panel is still aligned with lblPath at this point, so its edge is measured
        ' before it is centred below.
        Dim AllineamentoLeft As Integer = btnPath.Left + btnPath.Width
        AllineamentoLeft = Math.Max(AllineamentoLeft, panelWord.Left + panelWord.Width)
        AllineamentoLeft = Math.Max(AllineamentoLeft, panelPrinter.Left + panelPrinter.Width)
        AllineamentoLeft = Math.Max(AllineamentoLeft, panelPiedePreventivo.Left + panelPiedePreventivo.Width)

        ' Annulla ends at that edge, and OK sits 30 scaled units to its left.
        btnAnnulla.Left = AllineamentoLeft - btnAnnulla.Width
        btnOK.Left = btnAnnulla.Left - btnOK.Width - (30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)

        ' The form adds a 20-unit right margin and 45 units below the buttons; with factor 1 and
        ' Annulla at Left 700 with width 80, Width becomes 800.
        Width = btnAnnulla.Left + btnAnnulla.Width + (20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo)
        Height = btnAnnulla.Top + btnAnnulla.Height + (45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo)


        ' Centring: with Width 800 and a 490-wide panel, Left is 155; the division by 2.0 gives a
        ' Double that is rounded to Integer on assignment, so 155.5 would become 156.
        lblWord.Left = (Width - lblWord.Width) / 2.0
        panelWord.Left = (Width - panelWord.Width) / 2.0
        lblPrinter.Left = (Width - lblPrinter.Width) / 2.0
        panelPrinter.Left = (Width - panelPrinter.Width) / 2.0
        CenterToScreen()
    End Sub


    ''' <summary>
    ''' The dialog always opens at the PDF folder, not at the current value of txtPath; on OK a
    ''' backslash is appended so the stored path ends with a separator, which matters because folder
    ''' paths are joined to file names by plain concatenation; Cancel leaves the box unchanged.
    ''' </summary>
    Private Sub btnPath_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmDialog As New FolderBrowserDialog
        With frmDialog
            .SelectedPath = ConfigurazioniSoftware.PercorsoFilesPdf
            .ShowNewFolderButton = True

            If (.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                Me.txtPath.Text = .SelectedPath & "\"
            End If
        End With
        frmDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Browses for the signature logo using the same sequence as btnLoghi_Click and
    ''' btnPreventivoPiedeImmagine_Click; only the combo that receives the name differs.
    ''' </summary>
    Private Sub btnLogoFirma_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Logo As New OpenFileDialog

        With Logo
            .Title = ConfigurazioniSoftware.DescrizioniInLingua(923)
            .InitialDirectory = ConfigurazioniSoftware.PercorsoFilesLoghi
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If .FileName <> String.Empty Then
                    Try
                        ' Loading the image only checks that the file can be read as an image;
                        ' disposing it right away releases the lock that Image.FromFile keeps on
                        ' the file.
                        Dim FileImagine As Image = Image.FromFile(.FileName)
                        FileImagine.Dispose()
                        Dim NomeFile As String = IO.Path.GetFileName(.FileName)
                        ' If a file with the same name is already in the logo folder, it is kept
                        ' and the chosen file is not copied, so the selected name then refers to
                        ' the existing file's content.
                        If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesLoghi & NomeFile) = False Then
                            IO.File.Copy(.FileName, ConfigurazioniSoftware.PercorsoFilesLoghi & NomeFile)
                        End If

                        cmbLogoFirma.Items.Add(NomeFile)
                        cmbLogoFirma.Text = NomeFile
                    Catch ex As Exception
                        ' Any failure, whether an unreadable image or a copy error, shows warning
                        ' 232 and leaves the combo unchanged, because the exception is raised
                        ' before the name is added.
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(232), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
            End If
        End With

        Logo.Dispose()

    End Sub


    ''' <summary>
    ''' Previews the footer text in the chosen font only when both combos have text; the size string
    ''' is converted to Single on the call (" 8" becomes 8), and any exception from this is caught,
    ''' leaving the previous font in place.
    ''' </summary>
    Private Sub cmbPiedePreventivoFont_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Me.cmbPiedePreventivoFontNames.Text.Length <> 0 AndAlso Me.cmbPiedePreventivoFontSizes.Text.Length <> 0 Then
            Try
                Me.txtPiedePreventivo.Font = New Font(cmbPiedePreventivoFontNames.Text,
                                                      cmbPiedePreventivoFontSizes.Text,
                                                      FontStyle.Regular,
                                                      GraphicsUnit.Point)
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Index 2 hides every footer control except the type combo, 1 shows only the image panel, and
    ''' any other index, including -1, shows the text box with its alignment and font panels.
    ''' </summary>
    Private Sub cmbPiedePreventivoTipo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If cmbPiedePreventivoTipo.SelectedIndex = 2 Then
            txtPiedePreventivo.Visible = False
            panelPiedePreventivoAllineamento.Visible = False
            panelPiedePreventivoFont.Visible = False
            panelPiedePreventivoImmagine.Visible = False
        ElseIf cmbPiedePreventivoTipo.SelectedIndex = 1 Then
            txtPiedePreventivo.Visible = False
            panelPiedePreventivoAllineamento.Visible = False
            panelPiedePreventivoFont.Visible = False
            panelPiedePreventivoImmagine.Visible = True
        Else
            panelPiedePreventivoImmagine.Visible = False
            txtPiedePreventivo.Visible = True
            panelPiedePreventivoAllineamento.Visible = True
            panelPiedePreventivoFont.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Follows the same browse sequence as btnLogoFirma_Click, but fills the footer image combo;
    ''' btnOK_Click later puts the logo folder path in front of the selected name.
    ''' </summary>
    Private Sub btnPreventivoPiedeImmagine_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Logo As New OpenFileDialog

        With Logo
            .Title = ConfigurazioniSoftware.DescrizioniInLingua(923)
            .InitialDirectory = ConfigurazioniSoftware.PercorsoFilesLoghi
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If .FileName <> String.Empty Then
                    Try
                        Dim FileImagine As Image = Image.FromFile(.FileName)
                        FileImagine.Dispose()
                        Dim NomeFile As String = IO.Path.GetFileName(.FileName)
                        If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesLoghi & NomeFile) = False Then
                            IO.File.Copy(.FileName, ConfigurazioniSoftware.PercorsoFilesLoghi & NomeFile)
                        End If

                        cmbPiedePreventivoImmagine.Items.Add(NomeFile)
                        cmbPiedePreventivoImmagine.Text = NomeFile
                    Catch ex As Exception
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(232), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
            End If
        End With

        Logo.Dispose()

    End Sub


    ''' <summary>
    ''' Copies every control back into CurrentOptions, then saves and closes; the values are not
    ''' validated, so empty combo texts are stored as empty strings.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With ConfigurazioniSoftware.CurrentOptions
            .Preventivo_Template = cmbTemplate.Text
            .TimbroFirmaLogo = cmbLogoFirma.Text

            ' The invoice choice is stored as the marker "<<FATTURA>>" instead of a file name;
            ' Form_Load and the radio handlers recognise the marker when they read the value back.
            If optLogoPreventivo_Personalizzato.Checked Then
                .Preventivo_Logo = Me.cmbLogoPreventivo.Text
            Else
                .Preventivo_Logo = "<<FATTURA>>"
            End If

            If Me.optSfondoPreventivo_Personalizzato.Checked Then
                .Preventivo_Sfondo = Me.cmbSfondoPreventivo.Text
            Else
                .Preventivo_Sfondo = "<<FATTURA>>"
            End If

            ' Keeps the trailing backslash that btnPath_Click appends.
            .Preventivo_Path = txtPath.Text
            ' Saved in both logo modes; in invoice mode the checkbox mirrors
            ' StampaIntestazioneInFattura, so that is the value stored.
            .Preventivo_StampaIntestazione = chkIntestazionePrint.Checked

            ' Trace: with type 1 (image) and an empty image combo, the image test fails and the
            ' text branch runs, storing the footer text and font instead; with type 1 and
            ' "piede.png", only the image path is written (logo folder & "piede.png"), and
            ' PiedePreventivo and the font fields keep their previous values.
            If cmbPiedePreventivoTipo.SelectedIndex = 2 Then
                'STAMPA LO STESSO PIEDE DELLA FATTURA
                .PiedePreventivo = "<<FATTURA>>"
                .PreventivoPiedeImmagine = String.Empty
            ElseIf cmbPiedePreventivoTipo.SelectedIndex = 0 OrElse Me.cmbPiedePreventivoImmagine.Text.Trim = String.Empty Then
                ' Clearing the image path makes Form_Load choose text mode next time, because a
                ' non-empty path selects index 1.
                .PreventivoPiedeImmagine = String.Empty
                .PiedePreventivo = txtPiedePreventivo.Text
                .PiedePreventivoFontName = cmbPiedePreventivoFontNames.Text
                .PiedePreventivoFontSize = cmbPiedePreventivoFontSizes.Text
                .PiedePreventivoAllineamento = cmbPiedePreventivoAllineamento.SelectedIndex
            Else
                'STAMPA L'IMMAGINE DEL PIEDE
                .PreventivoPiedeImmagine = ConfigurazioniSoftware.PercorsoFilesLoghi & Me.cmbPiedePreventivoImmagine.Text
            End If

            ' Writes the updated options through CurrentOptions.Save before the dialog closes.
            .Save()
        End With

        Close()
    End Sub


    ''' <summary>
    ''' Does nothing while the form is hidden; once it is visible, it fills the logo combo and the
    ''' header checkbox for the current radio choice.
    ''' </summary>
    Private Sub optLogoPreventivo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Visible Then
            If optLogoPreventivo_Fattura.Checked Then
                ' Invoice mode shows the bare file name of the invoice logo (empty when there is
                ' none), disables the combo, hides the browse button and locks the header checkbox
                ' to the invoice setting.
                If ConfigurazioniSoftware.CurrentOptions.LogoFattura.Length = 0 Then
                    cmbLogoPreventivo.Text = String.Empty
                Else
                    cmbLogoPreventivo.Text = IO.Path.GetFileName(ConfigurazioniSoftware.CurrentOptions.LogoFattura)
                End If

                cmbLogoPreventivo.Enabled = False
                btnLogoPreventivo.Visible = False
                chkIntestazionePrint.Checked = ConfigurazioniSoftware.CurrentOptions.StampaIntestazioneInFattura
                chkIntestazionePrint.Enabled = False
            Else
                cmbLogoPreventivo.Enabled = True

                ' Custom mode restores the saved quote logo, not a file picked earlier in this
                ' session; a saved marker or an empty value leaves the combo empty.
                If ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo.Length = 0 OrElse ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo = "<<FATTURA>>" Then
                    cmbLogoPreventivo.Text = String.Empty
                Else
                    cmbLogoPreventivo.Text = IO.Path.GetFileName(ConfigurazioniSoftware.CurrentOptions.Preventivo_Logo)
                End If
                btnLogoPreventivo.Visible = True
                chkIntestazionePrint.Checked = ConfigurazioniSoftware.CurrentOptions.Preventivo_StampaIntestazione
                chkIntestazionePrint.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like the logo handler, using SfondoFattura and Preventivo_Sfondo, but has no header
    ''' checkbox to manage.
    ''' </summary>
    Private Sub optSfondoPreventivo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Visible Then
            If optSfondoPreventivo_Fattura.Checked Then
                If ConfigurazioniSoftware.CurrentOptions.SfondoFattura.Length = 0 Then
                    cmbSfondoPreventivo.Text = String.Empty
                Else
                    cmbSfondoPreventivo.Text = IO.Path.GetFileName(ConfigurazioniSoftware.CurrentOptions.SfondoFattura)
                End If

                cmbSfondoPreventivo.Enabled = False
                btnSfondoPreventivo.Visible = False
            Else
                cmbSfondoPreventivo.Enabled = True

                If ConfigurazioniSoftware.CurrentOptions.Preventivo_Sfondo.Length = 0 OrElse ConfigurazioniSoftware.CurrentOptions.Preventivo_Sfondo = "<<FATTURA>>" Then
                    cmbSfondoPreventivo.Text = String.Empty
                Else
                    cmbSfondoPreventivo.Text = IO.Path.GetFileName(ConfigurazioniSoftware.CurrentOptions.Preventivo_Sfondo)
                End If

                btnSfondoPreventivo.Visible = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shared by the logo and background browse buttons: sender decides which combo receives the
    ''' copied file's name, and with any other sender the file is still copied but no combo is
    ''' updated.
    ''' </summary>
    Private Sub btnLoghi_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Logo As New OpenFileDialog

        With Logo
            .Title = ConfigurazioniSoftware.DescrizioniInLingua(923)
            .InitialDirectory = ConfigurazioniSoftware.PercorsoFilesLoghi
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If .FileName <> String.Empty Then
                    Try
                        Dim FileImagine As Image = Image.FromFile(.FileName)
                        FileImagine.Dispose()
                        Dim NomeFile As String = IO.Path.GetFileName(.FileName)
                        If FunzioniFiles.File.TestaEsistenza(ConfigurazioniSoftware.PercorsoFilesLoghi & NomeFile) = False Then
                            IO.File.Copy(.FileName, ConfigurazioniSoftware.PercorsoFilesLoghi & NomeFile)
                        End If

                        If sender Is btnLogoPreventivo Then
                            cmbLogoPreventivo.Items.Add(NomeFile)
                            cmbLogoPreventivo.Text = NomeFile
                        ElseIf sender Is btnSfondoPreventivo Then
                            cmbSfondoPreventivo.Items.Add(NomeFile)
                            cmbSfondoPreventivo.Text = NomeFile
                        End If
                    Catch ex As Exception
                        MessageBox.Show(ConfigurazioniSoftware.DescrizioniInLingua(232), ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.Messages.Attenzione), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
            End If
        End With

        Logo.Dispose()
    End Sub



#Region "OGGETTI DIMENSIONI VARIABILI"
    ''' <summary>
    ''' Every control is created together with the form instance and is ReadOnly, so Form_Load,
    ''' ConfiguraOggetti and the handlers always refer to the same objects; they appear on screen
    ''' only once Form_Load adds them to a container.
    ''' </summary>
    Private ReadOnly panelWord As New Configurazioni.MyPanel
    Private ReadOnly lblWord As New Configurazioni.MyLabel
    Private ReadOnly lblTemplate As New Configurazioni.MyLabel
    Private ReadOnly lblLogoFirma As New Configurazioni.MyLabel
    Private ReadOnly cmbTemplate As New Configurazioni.MyComboBox
    Private ReadOnly cmbLogoFirma As New Configurazioni.MyComboBox
    Private ReadOnly btnLogoFirma As New Configurazioni.MyButton

    Private ReadOnly panelPrinter As New Configurazioni.MyPanel
    Private ReadOnly panelPrinter_Logo_Row1 As New Configurazioni.MyPanel
    Private ReadOnly panelPrinter_Logo_Row2 As New Configurazioni.MyPanel
    Private ReadOnly panelPrinter_Sfondo_Row1 As New Configurazioni.MyPanel
    Private ReadOnly panelPrinter_Sfondo_Row2 As New Configurazioni.MyPanel
    Private ReadOnly lblPrinter As New Configurazioni.MyLabel
    Private ReadOnly lblLogoPreventivo As New Configurazioni.MyLabel
    Private ReadOnly lblSfondoPreventivo As New Configurazioni.MyLabel
    Private ReadOnly optLogoPreventivo_Fattura As New Configurazioni.MyRadioButton
    Private ReadOnly optLogoPreventivo_Personalizzato As New Configurazioni.MyRadioButton
    Private ReadOnly optSfondoPreventivo_Fattura As New Configurazioni.MyRadioButton
    Private ReadOnly optSfondoPreventivo_Personalizzato As New Configurazioni.MyRadioButton
    Private ReadOnly cmbLogoPreventivo As New Configurazioni.MyComboBox
    Private ReadOnly cmbSfondoPreventivo As New Configurazioni.MyComboBox
    Private ReadOnly btnLogoPreventivo As New Configurazioni.MyButton
    Private ReadOnly btnSfondoPreventivo As New Configurazioni.MyButton
    Private ReadOnly lblIntestazionePrint As New Configurazioni.MyLabel
    Private ReadOnly chkIntestazionePrint As New Configurazioni.MyCheckBox

    'PIEDE PREVENTIVO
    Private ReadOnly panelPiedePreventivo As New Configurazioni.MyPanel
    Private ReadOnly panelPiedePreventivoAllineamento As New Configurazioni.MyPanel
    Private ReadOnly cmbPiedePreventivoTipo As New Configurazioni.MyComboBox
    Private ReadOnly lblPiedePreventivoAllineamento As New Configurazioni.MyLabel
    Private ReadOnly cmbPiedePreventivoAllineamento As New Configurazioni.MyComboBox
    Private ReadOnly panelPiedePreventivoFont As New Configurazioni.MyPanel
    Private ReadOnly lblPiedePreventivo As New Configurazioni.MyLabel
    Private ReadOnly lblPiedePreventivoFont As New Configurazioni.MyLabel
    Private ReadOnly txtPiedePreventivo As New Configurazioni.MyTextBox
    Private ReadOnly cmbPiedePreventivoFontNames As New Configurazioni.MyComboBox
    Private ReadOnly cmbPiedePreventivoFontSizes As New Configurazioni.MyComboBox
    Private ReadOnly panelPiedePreventivoImmagine As New Configurazioni.MyPanel
    Private ReadOnly cmbPiedePreventivoImmagine As New Configurazioni.MyComboBox
    Private ReadOnly btnPiedePreventivoImmagine As New Configurazioni.MyButton

    'PERCORSO
    Private ReadOnly lblPath As New Configurazioni.MyLabel
    Private ReadOnly txtPath As New Configurazioni.MyTextBox
    Private ReadOnly btnPath As New Configurazioni.MyButton

    Private ReadOnly btnOK As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton
#End Region

    Private ReadOnly FunzioniStringhe As New FormattaStringhe
    ''' <summary>
    ''' Provides TestaEsistenza, which each browse handler calls to check the logo folder before
    ''' copying.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New GestioneFiles

End Class
