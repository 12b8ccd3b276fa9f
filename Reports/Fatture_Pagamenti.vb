' Payments subreport of the invoice (Fatture_New): a framed title with the date and amount captions, then one row
' per instalment of its DataSource (List(Of PagamentoClass)). Fatture_New places the controls and sets their texts,
' DataFields and formats.
Imports DataDynamics.ActiveReports

Public Class Fatture_Pagamenti
    Inherits ActiveReport3

    Friend WithEvents GroupHeader1 As New GroupHeader With {.Name = "GroupHeader1"}
    Friend ReadOnly Detail1 As New Detail With {.Name = "Detail1"}
    Friend ReadOnly ShapeScadenze As New Shape
    Friend ReadOnly lblScadenze, lblData, lblImporto As New Label
    Friend ReadOnly txtScadenzaData, txtScadenzaImporto As New TextBox

    Public Sub New()
        GroupHeader1.Controls.AddRange(New ARControl() {ShapeScadenze, lblScadenze, lblData, lblImporto})
        Detail1.Controls.AddRange(New ARControl() {txtScadenzaData, txtScadenzaImporto})
        Detail1.Height = txtScadenzaData.Height
        Sections.AddRange(New Section() {GroupHeader1, Detail1})
    End Sub

    ' The frame closes the title above the column captions.
    Private Sub GroupHeader1_Format(sender As Object, e As EventArgs) Handles GroupHeader1.Format
        ShapeScadenze.Height = lblData.Top - CmToInch(0.1)
    End Sub
End Class
