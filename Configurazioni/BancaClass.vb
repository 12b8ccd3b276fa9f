''' <summary>
''' Holds one bank record as read and written by Banche. Codice is the numeric key, and 0 makes
''' Banche.Save assign the next free code and append a row. Descrizione and IBAN are plain text that
''' default to empty strings.
''' </summary>
Public Class BancaClass
    Private _Codice As Integer = 0
    Public Property Codice() As Integer
        Get
            Return _Codice
        End Get
        Set(ByVal value As Integer)
            _Codice = value
        End Set
    End Property

    Private _Descrizione As String = String.Empty
    Public Property Descrizione() As String
        Get
            Return _Descrizione
        End Get
        Set(ByVal value As String)
            If value <> _Descrizione Then
                _Descrizione = value
            End If
        End Set
    End Property

    Private _IBAN As String = String.Empty
    Public Property IBAN() As String
        Get
            Return _IBAN
        End Get
        Set(ByVal value As String)
            If value <> _IBAN Then
                _IBAN = value
            End If
        End Set
    End Property

End Class
