''' <summary>
''' Holds one material as plain data: its code, description, unit price, VAT code and the clients it
''' is limited to.
''' </summary>
Public Class MaterialeClass
    Private _Codice As Integer = 0
    Public Property Codice As Integer
        Get
            Return _Codice
        End Get
        Set(ByVal value As Integer)
            _Codice = value
        End Set
    End Property

    Private _Descrizione As String = String.Empty
    Public Property Descrizione As String
        Get
            Return _Descrizione
        End Get
        Set(ByVal value As String)
            _Descrizione = value
        End Set
    End Property

    Private _ImportoUnitario As Double = 0D
    Public Property ImportoUnitario As Double
        Get
            Return _ImportoUnitario
        End Get
        Set(ByVal value As Double)
            _ImportoUnitario = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1, the same VAT code Materiali.LoadTable gives to rows that have none.
    ''' </summary>
    Private _CodiceIva As Integer = 1
    Public Property CodiceIva As Integer
        Get
            Return _CodiceIva
        End Get
        Set(ByVal value As Integer)
            _CodiceIva = value
        End Set
    End Property

    ''' <summary>
    ''' Holds comma-separated client IDs in the form Materiali.Load parses them. An empty value
    ''' offers the material to every client.
    ''' </summary>
    Private _IDClienti As String = String.Empty

    Public Property IDClienti() As String
        Get
            Return _IDClienti
        End Get
        Set
            ' VB string equality treats Nothing as equal to an empty string, so assigning Nothing
            ' while the value is empty leaves it empty.
            If Not Value = _IDClienti Then
                _IDClienti = Value
            End If
        End Set
    End Property
End Class
