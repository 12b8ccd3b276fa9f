''' <summary>
''' Lays out and formats the material rows of an invoice report. The public left and width fields
''' start at zero and are not set in this class; BeforePrint copies them onto each row's text boxes
''' so the value columns line up with their labels. Format blanks numeric cells whose value is zero
''' and turns the VAT id into its short code through GestioneCodiciIva, which must be set before the
''' report runs. Format also gives every cell in the row the measured height of the description.
''' </summary>
Public Class Fatture_Materiali
    Private _GestioneCodiciIva As Configurazioni.CodiciIva
    Public lblMaterialeQuantita_Left, lblMaterialeImportoUnitario_Left, lblMaterialeSconto_Left, lblMaterialeImportoTotale_Left, lblMaterialeCodiceIva_Left As Single
    Public lblMaterialeQuantita_Width, lblMaterialeImportoUnitario_Width, lblMaterialeSconto_Width, lblMaterialeImportoTotale_Width, lblMaterialeCodiceIva_Width As Single
    ''' <summary>
    ''' Never printed; it is used only to measure text, so it must use the same font as the
    ''' description box.
    ''' </summary>
    Private ReadOnly PageStd As New DataDynamics.ActiveReports.Document.Page

    Public Property GestioneCodiciIva() As Configurazioni.CodiciIva
        Get
            Return Me._GestioneCodiciIva
        End Get
        Set(ByVal value As Configurazioni.CodiciIva)
            Me._GestioneCodiciIva = value
        End Set
    End Property

    Private Sub Fatture_Materiali_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' ReportStart runs before any detail row is formatted, so every MeasureText call measures
        ' with the description's font.
        PageStd.Font = Me.txtMaterialeDescrizione.Font
    End Sub

    Private Sub Detail1_BeforePrint(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail1.BeforePrint
        Me.txtMaterialeQuantita.Left = lblMaterialeQuantita_Left
        Me.txtMaterialeImportoUnitario.Left = lblMaterialeImportoUnitario_Left
        Me.txtMaterialeSconto.Left = lblMaterialeSconto_Left
        Me.txtMaterialeImportoTotale.Left = lblMaterialeImportoTotale_Left
        Me.txtMaterialeCodiceIva.Left = lblMaterialeCodiceIva_Left
        Me.txtMaterialeQuantita.Width = lblMaterialeQuantita_Width
        Me.txtMaterialeImportoUnitario.Width = lblMaterialeImportoUnitario_Width
        Me.txtMaterialeSconto.Width = lblMaterialeSconto_Width
        Me.txtMaterialeImportoTotale.Width = lblMaterialeImportoTotale_Width
        Me.txtMaterialeCodiceIva.Width = lblMaterialeCodiceIva_Width
    End Sub

    Private Sub Detail1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail1.Format
        With Me.txtMaterialeQuantita
            If .Visible = True Then
                ' A zero prints as an empty cell rather than "0", so a line with quantity 0 shows
                ' no quantity.
                If CDbl(.Value) = 0 Then
                    .Text = String.Empty
                End If
            End If
        End With
        With Me.txtMaterialeImportoUnitario
            If .Visible = True Then
                If CDbl(.Value) = 0 Then
                    .Text = String.Empty
                End If
            End If
        End With
        With Me.txtMaterialeSconto
            If .Visible = True Then
                If CDbl(.Value) = 0 Then
                    .Text = String.Empty
                End If
            End If
        End With
        With Me.txtMaterialeImportoTotale
            If .Visible = True Then
                If CDbl(.Value) = 0 Then
                    .Text = String.Empty
                End If
            End If
        End With
        With Me.txtMaterialeCodiceIva
            If .Visible = True Then
                ' The box holds a numeric VAT id, and empty text is left as it is. Integer.Parse
                ' throws on text that is not an integer.
                If .Text.Length > 0 Then
                    .Text = GestioneCodiciIva.GetCodiceIva_ByID(Integer.Parse(.Text)).Sigla
                End If
            End If
        End With
        ' A description that wraps to three lines gives a three-line height, which each other cell
        ' then copies so the row's cells stay level.
        Me.txtMaterialeDescrizione.Height = PageStd.MeasureText(Me.txtMaterialeDescrizione.Text).Height
        Me.txtMaterialeCodiceIva.Height = Me.txtMaterialeDescrizione.Height
        Me.txtMaterialeImportoTotale.Height = Me.txtMaterialeDescrizione.Height
        Me.txtMaterialeSconto.Height = Me.txtMaterialeDescrizione.Height
        Me.txtMaterialeImportoUnitario.Height = Me.txtMaterialeDescrizione.Height
        Me.txtMaterialeQuantita.Height = Me.txtMaterialeDescrizione.Height
    End Sub
End Class
