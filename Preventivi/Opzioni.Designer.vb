<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Opzioni
    Inherits Configurazioni.MyForm

    Private components As System.ComponentModel.IContainer

#Region "[Form Generated Code]"
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Text = "Certificazioni"
    End Sub
#End Region

End Class
