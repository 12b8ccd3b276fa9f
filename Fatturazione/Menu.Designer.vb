<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Menu
    Inherits Configurazioni.MyForm

#Region " Windows Form Designer generated code "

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

    Private ReadOnly panelTipo As Configurazioni.MyPanel = New Configurazioni.MyPanel
    Private ReadOnly optFattureManuali As Configurazioni.MyRadioButton = New Configurazioni.MyRadioButton
    Private ReadOnly optFattureAutomatiche As Configurazioni.MyRadioButton = New Configurazioni.MyRadioButton
    Private ReadOnly optFattureRistampa As Configurazioni.MyRadioButton = New Configurazioni.MyRadioButton
    Private ReadOnly optFattureSend As Configurazioni.MyRadioButton = New Configurazioni.MyRadioButton
    Private ReadOnly optFattureRicercaAvanzata As Configurazioni.MyRadioButton = New Configurazioni.MyRadioButton
    Private ReadOnly optFattureElettroniche As Configurazioni.MyRadioButton = New Configurazioni.MyRadioButton
    Private ReadOnly optDdtGestioneManuale As Configurazioni.MyRadioButton = New Configurazioni.MyRadioButton
    Private ReadOnly optDdtGeneraFatture As Configurazioni.MyRadioButton = New Configurazioni.MyRadioButton
    Private ReadOnly btnOK As Configurazioni.MyButton = New Configurazioni.MyButton
    Private ReadOnly btnAnnulla As Configurazioni.MyButton = New Configurazioni.MyButton
    Private ReadOnly tlbStandard As Configurazioni.MyToolBar = New Configurazioni.MyToolBar
    Private ReadOnly tlbBtnHelp As Configurazioni.MyToolBarButton = New Configurazioni.MyToolBarButton

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form.
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "Parametri"
    End Sub

#End Region

End Class
