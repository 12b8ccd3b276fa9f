''' <summary>
''' Centered, locked, button-style grid column sized to 3% of the primary screen's height, for
''' example 32.4 on a screen 1080 pixels tall. It also holds a folder path and a reference to
''' another text column, both only stored here for callers to read.
''' </summary>
Public Class MyDataGridFileOpenColumn
    Inherits MyDataGridTextColumn

#Region "Variabili"
    Private _filesPath As String
    Private _MyColFile As MyDataGridTextColumn
#End Region

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        Allineamento = valAllineamento.Centro
        ButtonStyle = True
        Locked = True
        Width = My.Computer.Screen.Bounds.Height * 0.03
    End Sub
#End Region

#Region "Proprietà"
    Public Property FilesPath() As String
        Get
            Return _filesPath
        End Get

        Set(ByVal value As String)
            _filesPath = value
        End Set
    End Property

    Public Property MyColFile() As MyDataGridTextColumn
        Get
            Return _MyColFile
        End Get

        Set(ByVal value As MyDataGridTextColumn)
            _MyColFile = value
        End Set
    End Property
#End Region

End Class
