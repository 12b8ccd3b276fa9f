''' <summary>
''' Lists export templates numbered 0 to 6; Nessuno is an alias for Preventivo's value 0, so the two
''' compare equal.
''' </summary>
Public Enum constExportTemplate
    Preventivo
    EstrattoConto_Cliente
    EstrattoConto_Amministratore
    RegistroFatture
    Certificazioni
    AttoNotorieta
    DipendentiTesserino
    Nessuno = Preventivo
End Enum
