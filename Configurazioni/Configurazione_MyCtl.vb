' Defines the program's customised WinForms controls and grid columns, each applying shared fonts,
' sizes and themes from MyObjDefinition and carrying PosizioneRiga/PosizioneColonna layout slots
' for whatever code arranges the form. Text-like controls (combo box, date box, check box) report
' themselves through MyObjDefinition.objActiveControl when the user reaches them, storing the
' control and its value at that moment in OldValue. MyLink_NoData works on a linked MyDateBox,
' blanking it through a custom format that the date box resets on its next value change.
' MyDataGrid handles typing, range clamping, check toggling, file picking, file opening and row
' deletion according to the type of the current column. MyDataGridTextColumn adds its own length,
' lock, alignment and visibility settings to the grid column.
#Region " Imports "
Imports System.Windows.Forms
Imports System.Drawing
Imports C1.Win.C1TrueDBGrid
Imports System.ComponentModel
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports FunzioniComuni
Imports System.IO
#End Region

''' <summary>
''' Month calendar that uses the shared calendar font and starts weeks on Monday; PosizioneRiga is
''' only stored for layout code.
''' </summary>
Public Class MyMonthCalendar
    Inherits System.Windows.Forms.MonthCalendar

#Region "Properties"
    Private m_PosizioneRiga As Integer
#End Region

#Region "Constructor"
    Sub New()
        Font = MyObjDefinition.FontStd.MonthCalendar
        Cursor = Cursors.Hand
        FirstDayOfWeek = Day.Monday
    End Sub
#End Region

#Region "Procedure"
    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            ' Assigning only when the value differs has the same result as a plain assignment; the
            ' same pattern recurs in most setters below.
            If value <> m_PosizioneRiga Then
                m_PosizioneRiga = value
            End If
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Combo box that reports itself as the active control when focused or clicked, and ignores the
''' mouse wheel so scrolling the form cannot change its selection.
''' </summary>
Public Class MyComboBox
    Inherits DevComponents.DotNetBar.Controls.ComboBoxEx

#Region "Properties"
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
    Private m_IndiceMsg As Integer
    Private m_DataField As String
#End Region

#Region "Constructor"
    Sub New()
        AutoSize = False
        Font = MyObjDefinition.FontStd.ComboBox
        Cursor = Cursors.Hand
        ' Owner-draw variable lets the list items be drawn with their own heights.
        DrawMode = DrawMode.OwnerDrawVariable
        Style = 5
    End Sub
#End Region

#Region "Procedure"
    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneRiga Then
                m_PosizioneRiga = value
            End If
        End Set
    End Property
    Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneColonna Then
                m_PosizioneColonna = value
            End If
        End Set
    End Property
    Property IndiceMsg() As Integer
        Get
            Return m_IndiceMsg
        End Get
        Set(ByVal value As Integer)
            If value <> m_IndiceMsg Then
                m_IndiceMsg = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Sizes the combo to a character count: width is MaxLenght × 8 × the screen width factor,
    ''' clamped to 90..350 times that factor. With factor 1, 5 gives 40 and becomes 90, 20 gives
    ''' 160, and 50 gives 400 and becomes 350. Zero or a negative value leaves MaxLength and Width
    ''' unchanged.
    ''' </summary>
    Sub Definisci_MaxLenght(Optional ByVal MaxLenght As Integer = 0)
        If MaxLenght > 0 Then
            Me.MaxLength = MaxLenght
            Me.Width = MaxLenght * 8 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo
            If Me.Width < 90 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo Then
                Me.Width = 90 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo
            ElseIf Me.Width > 350 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo Then
                Me.Width = 350 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo
            End If
        End If
    End Sub
    Property DataField() As String
        Get
            Return m_DataField
        End Get
        Set(ByVal value As String)
            If value <> m_DataField Then
                m_DataField = value
            End If
        End Set
    End Property
#End Region

#Region "Events"
    ''' <summary>
    ''' Click and GotFocus both route to MyGotFocus, whose guard makes the second of the two calls
    ''' do nothing.
    ''' </summary>
    Private Sub MyComboBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        MyGotFocus()
    End Sub
    Private Sub MyComboBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        MyGotFocus()
    End Sub
    ''' <summary>
    ''' OldValue is captured only when the control first becomes active, so later clicks while
    ''' editing do not overwrite it with text that has already been changed. SelectAll likewise runs
    ''' only on that first activation, so a click inside the text does not keep reselecting
    ''' everything.
    ''' </summary>
    Private Sub MyGotFocus()
        '--- Se il controllo attivo non è il corrente ('Oggetto') ...
        If Not MyObjDefinition.objActiveControl.Oggetto Is Me Then
            '--- Assegna a 'Oggetto' il nuovo controllo selezionato ...
            MyObjDefinition.objActiveControl.Oggetto = Me
            MyObjDefinition.objActiveControl.OldValue = Me.Text
            '--- Seleziona tutto il contenuto della casella di testo del controllo appena selezionato ...
            Me.SelectAll()
        End If
    End Sub
    ''' <summary>
    ''' WinForms passes HandledMouseEventArgs to MouseWheel; marking it handled stops the base
    ''' control from changing the selected item.
    ''' </summary>
    Private Sub MyComboBox_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Dim ea As HandledMouseEventArgs = e
        ea.Handled = True
    End Sub
