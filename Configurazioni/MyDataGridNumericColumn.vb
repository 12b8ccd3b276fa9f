''' <summary>
''' Right-aligned numeric grid column that stores a maximum, a minimum and a number of decimal
''' places; Definisci_Limiti sets all three in one call, while the properties can set each one
''' alone.
''' </summary>
Public Class MyDataGridNumericColumn
    Inherits MyDataGridTextColumn

#Region "Variabili"
    Private m_Maximum As Double
    Private m_Minimum As Double
    Private m_DecimalPlaces As Integer
#End Region

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        Allineamento = valAllineamento.Destra
    End Sub
#End Region

#Region "Gestione Limiti dei Valori"
    ''' <summary>
    ''' The arguments are Integers, so only whole-number limits are possible here. A Max or Min of 0
    ''' counts as not given and keeps the current limit, so a zero bound must be set through the
    ''' property. Decimali is always written, so Definisci_Limiti(100) sets Maximum to 100 and also
    ''' resets DecimalPlaces to 0.
    ''' </summary>
    Public Sub Definisci_Limiti(Optional ByVal Max As Integer = 0, _
                                Optional ByVal Min As Integer = 0, _
                                Optional ByVal Decimali As Integer = 0)

        If Max <> 0 Then
            Maximum = Max
        End If

        If Min <> 0 Then
            Minimum = Min
        End If

        DecimalPlaces = Decimali
    End Sub
#End Region

#Region "Proprietà Limiti dei Valori"
    Public Property Maximum() As Double
        Get
            Return m_Maximum
        End Get

        Set(ByVal value As Double)
            If value = m_Maximum Then Exit Property

            m_Maximum = value
        End Set
    End Property

    Public Property Minimum() As Double
        Get
            Return m_Minimum
        End Get

        Set(ByVal value As Double)
            If value = m_Minimum Then Exit Property

            m_Minimum = value
        End Set
    End Property

    Public Property DecimalPlaces() As Integer
        Get
            Return m_DecimalPlaces
        End Get

        Set(ByVal value As Integer)
            If value = m_DecimalPlaces Then Exit Property

            m_DecimalPlaces = value
        End Set
    End Property
#End Region

End Class
