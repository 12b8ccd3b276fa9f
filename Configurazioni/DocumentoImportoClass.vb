''' <summary>
''' One per-VAT-code total of a document. ImportoIVA and ImportoRitenuta are stored as given and are
''' not derived from Imponibile and the rates. Each must be set again whenever Imponibile,
''' AliquotaIVA or AliquotaRitenuta changes.
''' </summary>
Public Class DocumentoImportoClass

    ''' <summary>
    ''' Defaults to 1, like the line items' code.
    ''' </summary>
    Private _CodiceIva As Integer = 1
    ''' <summary>
    ''' No range check is made, so zero or negative codes are stored too; comparing before assigning
    ''' only skips rewriting an equal value.
    ''' </summary>
    Public Property CodiceIva As Integer
        Get
            Return _CodiceIva
        End Get
        Set(value As Integer)
            If value <> _CodiceIva Then
                _CodiceIva = value
            End If
        End Set
    End Property

    Private _Sigla As String = String.Empty
    Public Property Sigla As String
        Get
            Return _Sigla
        End Get
        Set(value As String)
            ' VB's string <> treats Nothing and String.Empty as equal, so assigning Nothing while
            ' the value is empty leaves String.Empty in place, and the getter does not return
            ' Nothing then.
            If value <> _Sigla Then
                _Sigla = value
            End If
        End Set
    End Property
    Private _Imponibile As Double = 0
    Public Property Imponibile As Double
        Get
            Return _Imponibile
        End Get
        Set(value As Double)
            ' NaN compares unequal to every value, itself included, so a NaN always passes this
            ' check and is stored.
            If value <> _Imponibile Then
                _Imponibile = value
            End If
        End Set
    End Property
    Private _AliquotaIVA As Double = 0
    Public Property AliquotaIVA As Double
        Get
            Return _AliquotaIVA
        End Get
        Set(value As Double)
            ' An equal rate is skipped, and a changed one leaves ImportoIVA as it was.
            If value <> _AliquotaIVA Then
                _AliquotaIVA = value
            End If
        End Set
    End Property
    Private _ImportoIVA As Double = 0
    Public Property ImportoIVA As Double
        Get
            Return _ImportoIVA
        End Get
        Set(value As Double)
            If value <> _ImportoIVA Then
                _ImportoIVA = value
            End If
        End Set
    End Property

    Private _IvaDicitura As String = String.Empty
    Public Property IvaDicitura As String
        Get
            Return _IvaDicitura
        End Get
        Set(value As String)
            ' The same Nothing-versus-empty rule as Sigla applies, so the field can stay
            ' String.Empty after Nothing is assigned.
            If value <> _IvaDicitura Then
                _IvaDicitura = value
            End If
        End Set
    End Property

    Private _AliquotaRitenuta As Double = 0
    Public Property AliquotaRitenuta As Double
        Get
            Return _AliquotaRitenuta
        End Get
        Set(value As Double)
            If value <> _AliquotaRitenuta Then
                _AliquotaRitenuta = value
            End If
        End Set
    End Property
    Private _ImportoRitenuta As Double = 0
    Public Property ImportoRitenuta As Double
        Get
            Return _ImportoRitenuta
        End Get
        Set(value As Double)
            ' This setter assigns without comparing first, which leaves the same stored value as
            ' the guarded setters would.
            _ImportoRitenuta = value
        End Set
    End Property

End Class
