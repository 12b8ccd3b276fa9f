Imports Configurazioni

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Fatture
    Inherits Configurazioni.MyForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "Fatture"
    End Sub

    Private ReadOnly gridRicerca As New MyDataGrid

    Private ReadOnly lblRicerca As New MyLabel
    Private ReadOnly txtRicerca As New MyTextBox
    Private WithEvents cmbRicerca As New MyComboBox

    Private ReadOnly lblRecord As New MyLabel
    Private ReadOnly txtRecord As New MyLabel

    Private ReadOnly tlbStandard As New MyToolBar

    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

End Class
