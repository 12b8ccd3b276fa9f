' Text indices (Lingue.xml) and enums MovimentiVisualizza and Menu name.

Public Enum MovimentiVisualizzazioneTipo
    Articolo
    Dipendente
End Enum

''' <summary>Movement types as kept in MaterialeMovimentoClass.MovimentoTipo (GlobalClass.LoadMovimentiTipo).</summary>
Public Enum EnumMovimentoTipo
    ''' <summary>
    ''' Values start at 1, so an EnumMovimentoTipo left at its default of zero matches none of the
    ''' named members.
    ''' </summary>
    Acquisto = 1
    Carico = 2
    Scarico = 3
End Enum

Public Class MessaggiDefinizione
    Public Const GestioneMovimenti As Integer = 1094
End Class

Public Class Messaggi
    Public Class StandardMessaggi
        ''' <summary>
        ''' Same index as the IndiceDescrizione given to the help toolbar buttons in the forms.
        ''' </summary>
        Public Const Comune_Help As Integer = 146
        ''' <summary>
        ''' Same index as the label of btnVisualizza in the payments form.
        ''' </summary>
        Public Const Comune_Visualizza As Integer = 811
        Public Const Comune_Chiudi As Integer = 1504
    End Class
End Class

Public Class MessaggiProgramma
    Public Class GestioneMovimenti
        ''' <summary>
        ''' MeseDal and MeseAl use the same indices (808, 809) as the month labels of the payments
        ''' form.
        ''' </summary>
        Public Const MeseDal As Integer = 808
        Public Const AnnoDal As Integer = 1505
        Public Const MeseAl As Integer = 809
        Public Const AnnoAl As Integer = 1506
        Public Const ArticoloCodice As Integer = 1112
        ''' <summary>
        ''' Same value as GestioneDipendente.NomeCompleto, so both constants resolve to the same
        ''' text.
        ''' </summary>
        Public Const DipendenteCodice As Integer = 1104
        Public Const MovimentoData As Integer = 1103
        Public Const MovimentoTipo As Integer = 1095
        Public Const MovimentoDescrizione As Integer = 1096
        Public Const Quantita As Integer = 1098
        Public Const DisponibilitaMagazzino As Integer = 1510
        Public Const AssegnazioniDipendente As Integer = 1511
        Public Const Acquisto As Integer = 1507
        Public Const MovimentoCarico As Integer = 1508
        Public Const MovimentoScarico As Integer = 1509
    End Class
    Public Class GestioneDipendente
        Public Const NomeCompleto As Integer = 1104
    End Class
End Class
