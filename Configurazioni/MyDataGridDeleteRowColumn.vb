''' <summary>
''' Centered, locked, button-style grid column whose width is 20 times the shared screen width
''' factor; it adds no behaviour of its own.
''' </summary>
Public Class MyDataGridDeleteRowColumn
    Inherits MyDataGridTextColumn

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        Allineamento = valAllineamento.Centro
        ButtonStyle = True
        Locked = True
        Width = 20 * MyObjDefinition.Constants.Screen.Width_FattoreMoltiplicativo
    End Sub
#End Region

End Class
