''' <summary>
''' Plain data holder for one supplier payment. The setters only assign, with no validation and no
''' change notification, so any rule on dates or amounts is up to the caller.
''' </summary>
Public Class PagamentoFornitoreClass


#Region "Private"


    Private _ID As Integer

    Private _FornitoreID As Integer

    Private _FatturaID As Integer

    ''' <summary>
    ''' Conserva la data di scadenza precedente alla sua modifica. Può essere
    ''' impostato nella class stessa se in fase di modifica è stato modificato
    ''' il valore DataScadenza o su chiamante in casi di acquisizione nuove
    ''' fatture fornitori ed eventuale modifica immediata della data di scadenza
    ''' </summary>
    ''' <remarks></remarks>
    Private _DataScadenzaOld As Date = Nothing

    Private _DataScadenza As Date

    Private _Importo As Double = 0

    Private _Pagato As Boolean = False

    ''' <summary>
    ''' Nothing for a Date is the default value (midnight, 1 January of year 1), not a null, so an
    ''' unset payment date reads as that default and compares equal to Nothing.
    ''' </summary>
    Private _DataPagamento As Date = Nothing

    Private _Note As String = String.Empty

    Private _Elimina As Boolean = False

#End Region

#Region "Properties"

    Public Property ID() As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            If value <> Me._ID Then
                Me._ID = value
            End If
        End Set
    End Property

    Public Property FornitoreID() As Integer
        Get
            Return Me._FornitoreID
        End Get
        Set(ByVal value As Integer)
            Me._FornitoreID = value

        End Set
    End Property

    Public Property FatturaID() As Integer
        Get
            Return Me._FatturaID
        End Get
        Set(ByVal value As Integer)
            Me._FatturaID = value
        End Set
    End Property

    ''' <summary>
    ''' Conserva la data di scadenza precedente alla sua modifica. Può essere
    ''' impostato nella class stessa se in fase di modifica è stato modificato
    ''' il valore DataScadenza o su chiamante in casi di acquisizione nuove
    ''' fatture fornitori ed eventuale modifica immediata della data di scadenza
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DataScadenzaOld() As Date
        Get
            Return Me._DataScadenzaOld
        End Get
        Set(ByVal value As Date)
            ' The DataScadenza setter never copies the old value here, so a caller that needs the
            ' previous due date must set this before changing DataScadenza.
            If value <> Me._DataScadenzaOld Then
                Me._DataScadenzaOld = value
            End If
        End Set
    End Property

    Public Property DataScadenza() As Date
        Get
            Return Me._DataScadenza
        End Get
        Set(ByVal value As Date)
            If value <> Me._DataScadenza Then
                Me._DataScadenza = value
            End If
        End Set
    End Property

    Public Property Importo() As Double
        Get
            Return Me._Importo
        End Get
        Set(ByVal value As Double)
            If value <> Me._Importo Then
                Me._Importo = value
            End If
        End Set
    End Property

    Public Property Pagato() As Boolean
        Get
            Return Me._Pagato
        End Get
        Set(ByVal value As Boolean)
            If value <> Me._Pagato Then
                Me._Pagato = value
            End If
        End Set
    End Property

    Public Property DataPagamento() As Date
        Get
            Return Me._DataPagamento
        End Get
        Set(ByVal value As Date)
            Me._DataPagamento = value
        End Set
    End Property

    Public Property Note() As String
        Get
            Return Me._Note
        End Get
        Set(ByVal value As String)
            ' VB string <> treats Nothing and "" as equal, so assigning Nothing over an empty note
            ' is skipped and the field keeps String.Empty.
            If value <> Me._Note Then
                Me._Note = value
            End If
        End Set
    End Property

    Public Property Elimina() As Boolean
        Get
            Return Me._Elimina
        End Get
        Set(ByVal value As Boolean)
            If value <> Me._Elimina Then
                Me._Elimina = value
            End If
        End Set
    End Property

#End Region

End Class
