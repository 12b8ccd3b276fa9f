''' <summary>
''' Plain data holder for one customer. Setters store values without validation, so no field is
''' checked against another.
''' </summary>
Public Class ClienteClass
    ' PROPRIETA'
    Private _Codice As Integer = 0
    ''' <summary>
    ''' Holds any Integer, including 0 and negatives. Nothing in this class checks range or
    ''' uniqueness, so two ClienteClass instances can carry the same Codice.
    ''' </summary>
    Public Property Codice As Integer
        Get
            Return _Codice
        End Get
        Set(value As Integer)
            _Codice = value
        End Set
    End Property

    Private _CodiceAlternativo As String = String.Empty
    Public Property CodiceAlternativo As String
        Get
            Return _CodiceAlternativo
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and String.Empty as equal, so assigning Nothing
            ' to a still-empty field keeps String.Empty. Over a non-empty value, Nothing is
            ' stored. The result also follows the project's Option Compare setting. Every guarded
            ' string setter in this file behaves the same way.
            If value <> _CodiceAlternativo Then
                _CodiceAlternativo = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A customer with no type set is Azienda.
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

    Private _RagioneSociale As String = String.Empty
    ''' <summary>
    ''' The guard below is affected by Option Compare. Under Option Compare Text, strings that
    ''' differ only in case count as equal, so changing "alfa" to "Alfa" keeps "alfa". Under the
    ''' default Option Compare Binary the new casing is stored.
    ''' </summary>
    Public Property RagioneSociale As String
        Get
            Return _RagioneSociale
        End Get
        Set(value As String)
            If value <> _RagioneSociale Then
                _RagioneSociale = value
            End If
        End Set
    End Property

    Private _CodiceFiscale As String = String.Empty
    ''' <summary>
    ''' Stored exactly as given, with no trimming, case change or length check. " abc" with a
    ''' leading space keeps the space and stays unequal to "abc" under either Option Compare
    ''' setting.
    ''' </summary>
    Public Property CodiceFiscale As String
        Get
            Return _CodiceFiscale
        End Get
        Set(value As String)
            If value <> _CodiceFiscale Then
                _CodiceFiscale = value
            End If
        End Set
    End Property

    Private _PartitaIVA As String = String.Empty
    ''' <summary>
    ''' PartitaIVA, CodiceFiscale and ClienteTipo are set independently. Either code may be empty or
    ''' filled whatever the customer type is.
    ''' </summary>
    Public Property PartitaIVA As String
        Get
            Return _PartitaIVA
        End Get
        Set(value As String)
            If value <> _PartitaIVA Then
                _PartitaIVA = value
            End If
        End Set
    End Property

    Private _Indirizzo As String = String.Empty
    Public Property Indirizzo As String
        Get
            Return _Indirizzo
        End Get
        Set(value As String)
            If value <> _Indirizzo Then
                _Indirizzo = value
            End If
        End Set
    End Property

    Private _CAP As String = String.Empty
    ''' <summary>
    ''' Kept as a String, so leading zeros survive. "00100" stays five characters, where an Integer
    ''' field would hold 100.
    ''' </summary>
    Public Property CAP As String
        Get
            Return _CAP
        End Get
        Set(value As String)
            If value <> _CAP Then
                _CAP = value
            End If
        End Set
    End Property

    Private _Citta As String = String.Empty
    Public Property Citta As String
        Get
            Return _Citta
        End Get
        Set(value As String)
            If value <> _Citta Then
                _Citta = value
            End If
        End Set
    End Property

    Private _Provincia As String = String.Empty
    Public Property Provincia As String
        Get
            Return _Provincia
        End Get
        Set(value As String)
            If value <> _Provincia Then
                _Provincia = value
            End If
        End Set
    End Property

    Private _Telefono As String = String.Empty
    Public Property Telefono As String
        Get
            Return _Telefono
        End Get
        Set(value As String)
            If value <> _Telefono Then
                _Telefono = value
            End If
        End Set
    End Property

    Private _Fax As String = String.Empty
    Public Property Fax As String
        Get
            Return _Fax
        End Get
        Set(value As String)
            If value <> _Fax Then
                _Fax = value
            End If
        End Set
    End Property

    Private _AmministratoreID As Integer = 0
    ''' <summary>
    ''' The setter has no guard. Because 0 is both the default and a value a caller can store, this
    ''' class cannot tell an unset ID from an explicit 0.
    ''' </summary>
    Public Property AmministratoreID As Integer
        Get
            Return _AmministratoreID
        End Get
        Set(value As Integer)
            _AmministratoreID = value
        End Set
    End Property

    Private _Mail As String = String.Empty
    ''' <summary>
    ''' Mail and MailFatture are separate fields. An empty MailFatture does not fall back to Mail,
    ''' and neither value is checked for address format.
    ''' </summary>
    Public Property Mail As String
        Get
            Return _Mail
        End Get
        Set(value As String)
            If value <> _Mail Then
                _Mail = value
            End If
        End Set
    End Property

    Private _MailFatture As String = String.Empty
    Public Property MailFatture As String
        Get
            Return _MailFatture
        End Get
        Set(value As String)
            If value <> _MailFatture Then
                _MailFatture = value
            End If
        End Set
    End Property

    Private _HasCorpoFatturaPersonalizzato As Boolean = False
    ''' <summary>
    ''' Setting this flag touches no other field. CorpoFattura keeps its text whether the flag is
    ''' True or False.
    ''' </summary>
    Public Property HasCorpoFatturaPersonalizzato As Boolean
        Get
            Return _HasCorpoFatturaPersonalizzato
        End Get
        Set(value As Boolean)
            ' For a Boolean, the guard only skips writing a value equal to the one already held.
            ' The field ends equal to value either way, the same as the plain setters of
            ' HasDdtStampaImporti and HasStampaPagamenti.
            If value <> _HasCorpoFatturaPersonalizzato Then
                _HasCorpoFatturaPersonalizzato = value
            End If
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

    Private _HasDicituraPagamentiPersonalizzata As Boolean = False
    ''' <summary>
    ''' Independent of PagamentoDescrizione. Turning the flag off leaves the stored description in
    ''' place.
    ''' </summary>
    Public Property HasDicituraPagamentiPersonalizzata As Boolean
        Get
            Return _HasDicituraPagamentiPersonalizzata
        End Get
        Set(value As Boolean)
            If value <> _HasDicituraPagamentiPersonalizzata Then
                _HasDicituraPagamentiPersonalizzata = value
            End If
        End Set
    End Property

    Private _PagamentoDescrizione As String = String.Empty
    Public Property PagamentoDescrizione As String
        Get
            Return _PagamentoDescrizione
        End Get
        Set(value As String)
            If value <> _PagamentoDescrizione Then
                _PagamentoDescrizione = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' New customers start with ImportoFisso. ImportoVisita, ImportoFissoMensile and ImportoOrario
    ''' are all kept whatever the calculation type. Nothing here clears the amounts the chosen type
    ''' does not use.
    ''' </summary>
    Private _TipoCalcolo As TipoCalcolo = TipoCalcolo.ImportoFisso
    Public Property TipoCalcolo As TipoCalcolo
        Get
            Return _TipoCalcolo
        End Get
        Set(value As TipoCalcolo)
            _TipoCalcolo = value
        End Set
    End Property

    Private _ImportoVisita As Double = 0
    ''' <summary>
    ''' Amounts are Double, so a value such as 0.1 is held as a binary approximation and sums can
    ''' differ in the last digits. Nothing here rounds to cents.
    ''' </summary>
    Public Property ImportoVisita As Double
        Get
            Return _ImportoVisita
        End Get
        Set(value As Double)
            ' The guard compares Doubles exactly, so 10.0 and 10.000000001 count as different and
            ' the second is stored. For NaN the inequality is always True, so NaN is stored each
            ' time it is assigned.
            If value <> _ImportoVisita Then
                _ImportoVisita = value
            End If
        End Set
    End Property

    Private _ImportoFissoMensile As Double = 0
    Public Property ImportoFissoMensile As Double
        Get
            Return _ImportoFissoMensile
        End Get
        Set(value As Double)
            If value <> _ImportoFissoMensile Then
                _ImportoFissoMensile = value
            End If
        End Set
    End Property

    Private _ImportoOrario As Double = 0
    ''' <summary>
    ''' This setter has no guard, unlike ImportoVisita and ImportoFissoMensile, but the outcome is
    ''' the same: the field always equals the last value assigned.
    ''' </summary>
    Public Property ImportoOrario As Double
        Get
            Return _ImportoOrario
        End Get
        Set(value As Double)
            _ImportoOrario = value
        End Set
    End Property

    Private _Note As String = String.Empty
    Public Property Note As String
        Get
            Return _Note
        End Get
        Set(value As String)
            If value <> _Note Then
                _Note = value
            End If
        End Set
    End Property

    Private _GiorniVisita As String = String.Empty
    Public Property GiorniVisita As String
        Get
            Return _GiorniVisita
        End Get
        Set(value As String)
            If value <> _GiorniVisita Then
                _GiorniVisita = value
            End If
        End Set
    End Property

    Private _HasIvaPersonalizzata As Boolean = False
    ''' <summary>
    ''' Setting this flag does not touch AliquotaIVA, IvaDicitura or FatturaElettronicaIvaCodice.
    ''' Those keep their values whichever way the flag is set.
    ''' </summary>
    Public Property HasIvaPersonalizzata As Boolean
        Get
            Return _HasIvaPersonalizzata
        End Get
        Set(value As Boolean)
            If value <> _HasIvaPersonalizzata Then
                _HasIvaPersonalizzata = value
            End If
        End Set
    End Property

    Private _AliquotaIVA As Double = 0
    ''' <summary>
    ''' Any Double is accepted, including negatives and values above 100. This class does not fix
    ''' whether the rate is a fraction or a percentage.
    ''' </summary>
    Public Property AliquotaIVA As Double
        Get
            Return _AliquotaIVA
        End Get
        Set(value As Double)
            If value <> _AliquotaIVA Then
                _AliquotaIVA = value
            End If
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

    Private _FatturaElettronicaIvaCodice As String = String.Empty
    Public Property FatturaElettronicaIvaCodice As String
        Get
            Return _FatturaElettronicaIvaCodice
        End Get
        Set(value As String)
            If value <> _FatturaElettronicaIvaCodice Then
                _FatturaElettronicaIvaCodice = value
            End If
        End Set
    End Property

    Private _HasRitenuta As Boolean = False
    ''' <summary>
    ''' A flag only. The class holds no rate or amount next to it, and setting it changes no other
    ''' field.
    ''' </summary>
    Public Property HasRitenuta As Boolean
        Get
            Return _HasRitenuta
        End Get
        Set(value As Boolean)
            If value <> _HasRitenuta Then
                _HasRitenuta = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' MesiFatturazione, MesiDaFatturare, GiorniVisita and GiornoFatturazione are kept as free
    ''' text. No format is parsed or checked in this class.
    ''' </summary>
    Private _MesiFatturazione As String = String.Empty
    Public Property MesiFatturazione As String
        Get
            Return _MesiFatturazione
        End Get
        Set(value As String)
            If value <> _MesiFatturazione Then
                _MesiFatturazione = value
            End If
        End Set
    End Property

    Private _MesiDaFatturare As String = String.Empty
    Public Property MesiDaFatturare As String
        Get
            Return _MesiDaFatturare
        End Get
        Set(value As String)
            If value <> _MesiDaFatturare Then
                _MesiDaFatturare = value
            End If
        End Set
    End Property

    Private _PagamentoConfigurazione As Integer = 0
    ''' <summary>
    ''' Like AmministratoreID, 0 is both the default and a storable value, so an unset configuration
    ''' and an explicit 0 look the same here.
    ''' </summary>
    Public Property PagamentoConfigurazione As Integer
        Get
            Return _PagamentoConfigurazione
        End Get
        Set(value As Integer)
            If value <> _PagamentoConfigurazione Then
                _PagamentoConfigurazione = value
            End If
        End Set
    End Property

    Private _HasDdtStampaImporti As Boolean = False
    Public Property HasDdtStampaImporti As Boolean
        Get
            Return _HasDdtStampaImporti
        End Get
        Set(value As Boolean)
            _HasDdtStampaImporti = value
        End Set
    End Property

    ''' <summary>
    ''' Starts True, unlike the other Has flags, which start False.
    ''' </summary>
    Private _HasStampaPagamenti As Boolean = True
    Public Property HasStampaPagamenti As Boolean
        Get
            Return _HasStampaPagamenti
        End Get
        Set(value As Boolean)
            _HasStampaPagamenti = value
        End Set
    End Property

    Private _HasProforma As Boolean = False
    Public Property HasProforma As Boolean
        Get
            Return _HasProforma
        End Get
        Set(value As Boolean)
            If value <> _HasProforma Then
                _HasProforma = value
            End If
        End Set
    End Property

    Private _GiornoFatturazione As String = String.Empty
    Public Property GiornoFatturazione As String
        Get
            Return _GiornoFatturazione
        End Get
        Set(value As String)
            If value <> _GiornoFatturazione Then
                _GiornoFatturazione = value
            End If
        End Set
    End Property

    Private _FatturaElettronicaCodice As String = String.Empty
    ''' <summary>
    ''' FatturaElettronicaCodice and FatturaElettronicaPec are independent. Both may be filled or
    ''' both empty, and nothing here makes one exclude the other.
    ''' </summary>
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

    Private _ArchivioRiferimento As String = String.Empty
    ''' <summary>
    ''' Held as text. GetArchivioRiferimento_ByDescrizione in ClientiArchiviRiferimento calls
    ''' Replace on its argument, so any value passed there must not be Nothing. The guarded setter
    ''' stores Nothing when it replaces non-empty text.
    ''' </summary>
    Public Property ArchivioRiferimento As String
        Get
            Return _ArchivioRiferimento
        End Get
        Set(value As String)
            If value <> _ArchivioRiferimento Then
                _ArchivioRiferimento = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' New customers start active.
    ''' </summary>
    Private _IsAttivo As Boolean = True
    ''' <summary>
    ''' The setter has no guard. Setting IsAttivo to False leaves every other field, Acconti
    ''' included, as it was.
    ''' </summary>
    Public Property IsAttivo As Boolean
        Get
            Return _IsAttivo
        End Get
        Set(value As Boolean)
            _IsAttivo = value
        End Set
    End Property

    ''' <summary>
    ''' Each instance gets its own empty list, so Acconti is not Nothing unless a caller assigns
    ''' Nothing. The setter replaces the list reference, not its contents.
    ''' </summary>
    Private _Acconti As New List(Of AccontoClienteClass)
    ''' <summary>
    ''' The getter returns the list itself, not a copy. Add or Remove on the result changes this
    ''' customer's Acconti directly.
    ''' </summary>
    Public Property Acconti As List(Of AccontoClienteClass)
        Get
            Return _Acconti
        End Get
        Set(value As List(Of AccontoClienteClass))
            ' Assigning one list to two customers makes them share it, so an Add through either
            ' customer is seen by both.
            _Acconti = value
        End Set
    End Property