#End Region

End Class

''' <summary>
''' Check box drawn as a bare square whose side matches the height of a standard label, so it lines
''' up with label rows.
''' </summary>
Public Class MyCheckBox
    Inherits CheckBox

#Region "Properties"
    ''' <summary>
    ''' Side length of the square used both for the control size and for the painted box.
    ''' </summary>
    Private MyHeight As Integer = 0
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
    Private m_DataField As String
#End Region

#Region "Constructor"
    Sub New()
        ' A temporary MyLabel holding sample text is created only to read the height a label gets;
        ' that height sizes the square.
        Dim m_lbl = New MyLabel()
        m_lbl.Text = "ABC"
        MyHeight = m_lbl.Height
        AutoSize = False
        Font = MyObjDefinition.FontStd.CheckBox
        Me.Width = MyHeight
        Me.Height = MyHeight
    End Sub
#End Region

#Region "Events"
    ''' <summary>
    ''' Draws only the check glyph: after the base paint, the whole surface is cleared to BackColor,
    ''' so no caption or focus rectangle remains visible.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.Clear(Me.BackColor)
        '--- Disegna il controllo (senza linee rettangolari) ...
        Dim rc As New Rectangle(New Point(0, 1), New Size(MyHeight, MyHeight))
        ControlPaint.DrawCheckBox(e.Graphics, rc, IIf(Checked, ButtonState.Checked, ButtonState.Normal))
    End Sub
#End Region

#Region "Procedure"
    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneRiga Then
                m_PosizioneRiga = value
            End If
        End Set
    End Property
    Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneColonna Then
                m_PosizioneColonna = value
            End If
        End Set
    End Property
    Property DataField() As String
        Get
            Return m_DataField
        End Get
        Set(ByVal value As String)
            If value <> m_DataField Then
                m_DataField = value
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Unlike the other controls this sets the active control on every click, without checking
    ''' whether it already was active, and records the check state after the click as text.
    ''' </summary>
    Private Sub MyCheckBox_Click(sender As Object, e As EventArgs) Handles Me.Click
        MyObjDefinition.objActiveControl.Oggetto = Me
        MyObjDefinition.objActiveControl.OldValue = Checked.ToString
    End Sub

End Class

''' <summary>
''' Themed radio button that takes the shared theme and check colour in place of the theme's own
''' check colour; IndiceDescrizione and the positions are only stored.
''' </summary>
Public Class MyRadioButton
    Inherits VIBlend.WinForms.Controls.vRadioButton

#Region "Properties"
    Private m_IndiceDescrizione As Integer
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
#End Region

#Region "Constructor"
    Sub New()
        MyBase.New()
        AutoSize = True
        Font = MyObjDefinition.FontStd.RadioButton
        TextAlign = ContentAlignment.TopLeft
        Cursor = Cursors.Hand
        Theme = MyObjDefinition.vTheme
        ' Must be False for the CheckMarkColor assignment that follows to be used instead of the
        ' theme colours.
        UseThemeCheckMarkColors = False
        CheckMarkColor = MyObjDefinition.ChechedStandardColor
    End Sub
#End Region

#Region "Procedure"
    Property IndiceDescrizione() As Integer
        Get
            Return m_IndiceDescrizione
        End Get
        Set(ByVal value As Integer)
            If value <> m_IndiceDescrizione Then
                m_IndiceDescrizione = value
            End If
        End Set
    End Property
    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneRiga Then
                m_PosizioneRiga = value
            End If
        End Set
    End Property
    Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneColonna Then
                m_PosizioneColonna = value
            End If
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Date picker in short format that reports itself as active on focus or click and raises
''' TextChanged on every value change. A linked MyLink_NoData can blank it; the ValueChanged handler
''' brings the date format back.
''' </summary>
Public Class MyDateBox
    Inherits DateTimePicker

#Region "Properties"
    Private m_DataField As String
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
    Private m_IndiceMsg As Integer
#End Region

#Region "Constructor"
    Sub New()
        AutoSize = False
        Font = MyObjDefinition.FontStd.TextBox
        BackColor = Color.White
        Cursor = Cursors.Hand
        CalendarFont = MyObjDefinition.FontStd.TextBox
        Format = DateTimePickerFormat.Short
        Width = 90 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo
    End Sub
#End Region

    ' Come il DateTimePicker di .NET Framework, un cambio di Value fa anche TextChanged (quello di
    ' Mono no): GenerazioneDaDdt ricostruisce l'elenco su TextChanged.
    Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
        ' The base call raises ValueChanged first, so the handler below has already restored
        ' CustomFormat when TextChanged is raised.
        MyBase.OnValueChanged(eventargs)
        OnTextChanged(eventargs)
    End Sub

#Region "Procedure"
    Property DataField() As String
        Get
            Return m_DataField
        End Get
        Set(ByVal value As String)
            If value <> m_DataField Then
                m_DataField = value
            End If
        End Set
    End Property
    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneRiga Then
                m_PosizioneRiga = value
            End If
        End Set
    End Property
    Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneColonna Then
                m_PosizioneColonna = value
            End If
        End Set
    End Property
    Property IndiceMsg() As Integer
        Get
            Return m_IndiceMsg
        End Get
        Set(ByVal value As Integer)
            If value <> m_IndiceMsg Then
                m_IndiceMsg = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Date-and-time format string offered to callers; this control itself only uses dd/MM/yyyy.
    ''' </summary>
    Public ReadOnly Property DateTimeFormat As String
        Get
            Return "dd/MM/yyyy  HH:mm"
        End Get
    End Property
    ''' <summary>
    ''' Custom format that MyLink_NoData applies to show the box as empty; it holds no date pattern,
    ''' so the picker shows that literal text.
    ''' </summary>
    Public ReadOnly Property NoDataValue As String
        Get
            Return " - "
        End Get
    End Property
