''' <summary>
''' ToolTip shown after 100 ms and hidden after 500 ms, even on inactive forms.
''' </summary>
Public Class MyToolTip
    Inherits ToolTip

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        AutoPopDelay = 500
        InitialDelay = 100
        ReshowDelay = 500
        ShowAlways = True
    End Sub
#End Region

End Class