End Class
''' <summary>
''' Data holder for one standard visit. No field is validated, so DataA may precede DataDa.
''' </summary>
Public Class VisitaStandardClass
    ' PROPRIETA'
    Private _ID As Integer = 0
    ''' <summary>
    ''' Defaults to 0. Any Integer is stored without a range or uniqueness check.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property

    Private _Giorno As Integer = 0
    ''' <summary>
    ''' Stored as given, with no range check. 0 is the default and also a value a caller can store.
    ''' </summary>
    Public Property Giorno As Integer
        Get
            Return _Giorno
        End Get
        Set(value As Integer)
            _Giorno = value
        End Set
    End Property

    Private _Periodicita As Integer = 0
    ''' <summary>
    ''' Periodicita and PeriodicitaMesi are set separately. Changing one never updates the other, so
    ''' they can disagree.
    ''' </summary>
    Public Property Periodicita As Integer
        Get
            Return _Periodicita
        End Get
        Set(value As Integer)
            _Periodicita = value
        End Set
    End Property

    Private _PeriodicitaMesi As String = String.Empty
    ''' <summary>
    ''' This setter has no guard, so assigning Nothing stores Nothing even over String.Empty. A
    ''' guarded setter would keep String.Empty in that case.
    ''' </summary>
    Public Property PeriodicitaMesi As String
        Get
            Return _PeriodicitaMesi
        End Get
        Set(value As String)
            _PeriodicitaMesi = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing for a Date is Date.MinValue, not a null. Code reading DataDa or DataA can only tell
    ''' an unset date by comparing with Date.MinValue.
    ''' </summary>
    Private _DataDa As Date = Nothing
    Public Property DataDa As Date
        Get
            Return _DataDa
        End Get
        Set(value As Date)
            _DataDa = value
        End Set
    End Property

    Private _DataA As Date = Nothing
    Public Property DataA As Date
        Get
            Return _DataA
        End Get
        Set(value As Date)
            _DataA = value
        End Set
    End Property

    ''' <summary>
    ''' Times are stored as text. The defaults "0:00" to "23:59" span the whole day. The strings are
    ''' not parsed or checked here.
    ''' </summary>
    Private _OraDa As String = "0:00"
    ''' <summary>
    ''' As text, these values sort by characters, not by time: "9:00" compares greater than "10:00".
    ''' Any ordering check needs to parse them first. Assigning Nothing replaces "0:00" with
    ''' Nothing, since the setter has no guard.
    ''' </summary>
    Public Property OraDa As String
        Get
            Return _OraDa
        End Get
        Set(value As String)
            _OraDa = value
        End Set
    End Property

    Private _OraA As String = "23:59"
    ''' <summary>
    ''' Nothing keeps OraA after OraDa, so a span from "8:00" to "7:00" is stored as given.
    ''' </summary>
    Public Property OraA As String
        Get
            Return _OraA
        End Get
        Set(value As String)
            _OraA = value
        End Set
    End Property

    Private _Elimina As Boolean = False
    ''' <summary>
    ''' A flag only. Setting it removes nothing and changes no other field in this class.
    ''' </summary>
    Public Property Elimina As Boolean
        Get
            Return _Elimina
        End Get
        Set(value As Boolean)
            If value <> _Elimina Then
                _Elimina = value
            End If
        End Set
    End Property

    Private _DipendentiStandard As String = String.Empty
    Public Property DipendentiStandard As String
        Get
            Return _DipendentiStandard
        End Get
        Set(value As String)
            If value <> _DipendentiStandard Then
                _DipendentiStandard = value
            End If
        End Set
    End Property

End Class
''' <summary>
''' MaterialeImportoTotale is stored as given. It is not recomputed when the unit price, quantity or
''' discount change.
''' </summary>
Public Class MaterialeStandardClass
    ' PROPRIETA'
    Private _MaterialeCodice As Integer = 0
    Public Property MaterialeCodice As Integer
        Get
            Return _MaterialeCodice
        End Get
        Set(value As Integer)
            _MaterialeCodice = value
        End Set
    End Property

    Private _MaterialeDescrizione As String = String.Empty
    ''' <summary>
    ''' This setter has no guard, so Nothing replaces the default String.Empty and the getter then
    ''' returns Nothing.
    ''' </summary>
    Public Property MaterialeDescrizione As String
        Get
            Return _MaterialeDescrizione
        End Get
        Set(value As String)
            _MaterialeDescrizione = value
        End Set
    End Property

    Private _MesiFatturazione As String = String.Empty
    ''' <summary>
    ''' The only guarded setter in this class. Its Nothing and Option Compare behaviour matches the
    ''' guarded string setters of ClienteClass.
    ''' </summary>
    Public Property MesiFatturazione As String
        Get
            Return _MesiFatturazione
        End Get
        Set(value As String)
            If value <> _MesiFatturazione Then
                _MesiFatturazione = value
            End If
        End Set
    End Property

    Private _MaterialeImportoUnitario As Double = 0
    Public Property MaterialeImportoUnitario As Double
        Get
            Return _MaterialeImportoUnitario
        End Get
        Set(value As Double)
            _MaterialeImportoUnitario = value
        End Set
    End Property

    Private _MaterialeQuantita As Double = 0
    ''' <summary>
    ''' As a Double, the quantity can be fractional, such as 2.5, and its sign is not checked.
    ''' </summary>
    Public Property MaterialeQuantita As Double
        Get
            Return _MaterialeQuantita
        End Get
        Set(value As Double)
            _MaterialeQuantita = value
        End Set
    End Property

    Private _MaterialeImportoTotale As Double = 0
    ''' <summary>
    ''' Example: with unit price 10 and quantity 3, a caller may store 30. Raising the quantity to 4
    ''' later still leaves 30 here until a new total is assigned.
    ''' </summary>
    Public Property MaterialeImportoTotale As Double
        Get
            Return _MaterialeImportoTotale
        End Get
        Set(value As Double)
            _MaterialeImportoTotale = value
        End Set
    End Property

    Private _MaterialeSconto As Double = 0
    ''' <summary>
    ''' Any Double is accepted. This class does not fix whether the discount is a percentage or an
    ''' amount, and it is not applied to the total here.
    ''' </summary>
    Public Property MaterialeSconto As Double
        Get
            Return _MaterialeSconto
        End Get
        Set(value As Double)
            _MaterialeSconto = value
        End Set
    End Property

