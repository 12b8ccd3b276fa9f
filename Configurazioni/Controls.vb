' Builds the program's standard controls with preset fonts, colours and sizes taken from FontStd,
' HeightStd and the screen width factor in Constants. On its first activation, MyForm walks its
' nested panels and tab pages to apply backgrounds and to attach focus highlighting to text and
' combo boxes. MyBubbleBar and MyToolBar each hold a clock label that a timer refreshes.
' MyBubbleBar receives its navigation buttons later, through CreateMovingButtons. MyTextBox and
' MyNumericBox size themselves from length limits, and the numeric box filters keys and clamps its
' value when focus leaves.
Imports DevComponents.DotNetBar

Public Class MyForm : Inherits Metro.MetroForm
	''' <summary>
	''' The constructor binds this highlighter to the form, and Activated then turns it on for each
	''' text or combo box it finds.
	''' </summary>
	Private ReadOnly FormHighlighter As New MyHighlighter
	''' <summary>
	''' Set to True at the end of the first Activated pass, so later activations return at once and
	''' the control walk runs once per form instance.
	''' </summary>
	Private IsActivated As Boolean = False
	'----------------------------------------------------------------------------------------------------
	'Inizializzazione della form.
	'----------------------------------------------------------------------------------------------------
	Public Sub New()

		Me.FormBorderStyle = FormBorderStyle.None

		Me.BackColor = Color.GhostWhite

		Me.CaptionFont = FontStd.Form

		Me.ShowIcon = False
		Me.MaximizeBox = False
		Me.MinimizeBox = True
		Me.KeyPreview = True
		Me.BackgroundImageLayout = ImageLayout.Stretch

		' The binding is made here, before any activation, so that the SetHighlightOnFocus calls
		' in Activated act on this form.
		FormHighlighter.ContainerControl = Me
	End Sub
	'----------------------------------------------------------------------------------------------------
	'Il metodo Activated viene invocato solo quando la form viene attivata per la prima volta. 
	'----------------------------------------------------------------------------------------------------
	Private Sub MyForm_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated

		' The walk reaches fixed depths only. For a top-level MyTabControl it visits the children
		' of each of its child controls and up to two MyPanel levels below them. For a top-level
		' MyPanel it visits up to three panel levels. Controls nested deeper, or inside containers
		' of other types, get no background and no highlight.
		If IsActivated = True Then Exit Sub

		MyObjDefinition.SetBackground(Me)

		' Holds the focused text or combo box found during the walk; a later match overwrites an
		' earlier one.
		Dim PrimoControlloFiglio As Control = Nothing

		For Each PrimoControllo As Control In Me.Controls

			MyObjDefinition.SetBackground(PrimoControllo)

			If TypeOf PrimoControllo Is MyTabControl Then

				' The tab control's direct children are not passed to SetBackground; only their
				' contents are.
				For Each SecondoControllo As Control In CType(PrimoControllo, MyTabControl).Controls

					For Each TerzoControllo As Control In SecondoControllo.Controls

						MyObjDefinition.SetBackground(TerzoControllo)

						If TypeOf TerzoControllo Is MyPanel Then
							For Each QuartoControllo As Control In CType(TerzoControllo, MyPanel).Controls

								MyObjDefinition.SetBackground(QuartoControllo)

								If TypeOf QuartoControllo Is MyPanel Then
									For Each QuintoControllo As Control In CType(QuartoControllo, MyPanel).Controls
										MyObjDefinition.SetBackground(QuintoControllo)

										If TypeOf QuintoControllo Is MyTextBox OrElse TypeOf QuintoControllo Is MyComboBox Then
											FormHighlighter.SetHighlightOnFocus(QuintoControllo, True)
											If QuintoControllo.Focused = True Then PrimoControlloFiglio = QuintoControllo
										End If
									Next
									' Once a nested panel's contents are handled, the text/combo
									' check below is skipped, because the panel itself is neither.
									Continue For
								End If

								If TypeOf QuartoControllo Is MyTextBox OrElse TypeOf QuartoControllo Is MyComboBox Then
									FormHighlighter.SetHighlightOnFocus(QuartoControllo, True)
									If QuartoControllo.Focused = True Then PrimoControlloFiglio = QuartoControllo
								End If
							Next
							Continue For
						End If

						If TypeOf TerzoControllo Is MyTextBox OrElse TypeOf TerzoControllo Is MyComboBox Then
							FormHighlighter.SetHighlightOnFocus(TerzoControllo, True)
							If TerzoControllo.Focused = True Then PrimoControlloFiglio = TerzoControllo
						End If
					Next

				Next

				' The same skip applies at the top level, so a tab control is never treated as a
				' highlightable control.
				Continue For
			End If

			If TypeOf PrimoControllo Is MyPanel Then

				For Each SecondoControllo As Control In CType(PrimoControllo, MyPanel).Controls

					MyObjDefinition.SetBackground(SecondoControllo)

					If TypeOf SecondoControllo Is MyPanel Then

						For Each TerzoControllo As Control In CType(SecondoControllo, MyPanel).Controls
							MyObjDefinition.SetBackground(TerzoControllo)

							If TypeOf TerzoControllo Is MyPanel Then
								For Each QuartoControllo As Control In CType(TerzoControllo, MyPanel).Controls

									MyObjDefinition.SetBackground(QuartoControllo)

									If TypeOf QuartoControllo Is MyTextBox OrElse TypeOf QuartoControllo Is MyComboBox Then
										FormHighlighter.SetHighlightOnFocus(QuartoControllo, True)
										If QuartoControllo.Focused Then PrimoControlloFiglio = QuartoControllo
									End If
								Next
								Continue For
							End If

							If TypeOf TerzoControllo Is MyTextBox OrElse TypeOf TerzoControllo Is MyComboBox Then
								FormHighlighter.SetHighlightOnFocus(TerzoControllo, True)
								If TerzoControllo.Focused Then PrimoControlloFiglio = TerzoControllo
							End If

						Next

						Continue For
					End If

					If TypeOf SecondoControllo Is MyTextBox OrElse TypeOf SecondoControllo Is MyComboBox Then
						FormHighlighter.SetHighlightOnFocus(SecondoControllo, True)
						If SecondoControllo.Focused Then PrimoControlloFiglio = SecondoControllo
					End If

				Next

				Continue For
			End If

			' Only MyTextBox and MyComboBox, including subclasses such as MyNumericBox, get focus
			' highlighting.
			If TypeOf PrimoControllo Is MyTextBox OrElse TypeOf PrimoControllo Is MyComboBox Then
				FormHighlighter.SetHighlightOnFocus(PrimoControllo, True)
				If PrimoControllo.Focused Then PrimoControlloFiglio = PrimoControllo
			End If
		Next

		' If a registered control already had focus, its parent and then the control are focused
		' again, so the control ends up focused. If none had focus, focus is left alone.
		If Not PrimoControlloFiglio Is Nothing Then
			PrimoControlloFiglio.Parent.Focus()
			PrimoControlloFiglio.Focus()
		End If

		' Set only after the whole walk; an exception partway through leaves it False, so the next
		' activation runs the walk again.
		IsActivated = True
	End Sub

