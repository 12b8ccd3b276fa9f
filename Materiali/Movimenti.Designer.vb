Imports Configurazioni

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Movimenti
    Inherits MyForm

#Region "Inizializzazione componenti Form"

    ''' <summary>
    ''' Releases the resources used by the form
    ''' </summary>
    ''' <param name="disposing">If True the components in components container are disposed.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Required by Visual Basic Windows Forms Designer
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        components = New System.ComponentModel.Container()

        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "Movimenti"  'title of window, changed in Load

    End Sub

#End Region

#Region "Inizializzazione componenenti Form: oggetti form generali"

    Private ReadOnly panelMovimentoTipo As New MyPanel

    Private ReadOnly lblMovimentoTipo As New MyLabel
    Private ReadOnly lblMovimentoTipoDescrizione As New MyLabel
    Private ReadOnly cmbMovimentoTipo As New MyComboBox
    Private ReadOnly txtMovimentoTipoDescrizione As New MyTextBox
    Private ReadOnly lblMovimentoData As New MyLabel
    Private ReadOnly txtMovimentoData As New MyDateBox

    Private ReadOnly panelMovimento As New MyPanel

    Private ReadOnly lblMateriale As New MyLabel
    Private ReadOnly cmbMateriale As New MyComboBox
    Private ReadOnly btnMateriali As New MyButton
    Private ReadOnly lblMaterialeDescrizione As New MyLabel
    Private ReadOnly lblMovimentoQuantita As New MyLabel
    Private ReadOnly txtMovimentoQuantita As New MyNumericBox
    Private ReadOnly btnEsegui As New MyButton
    Private ReadOnly lblDipendente As New MyLabel
    Private ReadOnly cmbDipendente As New MyComboBox

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton

    Private ReadOnly btnAnnulla As New MyButton

#End Region

End Class