#End Region

#Region "Events"
    Private Sub MyDateBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        MyGotFocus()
    End Sub
    Private Sub MyDateBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        MyGotFocus()
    End Sub
    ''' <summary>
    ''' Same first-activation guard as the combo box: OldValue keeps the text from when the user
    ''' reached the box, not from later clicks.
    ''' </summary>
    Private Sub MyGotFocus()
        '--- Se il controllo attivo non è il corrente ('Oggetto') ...
        If Not MyObjDefinition.objActiveControl.Oggetto Is Me Then
            '--- Assegna a 'Oggetto' il nuovo controllo selezionato ...
            MyObjDefinition.objActiveControl.Oggetto = Me
            MyObjDefinition.objActiveControl.OldValue = Me.Text
        End If
    End Sub

    ''' <summary>
    ''' CustomFormat only takes effect when Format is Custom, which happens after MyLink_NoData
    ''' blanks the box; choosing a new date then replaces the blank text with the date again while
    ''' Format stays Custom.
    ''' </summary>
    Private Sub MyDateBox_ValueChanged(sender As Object, e As EventArgs) Handles Me.ValueChanged
        Me.CustomFormat = "dd/MM/yyyy"
    End Sub
#End Region

End Class

''' <summary>
''' Link labelled "Cancella Data" that blanks the MyDateBox held in txtControlData when clicked.
''' </summary>
Public Class MyLink_NoData
    Inherits LinkLabel

#Region "Properties"
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
#End Region

#Region "Constructor"
    Sub New()
        MyBase.New()
        AutoSize = True
        Text = "Cancella Data"
        Font = MyObjDefinition.FontStd.Label
        TextAlign = ContentAlignment.TopLeft
        LinkBehavior = LinkBehavior.HoverUnderline
    End Sub
#End Region

#Region "Procedure"
    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneRiga Then
                m_PosizioneRiga = value
            End If
        End Set
    End Property
    Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneColonna Then
                m_PosizioneColonna = value
            End If
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' txtControlData must be assigned before the link is clicked, since the handler reads it
    ''' without a check. Setting Format to Custom with NoDataValue hides the date without removing
    ''' the picker's Value, which still holds a date.
    ''' </summary>
    Private Sub MyLink_NoData_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles Me.LinkClicked
        '--- Annulla il valore nella text box data ...
        txtControlData.Text = String.Empty
        '--- Cambio il formato del txtControl per visualizzare come campo vuoto ...
        txtControlData.Format = DateTimePickerFormat.Custom
        txtControlData.CustomFormat = txtControlData.NoDataValue
    End Sub

    Private _txtControlData As MyDateBox
    Public Property txtControlData() As MyDateBox
        Get
            Return _txtControlData
        End Get
        Set(ByVal value As MyDateBox)
            _txtControlData = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Themed button with the shared size, rounded corners and wrapping text; txtControlReference lets
''' a handler find the text box the button belongs to.
''' </summary>
Public Class MyButton
    Inherits VIBlend.WinForms.Controls.vButton

#Region "Properties"
    Private m_IndiceDescrizione As Integer
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
#End Region

#Region "Constructor"
    Sub New()
        MyBase.New()
        ' With AutoSize on, the fixed Height and Width set next may be adjusted by the control to
        ' fit its text.
        AutoSize = True
        Font = MyObjDefinition.FontStd.Button
        Height = MyObjDefinition.HeightStd.Button
        Width = MyObjDefinition.WidthStd.Button
        Cursor = Cursors.Hand
        AutoEllipsis = True
        TextWrap = True
        Theme = MyObjDefinition.vTheme
        RoundedCornersRadius = MyObjDefinition.vRoundedCornersRadius
    End Sub
#End Region

#Region "Procedure"
    Property IndiceDescrizione() As Integer
        Get
            Return m_IndiceDescrizione
        End Get
        Set(ByVal value As Integer)
            m_IndiceDescrizione = value
        End Set
    End Property
    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            m_PosizioneRiga = value
        End Set
    End Property
    Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get
        Set(ByVal value As Integer)
            m_PosizioneColonna = value
        End Set
    End Property
    Private _txtControlReference As MyTextBox
    Public Property txtControlReference() As MyTextBox
        Get
            Return _txtControlReference
        End Get
        Set(ByVal value As MyTextBox)
            _txtControlReference = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' DotNetBar button with the shared font, height and renderer; txtControlReference plays the same
''' role as in MyButton.
''' </summary>
Public Class MyButtonNew
    Inherits DevComponents.DotNetBar.ButtonX

#Region "Properties"
    Private m_IndiceDescrizione As Integer
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer

#End Region

#Region "Constructor"
    Sub New()
        '--- Inizio: Modifiche per usare il dotnetBar2 (fatto ad aprile 2012) ...
        AutoSize = True
        Font = MyObjDefinition.FontStd.Button
        Height = MyObjDefinition.HeightStd.Button
        Cursor = Cursors.Hand
        ' Custom render mode is paired with the shared Renderer set below; the existing note says
        ' other modes draw the text reversed.
        RenderMode = DevComponents.DotNetBar.eRenderMode.Custom  '--- Con altri modi di renderizzare i button vengono con il testo inverso (da sinistra a destra) 
        '--- Fine modifiche ...
        Renderer = MyObjDefinition.RendererStyle
    End Sub
#End Region

#Region "Procedure"
    Property IndiceDescrizione() As Integer
        Get
            Return m_IndiceDescrizione
        End Get
        Set(ByVal value As Integer)
            m_IndiceDescrizione = value
        End Set
    End Property
    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            m_PosizioneRiga = value
        End Set
    End Property
    Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get
        Set(ByVal value As Integer)
            m_PosizioneColonna = value
        End Set
    End Property
    Private _txtControlReference As MyTextBox
    Public Property txtControlReference() As MyTextBox
        Get
            Return _txtControlReference
        End Get
        Set(ByVal value As MyTextBox)
            _txtControlReference = value
        End Set
    End Property
#End Region


End Class

''' <summary>
''' Colour picker button sized to 8% of the screen width and drawn green with white text.
''' </summary>
Public Class MyButtonColor
    Inherits DevComponents.DotNetBar.ColorPickerButton