End Class
'----------------------------------------------------------------------------------------------------
'Menu
'----------------------------------------------------------------------------------------------------
Public Class MyMenu : Inherits ToolStrip
	Public Sub New()
		MyBase.New()
		' The menu font and hand cursor are the only changes from a plain ToolStrip.
		Me.Font = FontStd.Menu
		Me.Cursor = Cursors.Hand
	End Sub
End Class
'----------------------------------------------------------------------------------------------------
'Sub Menu 
'----------------------------------------------------------------------------------------------------
Public Class MyMenuSubMenu : Inherits ToolStripSplitButton
	''' <summary>
	''' An index set by calling code; this class only stores it, and the setter's equality check has
	''' the same effect as a plain assignment.
	''' </summary>
	Private m_IndiceDescrizione As Integer

	Public Sub New()
		Me.Font = FontStd.Menu
		Me.TextAlign = ContentAlignment.MiddleCenter
	End Sub

	Public Property IndiceDescrizione As Integer
		Get
			Return m_IndiceDescrizione
		End Get
		Set(value As Integer)
			If Not value = m_IndiceDescrizione Then
				m_IndiceDescrizione = value
			End If
		End Set
	End Property

	''' <summary>
	''' Clicking the button part also opens the dropdown, so the whole button acts like its arrow.
	''' </summary>
	Private Sub MyMenuSubMenu_Click(sender As Object, e As EventArgs) Handles Me.Click
		CType(sender, ToolStripSplitButton).ShowDropDown()
	End Sub
End Class
''' <summary>
''' Same font, alignment and index property as MyMenuSubMenu, but as a plain button with no
''' dropdown.
''' </summary>
Public Class MyMenuItem : Inherits ToolStripButton
	Private m_IndiceDescrizione As Integer

	Public Sub New()
		Me.Font = FontStd.Menu
		Me.TextAlign = ContentAlignment.MiddleCenter
	End Sub

	Public Property IndiceDescrizione As Integer
		Get
			Return m_IndiceDescrizione
		End Get
		Set(value As Integer)
			If Not value = m_IndiceDescrizione Then
				m_IndiceDescrizione = value
			End If
		End Set
	End Property
End Class
'----------------------------------------------------------------------------------------------------
'Oggetto ToolBar  (DevComponents.DotNetBar)
'----------------------------------------------------------------------------------------------------
Public Class MyBubbleBar : Inherits BubbleBar
	''' <summary>
	''' The single tab that holds buttons added by calling code; the constructor adds it to Tabs.
	''' </summary>
	Public ReadOnly MenuBarTab As New BubbleBarTab

	''' <summary>
	''' This panel, its own BubbleBar and that bar's tab host the five navigation buttons; they stay
	''' empty until CreateMovingButtons fills them.
	''' </summary>
	Private ReadOnly panelMuovi As New MyPanel
	Private ReadOnly MenuBarMuovi As New BubbleBar
	Private ReadOnly MenuBarMuoviTab As New BubbleBarTab

	Public ReadOnly tlbBtnPrimo As New MyBubbleBarButton
	Public ReadOnly tlbBtnPrecedente As New MyBubbleBarButton
	Public ReadOnly tlbBtnSuccessivo As New MyBubbleBarButton
	Public ReadOnly tlbBtnUltimo As New MyBubbleBarButton
	Public ReadOnly tlbBtnTrova As New MyBubbleBarButton

	''' <summary>
	''' The clock label, added to the bar's Controls at the end of the constructor; its width is
	''' fixed there from a measured sample text.
	''' </summary>
	Public ReadOnly ToolTip As New MyLabel
	''' <summary>
	''' Keeps the label in Tag, so the tick handler finds its target through the sender.
	''' </summary>
	Private ReadOnly Timer1 As New Timer

	Public Sub New()
		Me.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY"


		Me.Font = FontStd.Menu
		Me.Cursor = Cursors.Hand

		Me.Tabs.Add(MenuBarTab)
		Me.TooltipFont = FontStd.Form
		' The height of 48 equals the large image size, so enlarged buttons fit in the bar.
		Me.ImageSizeNormal = New Size(36, 36)
		Me.ImageSizeLarge = New Size(48, 48)
		Me.Height = 48
		Me.Dock = DockStyle.Top
		Me.TooltipOutlineColor = Color.Gray
		Me.TooltipTextColor = Color.White

		'---------------------------------------------
		'Imposta il Tooltip per vedere 
		'l'ora e la data 
		'---------------------------------------------
		AddHandler Timer1.Tick, AddressOf Timer1_Tick
		Timer1.Tag = ToolTip
		Timer1.Start()

		With ToolTip
			.Font = New Font("Trebuchet MS", 12, FontStyle.Bold, GraphicsUnit.Point)
			' The sample text has the same shape as the clock text, so measuring it reserves room
			' for a prefix plus date and time.
			.Text = "1234567890" & Space(3) & "-" & Space(3) & Now.ToShortDateString & Space(3) & Now.ToString("HH:mm:ss")
			.BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
			.BackgroundStyle.PaddingTop = 16
		End With

		' A temporary AutoSize Label with the same font and text is placed on a spare MyForm so it
		' takes its natural width, and 20 scaled pixels of margin are added. For example, a
		' measured width of 250 at factor 1.5 gives 250 + 30 = 280. Both objects are then
		' disposed.
		Dim lblForm As New MyForm
		Dim lblTemp As New Label
		lblForm.Controls.Add(lblTemp)
		With lblTemp
			.AutoSize = True
			.Font = ToolTip.Font
			.Text = ToolTip.Text
		End With
		With ToolTip
			.AutoSize = False
			.Width = lblTemp.Width + 20 * Constants.Screen.Width_FattoreMoltiplicativo
		End With
		lblForm.Controls.Remove(lblTemp)
		lblTemp.Dispose()
		lblForm.Dispose()
		' With AutoSize now False the measured width is kept while the text is cleared; the timer
		' ticks fill it in.
		ToolTip.Text = String.Empty

		Me.Controls.Add(ToolTip)
	End Sub

	''' <summary>
	''' Keeps whatever comes before the first three-spaces-and-dash as a prefix and rebuilds the
	''' date and time after it. For example, "ABC   -   old" becomes "ABC   -   " followed by the
	''' current date and time. If the marker is missing or at position 0 the text is cleared, so
	''' with no prefix the label shows only the date and time, three spaces apart.
	''' </summary>
	Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs)
		Try

			Dim Etichetta As MyLabel = CType(CType(sender, Timer).Tag, MyLabel)
			Dim Posizione As Integer = Etichetta.Text.IndexOf(Space(3) & "-")
			If Posizione > 0 Then
				Etichetta.Text = Etichetta.Text.Substring(0, Posizione) & Space(3) & "-" & Space(3)
			Else
				Etichetta.Text = String.Empty
			End If
			' While the label has no parent, only the prefix and separator remain, with no date or
			' time.
			If Etichetta.Parent IsNot Nothing Then
				With Etichetta
					.Text &= Now.ToShortDateString & Space(3) & Now.ToString("HH:mm:ss")
				End With
			End If
			Etichetta = Nothing

		Catch ex As Exception
			' Any failure in a tick stops and disposes the timer, so the clock stops updating for
			' the rest of the bar's life.
			Timer1.Stop()
			Timer1.Dispose()
		End Try
	End Sub

	'---------------------------------------------------------------------
	'La funzione viene richiamata dalla funzione che configura il software
	'---------------------------------------------------------------------
	Public Sub CreateMovingButtons(ByVal ConfigurazioniSoftware As ConfigurazioniSoftware)

		'---------------------------------------------------------------------
		'Crea il pannello per i bottoni di movimento
		'---------------------------------------------------------------------
		With panelMuovi
			' The panel sits at the bar's top-left corner and is as wide as five large images, one
			' per button: 48 × 5 = 240. Its height is 48 × 0.98 = 47.04, which becomes 47 on
			' conversion to Integer.
			.Left = 0
			.Top = 0
			.Height = Me.Height * 0.98
			.Width = Me.ImageSizeLarge.Width * 5
		End With
		Me.Controls.Add(panelMuovi)

		'---------------------------------------------------------------------
		'Crea la barra per i bottoni di movimento
		'---------------------------------------------------------------------
		With MenuBarMuovi
			.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY"
			.Font = Me.Font
			.Cursor = Me.Cursor
			.Tabs.Add(MenuBarMuoviTab)
			.TooltipFont = Me.TooltipFont
			.ImageSizeNormal = Me.ImageSizeNormal
			.ImageSizeLarge = Me.ImageSizeLarge
			' 47 × 0.9 = 42.3 becomes 42, leaving a small gap at the bottom of the panel.
			.Height = panelMuovi.Height * 0.9
			.Dock = DockStyle.Top
			.TooltipOutlineColor = Me.TooltipOutlineColor
			.TooltipTextColor = Me.TooltipTextColor
		End With
		panelMuovi.Controls.Add(MenuBarMuovi)

		'---------------------------------------------------------------------
		'Imposta i bottoni di movimento  
		'---------------------------------------------------------------------
		tlbBtnPrimo.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Primo)
		' Tooltips come from the language description table and images from the toolbar image
		' list, looked up by fixed uppercase keys. Buttons appear in the order they are added
		' here.
		tlbBtnPrimo.Image = ConfigurazioniSoftware.ToolbarImageList("PRIMO")
		MenuBarMuoviTab.Buttons.Add(tlbBtnPrimo)

		tlbBtnPrecedente.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Precedente)
		tlbBtnPrecedente.Image = ConfigurazioniSoftware.ToolbarImageList("PRECEDENTE")
		MenuBarMuoviTab.Buttons.Add(tlbBtnPrecedente)

		tlbBtnSuccessivo.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Successivo)
		tlbBtnSuccessivo.Image = ConfigurazioniSoftware.ToolbarImageList("SUCCESSIVO")
		MenuBarMuoviTab.Buttons.Add(tlbBtnSuccessivo)

		tlbBtnUltimo.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Ultimo)
		tlbBtnUltimo.Image = ConfigurazioniSoftware.ToolbarImageList("ULTIMO")
		MenuBarMuoviTab.Buttons.Add(tlbBtnUltimo)

		' The find tooltip also shows the search key in parentheses, using Key.Ricerca's ToString.
		tlbBtnTrova.TooltipText = ConfigurazioniSoftware.DescrizioniInLingua(ConfigurazioniSoftware.Constants.StandardDescriptions.Trova) & " (" & ConfigurazioniSoftware.Constants.Key.Ricerca.ToString & ")"
		tlbBtnTrova.Image = ConfigurazioniSoftware.ToolbarImageList("TROVA")
		MenuBarMuoviTab.Buttons.Add(tlbBtnTrova)

	End Sub

	''' <summary>
	''' Stops the clock timer before base disposal, so no tick fires against a disposed label.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			Timer1.Stop()
			Timer1.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub
End Class
''' <summary>
''' Adds nothing to BubbleButton; it only gives the program its own button type.
''' </summary>
Public Class MyBubbleBarButton : Inherits BubbleButton
	Public Sub New()

	End Sub
