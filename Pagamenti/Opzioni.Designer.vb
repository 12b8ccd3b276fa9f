Imports Configurazioni

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Opzioni
	Inherits MyForm

	Private Components As System.ComponentModel.IContainer

	Private ReadOnly lblRiferimentoVisualizza As New MyLabel
	Private ReadOnly chkRiferimentoVisualizza As New MyCheckBox
	Private ReadOnly tlbStandard As New MyToolBar
	Private ReadOnly tlbBtnHelp As New MyToolBarButton
	Private ReadOnly btnOK As New MyButton
	Private ReadOnly btnAnnulla As New MyButton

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
		Text = "Opzioni"
	End Sub

#End Region

End Class
