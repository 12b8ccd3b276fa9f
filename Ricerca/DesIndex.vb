' Text indices (Lingue.xml) named by the quote search form Preventivi.vb.
Public Enum DesIndex
    RicercaPreventivi = 1512
    Help = 146
    Inserisci = 135
    MenuRicerca = 1395
    TipoRicerca = 1336
    Conteneti = 1338
    PiuSimile = 1337
    NumeroRecord = 748
    DataDDT = 97
    ClienteRagioneSociale = 30
    ClienteCitta = 34
    ClienteIndirizzo = 32
    ClienteTelefono = 36
    Riferimento = 37
End Enum
