''' <summary>
''' Holds the fields of one document as plain properties: dates, a number with an optional suffix,
''' customer details, payment and electronic-invoice settings, monetary totals, kind flags and four
''' lists. Nothing here computes the totals or fills the lists; callers set Imponibile, ImportoIVA,
''' TotaleFattura and the rest, and add FatturaMaterialeClass, DocumentoImportoClass and
''' DocumentoRiferimentoClass items to the lists returned by the getters. The only derived values
''' are NumeroComplete and NumeroForSearch, which build strings from Numero, Sigla and, for the
''' search key, IsNotaAccredito and IsProForma, so those must be set before the strings are read.
''' Many setters assign only when the value differs, which for strings also keeps an empty field
''' empty when Nothing is assigned.
''' </summary>
Public Class DocumentoClass

    ''' <summary>
    ''' Data and DataOld have no initializer, so until set they hold Date's default value
    ''' (Date.MinValue), and the change-check setters compare against that.
    ''' </summary>
    Private _Data As Date
    Public Property Data As Date
        Get
            Return _Data
        End Get
        Set(value As Date)
            ' This inequality guard, repeated on most setters below, leaves the same field value
            ' as a plain assignment for Date, Integer, Double and Boolean; for strings it matters
            ' only in the Nothing case described at Sigla.
            If value <> _Data Then
                _Data = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' DataOld is stored on its own: setting Data does not copy the previous value into it, so a
    ''' caller that needs both values must set DataOld itself.
    ''' </summary>
    Private _DataOld As Date
    Public Property DataOld As Date
        Get
            Return _DataOld
        End Get
        Set(value As Date)
            If value <> _DataOld Then
                _DataOld = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Numero defaults to 0, so a document whose number is never set formats as "0" in
    ''' NumeroComplete and starts NumeroForSearch with "0".
    ''' </summary>
    Private _Numero As Integer = 0
    Public Property Numero As Integer
        Get
            Return _Numero
        End Get
        Set(value As Integer)
            _Numero = value
        End Set
    End Property

    ''' <summary>
    ''' Sigla starts as String.Empty rather than Nothing because NumeroComplete and NumeroForSearch
    ''' read Sigla.Length, so both need Sigla to be non-Nothing.
    ''' </summary>
    Private _Sigla As String = String.Empty
    Public Property Sigla As String
        Get
            Return _Sigla
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing as equal to an empty string, so assigning
            ' Nothing while the field is empty leaves String.Empty in place; assigning Nothing
            ' over a non-empty value does store Nothing.
            If value <> _Sigla Then
                _Sigla = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Display form of the number: Numero, then "/" and Sigla with trailing spaces removed when
    ''' Sigla is non-empty; for example Numero 15 with Sigla "B  " gives "15/B", and Numero 15 with
    ''' an empty Sigla gives "15".
    ''' </summary>
    Public ReadOnly Property NumeroComplete As String
        Get
            Dim Out As String = Numero.ToString.Trim
            ' The length test is on the untrimmed Sigla, so a Sigla made only of spaces still
            ' appends the slash: Numero 15 with Sigla "  " gives "15/".
            If (Sigla.Length > 0) Then Out &= "/" & Sigla.TrimEnd
            Return Out
        End Get
    End Property

    Private _ClienteCodice As Integer = 0
    Public Property ClienteCodice As Integer
        Get
            Return _ClienteCodice
        End Get
        Set(value As Integer)
            If value <> _ClienteCodice Then
                _ClienteCodice = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' ClienteTipo defaults to ClienteTipoClass.Azienda, so a document whose customer type is never
    ''' set reports that value.
    ''' </summary>
    Private _ClienteTipo As ClienteTipoClass = ClienteTipoClass.Azienda
    Public Property ClienteTipo As ClienteTipoClass
        Get
            Return _ClienteTipo
        End Get
        Set(value As ClienteTipoClass)
            _ClienteTipo = value
        End Set
    End Property

    Private _ClienteRagioneSociale As String = String.Empty
    Public Property ClienteRagioneSociale As String
        Get
            Return _ClienteRagioneSociale
        End Get
        Set(value As String)
            If value <> _ClienteRagioneSociale Then
                _ClienteRagioneSociale = value
            End If
        End Set
    End Property
    Private _ClienteCodiceFiscale As String = String.Empty
    Public Property ClienteCodiceFiscale As String
        Get
            Return _ClienteCodiceFiscale
        End Get
        Set(value As String)
            If value <> _ClienteCodiceFiscale Then
                _ClienteCodiceFiscale = value
            End If
        End Set
    End Property
    Private _ClientePartitaIVA As String = String.Empty
    Public Property ClientePartitaIVA As String
        Get
            Return _ClientePartitaIVA
        End Get
        Set(value As String)
            If value <> _ClientePartitaIVA Then
                _ClientePartitaIVA = value
            End If
        End Set
    End Property
    Private _ClienteIndirizzo As String = String.Empty
    Public Property ClienteIndirizzo As String
        Get
            Return _ClienteIndirizzo
        End Get
        Set(value As String)
            If value <> _ClienteIndirizzo Then
                _ClienteIndirizzo = value
            End If
        End Set
    End Property
    Private _ClienteCAP As String = String.Empty
    Public Property ClienteCAP As String
        Get
            Return _ClienteCAP
        End Get
        Set(value As String)
            If value <> _ClienteCAP Then
                _ClienteCAP = value
            End If
        End Set
    End Property
    Private _ClienteCitta As String = String.Empty
    Public Property ClienteCitta As String
        Get
            Return _ClienteCitta
        End Get
        Set(value As String)
            If value <> _ClienteCitta Then
                _ClienteCitta = value
            End If
        End Set
    End Property
    Private _ClienteProvincia As String = String.Empty
    Public Property ClienteProvincia As String
        Get
            Return _ClienteProvincia
        End Get
        Set(value As String)
            If value <> _ClienteProvincia Then
                _ClienteProvincia = value
            End If
        End Set
    End Property
    Private _ClienteTelefono As String = String.Empty
    Public Property ClienteTelefono As String
        Get
            Return _ClienteTelefono
        End Get
        Set(value As String)
            If value <> _ClienteTelefono Then
                _ClienteTelefono = value
            End If
        End Set
    End Property

    Private _AmministratoreID As Integer = 0
    Public Property AmministratoreID As Integer
        Get
            Return _AmministratoreID
        End Get
        Set(value As Integer)
            _AmministratoreID = value
        End Set
    End Property

    ''' <summary>
    ''' ClienteHasIvaPers and ClienteIvaAliquota are independent stored values; nothing in this
    ''' class checks the rate against the flag or uses either in a calculation.
    ''' </summary>
    Private _ClienteHasIvaPers As Boolean = False
    Public Property ClienteHasIvaPers As Boolean
        Get
            Return _ClienteHasIvaPers
        End Get
        Set(value As Boolean)
            _ClienteHasIvaPers = value
        End Set
    End Property
    Private _ClienteIvaAliquota As Double = 0
    Public Property ClienteIvaAliquota As Double
        Get
            Return _ClienteIvaAliquota
        End Get
        Set(value As Double)
            _ClienteIvaAliquota = value
        End Set
    End Property
    Private _ClienteFatturaElettronicaIvaCodice As String = String.Empty
    Public Property ClienteFatturaElettronicaIvaCodice As String
        Get
            Return _ClienteFatturaElettronicaIvaCodice
        End Get
        Set(value As String)
            If value <> _ClienteFatturaElettronicaIvaCodice Then
                _ClienteFatturaElettronicaIvaCodice = value
            End If
        End Set
    End Property
    Private _FatturaElettronicaCodice As String = String.Empty
    Public Property FatturaElettronicaCodice As String
        Get
            Return _FatturaElettronicaCodice
        End Get
        Set(value As String)
            If value <> _FatturaElettronicaCodice Then
                _FatturaElettronicaCodice = value
            End If
        End Set
    End Property
    Private _FatturaElettronicaPec As String = String.Empty
    Public Property FatturaElettronicaPec As String
        Get
            Return _FatturaElettronicaPec
        End Get
        Set(value As String)
            If value <> _FatturaElettronicaPec Then
                _FatturaElettronicaPec = value
            End If
        End Set
    End Property

    Private _SendingEmail As String = String.Empty
    Public Property SendingEmail As String
        Get
            Return _SendingEmail
        End Get
        Set(value As String)
            If value <> _SendingEmail Then
                _SendingEmail = value
            End If
        End Set
    End Property
    Private _SendingCodice As Integer = 0
    Public Property SendingCodice As Integer
        Get
            Return _SendingCodice
        End Get
        Set(value As Integer)
            _SendingCodice = value
        End Set
    End Property
    Private _CorpoFattura As String = String.Empty
    Public Property CorpoFattura As String
        Get
            Return _CorpoFattura
        End Get
        Set(value As String)
            If value <> _CorpoFattura Then
                _CorpoFattura = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored text with trailing whitespace removed, but the setter compares
    ''' and stores the raw value: "ABC  " is kept as is and read back as "ABC", and assigning "ABC"
    ''' afterwards still replaces it because the raw strings differ.
    ''' </summary>
    Private _PagamentoDescrizione As String = String.Empty
    Public Property PagamentoDescrizione As String
        Get
            Return _PagamentoDescrizione.TrimEnd
        End Get
        Set(value As String)
            If value <> _PagamentoDescrizione Then
                _PagamentoDescrizione = value
            End If
        End Set
    End Property
    Private _PagamentoConfigurazione As Integer = 0
    Public Property PagamentoConfigurazione As Integer
        Get
            Return _PagamentoConfigurazione
        End Get
        Set(value As Integer)
            _PagamentoConfigurazione = value
        End Set
    End Property
    ''' <summary>
    ''' HasStampaPagamenti starts True, unlike the other Boolean flags here, so a new document has
    ''' it on until a caller clears it.
    ''' </summary>
    Private _HasStampaPagamenti As Boolean = True
    Public Property HasStampaPagamenti As Boolean
        Get
            Return _HasStampaPagamenti
        End Get
        Set(value As Boolean)
            If value <> _HasStampaPagamenti Then _HasStampaPagamenti = value
        End Set
    End Property
    Private _HasRitenuta As Boolean = False
    Public Property HasRitenuta As Boolean
        Get
            Return _HasRitenuta
        End Get
        Set(value As Boolean)
            _HasRitenuta = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the live list, so callers add and remove items on it directly; the
    ''' setter replaces the instance, and any reference taken earlier keeps pointing at the old
    ''' list. Importi, DocumentoRiferimenti and PagamentiRiferimenti follow the same pattern.
    ''' </summary>
    Private _Materiali As New List(Of FatturaMaterialeClass)
    Public Property Materiali As List(Of FatturaMaterialeClass)
        Get
            Return _Materiali
        End Get
        Set(value As List(Of FatturaMaterialeClass))
            _Materiali = value
        End Set
    End Property
    Private _Importi As New List(Of DocumentoImportoClass)
    Public Property Importi As List(Of DocumentoImportoClass)
        Get
            Return _Importi
        End Get
        Set(value As List(Of DocumentoImportoClass))
            _Importi = value
        End Set
    End Property
    ''' <summary>
    ''' Imponibile, ImportoIVA, Ritenuta, ImpostaBollo and TotaleFattura are stored as given; no
    ''' member of this class derives them from Materiali or Importi, so they stay at 0 until a
    ''' caller fills them in. The change checks compare Doubles exactly.
    ''' </summary>
    Private _Imponibile As Double = 0
    Public Property Imponibile As Double
        Get
            Return _Imponibile
        End Get
        Set(value As Double)
            If value <> _Imponibile Then
                _Imponibile = value
            End If
        End Set
    End Property
    Private _ImportoIVA As Double = 0
    Public Property ImportoIVA As Double
        Get
            Return _ImportoIVA
        End Get
        Set(value As Double)
            _ImportoIVA = value
        End Set
    End Property
    ''' <summary>
    ''' Ritenuta is stored regardless of HasRitenuta; the flag neither zeroes nor gates the amount
    ''' in this class.
    ''' </summary>
    Private _Ritenuta As Double = 0
    Public Property Ritenuta As Double
        Get
            Return _Ritenuta
        End Get
        Set(value As Double)
            _Ritenuta = value
        End Set
    End Property
    Private _ImpostaBollo As Double = 0
    Public Property ImpostaBollo As Double
        Get
            Return _ImpostaBollo
        End Get
        Set(value As Double)
            _ImpostaBollo = value
        End Set
    End Property
    Private _IvaDicitura As String = String.Empty
    Public Property IvaDicitura As String
        Get
            Return _IvaDicitura
        End Get
        Set(value As String)
            If value <> _IvaDicitura Then
                _IvaDicitura = value
            End If
        End Set
    End Property
    Private _ImpostaBolloDicitura As String = String.Empty
    Public Property ImpostaBolloDicitura As String
        Get
            Return _ImpostaBolloDicitura
        End Get
        Set(value As String)
            If value <> _ImpostaBolloDicitura Then
                _ImpostaBolloDicitura = value
            End If
        End Set
    End Property
    Private _TotaleFattura As Double = 0
    Public Property TotaleFattura As Double
        Get
            Return _TotaleFattura
        End Get
        Set(value As Double)
            If value <> _TotaleFattura Then
                _TotaleFattura = value
            End If
        End Set
    End Property
    Private _InterventiOrdinari As Double = 0
    Public Property InterventiOrdinari As Double
        Get
            Return _InterventiOrdinari
        End Get
        Set(value As Double)
            _InterventiOrdinari = value
        End Set
    End Property

    Private _DocumentoRiferimenti As New List(Of DocumentoRiferimentoClass)
    Public Property DocumentoRiferimenti As List(Of DocumentoRiferimentoClass)
        Get
            Return _DocumentoRiferimenti
        End Get
        Set(value As List(Of DocumentoRiferimentoClass))
            _DocumentoRiferimenti = value
        End Set
    End Property

    ''' <summary>
    ''' IsNotaAccredito, IsProForma, IsDdt and IsPreventivo are separate flags with no check between
    ''' them, so more than one can be True at once; only the first two enter NumeroForSearch.
    ''' </summary>
    Private _IsNotaAccredito As Boolean = False
    Public Property IsNotaAccredito As Boolean
        Get
            Return _IsNotaAccredito
        End Get
        Set(value As Boolean)
            If value <> _IsNotaAccredito Then
                _IsNotaAccredito = value
            End If
        End Set
    End Property
    Private _IsProForma As Boolean = False
    Public Property IsProForma As Boolean
        Get
            Return _IsProForma
        End Get
        Set(value As Boolean)
            _IsProForma = value
        End Set
    End Property
    Private _IsDdt As Boolean = False
    Public Property IsDdt As Boolean
        Get
            Return _IsDdt
        End Get
        Set(value As Boolean)
            _IsDdt = value
        End Set
    End Property

    ''' <summary>
    ''' ResiduoAPagare is a stored value, not computed from TotaleFattura or from any list.
    ''' </summary>
    Private _ResiduoAPagare As Double = 0
    Public Property ResiduoAPagare As Double
        Get
            Return _ResiduoAPagare
        End Get
        Set(value As Double)
            _ResiduoAPagare = value
        End Set
    End Property

    ''' <summary>
    ''' Elimina is only a flag on this object; setting it removes nothing from any list here.
    ''' </summary>
    Private _Elimina As Boolean = False
    Public Property Elimina As Boolean
        Get
            Return _Elimina
        End Get
        Set(value As Boolean)
            _Elimina = value
        End Set
    End Property

    ''' <summary>
    ''' ID defaults to 0 and is separate from Numero; neither derived number string uses it.
    ''' </summary>
    Private _ID As Integer = 0
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Private _IsPreventivo As Boolean = False
    Public Property IsPreventivo As Boolean
        Get
            Return _IsPreventivo
        End Get
        Set(value As Boolean)
            If value <> _IsPreventivo Then
                _IsPreventivo = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' NumeroPreventivo is a string kept apart from the integer Numero, and neither NumeroComplete
    ''' nor NumeroForSearch reads it.
    ''' </summary>
    Private _NumeroPreventivo As String = String.Empty
    Public Property NumeroPreventivo As String
        Get
            Return _NumeroPreventivo
        End Get
        Set(value As String)
            If value <> _NumeroPreventivo Then
                _NumeroPreventivo = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Search key built as Numero, then "-" and Sigla when Sigla is non-empty, then "_Y" or "_N"
    ''' for IsNotaAccredito and again for IsProForma; for example Numero 7, Sigla "A",
    ''' IsNotaAccredito True and IsProForma False give "7-A_Y_N", and Numero 7 with an empty Sigla
    ''' and both flags False gives "7_N_N".
    ''' </summary>
    Public ReadOnly Property NumeroForSearch As String
        Get
            Dim Out As String = Numero.ToString
            ' Unlike NumeroComplete, the separator here is "-" and Sigla is not trimmed, so Sigla
            ' "A " yields "7-A _N_N"; the two strings are not interchangeable.
            If (Sigla.Length > 0) Then Out &= "-" & Sigla
            If IsNotaAccredito Then
                Out &= "_Y"
            Else
                Out &= "_N"
            End If
            ' The IsProForma marker always follows the IsNotaAccredito marker, so every key ends
            ' in exactly two "_Y"/"_N" parts in that order.
            If IsProForma Then
                Out &= "_Y"
            Else
                Out &= "_N"
            End If
            Return Out
        End Get
    End Property

    Private _PagamentiRiferimenti As New List(Of String)
    Public Property PagamentiRiferimenti As List(Of String)
        Get
            Return _PagamentiRiferimenti
        End Get
        Set(value As List(Of String))
            _PagamentiRiferimenti = value
        End Set
    End Property

    ''' <summary>
    ''' ReportPages starts at 1, not 0, and the setter accepts any value, including 0 or negatives.
    ''' </summary>
    Private _ReportPages As Integer = 1
    Public Property ReportPages As Integer
        Get
            Return _ReportPages
        End Get
        Set(value As Integer)
            _ReportPages = value
        End Set
    End Property

End Class
