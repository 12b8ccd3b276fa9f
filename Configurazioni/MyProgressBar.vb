' Progress bar created hidden, with the standard button height and label font; the custom render
' mode makes it draw with the shared renderer.
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar
Imports Configurazioni.MyObjDefinition

Public Class MyProgressBar
    Inherits ProgressBarX

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        Font = MyObjDefinition.FontStd.Label
        Visible = False
        Height = MyObjDefinition.HeightStd.Button
        RenderMode = eRenderMode.Custom
        Renderer = MyObjDefinition.RendererStyle
    End Sub
#End Region

End Class
