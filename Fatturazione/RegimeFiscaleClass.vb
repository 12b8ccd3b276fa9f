' Pairs a fiscal-regime key from Opzioni.RegimeFiscaleEnum with a description text. It also gives
' three of that enum's members local names that carry the same numeric values.
Option Explicit On
Option Strict On

Imports Configurazioni

Friend Class RegimeFiscaleClass
    Public Property Chiave() As Configurazioni.Opzioni.RegimeFiscaleEnum
        Get
            Return _Chiave
        End Get
        Set(ByVal vNewValue As Configurazioni.Opzioni.RegimeFiscaleEnum)
            _Chiave = vNewValue
        End Set
    End Property
    Private _Chiave As Configurazioni.Opzioni.RegimeFiscaleEnum

    Public Property Descrizione() As String
        Get
            Return _Descrizione
        End Get
        Set(ByVal vNewValue As String)
            _Descrizione = vNewValue
        End Set
    End Property
    Private _Descrizione As String

    ''' <summary>
    ''' I nomi con cui GestioneManuale legge CurrentOptions.RegimeFiscale, sui valori salvati di
    ''' Opzioni.RegimeFiscaleEnum (come i numeri 1 e 2 letti altrove).
    ''' </summary>
    Public Enum RegimeFiscaleEnumerator
        ''' <summary>
        ''' Each member takes its value straight from Opzioni.RegimeFiscaleEnum, so a plain cast
        ''' converts between the two enums; Standard stands for Normale and Agricolo for Minimi.
        ''' </summary>
        Standard = Configurazioni.Opzioni.RegimeFiscaleEnum.Normale
        Agricolo = Configurazioni.Opzioni.RegimeFiscaleEnum.Minimi
        Forfettario = Configurazioni.Opzioni.RegimeFiscaleEnum.Forfettario
    End Enum
End Class
