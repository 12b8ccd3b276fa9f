' Tab control that starts at zero size with the standard panel font and the default control
' background; tabs are added through AddTab, which returns the content panel ready to take child
' controls.
Imports DevComponents.DotNetBar
Imports Configurazioni.MyObjDefinition

Public Class MyTabControl
    Inherits SuperTabControl

#Region "Variabili"
    Private m_PosizioneRiga As Integer
#End Region

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        Font = FontStd.Panel
        Cursor = Cursors.Default
        BackColor = Control.DefaultBackColor
        Width = 0
        Height = 0
    End Sub
#End Region

#Region "Proprietà"
    Public Property PosizioneRiga() As Integer
        Get
            PosizioneRiga = m_PosizioneRiga
        End Get

        Set(ByVal value As Integer)
            m_PosizioneRiga = value
        End Set
    End Property

#End Region

#Region "Overload Add Tab Function"
    ''' <summary>
    ''' Shadows rather than overrides, so only calls made through a MyTabControl reference reach
    ''' this version. It creates the tab, takes its attached panel, gives it the Office2007 colour
    ''' scheme and returns the panel, not the tab item.
    ''' </summary>
    Public Shadows Function AddTab(ByVal Text As String) As SuperTabControlPanel
        Dim Panel As SuperTabControlPanel

        Panel = CreateTab(Text).AttachedControl
        Panel.ColorSchemeStyle = eDotNetBarStyle.Office2007

        Return Panel
    End Function
#End Region

End Class
