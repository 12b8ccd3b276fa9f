<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InviaEmail
   Inherits Configurazioni.MyForm

   'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
   <System.Diagnostics.DebuggerNonUserCode()> _
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
         If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
         End If
      Finally
         MyBase.Dispose(disposing)
      End Try
   End Sub

   'La finestra di progettazione richiede la seguente procedura
   'Può essere modificata tramite la finestra di progettazione.
   'Non modificarla nell'editor del codice.
   Private components As System.ComponentModel.IContainer

   'NOTA: la procedura che segue è richiesta dalla finestra di progettazione
   'Può essere modificata mediante la finestra di progettazione.  
   'Non modificarla nell'editor del codice.
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      components = New System.ComponentModel.Container()
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.Text = "InviaEmail"
   End Sub

End Class
