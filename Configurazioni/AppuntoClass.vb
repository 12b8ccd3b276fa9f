''' <summary>
''' Holds one note as passed between Appunti.Load and Appunti.Save. ID 0 means the note has not been
''' saved yet. DataSegnalazione picks the monthly file and supplies the day, and Save compares
''' DataSegnalazioneOld with it by year and month to detect a move; left at Date.MinValue, it means
''' there is no earlier date. Elimina makes Save remove the row. Each setter assigns only when the
''' value differs and has no other effect.
''' </summary>
Public Class AppuntoClass
    Private _ID As Integer
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            If value <> _ID Then
                _ID = value
            End If
        End Set
    End Property

    Private _DataSegnalazioneOld As Date
    Public Property DataSegnalazioneOld() As Date
        Get
            Return _DataSegnalazioneOld
        End Get
        Set(ByVal value As Date)
            If value <> _DataSegnalazioneOld Then
                _DataSegnalazioneOld = value
            End If
        End Set
    End Property
    Private _DataSegnalazione As Date
    Public Property DataSegnalazione() As Date
        Get
            Return _DataSegnalazione
        End Get
        Set(ByVal value As Date)
            If value <> _DataSegnalazione Then
                _DataSegnalazione = value
            End If
        End Set
    End Property

    Private _Nota As String = String.Empty
    Public Property Nota() As String
        Get
            Return _Nota
        End Get
        Set(ByVal value As String)
            If value <> _Nota Then
                _Nota = value
            End If
        End Set
    End Property

    Private _DaSegnalare As Boolean = False
    Public Property DaSegnalare() As Boolean
        Get
            Return _DaSegnalare
        End Get
        Set(ByVal value As Boolean)
            If value <> _DaSegnalare Then
                _DaSegnalare = value
            End If
        End Set
    End Property

    Private _Elimina As Boolean = False
    Public Property Elimina() As Boolean
        Get
            Return _Elimina
        End Get
        Set(ByVal value As Boolean)
            If value <> _Elimina Then
                _Elimina = value
            End If
        End Set
    End Property

End Class