End Class
'----------------------------------------------------------------------------------------------------
'Oggetto ToolBar
'----------------------------------------------------------------------------------------------------
Public Class MyToolBar : Inherits ToolBar
	''' <summary>
	''' Uses the same clock-label, tick and width-measuring rules as MyBubbleBar, on a WinForms
	''' ToolBar, but without the label's top padding.
	''' </summary>
	Public ReadOnly ToolTip As New MyLabel
	Private ReadOnly Timer1 As New Timer

	Public Sub New()
		Me.Font = FontStd.Menu
		Me.Cursor = Cursors.Hand
		Me.BackColor = Color.GhostWhite

		'---------------------------------------------
		'Imposta il Tooltip per vedere 
		'l'ora e la data 
		'---------------------------------------------
		AddHandler Timer1.Tick, AddressOf Timer1_Tick
		Timer1.Tag = ToolTip
		Timer1.Start()

		With ToolTip
			.Font = New Font("Trebuchet MS", 12, FontStyle.Bold, GraphicsUnit.Point)
			.Text = "1234567890" & Space(3) & "-" & Space(3) & Now.ToShortDateString & Space(3) & Now.ToString("HH:mm:ss")
			.BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
		End With

		Dim lblForm As New MyForm
		Dim lblTemp As New Label
		lblForm.Controls.Add(lblTemp)
		With lblTemp
			.AutoSize = True
			.Font = ToolTip.Font
			.Text = ToolTip.Text
		End With
		With ToolTip
			.AutoSize = False
			.Width = lblTemp.Width + 20 * Constants.Screen.Width_FattoreMoltiplicativo
		End With
		lblForm.Controls.Remove(lblTemp)
		lblTemp.Dispose()
		lblForm.Dispose()
		ToolTip.Text = String.Empty

		Me.Controls.Add(ToolTip)
	End Sub

	Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs)
		Try
			Dim Etichetta As MyLabel = CType(CType(sender, Timer).Tag, MyLabel)
			Dim Posizione As Integer = Etichetta.Text.IndexOf(Space(3) & "-")
			If Posizione > 0 Then
				Etichetta.Text = Etichetta.Text.Substring(0, Posizione) & Space(3) & "-" & Space(3)
			Else
				Etichetta.Text = String.Empty
			End If
			If Etichetta.Parent IsNot Nothing Then
				With Etichetta
					.Text &= Now.ToShortDateString & Space(3) & Now.ToString("HH:mm:ss")
				End With
			End If
			Etichetta = Nothing
		Catch ex As Exception
			Timer1.Stop()
			Timer1.Dispose()
		End Try
	End Sub

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			Timer1.Stop()
			Timer1.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

