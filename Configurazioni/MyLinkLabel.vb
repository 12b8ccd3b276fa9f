' Link label with the standard label font that, when a link is clicked, opens its LinkData either
' as a web page or as a new e-mail whose subject carries the application name, version and
' release. Web targets are launched only after a connectivity check succeeds; otherwise
' MsgConnessione is shown in an error box, so callers should set it before a link can fail.
' PosizioneRiga and PosizioneColonna are only stored here for callers.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports FunzioniComuni

Public Class MyLinkLabel
    Inherits LinkLabel

#Region "Variabili"
    Private m_PosizioneRiga As Integer
    Private m_PosizioneColonna As Integer
    Private m_MsgConnessione As String
#End Region

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        ' AutoSize lets the label grow with its text, which starts empty.
        AutoSize = True
        Text = String.Empty
        Font = MyObjDefinition.FontStd.Label
        TextAlign = ContentAlignment.TopLeft
        LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
    End Sub
#End Region

#Region "Proprietà"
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

    Public Property MsgConnessione() As String
        Get
            Return m_MsgConnessione
        End Get

        Set(ByVal value As String)
            If value = m_MsgConnessione Then Exit Property

            m_MsgConnessione = value
        End Set
    End Property

#End Region

#Region "Gestione Eventi"
    ' Gestisce il comportamento quando si clicca il Link
    Private Sub MyLinkLabel_LinkClicked(ByVal sender As Object, _
                                        ByVal e As LinkLabelLinkClickedEventArgs) Handles Me.LinkClicked
        ' A link added without data is ignored entirely and is not even marked visited.
        If e.Link.LinkData Is Nothing Then Exit Sub

        ' Seleziona il Link 
        Links(Links.IndexOf(e.Link)).Visited = True

        ' LinkData is expected to be a String; the cast fails for any other type.
        Dim Contenuto As String = CType(e.Link.LinkData, String)

        ' The prefix checks are case-sensitive. Anything that does not start with www, http: or https: is
        ' treated as an e-mail address.
        If Contenuto.StartsWith("www") OrElse Contenuto.StartsWith("http:") OrElse Contenuto.StartsWith("https:") Then
            ' si tratta di un Link Web
            Dim www As String = Contenuto

            If Not (Contenuto.StartsWith("http:") OrElse Contenuto.StartsWith("https:")) Then
                www = "http://" & Contenuto
            End If

            ' Connectivity is checked through GestioneWeb before the address is handed to the
            ' shell, which opens it with the default handler.
            If New GestioneWeb().WebSiteIsAvailable() Then
                Process.Start(www)
            Else
                MessageBox.Show(MsgConnessione, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            ' non è un Link Web, si presume sia una Email per la segnalazione di anomalia o miglioramento
            Process.Start("mailto:" & Contenuto & "?subject=" & MyObjDefinition.Constants.Application.NomeSoftware & " - " & _
                          MyObjDefinition.Constants.Application.Versione & " " & _
                          MyObjDefinition.Constants.Application.Release)
        End If
    End Sub
#End Region

End Class
