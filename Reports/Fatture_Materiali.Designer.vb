<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Fatture_Materiali
    Inherits DataDynamics.ActiveReports.ActiveReport3

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents Detail1 As DataDynamics.ActiveReports.Detail
    Friend WithEvents txtMaterialeDescrizione As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMaterialeQuantita As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMaterialeImportoUnitario As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMaterialeImportoTotale As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMaterialeSconto As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtMaterialeCodiceIva As DataDynamics.ActiveReports.TextBox
    'QUESTA SUB NASCONDE ALCUNE PROPRIETA E PREDISPONE L'ISTANZA PER IL DESIGNER,
    'NON MODIFICARE.

    'PER MODIFICARE USO IL DESIGNER,
    'NON TENTATE DI MODIFICARLA CON L'EDITOR DEL CODICE.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Fatture_Materiali))
        Me.Detail1 = New DataDynamics.ActiveReports.Detail
        Me.txtMaterialeDescrizione = New DataDynamics.ActiveReports.TextBox
        Me.txtMaterialeQuantita = New DataDynamics.ActiveReports.TextBox
        Me.txtMaterialeImportoUnitario = New DataDynamics.ActiveReports.TextBox
        Me.txtMaterialeImportoTotale = New DataDynamics.ActiveReports.TextBox
        Me.txtMaterialeSconto = New DataDynamics.ActiveReports.TextBox
        Me.txtMaterialeCodiceIva = New DataDynamics.ActiveReports.TextBox
        CType(Me.txtMaterialeDescrizione, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialeQuantita, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialeImportoUnitario, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialeImportoTotale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialeSconto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialeCodiceIva, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail1
        '
        Me.Detail1.CanShrink = True
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.txtMaterialeDescrizione, Me.txtMaterialeQuantita, Me.txtMaterialeImportoUnitario, Me.txtMaterialeImportoTotale, Me.txtMaterialeSconto, Me.txtMaterialeCodiceIva})
        Me.Detail1.Height = 0.65625!
        Me.Detail1.Name = "Detail1"
        '
        'txtMaterialeDescrizione
        '
        Me.txtMaterialeDescrizione.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMaterialeDescrizione.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeDescrizione.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMaterialeDescrizione.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeDescrizione.Border.RightColor = System.Drawing.Color.Black
        Me.txtMaterialeDescrizione.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeDescrizione.Border.TopColor = System.Drawing.Color.Black
        Me.txtMaterialeDescrizione.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeDescrizione.Height = 0.05!
        Me.txtMaterialeDescrizione.Left = 0.375!
        Me.txtMaterialeDescrizione.Name = "txtMaterialeDescrizione"
        Me.txtMaterialeDescrizione.Style = ""
        Me.txtMaterialeDescrizione.Text = "TextBox1"
        Me.txtMaterialeDescrizione.Top = 0.0625!
        Me.txtMaterialeDescrizione.Width = 1.0!
        '
        'txtMaterialeQuantita
        '
        Me.txtMaterialeQuantita.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMaterialeQuantita.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeQuantita.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMaterialeQuantita.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeQuantita.Border.RightColor = System.Drawing.Color.Black
        Me.txtMaterialeQuantita.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeQuantita.Border.TopColor = System.Drawing.Color.Black
        Me.txtMaterialeQuantita.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeQuantita.CanGrow = False
        Me.txtMaterialeQuantita.Height = 0.05!
        Me.txtMaterialeQuantita.Left = 1.625!
        Me.txtMaterialeQuantita.Name = "txtMaterialeQuantita"
        Me.txtMaterialeQuantita.Style = ""
        Me.txtMaterialeQuantita.Text = "TextBox1"
        Me.txtMaterialeQuantita.Top = 0.07291666!
        Me.txtMaterialeQuantita.Width = 1.0!
        '
        'txtMaterialeImportoUnitario
        '
        Me.txtMaterialeImportoUnitario.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMaterialeImportoUnitario.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeImportoUnitario.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMaterialeImportoUnitario.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeImportoUnitario.Border.RightColor = System.Drawing.Color.Black
        Me.txtMaterialeImportoUnitario.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeImportoUnitario.Border.TopColor = System.Drawing.Color.Black
        Me.txtMaterialeImportoUnitario.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeImportoUnitario.CanGrow = False
        Me.txtMaterialeImportoUnitario.Height = 0.05!
        Me.txtMaterialeImportoUnitario.Left = 2.875!
        Me.txtMaterialeImportoUnitario.Name = "txtMaterialeImportoUnitario"
        Me.txtMaterialeImportoUnitario.Style = ""
        Me.txtMaterialeImportoUnitario.Text = "TextBox1"
        Me.txtMaterialeImportoUnitario.Top = 0.07291666!
        Me.txtMaterialeImportoUnitario.Width = 1.0!
        '
        'txtMaterialeImportoTotale
        '
        Me.txtMaterialeImportoTotale.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMaterialeImportoTotale.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeImportoTotale.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMaterialeImportoTotale.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeImportoTotale.Border.RightColor = System.Drawing.Color.Black
        Me.txtMaterialeImportoTotale.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeImportoTotale.Border.TopColor = System.Drawing.Color.Black
        Me.txtMaterialeImportoTotale.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeImportoTotale.CanGrow = False
        Me.txtMaterialeImportoTotale.Height = 0.05!
        Me.txtMaterialeImportoTotale.Left = 4.4375!
        Me.txtMaterialeImportoTotale.Name = "txtMaterialeImportoTotale"
        Me.txtMaterialeImportoTotale.Style = ""
        Me.txtMaterialeImportoTotale.Text = "TextBox1"
        Me.txtMaterialeImportoTotale.Top = 0.07291666!
        Me.txtMaterialeImportoTotale.Width = 1.0!
        '
        'txtMaterialeSconto
        '
        Me.txtMaterialeSconto.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMaterialeSconto.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeSconto.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMaterialeSconto.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeSconto.Border.RightColor = System.Drawing.Color.Black
        Me.txtMaterialeSconto.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeSconto.Border.TopColor = System.Drawing.Color.Black
        Me.txtMaterialeSconto.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeSconto.CanGrow = False
        Me.txtMaterialeSconto.Height = 0.05!
        Me.txtMaterialeSconto.Left = 3.916667!
        Me.txtMaterialeSconto.Name = "txtMaterialeSconto"
        Me.txtMaterialeSconto.Style = ""
        Me.txtMaterialeSconto.Text = "TextBox1"
        Me.txtMaterialeSconto.Top = 0.0625!
        Me.txtMaterialeSconto.Width = 0.5!
        '
        'txtMaterialeCodiceIva
        '
        Me.txtMaterialeCodiceIva.Border.BottomColor = System.Drawing.Color.Black
        Me.txtMaterialeCodiceIva.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeCodiceIva.Border.LeftColor = System.Drawing.Color.Black
        Me.txtMaterialeCodiceIva.Border.LeftStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeCodiceIva.Border.RightColor = System.Drawing.Color.Black
        Me.txtMaterialeCodiceIva.Border.RightStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeCodiceIva.Border.TopColor = System.Drawing.Color.Black
        Me.txtMaterialeCodiceIva.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.None
        Me.txtMaterialeCodiceIva.CanGrow = False
        Me.txtMaterialeCodiceIva.Height = 0.05!
        Me.txtMaterialeCodiceIva.Left = 5.5625!
        Me.txtMaterialeCodiceIva.Name = "txtMaterialeCodiceIva"
        Me.txtMaterialeCodiceIva.Style = ""
        Me.txtMaterialeCodiceIva.Text = "TextBox1"
        Me.txtMaterialeCodiceIva.Top = 0.0625!
        Me.txtMaterialeCodiceIva.Width = 1.0!
        '
        'Fatture_Materiali
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.69!
        Me.PageSettings.PaperWidth = 8.27!
        Me.PrintWidth = 7.479167!
        Me.Sections.Add(Me.Detail1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weigh" & _
                    "t: normal; font-size: 10pt; color: Black; ", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-styl" & _
                    "e: italic; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold; ", "Heading3", "Normal"))
        CType(Me.txtMaterialeDescrizione, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaterialeQuantita, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaterialeImportoUnitario, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaterialeImportoTotale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaterialeSconto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaterialeCodiceIva, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
