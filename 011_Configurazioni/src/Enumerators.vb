Imports FunzioniComuni
''' <summary>
''' Values follow declaration order from 0; reordering members changes their numbers.
''' </summary>
Public Enum TipoCalcolo
    ImportoFisso
    Visite
    Ore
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
End Enum
Public Enum ClienteTipoClass

    Azienda

    Privato

    PubblicaAmministrazione

End Enum
