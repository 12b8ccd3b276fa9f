' Holds one remote file's name and modification time, as filled by FileWebClass.GetListaFiles.
Imports EnterpriseDT

Public Class FtpFileClass

    Private _FileName As String = String.Empty
    ''' <summary>ottiene e imposta il Filename</summary>
    Public Property FileName() As String
        Get
            Return Me._FileName
        End Get
        Set(ByVal Value As String)
            Me._FileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to DateTime.MinValue, as FileName defaults to an empty string, until set.
    ''' </summary>
    Private _LastUpdate As DateTime = DateTime.MinValue
    ''' <summary>ottiene e imposta LastUpdate</summary>
    Public Property LastUpdate() As DateTime
        Get
            Return Me._LastUpdate
        End Get
        Set(ByVal Value As DateTime)
            Me._LastUpdate = Value
        End Set
    End Property

End Class