End Class
''' <summary>
''' Holds a description and a file name as two free-text fields. Neither setter has a guard, so
''' Nothing is stored as given.
''' </summary>
Public Class AllegatoClienteClass
    Private _Descrizione As String = String.Empty
    Public Property Descrizione As String
        Get
            Return _Descrizione
        End Get
        Set(value As String)
            _Descrizione = value
        End Set
    End Property

    Private _FileName As String = String.Empty
    ''' <summary>
    ''' Stored as given, with no path or existence check. Nothing in this class opens or reads the
    ''' file.
    ''' </summary>
    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

End Class
''' <summary>
''' Importo and ImportoUtilizzato are independent fields. Nothing here keeps the used part within
''' the total.
''' </summary>
Public Class AccontoClienteClass
    ''' <summary>
    ''' Defaults to Date.MinValue until set.
    ''' </summary>
    Private _Data As Date = Nothing
    Public Property Data As Date
        Get
            Return _Data
        End Get
        Set(ByVal Value As Date)
            _Data = Value
        End Set
    End Property

    Private _Importo As Double = 0
    ''' <summary>
    ''' Any Double is accepted, including zero and negatives.
    ''' </summary>
    Public Property Importo As Double
        Get
            Return _Importo
        End Get
        Set(value As Double)
            _Importo = value
        End Set
    End Property

    Private _ImportoUtilizzato As Double = 0
    ''' <summary>
    ''' Example: Importo 100 with ImportoUtilizzato 130 is stored as is. The difference, 100 minus
    ''' 130 = -30, is not prevented here.
    ''' </summary>
    Public Property ImportoUtilizzato As Double
        Get
            Return _ImportoUtilizzato
        End Get
        Set(value As Double)
            _ImportoUtilizzato = value
        End Set
    End Property

    Private _Note As String = String.Empty
    Public Property Note As String
        Get
            Return _Note
        End Get
        Set(value As String)
            If value <> _Note Then
                _Note = value
            End If
        End Set
    End Property
End Class