#Region "Properties"

    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
#End Region

#Region "Constructor"
    Sub New()
        '--- Inizio: Modifiche per usare il dotnetBar2 (fatto ad aprile 2012) ...
        Font = MyObjDefinition.FontStd.Button
        Height = MyObjDefinition.HeightStd.Button
        Cursor = Cursors.Hand
        ' The Double product is converted to Integer on assignment; on a 1920-pixel-wide screen
        ' 153.6 becomes 154.
        Width = My.Computer.Screen.Bounds.Width * 0.08
        AutoExpandOnClick = True
        RenderMode = DevComponents.DotNetBar.eRenderMode.Custom  '--- Con altri modi di renderizzare i button vengono con il testo inverso (da sinistra a destra) 
        BackColor = Color.Green
        ForeColor = Color.White
        ' CustomizeBackground is set together with BackColor, so both colour settings are green.
        ColorScheme.CustomizeBackground = Color.Green
        '--- Fine modifiche ...
    End Sub
#End Region

#Region "Procedure"

    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            m_PosizioneRiga = value
        End Set
    End Property
    Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get
        Set(ByVal value As Integer)
            m_PosizioneColonna = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Non-scrolling tree without lines or plus/minus signs, used as a checklist: nodes flip between
''' the "ON" and "OFF" images on a left click.
''' </summary>
Public Class MyTreeViewCheck
    Inherits TreeView

#Region "Properties"
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
    Private m_DataField As String
    ''' <summary>
    ''' Stored only; nothing in this class reads it.
    ''' </summary>
    Private m_MaxVisibleNodes As Integer
#End Region

#Region "Constructor"
    Sub New()
        AutoSize = False
        Font = MyObjDefinition.FontStd.TreeView
        BorderStyle = BorderStyle.Fixed3D
        ShowPlusMinus = False
        ShowRootLines = False
        Scrollable = False
        Cursor = Cursors.Hand
    End Sub
#End Region

#Region "Procedure"
    Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneRiga Then
                m_PosizioneRiga = value
            End If
        End Set
    End Property
    Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get
        Set(ByVal value As Integer)
            If value <> m_PosizioneColonna Then
                m_PosizioneColonna = value
            End If
        End Set
    End Property
    Property DataField() As String
        Get
            Return m_DataField
        End Get
        Set(ByVal value As String)
            If value <> m_DataField Then
                m_DataField = value
            End If
        End Set
    End Property
    Property MaxVisibleNodes() As Integer
        Get
            Return m_MaxVisibleNodes
        End Get
        Set(ByVal value As Integer)
            If value <> m_MaxVisibleNodes Then
                m_MaxVisibleNodes = value
            End If
        End Set
    End Property
#End Region

#Region "Events"
    Private Sub MyTreeViewCheck_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Me.NodeMouseClick
        ' Toggling only happens when an ImageList is attached, since the keys name images in it.
        ' Nodes whose ImageKey is neither "ON" nor "OFF" are left unchanged.
        If Not ImageList Is Nothing Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim NodeSelezionato As TreeNode = e.Node
                If NodeSelezionato.ImageKey = "OFF" Then
                    NodeSelezionato.ImageKey = "ON"
                    ' SelectedImageKey is kept equal to ImageKey so the selected node does not
                    ' show a different image from its state.
                    NodeSelezionato.SelectedImageKey = "ON"
                ElseIf NodeSelezionato.ImageKey = "ON" Then
                    NodeSelezionato.ImageKey = "OFF"
                    NodeSelezionato.SelectedImageKey = "OFF"
                End If
                NodeSelezionato = Nothing
            End If
        End If
    End Sub
#End Region

End Class

''' <summary>
''' Tree node that starts in the "OFF" state that MyTreeViewCheck toggles; IndiceDescrizione is only
''' stored.
''' </summary>
Public Class MyTreeViewNodeCheck
    Inherits TreeNode

#Region "Properties"
    Private _IndiceDescrizione As Integer
#End Region

#Region "Constructor"

    Sub New()
        ImageKey = "OFF"
        SelectedImageKey = "OFF"
    End Sub

#End Region

#Region "Procedure"
    Public Property IndiceDescrizione() As Integer
        Get
            Return _IndiceDescrizione
        End Get
        Set(ByVal value As Integer)
            If value <> _IndiceDescrizione Then
                _IndiceDescrizione = value
            End If
        End Set
    End Property
#End Region

End Class

''' <summary>
''' True DBGrid with alternating row colours, add-new rows and grid-style Tab navigation. Its
''' handlers act on the type of the current column: numeric columns filter keys and clamp values,
''' text columns cap their length, and button clicks toggle checks, pick or open files, or delete
''' the row.
''' </summary>
Public Class MyDataGrid
    Inherits C1TrueDBGrid

#Region "Property"
    ''' <summary>
    ''' File helper used to test whether a file already exists before copying or opening it.
    ''' </summary>
    Private ReadOnly FunzioniFiles As New GestioneFiles
    Private _PosizioneRiga As Integer
    Private _PosizioneColonna As Integer
    Private _MaxRow As Integer
    Private _VerticalHeading As Boolean = False
    Private _MsgElimina As String
    ''' <summary>
    ''' Set in KeyDown and read in KeyPress: it tells KeyPress whether the key just pressed may
    ''' produce a character in a numeric column.
    ''' </summary>
    Private _AccettaChar As Boolean
