<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FattureElettroniche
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Text = "FattureElettroniche"
    End Sub

    Private ReadOnly panelLimiti_Row1 As New Configurazioni.MyPanel
    Private ReadOnly panelLimiti_Row2 As New Configurazioni.MyPanel
    Private ReadOnly panelLimiti_lblDataDa As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_lblDataA As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_txtDataDa As New Configurazioni.MyDateBox
    Private ReadOnly panelLimiti_txtDataA As New Configurazioni.MyDateBox
    Private ReadOnly panelLimiti_lblCliente As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_lblAmministratore As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_cmbClienteSeleziona As New Configurazioni.MyComboBox
    Private ReadOnly panelLimiti_cmbAmministratoreSeleziona As New Configurazioni.MyComboBox
    Private ReadOnly panelLimiti_txtClienteSelezionato As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_txtClienteSelezionatoID As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_txtAmministratoreSelezionato As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_txtAmministratoreSelezionatoID As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_btnClienteSeleziona As New Configurazioni.MyButton
    Private ReadOnly panelLimiti_btnAmministratoreSeleziona As New Configurazioni.MyButton
    Private ReadOnly panelLimiti_lblTipoDocumento As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_cmbTipoDocumento As New Configurazioni.MyComboBox
    Private ReadOnly panelLimiti_lblFattureSort As New Configurazioni.MyLabel
    Private ReadOnly panelLimiti_cmbFattureSort As New Configurazioni.MyComboBox

    Private ReadOnly gridFatture As New Configurazioni.MyDataGrid
    Private ReadOnly gridFatture_colData As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colID As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colNumero As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colTotale As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colImporti As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colImponibile As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colIva As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colRitenuta As New Configurazioni.MyDataGridNumericColumn
    Private ReadOnly gridFatture_colCliente As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colClienteCodice As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colOpen As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colIsNotaCredito As New Configurazioni.MyDataGridCheckBoxColumn
    Private ReadOnly gridFatture_colIsProForma As New Configurazioni.MyDataGridCheckBoxColumn
    Private ReadOnly gridFatture_colIsDDT As New Configurazioni.MyDataGridCheckBoxColumn
    Private ReadOnly gridFatture_colGroupBy As New Configurazioni.MyDataGridTextColumn
    Private ReadOnly gridFatture_colRiferimento As New Configurazioni.MyDataGridTextColumn

    Private ReadOnly tlbStandard As New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnOpzioni As New Configurazioni.MyToolBarButton
    Private ReadOnly tlbBtnExcel As New Configurazioni.MyToolBarButton

    Private ReadOnly btnVisualizza As New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As New Configurazioni.MyButton

End Class