End Class
Public Class MyToolBarButton : Inherits ToolBarButton
	Private m_IndiceDescrizione As Integer

	Public Sub New()
		' Every instance starts as a push button; the index property works as in the menu items.
		Me.Style = ToolBarButtonStyle.PushButton
	End Sub

	Public Property IndiceDescrizione As Integer
		Get
			Return m_IndiceDescrizione
		End Get
		Set(value As Integer)
			If Not value = m_IndiceDescrizione Then
				m_IndiceDescrizione = value
			End If
		End Set
	End Property
End Class
'----------------------------------------------------------------------------------------------------
'Label
'----------------------------------------------------------------------------------------------------
Public Class MyLabel : Inherits DevComponents.DotNetBar.Controls.ReflectionLabel


	Private m_IndiceDescrizione As Integer
	Private m_PosizioneRiga As Integer
	Private m_PosizioneColonna As Integer
	''' <summary>
	''' Defaults to True; this class only stores the flag.
	''' </summary>
	Private m_IsMultiLine As Boolean = True

	Public Sub New()
		Me.AutoSize = True
		Me.Text = String.Empty
		Me.Font = FontStd.Label
		' TabStop is False so keyboard navigation skips labels.
		Me.TabStop = False


		Me.BackgroundStyle.TextAlignment = eStyleTextAlignment.Center
		Me.BackgroundStyle.CornerType = eCornerType.Rounded
		Me.BackgroundStyle.BackColorGradientAngle = 45
		Me.BackgroundStyle.BackColor = Color.Lavender
		Me.BackgroundStyle.TextColor = Color.MediumBlue
		' Uses the text-box height so labels line up with the text boxes beside them.
		Me.Height = HeightStd.TextBox

		' Turns off ReflectionLabel's mirrored reflection so the label draws as an ordinary label.
		Me.ReflectionEnabled = False
	End Sub


	Public Property IndiceDescrizione As Integer
		Get
			Return m_IndiceDescrizione
		End Get
		Set(value As Integer)
			m_IndiceDescrizione = value
		End Set
	End Property

	Public Property PosizioneRiga As Integer
		Get
			Return m_PosizioneRiga
		End Get
		Set(value As Integer)
			m_PosizioneRiga = value
		End Set
	End Property

	Public Property PosizioneColonna As Integer
		Get
			Return m_PosizioneColonna
		End Get
		Set(value As Integer)
			m_PosizioneColonna = value
		End Set
	End Property

	Public Property IsMultiLine As Boolean
		Get
			Return m_IsMultiLine
		End Get
		Set(value As Boolean)
			m_IsMultiLine = value
		End Set
	End Property

End Class
'----------------------------------------------------------------------------------------------------
'Numeric Box
'----------------------------------------------------------------------------------------------------
Public Class MyNumericBox : Inherits MyTextBox
	Private m_Maximum As Double
	Private m_Minimum As Double
	Private m_DecimalPlaces As Integer
	''' <summary>
	''' Set by KeyDown and read by the KeyPress that follows for the same key. It is True only for
	''' top-row or keypad digits and Backspace.
	''' </summary>
	Private AccettaChar As Boolean

	Public Sub New()
		Me.TextAlign = HorizontalAlignment.Right
	End Sub

	''' <summary>
	''' Max and Min are Integers even though the limits are Double. Comparing an Integer with
	''' Nothing compares it with 0, so a zero argument leaves that limit unchanged. Width is
	''' (characters in Max + decimals) × 9 scaled pixels, at least 40. At factor 1, Max 1000 with 2
	''' decimals gives (4 + 2) × 9 = 54, and Max 5 gives 9, which is raised to 40.
	''' </summary>
	Public Sub Definisci_Limiti(Optional ByVal Max As Integer = 0, Optional ByVal Min As Integer = 0, Optional ByVal Decimali As Integer = 0)

		If Max <> Nothing Then Me.Maximum = Max
		If Min <> Nothing Then Me.Minimum = Min
		Me.DecimalPlaces = Decimali

		Me.Width = (Max.ToString.Length + Decimali) * 9 * Constants.Screen.Width_FattoreMoltiplicativo
		If Me.Width < 40 * Constants.Screen.Width_FattoreMoltiplicativo Then Me.Width = 40 * Constants.Screen.Width_FattoreMoltiplicativo
	End Sub

	Public Property Maximum As Double
		Get
			Return m_Maximum
		End Get
		Set(value As Double)
			If Not value = m_Maximum Then m_Maximum = value
		End Set
	End Property

	Public Property Minimum As Double
		Get
			Return m_Minimum
		End Get
		Set(value As Double)
			If Not value = m_Minimum Then m_Minimum = value
		End Set
	End Property

	Public Property DecimalPlaces As Integer
		Get
			Return m_DecimalPlaces
		End Get
		Set(value As Integer)
			If Not value = m_DecimalPlaces Then m_DecimalPlaces = value
		End Set
	End Property

	''' <summary>
	''' KeyDown runs before KeyPress, so the flag set here decides whether KeyPress keeps the
	''' character.
	''' </summary>
	Private Sub MyNumericBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
		AccettaChar = True
		With e
			If Not (.KeyCode >= Keys.D0 AndAlso .KeyCode <= Keys.D9) AndAlso Not (.KeyCode >= Keys.NumPad0 AndAlso .KeyCode <= Keys.NumPad9) AndAlso Not .KeyCode = Keys.Back Then
				AccettaChar = False
			End If
		End With
	End Sub

	Private Sub MyNumericBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress

		Dim Testo As String = Me.Text.ToString
		' Comma and period bypass the flag. They are rejected when no decimals are allowed or when
		' the text already has either separator. Otherwise they are changed to the culture's
		' currency decimal separator; for example, typing "." where that separator is "," inserts
		' ",".
		Select Case e.KeyChar

			Case ","c, "."c

				If Me.DecimalPlaces = 0 Then
					e.KeyChar = String.Empty
				Else
					If Testo.Contains(",") OrElse Testo.Contains(".") Then
						e.KeyChar = String.Empty
					Else
						If System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator = "," Then
							If e.KeyChar = "."c Then e.KeyChar = ","c
						Else
							If e.KeyChar = ","c Then e.KeyChar = "."c
						End If
					End If
				End If

			' Any other character is dropped unless KeyDown accepted its key.
			Case Else
				If Not AccettaChar Then
					e.KeyChar = String.Empty
					Exit Sub
				End If

		End Select

		' Checks the text before this key is inserted, and only when nothing is selected and the
		' key is not Backspace; once the value already exceeds Maximum, further characters are
		' refused. For example, with Maximum 100 the text "99" still accepts a third digit, giving
		' 999, which LostFocus later clamps to 100.
		If Not Me.Text.Length = 0 AndAlso Not e.KeyChar = vbBack AndAlso Me.SelectionLength = 0 Then
			If IsNumeric(Me.Text) AndAlso Convert.ToDouble(Me.Text) > Me.Maximum Then e.KeyChar = String.Empty
		End If

	End Sub

	''' <summary>
	''' When focus leaves, empty text stays empty and non-numeric text becomes Minimum. Out-of-range
	''' values are clamped to Maximum or Minimum without rounding. Other values are rounded to
	''' DecimalPlaces using Math.Round's default round-half-to-even rule, so 2.5 with 0 places
	''' becomes 2.
	''' </summary>
	Private Sub MyNumericBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LostFocus
		If Not Me.Text.Length = 0 Then
			If Not IsNumeric(Me.Text) Then
				Me.Text = Me.Minimum.ToString
			Else
				If Convert.ToDouble(Me.Text) > Me.Maximum Then
					Me.Text = Me.Maximum.ToString
				ElseIf Convert.ToDouble(Me.Text) < Me.Minimum Then
					Me.Text = Me.Minimum.ToString
				Else
					Me.Text = Math.Round(Convert.ToDouble(Me.Text), DecimalPlaces).ToString
				End If
			End If
		End If
	End Sub

End Class
'----------------------------------------------------------------------------------------------------
'TextBox
'----------------------------------------------------------------------------------------------------
Public Class MyTextBox : Inherits DevComponents.DotNetBar.Controls.TextBoxX
	Private m_DataField As String
	Private m_PosizioneRiga As Integer
	Private m_PosizioneColonna As Integer
	Private m_IndiceMsg As Integer
	''' <summary>
	''' The associated label, set by calling code; this class only stores it.
	''' </summary>
	Private _lblControlReference As MyLabel


	Public Sub New()
		Me.AutoSize = False

		Me.Font = FontStd.TextBox

		Me.Height = HeightStd.TextBox

		Me.BackColor = Color.White

		Me.Cursor = Cursors.Hand
	End Sub

	''' <summary>
	''' A value of 0 or less does nothing, so MaxLength and Width keep their current values. Width
	''' is 8 scaled pixels per character, kept between 30 and 750 scaled pixels. At factor 1, 10
	''' gives 80, 2 gives 16 raised to 30, and 200 gives 1600 cut to 750.
	''' </summary>
	Public Sub Definisci_MaxLenght(Optional ByVal MaxLenght As Integer = 0)
		If MaxLenght > 0 Then

			Me.MaxLength = MaxLenght

			Me.Width = MaxLenght * 8 * Constants.Screen.Width_FattoreMoltiplicativo
			If Me.Width < 30 * Constants.Screen.Width_FattoreMoltiplicativo Then
				Me.Width = 30 * Constants.Screen.Width_FattoreMoltiplicativo
			ElseIf Me.Width > 750 * Constants.Screen.Width_FattoreMoltiplicativo Then
				Me.Width = 750 * Constants.Screen.Width_FattoreMoltiplicativo
			End If
		End If
	End Sub

	Public Property DataField As String
		Get
			Return m_DataField
		End Get
		Set(value As String)
			If Not value = m_DataField Then m_DataField = value
		End Set
	End Property

	Public Property PosizioneRiga As Integer
		Get
			Return m_PosizioneRiga
		End Get
		Set(value As Integer)
			m_PosizioneRiga = value
		End Set
	End Property


	Public Property PosizioneColonna As Integer
		Get
			Return m_PosizioneColonna
		End Get
		Set(value As Integer)
			m_PosizioneColonna = value
		End Set
	End Property

	Public Property IndiceMsg As Integer
		Get
			Return m_IndiceMsg
		End Get
		Set(value As Integer)
			m_IndiceMsg = value
		End Set
	End Property

	Public Property lblControlReference As MyLabel
		Get
			Return _lblControlReference
		End Get
		Set(value As MyLabel)
			_lblControlReference = value
		End Set
	End Property


	''' <summary>
	''' Click and GotFocus both call MyGotFocus; its guard on objActiveControl makes the work happen
	''' once per entry into the box.
	''' </summary>
	Private Sub MyTextBox_Click(sender As Object, e As EventArgs) Handles Me.Click
		MyGotFocus()
	End Sub

	Private Sub MyTextBox_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
		MyGotFocus()
	End Sub

	''' <summary>
	''' objActiveControl is shared state naming the control being edited. On entry this box records
	''' itself and its current text as OldValue, then selects all its text. A later click in the
	''' same box finds itself already recorded, so the selection made by the click is kept and
	''' OldValue stays as it was on entry.
	''' </summary>
	Private Sub MyGotFocus()

		If Not objActiveControl.Oggetto Is Me Then
			objActiveControl.Oggetto = Me
			objActiveControl.OldValue = Me.Text
			Me.SelectAll()
		End If

	End Sub

End Class
