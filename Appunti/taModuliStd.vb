''' <summary>
''' Indici dei testi (Lingue.xml) della segnalazione appunti.
''' </summary>
Friend Class taModuliStd
    Public Const SEGNALAPPUNTO_DESCRIZIONE As Integer = 1513
    Public Const SEGNALAPPUNTO_DATA_DESCRIZIONE As Integer = 835
    Public Const LOCALI_DESCRIZIONE_RIPROPONI_OGGI As Integer = 1514
    Public Const LOCALI_DESCRIZIONE_RIPROPONI_DOMANI As Integer = 1515
    Public Const LOCALI_DESCRIZIONE_RIPROPONI_SCEGLI_DATA As Integer = 1516
End Class
