' Builds the whole report layout at run time from a list of field descriptors and binds it to a
' DataTable. ReportStart sets an A4 page with fixed margins and fills the page header with company
' name, VAT number, software name, current date and a bold centred title. It then walks
' CampiReport, stacking bold captions and bound textboxes down the detail band, with an optional
' picture on the left. Detail1_Format loads each row's picture and hides empty suppressible
' fields, and PageFooter1_BeforePrint writes the page counter. ConfigurazioniSoftware, CampiReport
' and dtDetails must be set before the report runs, because ReportStart reads all three.
Imports Configurazioni
Imports FunzioniComuni
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Public Class rptStandard
    Public Enum valTipoDiStampa
        Video
        Stampante
    End Enum
    Private _ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    Private ReadOnly FunzioniFiles As New FunzioniComuni.GestioneFiles
    ''' <summary>
    ''' Each descriptor can add a caption (LabelIndex &gt; 0), a bound field (non-empty DataField)
    ''' or both, and list order sets the vertical order of rows.
    ''' </summary>
    Private _CampiReport As New List(Of clsCampoReport)

    Public TipoDiStampa As valTipoDiStampa
    ''' <summary>
    ''' Becomes the DataSource at the end of ReportStart, and its column types decide date
    ''' formatting, so every non-image DataField must name one of its columns or the DataType lookup
    ''' fails.
    ''' </summary>
    Private _dtDetails As New DataTable
    Public Property ConfigurazioniSoftware() As Configurazioni.ConfigurazioniSoftware
        Get
            Return _ConfigurazioniSoftware
        End Get
        Set(ByVal Value As Configurazioni.ConfigurazioniSoftware)
            _ConfigurazioniSoftware = Value
        End Set
    End Property
    Public Property CampiReport() As List(Of clsCampoReport)
        Get
            Return _CampiReport
        End Get
        Set(ByVal Value As List(Of clsCampoReport))
            _CampiReport = Value
        End Set
    End Property
    Public Property dtDetails() As DataTable
        Get
            Return _dtDetails
        End Get
        Set(ByVal Value As DataTable)
            _dtDetails = Value
        End Set
    End Property
    ''' <summary>
    ''' Not printed: it only supplies the base font and MeasureText for sizing every label and
    ''' textbox.
    ''' </summary>
    Private ReadOnly PageStd As New DataDynamics.ActiveReports.Document.Page
    ''' <summary>
    ''' Printable width, which is paper width minus the 1.7 cm right and 1.5 cm left margins; used
    ''' to right-align the date, page counter and field widths.
    ''' </summary>
    Private PageStdWidth As Single = 0
    Private Sub rptStandard_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

		PageStd.Font = New Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Point)
		Me.Document.Printer.PaperKind = System.Drawing.Printing.PaperKind.A4
        Me.PageSettings.Margins.Top = ActiveReport3.CmToInch(1.5!)
        Me.PageSettings.Margins.Bottom = ActiveReport3.CmToInch(1.5!)
        Me.PageSettings.Margins.Right = ActiveReport3.CmToInch(1.7!)
        Me.PageSettings.Margins.Left = ActiveReport3.CmToInch(1.5!)
        PageStdWidth = Me.PageSettings.PaperWidth - Me.PageSettings.Margins.Right - Me.PageSettings.Margins.Left
        Dim lblRagSoc As New Label
        lblRagSoc.Top = ActiveReport3.CmToInch(0.2!)
        lblRagSoc.Left = ActiveReport3.CmToInch(0.2!)
        lblRagSoc.Font = PageStd.Font
        lblRagSoc.Text = ConfigurazioniSoftware.CurrentUser.RagioneSociale
        Me.PageHeader1.Controls.Add(lblRagSoc)
        With lblRagSoc
            ' Widened 5% beyond the measured text so it is not clipped.
            .Width = PageStd.MeasureText(lblRagSoc.Text).Width * 1.05
            .Height = PageStd.MeasureText(lblRagSoc.Text).Height
        End With
        Dim lblPIva As New Label
        lblPIva.Top = lblRagSoc.Top
        ' Same row as the company name, starting 0.2 cm after its right edge.
        lblPIva.Left = lblRagSoc.Left + lblRagSoc.Width + ActiveReport3.CmToInch(0.2!)
        lblPIva.Font = PageStd.Font
        lblPIva.Text = ConfigurazioniSoftware.CurrentUser.PartitaIva
        Me.PageHeader1.Controls.Add(lblPIva)
        With lblPIva
            .Width = PageStd.MeasureText(lblPIva.Text).Width * 1.05
            .Height = PageStd.MeasureText(lblPIva.Text).Height
        End With

        Dim lblTitolo As New Label
        ' Second header row starts 0.2 cm below the first.
        lblTitolo.Top = lblPIva.Top + lblPIva.Height + ActiveReport3.CmToInch(0.2!)
        lblTitolo.Left = lblRagSoc.Left
        lblTitolo.Font = PageStd.Font
        lblTitolo.Text = ConfigurazioniSoftware.Constants.Application.NomeSoftware
        Me.PageHeader1.Controls.Add(lblTitolo)
        With lblTitolo
            .Width = PageStd.MeasureText(lblTitolo.Text).Width * 1.05
            .Height = PageStd.MeasureText(lblTitolo.Text).Height
        End With
        Dim lblDataCorrente As New Label
        lblDataCorrente.Top = lblTitolo.Top
        lblDataCorrente.Font = PageStd.Font
        lblDataCorrente.Text = Now.Date.ToShortDateString
        Me.PageHeader1.Controls.Add(lblDataCorrente)
        With lblDataCorrente
            .Width = PageStd.MeasureText(lblDataCorrente.Text).Width * 1.05
            .Height = PageStd.MeasureText(lblDataCorrente.Text).Height
        End With
        ' Right-aligned: its right edge lands exactly on the printable width.
        lblDataCorrente.Left = PageStdWidth - lblDataCorrente.Width
        ' One text line's height, reused as the detail row step, the picture size (6 lines) and
        ' the header's bottom padding.
        Dim Hrighe As Single = lblDataCorrente.Height


        Dim lblTReport As New Label
        lblTReport.Top = lblTitolo.Top
        lblTReport.Font = PageStd.Font
        lblTReport.Font = New Font(PageStd.Font.Name, PageStd.Font.Size, FontStyle.Bold, GraphicsUnit.Point)
        lblTReport.Left = lblTitolo.Left
        ' Spans from the software name's left edge to the date's right edge, so the centred title
        ' sits mid-row between them.
        lblTReport.Width = (lblDataCorrente.Left + lblDataCorrente.Width) - lblTitolo.Left
        lblTReport.Alignment = DataDynamics.ActiveReports.TextAlignment.Center
        Me.PageHeader1.Controls.Add(lblTReport)

        ' PosY is the next detail row's top, PosX the caption column's left edge (pushed right by
        ' a picture), MaxTesL the widest caption so far.
        Dim PosY, PosX, MaxTesL As Single
        PosY = ActiveReport3.CmToInch(0.1!)
        PosX = ActiveReport3.CmToInch(0.2!)
        MaxTesL = ActiveReport3.CmToInch(0!)

        Dim lstLabels As New List(Of Label)
        Dim lstTextBox As New List(Of TextBox)

        For Each cr In CampiReport
            ' Created on every pass, even if never added, so a suppressible textbox below can
            ' always point to it through Tag.
            Dim lbl As New Label
            If cr.LabelIndex > 0 Then
                Select Case cr.Tipo
                ' If several descriptors are titles, the last one wins; header height becomes
                ' title bottom plus two line heights.
                Case TipoCampoReport.RptTitle
                    lblTReport.Text = ConfigurazioniSoftware.DescrizioniInLingua(cr.LabelIndex)
                    lblTReport.Height = PageStd.MeasureText(lblTReport.Text).Height
                    Me.PageHeader1.Height = lblTReport.Top + lblTReport.Height + Hrighe * 2
                Case Else
                    ' Takes the current PosY; the value textbox below uses the same PosY before it
                    ' advances, so caption and value share a row.
                    lbl.Top = PosY
                    lbl.Font = New Font(PageStd.Font.Name, PageStd.Font.Size, FontStyle.Bold, GraphicsUnit.Point)
                    lbl.Text = ConfigurazioniSoftware.DescrizioniInLingua(cr.LabelIndex)
                    Me.Detail1.Controls.Add(lbl)
                    With lbl
                        .Width = PageStd.MeasureText(lbl.Text).Width * 1.05
                    End With
                    If lbl.Width > MaxTesL Then
                        MaxTesL = lbl.Width
                    End If
                    lstLabels.Add(lbl)
                End Select
            End If

            If cr.DataField.Length > 0 Then
                Select Case cr.Tipo
                    Case TipoCampoReport.Image
                        ' Read by Detail1_Format. There is one txtImage/picImage pair, so image
                        ' descriptors share it.
                        HasImage = True
                        ' Hidden: it only carries the row's file name to Detail1_Format.
                        With txtImage
                            .DataField = cr.DataField
                            .Visible = False
                            Me.Detail1.Controls.Add(txtImage)
                        End With
                        With picImage
                            .Top = PosY
                            .Left = PosX
                            .SizeMode = SizeModes.Zoom
                            .Height = Hrighe * 6
                            .Width = .Height
                            Me.Detail1.Controls.Add(picImage)
                        End With
                        ' The picture does not advance PosY; instead captions and values move
                        ' right by its width plus 0.2 cm.
                        PosX += picImage.Width + ActiveReport3.CmToInch(0.2!)
                    Case Else
                        Dim c As New TextBox
                        With c
                            .Top = PosY
                            .Font = PageStd.Font
                            .DataField = cr.DataField
                            .CanShrink = True
                            If cr.SuppressIfNoValue Then
                                ' Links the caption to its value so Detail1_Format can hide both
                                ' when the value is empty.
                                .Tag = lbl
                            End If
                            If dtDetails.Columns(.DataField).DataType Is GetType(Date) Then
                                .OutputFormat = "Short Date"
                            End If
                        End With
                        Me.Detail1.Controls.Add(c)
                        lstTextBox.Add(c)
                        ' Only textboxes advance the row; a caption with no field shares the next
                        ' field's row.
                        PosY += Hrighe
                End Select
            End If
        Next

        ' Drawn at Y 0, so it separates each record from the previous one.
        With Me.LineSeparator
            .LineStyle = 1
            .X1 = ActiveReport3.CmToInch(0.1!)
            .X2 = PageStdWidth - .Left
            .Y1 = 0
            .Y2 = .Y1
        End With
        Me.Detail1.Controls.Add(Me.LineSeparator)
        ' The band ends at the last row; CanShrink lets it close up when textboxes are hidden or
        ' shrink.
        Me.Detail1.Height = PosY
        Me.Detail1.CanShrink = True


        ' Placed only after the loop, when the picture offset is final.
        For Each l In lstLabels
            l.Left = PosX
        Next

        For Each t In lstTextBox
            ' Values start after the widest caption and extend to the right margin; e.g. with no
            ' picture, PosX 0.2 cm and a 1 in caption, Left is 0.2 cm + 1 in.
            t.Left = PosX + MaxTesL
            t.Width = PageStdWidth - t.Left
        Next

        ' Hidden counters whose texts PageFooter1_BeforePrint combines into the visible page
        ' label.
        With Me.txtPage
            .SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.All
            .SummaryType = DataDynamics.ActiveReports.SummaryType.PageCount
            .Visible = False
            Me.PageFooter1.Controls.Add(Me.txtPage)
        End With

        With Me.txtPagesTotal
            .SummaryType = DataDynamics.ActiveReports.SummaryType.PageCount
            .Visible = False
            Me.PageFooter1.Controls.Add(Me.txtPagesTotal)
        End With

        With lblPage
            .Top = ActiveReport3.CmToInch(0.2!)
            .Left = ActiveReport3.CmToInch(0.2!)
            .Font = PageStd.Font
            ' Placeholder used only to measure the height; the text is rewritten for each page.
            .Text = "1"
            Me.PageFooter1.Controls.Add(lblPage)
            .Height = PageStd.MeasureText(lblPage.Text).Height
        End With

        Me.DataSource = dtDetails
    End Sub
	Private ReadOnly LineSeparator As New DataDynamics.ActiveReports.Line
	Private ReadOnly lblPage As New DataDynamics.ActiveReports.Label
  Private ReadOnly txtPage As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly txtPagesTotal As New DataDynamics.ActiveReports.TextBox

  Private HasImage As Boolean = False
  Private _PathImages As String = String.Empty
  Private ReadOnly txtImage As New DataDynamics.ActiveReports.TextBox
  Private ReadOnly picImage As New DataDynamics.ActiveReports.Picture
  ''' <summary>
  ''' Concatenated directly with the row's file name, so a folder path needs its trailing separator.
  ''' </summary>
  Public Property PathImages() As String
    Get
      Return _PathImages
    End Get
    Set(ByVal Value As String)
      _PathImages = Value
    End Set
  End Property

  Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format

    If HasImage Then
      ' An empty name or missing file hides the picture rather than showing the previous row's
      ' image.
      If txtImage.Text.Length > 0 AndAlso FunzioniFiles.File.TestaEsistenza(Me.PathImages & txtImage.Text) Then
        ' Backslashes become the platform separator; copying into a new Bitmap lets the Using
        ' release the file once loading is done.
        Using Img As Drawing.Image = Drawing.Image.FromFile((Me.PathImages & txtImage.Text).Replace("\"c, IO.Path.DirectorySeparatorChar))
          picImage.Image = New Drawing.Bitmap(Img)
        End Using
        picImage.Visible = True
      Else
        picImage.Image = Nothing
        picImage.Visible = False
      End If
    End If

    ' Both branches are needed because the same controls serve every row, so a field hidden for
    ' one record must be shown again for the next.
    For Each t As ARControl In Me.Detail1.Controls
      If TypeOf (t) Is TextBox Then
        Dim tx As TextBox = t
        If tx.Tag IsNot Nothing AndAlso tx.Text.Length = 0 Then
          CType(tx.Tag, Label).Visible = False
          tx.Visible = False
        ElseIf tx.Tag IsNot Nothing Then
          CType(tx.Tag, Label).Visible = True
          tx.Visible = True
        End If
      End If
    Next

  End Sub

  Private Sub PageFooter1_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageFooter1.BeforePrint
    With lblPage
      ' Gives e.g. "3 / 10", then widens the label 30% and right-aligns it at the printable width.
      .Text = txtPage.Text & " / " & txtPagesTotal.Text
      .Width = PageStd.MeasureText(.Text).Width * 1.3
      .Left = PageStdWidth - .Width
    End With
  End Sub
End Class
