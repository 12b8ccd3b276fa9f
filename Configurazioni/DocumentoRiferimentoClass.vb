''' <summary>
''' Pairs a date with an integer ID for one entry of DocumentoClass.DocumentoRiferimenti; both are
''' plain stored values, the date defaulting to Date.MinValue and the ID to 0 until set.
''' </summary>
Public Class DocumentoRiferimentoClass
    Private _DocumentoRiferimentoData As Date
    Public Property DocumentoRiferimentoData As Date
        Get
            Return _DocumentoRiferimentoData
        End Get
        Set(value As Date)
            _DocumentoRiferimentoData = value
        End Set
    End Property
    Private _DocumentoRiferimentoID As Integer = 0
    Public Property DocumentoRiferimentoID As Integer
        Get
            Return _DocumentoRiferimentoID
        End Get
        Set(value As Integer)
            _DocumentoRiferimentoID = value
        End Set
    End Property
End Class
