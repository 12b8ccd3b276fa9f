''' <summary>
''' Centered, button-style grid column with value translation turned on; otherwise identical to its
''' base.
''' </summary>
Public Class MyDataGridCheckBoxColumn
    Inherits MyDataGridTextColumn

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        Allineamento = valAllineamento.Centro
        ButtonStyle = True
        ValueItems.Translate = True
    End Sub
#End Region

End Class
