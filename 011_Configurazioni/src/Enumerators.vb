Imports FunzioniComuni
''' <summary>
''' Values follow declaration order from 0; reordering members changes their numbers.
''' </summary>
Public Enum TipoCalcolo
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
    DataFattura
    DataFatturaFineMese
End Enum
Public Enum FattureRaggruppamentoSelezione
    Amministratore
    ClienteRagioneSociale
    ClienteCodice
    NumeroFattura
    SingoloFile
End Enum
Public Enum RicercaTipoEnum
    Inizio
    Contiene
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
    CompraLicenseBase = AcquistoLicenzaBase
End Enum
Public Enum ClienteTipoClass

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
        PDF
    End Enum
End Class
