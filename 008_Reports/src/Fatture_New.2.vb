Partial Public Class Fatture_New
    Inherits DataDynamics.ActiveReports.ActiveReport3

#Region "Proprietà"
    ''' <summary>
    ''' These auto-properties are Nothing until the caller assigns them, and the Booleans start as
    ''' False.
    ''' </summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Public Property VisualizzaPagamenti As Boolean
    Public Property GestionePagamenti As Configurazioni.Pagamenti
    ''' <summary>
    ''' Dictionary keys are unique, so each key holds one Integer; calling Add with an existing key
    ''' throws ArgumentException.
    ''' </summary>
    Public Property PagamentiSituazioneList As System.Collections.Generic.Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Each key maps to a whole list, so several overdue payments can share one key; an empty list
    ''' and an absent key are different states.
    ''' </summary>
    Public Property PagamentiScadutiList As System.Collections.Generic.Dictionary(Of Integer, System.Collections.Generic.List(Of Configurazioni.PagamentoClass))
    ''' <summary>
    ''' A List keeps insertion order, so documents come out in the order they were added.
    ''' </summary>
    Public Property DocumentiToPrint As System.Collections.Generic.List(Of Configurazioni.DocumentoClass)
    Public Property RemoveMultiPages As Boolean
#End Region

End Class
