' Holds the data of one installation: the client number, the site address, antenna and router
' identifiers, contract and line dates and codes, a static IP, IP TV and VoIP details, and free
' notes. Each value lives in a private field with a default and is exposed through a read/write
' property. The class has no validation, persistence or cross-field logic, so any combination of
' values is accepted. Numbers start at 0, strings at String.Empty and dates at Date.MinValue, so
' an instance built with New reads as fully blank until a caller fills it.
Option Explicit On
Imports FunzioniComuni
Imports System.Data.Odbc

Public Class AntennaImpiantoClass


#Region "Variabili locali"

    ''' <summary>
    ''' Starts at 0, so a new instance carries ID 0 until a caller assigns one. The setter writes
    ''' any value, negatives included, without checks.
    ''' </summary>
    Private _ID As Int32 = 0

    ''' <summary>
    ''' Links the installation to a client by number only; no client object is held, and 0 is what
    ''' reads back when none has been set.
    ''' </summary>
    Private _ClienteID As Int32 = 0

    ''' <summary>
    ''' Address parts are separate free strings that are never validated or normalised, so a Cap
    ''' with letters or spaces is stored as given.
    ''' </summary>
    Private _Indirizzo As String = String.Empty
    Private _Cap As String = String.Empty
    Private _Citta As String = String.Empty
    Private _Provincia As String = String.Empty

    ''' <summary>
    ''' Antenna identifiers are plain strings with no format check, so a MAC may be stored with or
    ''' without separators, and two instances can hold the same serial.
    ''' </summary>
    Private _AntennaModello As String = String.Empty
    Private _AntennaMac As String = String.Empty
    Private _AntennaSeriale As String = String.Empty
    Private _AntennaBts As String = String.Empty

    Private _RouterModello As String = String.Empty
    Private _RouterMac As String = String.Empty
    Private _RouterSeriale As String = String.Empty
    ''' <summary>
    ''' Second router serial, stored independently of RouterSeriale; nothing requires the first
    ''' serial to be filled before this one.
    ''' </summary>
    Private _RouterSeriale2 As String = String.Empty

    Private _RouterCella As String = String.Empty

    ''' <summary>
    ''' Every date defaults to Date.MinValue, and that is what a caller reads back for a date never
    ''' set; the class never turns it into Nothing or today.
    ''' </summary>
    Private _DataInstallazione As Date = Date.MinValue
    Private _DataAttivazione As Date = Date.MinValue
    Private _DataScadenza As Date = Date.MinValue
    Private _DataContratto As Date = Date.MinValue
    Private _ContrattoCodice As String = String.Empty
    Private _LineaTipo As String = String.Empty

    Private _IpStatico As String = String.Empty

    ''' <summary>
    ''' This flag is independent of the IP TV dates and serial: setting it to False leaves them
    ''' untouched, so readers must check the flag before trusting those values.
    ''' </summary>
    Private _HasIpTv As Boolean = False
    Private _IpTvDataAttivazione As Date = Date.MinValue
    Private _IpTvDataScadenza As Date = Date.MinValue
    Private _IpTvSeriale As String = String.Empty

    ''' <summary>
    ''' The VoIP fields are independent of each other and of HasIpTv; none has to be set before the
    ''' others.
    ''' </summary>
    Private _VoipDataAttivazione As Date = Date.MinValue
    Private _VoipUserID As String = String.Empty
    Private _VoipPassword As String = String.Empty
    Private _VoipTipoApparecchio As String = String.Empty
    Private _VoipNumeroProvenienza As String = String.Empty
    Private _VoipOperatoreProvenienza As String = String.Empty
    Private _VoipCodiceMigrazione As String = String.Empty

    Private _Note As String = String.Empty

#End Region

