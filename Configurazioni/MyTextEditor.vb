' Rich text editor preset with the standard text box font and height, whose Text reads and writes
' the HTML body, so every value it exchanges is markup. Clicking it or giving it focus registers
' it in the shared MyObjDefinition.objActiveControl, records its value on entry as OldValue and
' selects all of its content. That shared slot is what tells a first entry apart from later
' clicks. DataField, PosizioneRiga, PosizioneColonna and IndiceMsg are plain values stored for
' callers.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing

Public Class MyTextEditor
    Inherits TextEditor.Editor

#Region "Variabili"
    Private m_DataField As String
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
    Private m_IndiceMsg As Integer
#End Region

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        AutoSize = False
        Font = MyObjDefinition.FontStd.TextBox
        Height = MyObjDefinition.HeightStd.TextBox
        BackColor = Color.White
        Cursor = System.Windows.Forms.Cursors.Hand
    End Sub

    ''' <summary>
    ''' Width is 8 units per allowed character times the screen width factor, clamped between 30 and
    ''' 750 scaled units. With a factor of 1, 2 characters give 16 and become 30, 100 give 800 and
    ''' become 750, and 20 stay at 160. Zero or a negative value leaves Width untouched.
    ''' </summary>
    Public Sub Definisci_MaxLenght(Optional ByVal MaxLenght As Integer = 0)
        If MaxLenght > 0 Then

            Width = MaxLenght * 8 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo

            If Width < CInt(30 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo) Then
                Width = 30 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo

            ElseIf Width > CInt(750 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo) Then
                Width = 750 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo
            End If
        End If
    End Sub
#End Region

#Region "Proprietà"
    ''' <summary>
    ''' Datafield: usato solo per identificare nome del campo mappato nel DB.
    ''' </summary>
    ''' <value>Nome del campo mappato nel DB</value>
    ''' <remarks>Il DataField viene comparato con la collection Parameters dei Comandi
    ''' per riportare i valori effettivamente presenti.</remarks>
    Public Property DataField() As String
        Get
            Return m_DataField
        End Get

        Set(ByVal value As String)
            If value = m_DataField Then Exit Property

            m_DataField = value
        End Set
    End Property

    Public Property PosizioneRiga() As Integer
        Get
            Return m_PosizioneRiga
        End Get

        Set(ByVal value As Integer)
            If value = m_PosizioneRiga Then Exit Property

            m_PosizioneRiga = value
        End Set
    End Property

    Public Property PosizioneColonna() As Integer
        Get
            Return m_PosizioneColonna
        End Get

        Set(ByVal value As Integer)
            If value = m_PosizioneColonna Then Exit Property

            m_PosizioneColonna = value
        End Set
    End Property

    Public Property IndiceMsg() As Integer
        Get
            Return m_IndiceMsg
        End Get

        Set(ByVal value As Integer)
            If value = m_IndiceMsg Then Exit Property

            m_IndiceMsg = value
        End Set
    End Property

#End Region

#Region "Gestione Eventi"
    Private Sub MyTextBox_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles MyBase.Click
        MyGotFocus()
    End Sub

    Private Sub MyTextBox_GotFocus(ByVal sender As Object, _
                                   ByVal e As System.EventArgs) Handles MyBase.GotFocus
        MyGotFocus()
    End Sub

    ''' <summary>
    ''' Click and GotFocus both route here, often for the same entry. The identity check makes the
    ''' second call do nothing, so OldValue keeps the text from before editing, and a later click
    ''' can place the caret instead of selecting everything again.
    ''' </summary>
    Private Sub MyGotFocus()
        ' Esegue le codifiche soltanto per nuovo TextBox e non quando si rientra all'interno.
        If Not MyObjDefinition.objActiveControl.Oggetto Is Me Then
            ' Memorizza Nuovo Oggetto 
            MyObjDefinition.objActiveControl.Oggetto = Me

            ' Memorizza il valore attuale del TextBox nella variabile OldValue del Nuovo Oggetto
            MyObjDefinition.objActiveControl.OldValue = Text

            ' Esegue Highlight del Contenuto
            SelectAll()
        End If
    End Sub

#End Region

#Region "Overload Proprietà Text"
    ''' <summary>
    ''' Text is mapped onto BodyHtml, so assigning plain text stores it as the HTML body, and
    ''' OldValue captures markup.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return BodyHtml
        End Get

        Set(ByVal value As String)
            BodyHtml = value
        End Set
    End Property
#End Region

End Class
