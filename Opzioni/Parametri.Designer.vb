<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Parametri
Inherits Configurazioni.MyForm


	Private components As System.ComponentModel.IContainer

	'IMPORTANTE
	' La procedura di modifica del Form di Windows utilizza il codice
	' riportato di seguito.
	' Non deve essere modificata mediante l'editor del codice.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Text = "Parametri"
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then If Not (components Is Nothing) Then components.Dispose()
		MyBase.Dispose(disposing)
	End Sub

End Class