#Region "Proprietà"

    ''' <summary>
    ''' Integer, Boolean and Date setters assign directly, while the String setters compare first;
    ''' the result is the same except in the Nothing case described at Indirizzo.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Integer)
            Me._ID = value
        End Set
    End Property

    Public Property ClienteID As Integer
        Get
            Return Me._ClienteID
        End Get
        Set(ByVal value As Integer)
            Me._ClienteID = value
        End Set
    End Property



    Public Property Indirizzo As String
        Get
            Return Me._Indirizzo
        End Get
        Set(ByVal value As String)
            ' VB's = treats Nothing and String.Empty as equal, so assigning Nothing while the
            ' field is still String.Empty skips the write and the property keeps returning
            ' String.Empty. Assigning Nothing over a filled value does write, and later reads
            ' return Nothing. Every String setter in this class follows the same rule.
            If Not value = Me._Indirizzo Then Me._Indirizzo = value
        End Set
    End Property
    Public Property Cap As String
        Get
            Return Me._Cap
        End Get
        Set(ByVal value As String)
            If Not value = Me._Cap Then Me._Cap = value
        End Set
    End Property
    Public Property Citta As String
        Get
            Return Me._Citta
        End Get
        Set(ByVal value As String)
            If Not value = Me._Citta Then Me._Citta = value
        End Set
    End Property
    Public Property Provincia As String
        Get
            Return Me._Provincia
        End Get
        Set(ByVal value As String)
            If Not value = Me._Provincia Then Me._Provincia = value
        End Set
    End Property


    Public Property AntennaModello As String
        Get
            Return Me._AntennaModello
        End Get
        Set(ByVal value As String)
            If Not value = Me._AntennaModello Then Me._AntennaModello = value
        End Set
    End Property
    Public Property AntennaMac As String
        Get
            Return Me._AntennaMac
        End Get
        Set(ByVal value As String)
            If Not value = Me._AntennaMac Then Me._AntennaMac = value
        End Set
    End Property
    Public Property AntennaSeriale As String
        Get
            Return Me._AntennaSeriale
        End Get
        Set(ByVal value As String)
            If Not value = Me._AntennaSeriale Then Me._AntennaSeriale = value
        End Set
    End Property
    Public Property AntennaBts As String
        Get
            Return Me._AntennaBts
        End Get
        Set(ByVal value As String)
            If Not value = Me._AntennaBts Then Me._AntennaBts = value
        End Set
    End Property

#Region "Proprietà router"

    Public Property RouterModello As String
        Get
            Return Me._RouterModello
        End Get
        Set(ByVal value As String)
            If Not value = Me._RouterModello Then Me._RouterModello = value
        End Set
    End Property
    Public Property RouterMac As String
        Get
            Return Me._RouterMac
        End Get
        Set(ByVal value As String)
            If Not value = Me._RouterMac Then Me._RouterMac = value
        End Set
    End Property
    Public Property RouterSeriale As String
        Get
            Return Me._RouterSeriale
        End Get
        Set(ByVal value As String)
            If Not value = Me._RouterSeriale Then Me._RouterSeriale = value
        End Set
    End Property
    Public Property RouterSeriale2 As String
        Get
            Return Me._RouterSeriale2
        End Get
        Set(ByVal value As String)
            If Not value = Me._RouterSeriale2 Then Me._RouterSeriale2 = value
        End Set
    End Property
    Public Property RouterCella As String
        Get
            Return Me._RouterCella
        End Get
        Set(ByVal value As String)
            If Not value = Me._RouterCella Then Me._RouterCella = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' No order is enforced among the installation, activation, expiry and contract dates, so an
    ''' expiry earlier than activation is stored as given.
    ''' </summary>
    Public Property DataInstallazione As Date
        Get
            Return Me._DataInstallazione
        End Get
        Set(ByVal value As Date)
            Me._DataInstallazione = value
        End Set
    End Property

    Public Property DataAttivazione As Date
        Get
            Return Me._DataAttivazione
        End Get
        Set(ByVal value As Date)
            Me._DataAttivazione = value
        End Set
    End Property
    Public Property DataScadenza As Date
        Get
            Return Me._DataScadenza
        End Get
        Set(ByVal value As Date)
            Me._DataScadenza = value
        End Set
    End Property
    Public Property DataContratto As Date
        Get
            Return Me._DataContratto
        End Get
        Set(ByVal value As Date)
            Me._DataContratto = value
        End Set
    End Property
    Public Property ContrattoCodice As String
        Get
            Return Me._ContrattoCodice
        End Get
        Set(ByVal value As String)
            ' Contract code and line type are free text; LineaTipo is not checked against any list
            ' of allowed values.
            If Not value = Me._ContrattoCodice Then Me._ContrattoCodice = value
        End Set
    End Property
    Public Property LineaTipo As String
        Get
            Return Me._LineaTipo
        End Get
        Set(ByVal value As String)
            If Not value = Me._LineaTipo Then Me._LineaTipo = value
        End Set
    End Property
    Public Property IpStatico As String
        Get
            Return Me._IpStatico
        End Get
        Set(ByVal value As String)
            ' The static IP is kept as text without parsing, so an empty string and a malformed
            ' address are both accepted.
            If Not value = Me._IpStatico Then Me._IpStatico = value
        End Set
    End Property

    ' Ip tv 
    Public Property HasIpTv As Boolean
        Get
            Return Me._HasIpTv
        End Get
        Set(ByVal value As Boolean)
            Me._HasIpTv = value
        End Set
    End Property

    Public Property IpTvDataAttivazione As Date
        Get
            Return Me._IpTvDataAttivazione
        End Get
        Set(ByVal value As Date)
            Me._IpTvDataAttivazione = value
        End Set
    End Property
    ''' <summary>
    ''' As with the main contract dates, the IP TV expiry is not checked against its activation
    ''' date.
    ''' </summary>
    Public Property IpTvDataScadenza As Date
        Get
            Return Me._IpTvDataScadenza
        End Get
        Set(ByVal value As Date)
            Me._IpTvDataScadenza = value
        End Set
    End Property
    Public Property IpTvSeriale As String
        Get
            Return Me._IpTvSeriale
        End Get
        Set(ByVal value As String)
            If Not value = Me._IpTvSeriale Then Me._IpTvSeriale = value
        End Set
    End Property


    Public Property VoipDataAttivazione As Date
        Get
            Return Me._VoipDataAttivazione
        End Get
        Set(ByVal value As Date)
            Me._VoipDataAttivazione = value
        End Set
    End Property
    Public Property VoipUserID As String
        Get
            Return Me._VoipUserID
        End Get
        Set(ByVal value As String)
            If Not value = Me._VoipUserID Then Me._VoipUserID = value
        End Set
    End Property
    Public Property VoipPassword As String
        Get
            Return Me._VoipPassword
        End Get
        Set(ByVal value As String)
            If Not value = Me._VoipPassword Then Me._VoipPassword = value
        End Set
    End Property
    Public Property VoipTipoApparecchio As String
        Get
            Return Me._VoipTipoApparecchio
        End Get
        Set(ByVal value As String)
            If Not value = Me._VoipTipoApparecchio Then Me._VoipTipoApparecchio = value
        End Set
    End Property
    Public Property VoipNumeroProvenienza As String
        Get
            Return Me._VoipNumeroProvenienza
        End Get
        Set(ByVal value As String)
            ' The provenance number, operator and migration code are stored side by side, with no
            ' check that they are filled together.
            If Not value = Me._VoipNumeroProvenienza Then Me._VoipNumeroProvenienza = value
        End Set
    End Property
    Public Property VoipOperatoreProvenienza As String
        Get
            Return Me._VoipOperatoreProvenienza
        End Get
        Set(ByVal value As String)
            If Not value = Me._VoipOperatoreProvenienza Then Me._VoipOperatoreProvenienza = value
        End Set
    End Property
    Public Property VoipCodiceMigrazione As String
        Get
            Return Me._VoipCodiceMigrazione
        End Get
        Set(ByVal value As String)
            If Not value = Me._VoipCodiceMigrazione Then Me._VoipCodiceMigrazione = value
        End Set
    End Property

#End Region

#Region "Note"

    Public Property Note As String
        Get
            Return Me._Note
        End Get
        Set(ByVal value As String)
            ' Note accepts text of any length and content, including line breaks.
            If Not value = Me._Note Then Me._Note = value
        End Set
    End Property

#End Region
End Class
