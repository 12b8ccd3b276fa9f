''' <summary>
''' Calendar preset with the standard month-calendar font, a 24-hour HH:mm format for item times and
''' item editing turned off; PosizioneRiga only stores a row position for callers.
''' </summary>
Public Class MyCalendar
    Inherits System.Windows.Forms.Calendar.Calendar

#Region "Variabili"
    Private m_PosizioneRiga As Integer
#End Region

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        Font = MyObjDefinition.FontStd.MonthCalendar
        ItemsTimeFormat = "HH:mm"
        AllowItemEdit = False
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
#End Region

End Class