#End Region

#Region "Costructor"
    Sub New()
        Font = MyObjDefinition.FontStd.GridRow
        BorderStyle = BorderStyle.Fixed3D
        AllowSort = False
        RecordSelectors = False
        ' Scales the grid's default row height by the shared screen height factor; a factor of 1
        ' leaves it unchanged.
        RowHeight = RowHeight * MyObjDefinition.Constants.Screen.Height_FattoreMoltiplicativo

        AllowAddNew = True
        TabAction = TabActionEnum.GridNavigation

        Styles("EvenRow").BackColor = Color.White
        Styles("OddRow").BackColor = Color.LightCyan
        AlternatingRows = True
    End Sub
#End Region

#Region "Procedure"
    Public Property PosizioneRiga() As Integer
        Get
            Return _PosizioneRiga
        End Get
        Set(ByVal Value As Integer)
            _PosizioneRiga = Value
        End Set
    End Property
    Public Property PosizioneColonna() As Integer
        Get
            Return _PosizioneColonna
        End Get
        Set(ByVal Value As Integer)
            _PosizioneColonna = Value
        End Set
    End Property
    Public Property MaxRow As Integer
        Get
            Return _MaxRow
        End Get
        Set(ByVal value As Integer)
            _MaxRow = value
        End Set
    End Property
    Public Property VerticalHeading As Boolean
        Get
            Return _VerticalHeading
        End Get
        Set(ByVal value As Boolean)
            _VerticalHeading = value
        End Set
    End Property
    ''' <summary>
    ''' Text of the confirmation question shown by DeleteRow.
    ''' </summary>
    Public Property MsgElimina() As String
        Get
            Return _MsgElimina
        End Get
        Set(ByVal Value As String)
            _MsgElimina = Value
        End Set
    End Property
    ''' <summary>
    ''' First half of numeric-column key filtering. The flag starts True and becomes False for any
    ''' key that is not a top-row digit, a keypad digit, Backspace or Tab, relying on each of those
    ''' digit ranges being contiguous in the Keys enum.
    ''' </summary>
    Private Sub MyDataGrid_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If TypeOf Me.Columns(DirectCast(sender, MyDataGrid).Col) Is MyDataGridNumericColumn Then
            _AccettaChar = True
            Dim cc As MyDataGridNumericColumn = Me.Columns(DirectCast(sender, MyDataGrid).Col)
            If e.KeyCode = Keys.Subtract OrElse e.KeyCode = Keys.OemMinus Then
                ' The minus key is only treated as a sign when the column allows negatives;
                ' otherwise it falls through to the digit check and is refused.
                If cc.Minimum < 0 Then
                    '--- se il campo è vuoto od è al momento dell'inserimento in append ad una riga metto zero altrimenti trattato in testo da zero non toglieva il meno ...
                    If DirectCast(sender, MyDataGrid).AddNewMode = AddNewModeEnum.AddNewCurrent OrElse cc.Value.ToString.Trim = "" Then
                        cc.Value = 0
                    Else
                        ' Strips any minus and negates, so the value always becomes negative
                        ' rather than toggling. Text "12" becomes -12 and text "-12" also becomes
                        ' -12.
                        Dim Valore As String = cc.Text.Replace("-", String.Empty)
                        cc.Value = -Valore
                    End If
                    ' Exits before the digit check, so the minus key keeps the flag True and its
                    ' KeyPress is allowed through.
                    _AccettaChar = True
                    Exit Sub
                End If
            End If
            If e.KeyCode < Keys.D0 Or e.KeyCode > Keys.D9 Then
                If e.KeyCode < Keys.NumPad0 Or e.KeyCode > Keys.NumPad9 Then
                    If Not e.KeyCode = Keys.Back AndAlso Not e.KeyCode = Keys.Tab Then
                        _AccettaChar = False
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation and deletes the current row, returning True only if a row was deleted.
    ''' It does nothing while a new row is being added, when deletion is not allowed and not forced,
    ''' or when the grid has no rows.
    ''' </summary>
    Public Function DeleteRow(Optional ForceDelete As Boolean = False) As Boolean
        DeleteRow = False
        Dim SalvaStyle As MarqueeEnum
        If Not (Me.AddNewMode = AddNewModeEnum.AddNewCurrent) Then '--- Non fare nulla se la griglia si trova nello stato di inserimento ...
            If Me.AllowDelete OrElse ForceDelete Then
                If Me.RowCount > 0 Then
                    ' The marquee switches to a highlighted row so the user sees which row the
                    ' question is about, and is restored afterwards whatever the answer.
                    SalvaStyle = Me.MarqueeStyle '--- salva lo stile delle griglia 
                    Me.MarqueeStyle = MarqueeEnum.HighlightRow  '--- Imposta lo stile come a riga colorata ... 
                    '--- Richiesta conferma all'utente ... 
                    If MessageBox.Show(MsgElimina, String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        '--- Elimina la riga dalla Grid e dalla corrispondente ADO ...
                        Me.Delete()
                        DeleteRow = True
                    End If
                    Me.MarqueeStyle = SalvaStyle '--- Ripristina lo stile della griglia a quello iniziale ... 
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Second half of numeric filtering, plus the length cap for text columns. The separator branch
    ''' runs before the flag check, so "," and "." are judged here even though KeyDown marked them
    ''' as not accepted.
    ''' </summary>
    Private Sub MyDataGrid_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        Dim txt As String = String.Empty
        If TypeOf Me.Columns(DirectCast(sender, MyDataGrid).Col) Is MyDataGridNumericColumn Then
            Dim cc As MyDataGridNumericColumn = Me.Columns(DirectCast(sender, MyDataGrid).Col)
            txt = cc.Text.ToString
            ' A separator is refused when the column has no decimal places or the text already
            ' contains either separator. Otherwise it is swapped for the culture's currency
            ' separator, so typing "." under an Italian culture inserts ",".
            If (e.KeyChar = "," Or e.KeyChar = ".") Then
                If cc.DecimalPlaces = 0 Then
                    e.KeyChar = String.Empty
                ElseIf txt.Contains(",") Or txt.Contains(".") Then
                    e.KeyChar = String.Empty
                Else
                    If Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator = "," Then
                        If e.KeyChar = "." Then
                            e.KeyChar = ","
                        End If
                    Else
                        If e.KeyChar = "," Then
                            e.KeyChar = "."
                        End If
                    End If
                End If
            ElseIf Not _AccettaChar Then
                ' Keys that KeyDown marked as not accepted (letters, symbols) have their character
                ' overwritten here.
                e.KeyChar = String.Empty
            ElseIf e.KeyChar = "-" AndAlso (cc.Text.Length > 0 AndAlso cc.Text.Substring(0, 1) = "-") Then
                '--- niente da fare ...
            End If
        ElseIf TypeOf Me.Columns(DirectCast(sender, MyDataGrid).Col) Is MyDataGridTextColumn Then
            Dim cd As MyDataGridTextColumn = Me.Columns(DirectCast(sender, MyDataGrid).Col)
            If cd.MaxLength > 0 Then
                ' Blocks printable characters once the text reaches MaxLength, e.g. "ABCDE" with
                ' MaxLength 5 refuses "F". Control characters such as Backspace still pass, and so
                ' does typing over a selection. MaxLength 0 means no cap.
                If cd.Text.ToString.Length = cd.MaxLength AndAlso Not Char.IsControl(e.KeyChar) AndAlso Me.SelectionLength = 0 Then
                    e.KeyChar = String.Empty
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs before a numeric cell is committed and forces its value into range. With Minimum 0,
    ''' Maximum 100 and 2 decimals: "abc" becomes 0, 150 becomes 100, and 3.14159 becomes 3.14.
    ''' </summary>
    Private Sub MyDataGrid_BeforeColUpdate(sender As Object, e As BeforeColUpdateEventArgs) Handles Me.BeforeColUpdate
        If TypeOf Me.Columns(DirectCast(sender, MyDataGrid).Col) Is MyDataGridNumericColumn Then
            Dim cc As MyDataGridNumericColumn = Me.Columns(DirectCast(sender, MyDataGrid).Col)
            If IsNumeric(cc.Value) = False Then
                cc.Value = cc.Minimum
            ElseIf CDbl(cc.Value) > cc.Maximum Then
                cc.Value = cc.Maximum
            ElseIf CDbl(cc.Value) < cc.Minimum Then
                cc.Value = cc.Minimum
            Else
                ' Math.Round by default rounds halves to the nearest even digit, so with 0
                ' decimals 0.5 becomes 0 and 1.5 becomes 2.
                cc.Value = Math.Round(Convert.ToDouble(cc.Value), cc.DecimalPlaces)
            End If
        End If
    End Sub

    Private Sub MyDataGrid_ButtonClick(sender As Object, e As ColEventArgs) Handles Me.ButtonClick
        If TypeOf Me.Columns(DirectCast(sender, MyDataGrid).Col) Is MyDataGridCheckBoxColumn Then
            Dim cc As MyDataGridCheckBoxColumn = Me.Columns(DirectCast(sender, MyDataGrid).Col)
            If Not cc.Locked Then
                ' An unset cell (a string or DBNull) becomes True on the first click; otherwise
                ' the value is flipped. Locked columns ignore the click.
                If TypeOf cc.Value Is String Then
                    cc.Value = True
                ElseIf cc.Value Is DBNull.Value Then
                    cc.Value = True
                ElseIf CBool(cc.Value) = True Then
                    cc.Value = False
                ElseIf CBool(cc.Value) = False Then
                    cc.Value = True
                End If
            End If
        ElseIf TypeOf Me.Columns(Me.Col) Is MyDataGridFileSearchColumn Then
            '--- Gestisce lo scarico del file dall'url/strada originale (che si può queinid anche utilizzare come nuovo progressivo) fino al filesPath indicato
            ' se il file già esiste non va a scaricarlo ma ne prende comunque il nome (verrà poi copiato nel files dove si lavora)
            Dim Dc As MyDataGridFileSearchColumn = Me.Columns(Me.Col)
            Dim NomeFile As String
            Dim Of1 As New OpenFileDialog
            Of1.Title = Dc.OpenFileDialogTitle
            ' When the cell already names a file, the dialog opens in the storage folder with that
            ' name filled in. Otherwise it starts in the folder last picked by the user or,
            ' failing that, at the root of the storage path.
            If Dc.MyColFile.Text.Trim.Length > 0 Then
                Of1.InitialDirectory = Dc.FilesPath
                Of1.FileName = Dc.MyColFile.Text.Trim
            Else
                If Dc.FilesPath_UserLastSelected.Length > 0 Then
                    Of1.InitialDirectory = Dc.FilesPath_UserLastSelected
                Else
                    Of1.InitialDirectory = Path.GetPathRoot(Dc.FilesPath)
                End If
                Of1.FileName = String.Empty
            End If


            ' Only the bare file name is kept in the cell; the file itself is copied into
            ' FilesPath unless a file of that name is already there, in which case the existing
            ' copy is kept and used.
            If Of1.ShowDialog() = DialogResult.OK Then
                If Not Of1.FileName.Length = 0 Then

                    Try
                        '--- se ci sono errori è perché il file è utilizzato ... dovrebbe essere possibile visualizzarlo
                        Me.Cursor = Cursors.WaitCursor
                        ' tolgo tutto il percorso per prendere solo il nome di file
                        NomeFile = Path.GetFileName(Of1.FileName)
                        If Not FunzioniFiles.File.TestaEsistenza(Dc.FilesPath & "\" & NomeFile) Then
                            ' il file non esiste nel "relDocs" lo copio dal Drive selezionato
                            File.Copy(Of1.FileName, Dc.FilesPath & "\" & NomeFile)
                        End If
                        ' The cell and FilesPath_UserLastSelected change only after the copy
                        ' succeeds. A copy error is reported and leaves both as they were.
                        Dc.MyColFile.Text = NomeFile

                        ' salvo per la prossima volta il filesPaths_userLastSelected 
                        Dc.FilesPath_UserLastSelected = Path.GetDirectoryName(Of1.FileName)
                    Catch ex As Exception
                        ' errore di copia file o non trovato...
                        MessageBox.Show(ex.Message, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
                ' The wait cursor is reset only when the dialog returned OK.
                Me.Cursor = Cursors.Default

            End If
            ' The dialog is disposed on every path through this branch, including Cancel.
            Of1.Dispose()
            Of1 = Nothing

        ElseIf TypeOf Me.Columns(Me.Col) Is MyDataGridFileOpenColumn Then
            Dim Dc As MyDataGridFileOpenColumn = Me.Columns(Me.Col)
            ' An empty cell does nothing. A name found in FilesPath is opened with the program the
            ' system associates with it. A missing file is opened as a web address only when the
            ' text starts with "http" or "www" and GestioneWeb reports the site as available;
            ' otherwise nothing happens.
            If Not Dc.MyColFile.Text.Trim.Length = 0 Then
                ' vado a vedere se il file è in locale...
                If FunzioniFiles.File.TestaEsistenza(Dc.FilesPath & "\" & Dc.MyColFile.Text) Then
                    '--- lo apre con notepad o con l'editor relazionato al programma..
                    Dim p As New Process()
                    p.StartInfo.WorkingDirectory = Dc.FilesPath
                    p.StartInfo.FileName = Dc.MyColFile.Text
                    ' Mono's shell execute does not pass documents to the desktop's opener: xdg-open does
                    ' (started in the folder with "/", which MONO_IOMAP does not map for it).
                    If Environment.OSVersion.Platform = PlatformID.Unix Then p.StartInfo.WorkingDirectory = Dc.FilesPath.Replace("\", "/") : p.StartInfo.FileName = "xdg-open" : p.StartInfo.Arguments = """" & Dc.MyColFile.Text & """"
                    p.Start()
                    ' Disposing the Process object releases only the handle; the started program
                    ' keeps running.
                    p.Dispose()
                Else
                    ' guardo allora se il file è sul web..
                    If Dc.MyColFile.Text.ToLower.StartsWith("http") OrElse Dc.MyColFile.Text.ToLower.StartsWith("www") Then
                        Dim WebFile As String = Dc.MyColFile.Text
                        If New GestioneWeb().WebSiteIsAvailable Then
                            Process.Start(WebFile)
                        End If
                    End If
                End If
            End If

        ElseIf TypeOf Me.Columns(DirectCast(sender, MyDataGrid).Col) Is MyDataGridDeleteRowColumn Then
            ' The return value is not used here; the row is removed only if the user confirms.
            DeleteRow()

        End If


    End Sub


#End Region

End Class


#Region "Column Definition"
''' <summary>
''' Grid column that carries the extra settings MyDataGrid and the form code read: length cap, lock,
''' button style, width, split, alignment and visibility.
''' </summary>
Public Class MyDataGridTextColumn

    Inherits C1DataColumn

#Region "Property"
    Private m_IndiceDescrizione As Integer
    Private m_MaxLength As Integer
    Private m_Locked As Boolean
    ''' <summary>
    ''' Stored for layout code; MyDataGrid's handlers here do not read it.
    ''' </summary>
    Private m_ButtonStyle As Boolean

    Private m_Width As Integer
    Private _Split As Integer

    ''' <summary>
    ''' Only three alignments exist; every other member is an alias for one of them, so for example
    ''' Dx, Right and A_Destra all equal Destra and compare as equal.
    ''' </summary>
    Public Enum valAllineamento
        Sinistra = 0
        Centro = 1
        Destra = 2
        Center = Centro : Sx = Sinistra : Dx = Destra : Sinistro = Sinistra : MG_LEFT = Sinistra : MG_RIGHT = Destra
        DestraAllineato = Destra : Centrato = Centro : A_Destra = Destra : Centrale = Centro : A_Centro = Centro
        A_Sinistra = Sinistra : StringaSinistra = Sinistra : Right = Destra : HSinistra = Sinistra : HCentro = Centro
        DxSx = Centro : Centra = Centro : AllineamentoSinistraBottomDx = Sinistra
    End Enum

    ''' <summary>
    ''' Defaults to Sinistra, the enum's zero value, until set.
    ''' </summary>
    Private m_Allineamento As valAllineamento
    Private m_Visibile As Boolean
#End Region

#Region "Costructor"
    ''' <summary>
    ''' New columns start visible and in the first split.
    ''' </summary>
    Sub New()
        Visibile = True
        Split = 0
    End Sub
#End Region

#Region "Procedure"
    Public Property IndiceDescrizione() As Integer
        Get
            Return m_IndiceDescrizione
        End Get
        Set(ByVal Value As Integer)
            If Value <> m_IndiceDescrizione Then
                m_IndiceDescrizione = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read by MyDataGrid's KeyPress, where 0 means no limit on typed length.
    ''' </summary>
    Public Property MaxLength() As Integer
        Get
            Return m_MaxLength
        End Get
        Set(ByVal Value As Integer)
            If Value <> m_MaxLength Then
                m_MaxLength = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read by MyDataGrid's ButtonClick only for check-box columns, where True stops clicks from
    ''' toggling the value.
    ''' </summary>
    Public Property Locked() As Boolean
        Get
            Return m_Locked
        End Get
        Set(ByVal Value As Boolean)
            If Value <> m_Locked Then
                m_Locked = Value
            End If
        End Set
    End Property
    Public Property ButtonStyle() As Boolean
        Get
            Return m_ButtonStyle
        End Get
        Set(ByVal Value As Boolean)
            If Value <> m_ButtonStyle Then
                m_ButtonStyle = Value
            End If
        End Set

    End Property
    Public Property Width() As Integer
        Get
            Return m_Width
        End Get
        Set(ByVal Value As Integer)
            If Value <> m_Width Then
                m_Width = Value
            End If
        End Set
    End Property
    Public Property Split() As Integer
        Get
            Return _Split
        End Get
        Set(ByVal Value As Integer)
            If Value <> _Split Then
                _Split = Value
            End If
        End Set
    End Property
    Public Property Allineamento() As valAllineamento
        Get
            Return m_Allineamento
        End Get
        Set(ByVal Value As valAllineamento)
            If Value <> m_Allineamento Then
                m_Allineamento = Value
            End If
        End Set
    End Property
    Public Property Visibile() As Boolean
        Get
            Return m_Visibile
        End Get
        Set(Value As Boolean)
            If Value <> m_Visibile Then
                m_Visibile = Value
            End If
        End Set
    End Property
#End Region

End Class
#End Region
