<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class About
    Inherits Configurazioni.MyForm

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.picLogoWork = New System.Windows.Forms.PictureBox()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLogoWork, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picLogo
        '
        Me.picLogo.Image = My.Resources.Resources.obnodex4clean
        Me.picLogo.Location = New System.Drawing.Point(198, 127)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(72, 68)
        Me.picLogo.TabIndex = 0
        Me.picLogo.TabStop = False
        '
        'picLogoWork
        '
        Me.picLogoWork.Image = My.Resources.Resources.obnodex4work
        Me.picLogoWork.Location = New System.Drawing.Point(198, 48)
        Me.picLogoWork.Name = "picLogoWork"
        Me.picLogoWork.Size = New System.Drawing.Size(100, 50)
        Me.picLogoWork.TabIndex = 1
        Me.picLogoWork.TabStop = False
        '
        'About
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.picLogoWork)
        Me.Controls.Add(Me.picLogo)
        Me.Name = "About"
        Me.Text = "About"
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLogoWork, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents picLogoWork As System.Windows.Forms.PictureBox

End Class
