Imports Configurazioni

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Gestione

#Region " Designer Code "
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally : MyBase.Dispose(disposing) : End Try
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "Gestione"
    End Sub
#End Region

#Region " Oggetti del Form "
    Private ReadOnly panelLimiti As New MyPanel
    Private ReadOnly panelLimiti_lblMeseDal As New MyLabel, panelLimiti_lblAnnoDa As New MyLabel, panelLimiti_lblMeseAl As New MyLabel, panelLimiti_lblAnnoA As New MyLabel
    Private ReadOnly panelLimiti_cmbMeseDal As New MyComboBox, panelLimiti_cmbMeseAl As New MyComboBox, panelLimiti_cmbAnnoDa As New MyComboBox, panelLimiti_cmbAnnoA As New MyComboBox
    Private ReadOnly panelLimiti_lblPagati As New MyLabel, panelLimiti_chkPagati As New MyCheckBox
    Private ReadOnly panelLimiti_Row1 As New MyPanel, panelLimiti_Row2 As New MyPanel, panelLimiti_Row3 As New MyPanel
    Private ReadOnly panelLimiti_lblCliente As New MyLabel, panelLimiti_lblAmministratore As New MyLabel
    Private ReadOnly panelLimiti_cmbClienteSeleziona As New MyComboBox, panelLimiti_cmbAmministratoreSeleziona As New MyComboBox
    Private ReadOnly panelLimiti_txtClienteSelezionato As New MyLabel, panelLimiti_txtClienteSelezionatoID As New MyLabel, panelLimiti_txtAmministratoreSelezionato As New MyLabel, panelLimiti_txtAmministratoreSelezionatoID As New MyLabel
    Private ReadOnly panelLimiti_btnClienteSeleziona As New MyButton, panelLimiti_btnAmministratoreSeleziona As New MyButton
    Private ReadOnly panelLimiti_lblTipoDocumento As New MyLabel, panelLimiti_cmbTipoDocumento As New MyComboBox
    Private ReadOnly panelLimiti_lblOrdinamento As New MyLabel, panelLimiti_cmbOrdinamento As New MyComboBox

    Private ReadOnly panelRaggruppamenti As New MyPanel, lblRaggruppamenti As New MyLabel
    Private ReadOnly tvwRaggruppamenti As New MyTreeViewCheck

    Private ReadOnly gridPagamenti As New MyDataGrid
    Private ReadOnly gridPagamenti_colData As New MyDataGridTextColumn, _
                        gridPagamenti_colDataFattura As New MyDataGridTextColumn, gridPagamenti_colDataPagamento As New MyDataGridTextColumn, _
                        gridPagamenti_colDocumentoID As New MyDataGridNumericColumn, gridPagamenti_colImporto As New MyDataGridNumericColumn, _
                        gridPagamenti_colNumeroFattura As New MyDataGridNumericColumn, gridPagamenti_colTotaleFattura As New MyDataGridNumericColumn, _
                        gridPagamenti_colResiduo As New MyDataGridNumericColumn, gridPagamenti_colAccontoResiduo As New MyDataGridNumericColumn, _
                        gridPagamenti_colIsNotaCredito As New MyDataGridCheckBoxColumn, gridPagamenti_colIsProForma As New MyDataGridCheckBoxColumn, _
                        gridPagamenti_colRiferimento As New MyDataGridTextColumn, gridPagamenti_colAmministratore As New MyDataGridTextColumn, gridPagamenti_colCliente As New MyDataGridTextColumn, _
                        gridPagamenti_colFatturaSearch As New MyDataGridTextColumn, gridPagamenti_colDeleteRow As New MyDataGridTextColumn, gridPagamenti_colClienteID As New MyDataGridNumericColumn, _
                        gridPagamenti_colFatturaApri As New MyDataGridTextColumn, gridPagamenti_colPagato As New MyDataGridCheckBoxColumn, _
                        gridPagamenti_colElimina As New MyDataGridCheckBoxColumn, gridPagamenti_colNote As New MyDataGridTextColumn

    Private ReadOnly tlbStandard As New MyToolBar
    Private ReadOnly tlbBtnHelp As New MyToolBarButton, tlbBtnSalva As New MyToolBarButton, tlbBtnAbbandona As New MyToolBarButton, tlbBtnOpzioni As New MyToolBarButton, tlbBtnExcel As New MyToolBarButton

    Private ReadOnly btnVisualizza As New MyButton, btnAnnulla As New MyButton, btnPagamentoNew As New MyButton
#End Region

End Class
