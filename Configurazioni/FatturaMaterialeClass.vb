''' <summary>
''' Holds one item of DocumentoClass.Materiali: an integer code, a description, a unit amount, a
''' quantity, a total amount, a discount and an integer MaterialeCodiceIva, each a plain stored
''' value. No member multiplies the unit amount by the quantity or applies the discount, so
''' MaterialeImportoTotale is whatever the caller assigns and can disagree with the other fields
''' unless the caller keeps them in step. Setters assign without change checks. Numeric fields start
''' at 0 except MaterialeCodiceIva, which starts at 1, so an item added without setting it carries
''' 1.
''' </summary>
Public Class FatturaMaterialeClass

    Private _MaterialeCodice As Integer = 0
    Public Property MaterialeCodice As Integer
        Get
            Return _MaterialeCodice
        End Get
        Set(ByVal value As Integer)
            _MaterialeCodice = value
        End Set
    End Property
    Private _MaterialeDescrizione As String = String.Empty
    Public Property MaterialeDescrizione As String
        Get
            Return _MaterialeDescrizione
        End Get
        Set(ByVal value As String)
            _MaterialeDescrizione = value
        End Set
    End Property
    Private _MaterialeImportoUnitario As Double = 0
    Public Property MaterialeImportoUnitario As Double
        Get
            Return _MaterialeImportoUnitario
        End Get
        Set(ByVal value As Double)
            _MaterialeImportoUnitario = value
        End Set
    End Property
    Private _MaterialeQuantita As Double = 0
    Public Property MaterialeQuantita As Double
        Get
            Return _MaterialeQuantita
        End Get
        Set(ByVal value As Double)
            _MaterialeQuantita = value
        End Set
    End Property
    Private _MaterialeImportoTotale As Double = 0
    Public Property MaterialeImportoTotale As Double
        Get
            Return _MaterialeImportoTotale
        End Get
        Set(ByVal value As Double)
            _MaterialeImportoTotale = value
        End Set
    End Property
    Private _MaterialeSconto As Double = 0
    Public Property MaterialeSconto As Double
        Get
            Return _MaterialeSconto
        End Get
        Set(ByVal value As Double)
            _MaterialeSconto = value
        End Set
    End Property

    Private _MaterialeCodiceIva As Integer = 1
    Public Property MaterialeCodiceIva As Integer
        Get
            Return _MaterialeCodiceIva
        End Get
        Set(ByVal value As Integer)
            _MaterialeCodiceIva = value
        End Set
    End Property

End Class
