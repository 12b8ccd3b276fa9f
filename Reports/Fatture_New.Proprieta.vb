Partial Public Class Fatture_New
    Inherits DataDynamics.ActiveReports.ActiveReport3

#Region "Proprietà"
    ''' <summary>
    ''' The lists start empty and RemoveMultiPages True; the rest are Nothing or False until the
    ''' caller assigns them.
    ''' </summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property VisualizzaPagamenti As Boolean
    Public Property GestionePagamenti As Configurazioni.Pagamenti
    ''' <summary>
    ''' Dictionary keys are unique, so each key holds one Integer; calling Add with an existing key
    ''' throws ArgumentException.
    ''' </summary>
    Public Property PagamentiSituazioneList As New System.Collections.Generic.Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Each key maps to a whole list, so several overdue payments can share one key; an empty list
    ''' and an absent key are different states.
    ''' </summary>
    Public Property PagamentiScadutiList As New System.Collections.Generic.Dictionary(Of Integer, System.Collections.Generic.List(Of Configurazioni.PagamentoClass))
    ''' <summary>
    ''' A List keeps insertion order, so documents come out in the order they were added.
    ''' </summary>
    Public Property DocumentiToPrint As New System.Collections.Generic.List(Of Configurazioni.DocumentoClass)
    Public Property RemoveMultiPages As Boolean = True
#End Region

End Class
