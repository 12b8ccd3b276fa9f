Imports FunzioniComuni
''' <summary>
''' Values follow declaration order from 0; reordering members changes their numbers.
''' </summary>
Public Enum TipoCalcolo
    ''' <summary>
    ''' Only three distinct values exist, 0 to 2; every later member is an alias, so PER_ORE,
    ''' ImportoOrario and Ore all equal 2 and compare equal.
    ''' </summary>
    ImportoFisso
    Visite
    Ore
    ConImportoForfettario = ImportoFisso
    ConImportoVisita = Visite
    ConImportoOrario = Ore
    ImportoVisita = Visite
    ImportoOrario = Ore
    PER_VISITA = Visite
    PER_ORE = Ore
End Enum

Public Enum TipoScadenzaConfigura
    ''' <summary>
    ''' DataFattura is 0, so it is the value of an unassigned TipoScadenzaConfigura.
    ''' </summary>
    DataFattura
    DataFatturaFineMese
End Enum
Public Enum FattureRaggruppamentoSelezione
    ''' <summary>
    ''' Base values run 0 to 4; the later names reuse them in groups under each comment, so MESE,
    ''' TuttiInsieme and NomeFile all equal 4.
    ''' </summary>
    Amministratore
    ClienteRagioneSociale
    ClienteCodice
    NumeroFattura
    SingoloFile
    ' Ristampa
    NomeFile = SingoloFile
    CodiceCliente = ClienteCodice
    RagioneSocialeCliente = ClienteRagioneSociale
    AmministratoreCliente = NumeroFattura
    Singola = Amministratore
    ' GenerazioneAutomatica
    MESE = SingoloFile
    CODICE_CLIENTE = ClienteCodice
    CLIENTE = ClienteRagioneSociale
    NUMERO_FATTURA = NumeroFattura
    ' GenerazioneDaDdt
    TuttiInsieme = SingoloFile
    PerCliente = ClienteCodice
    PerDittaIntestata = ClienteRagioneSociale
    PerTipoENumero = NumeroFattura
    PerAmministratore = Amministratore
    ' InviaEmail
    Famiglia = Amministratore
    DaClientiNonCodificati = ClienteRagioneSociale
    RagioneSociale = ClienteCodice
    Numero = NumeroFattura
End Enum
Public Enum RicercaTipoEnum
    ''' <summary>
    ''' Only 0 and 1 exist, so a variable holding Codice also tests equal to PerDescrizione and
    ''' RT_INIZIO.
    ''' </summary>
    Inizio
    Contiene
    PerDescrizione = Inizio
    Flitro = Contiene
    RT_INIZIO = Inizio
    RT_TUTTO = Contiene
    Codice = Inizio
    Descrizione = Contiene
    PerCodice = Inizio
    Immediata = Contiene
    VoceContenuta = Contiene
    ContieneVocePiuSimile = Inizio
End Enum
''' <summary>
''' Disabled is 0, so an unassigned ControlloTrialResult reads as Disabled.
''' </summary>
Public Enum ControlloTrialResult
    Disabled
    TrialMode
    Licensed
End Enum
Public Enum RequestTypeEnum
    VerificaAssistenza
    AcquistoLicenzaBase
    AcquistoLicenzaPagamenti
    AcquistoLicenzaDipendenti
    AcquistoLicenzaMagazzino
    RinnovoAssistenza
    ''' <summary>
    ''' Same value as AcquistoLicenzaBase, 1.
    ''' </summary>
    CompraLicenseBase = AcquistoLicenzaBase
End Enum
Public Enum ClienteTipoClass

    ''' <summary>
    ''' Azienda is 0, so an unassigned ClienteTipoClass reads as Azienda and its aliases.
    ''' </summary>
    Azienda

    Privato

    PubblicaAmministrazione

    PersonaFisica = Privato
    Societa = Azienda
    Aziendale = Azienda
    ASL_Enti_Stato = PubblicaAmministrazione
End Enum
''' <summary>
''' Formato di esportazione dei documenti generati (StampeAggiuntive.Certificazioni.ExportFormat).
''' </summary>
Public Class Document
    Public Enum tDocumentExport
        ''' <summary>
        ''' PDF is the only member and equals 0, so a new variable already holds it.
        ''' </summary>
        PDF
    End Enum
End Class
