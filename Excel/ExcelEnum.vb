''' <summary>
''' The cell formats FunzioniExcel.FormatCell applies, one per call.
''' </summary>
Public Class ExcelEnum
    ''' <summary>
    ''' Each member names a single formatting step, so a combined look, such as IntestaColonna's
    ''' bold, centred, grey-bordered heading, takes several FormatCell calls on the same cell.
    ''' </summary>
    Public Enum tFormat
        AlineamentoVerticale_Centrato
        AlineamentoOrizzontale_Sinistra
        AlineamentoOrizzontale_Centrato
        AlineamentoOrizzontale_Destra
        Font_Bold
        Format_Text
        ACapoAutomatico
        Format_Bordato
        Format_BordatoGrigio
        Format_BordatoLeggero
        Linea_Alto
        Linea_Alto_Spessa
        Linea_Basso
        Linea_Basso_Spessa
        Linea_Destra
        Linea_Destra_Spessa
        Linea_Sinistra
        Linea_Sinistra_Spessa
        Color_Verde
        Color_Rosso
    End Enum
End Class
