<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Menu
   Inherits Configurazioni.MyForm

   Private Components As System.ComponentModel.IContainer

   Private ReadOnly panelTipo As New Configurazioni.MyPanel
   Private ReadOnly optClienti As New Configurazioni.MyRadioButton
   Private ReadOnly optFornitori As New Configurazioni.MyRadioButton
   Private ReadOnly btnOK As New Configurazioni.MyButton
   Private ReadOnly btnAnnulla As New Configurazioni.MyButton
   Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
   Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton

#Region " Windows Form Designer generated code "

   <System.Diagnostics.DebuggerNonUserCode()>
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
         If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
         End If
      Finally
         MyBase.Dispose(disposing)
      End Try
   End Sub

   <System.Diagnostics.DebuggerStepThrough()>
   Private Sub InitializeComponent()
      Components = New System.ComponentModel.Container()
      AutoScaleMode = AutoScaleMode.Font
      Text = "Parametri"
   End Sub

#End Region

End Class
