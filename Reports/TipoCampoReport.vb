' Declares three field kinds, valued 0, 1 and 2 in order.
Option Strict On
Imports BusinessObjects
Imports ActiveReports.Document
Imports Configurazioni.Configurazione
Imports ActiveReports
Imports System.Drawing

Public Enum TipoCampoReport

    ''' <summary>
    ''' Value 0, so unassigned variables of this type hold Standard.
    ''' </summary>
    Standard
    RptTitle
    Image

End Enum
