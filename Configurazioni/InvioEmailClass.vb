''' <summary>
''' Stores an address string Email, an integer FatturaNumero and two Boolean flags, IsSended and
''' HasReceived, that start False and change only when a caller sets them; nothing here sends
''' anything. Only Email's setter checks for change, so assigning Nothing while it is empty leaves
''' String.Empty in place.
''' </summary>
Public Class InvioEmailClass
    Private _Email As String = String.Empty
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(value As String)
            If value <> _Email Then
                _Email = value
            End If
        End Set
    End Property
    Private _FatturaNumero As Integer = 0
    Public Property FatturaNumero As Integer
        Get
            Return _FatturaNumero
        End Get
        Set(value As Integer)
            _FatturaNumero = value
        End Set
    End Property
    Private _IsSended As Boolean = False
    Public Property IsSended As Boolean
        Get
            Return _IsSended
        End Get
        Set(value As Boolean)
            _IsSended = value
        End Set
    End Property
    Private _HasReceived As Boolean = False
    Public Property HasReceived As Boolean
        Get
            Return _HasReceived
        End Get
        Set(value As Boolean)
            _HasReceived = value
        End Set
    End Property
End Class
