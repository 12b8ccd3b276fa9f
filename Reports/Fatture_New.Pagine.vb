' Lays out each invoice page and can remove multi-page documents from the finished output.
' Detail1_BeforePrint builds the footer area upward from the bottom of the detail section, with
' FooterMaxHeight as its running height. It then sizes the closing frame, payment text and body
' text to fill the space left above. PageHeader1_Format follows the document ID from page to page,
' counting extra pages in DocumentsToReprint and queuing their indexes in PagesToRemove. ReportEnd
' reads that queue, so it relies on the header having run for every page.
Imports DataDynamics.ActiveReports

Partial Public Class Fatture_New
    Inherits DataDynamics.ActiveReports.ActiveReport3

    'Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware
    'Public Property RemoveMultiPages As Boolean

#Region "Vuoto Sx"
#End Region

    Private Sub Detail1_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.BeforePrint
        With Me
            If SubReportTotali.Visible Then
                ' FooterMaxHeight only grows here, through Math.Max and +=, starting from whatever
                ' it holds on entry. Each frame is 0.2 cm bigger than its subreport, and the
                ' subreport sits 0.1 cm inside it, which leaves a border.
                Me.FooterMaxHeight = Math.Max(Me.FooterMaxHeight, SubReportTotali.Height + ActiveReport3.CmToInch(0.3))
                With ShapeTotali
                    .Left = SubReportTotali.Left - ActiveReport3.CmToInch(0.1)
                    .Width = SubReportTotali.Width + ActiveReport3.CmToInch(0.2)
                    .Height = SubReportTotali.Height + ActiveReport3.CmToInch(0.2)
                    .LineColor = Color.FromArgb(CInt(Me.ConfigurazioniSoftware.CurrentOptions.Documenti_BordiColore))
                End With
            End If

            ShapeTotali.Visible = SubReportTotali.Visible


            If SubReportPagamenti.Visible Then
                Me.FooterMaxHeight = Math.Max(Me.FooterMaxHeight, SubReportPagamenti.Height + ActiveReport3.CmToInch(0.3))
                With shapePagamenti
                    ' Unlike the totals frame, Left is not shifted, so all of the extra 0.2 cm
                    ' width falls on the right.
                    .Left = SubReportPagamenti.Left
                    .Width = SubReportPagamenti.Width + ActiveReport3.CmToInch(0.2)
                    .Height = SubReportPagamenti.Height + ActiveReport3.CmToInch(0.2)
                End With
            End If

            shapePagamenti.Visible = SubReportPagamenti.Visible

            ' top is a cursor that climbs from the bottom of Detail1. With Detail1.Height 10 in,
            ' 0.2 in labels and 0.1 cm ≈ 0.039 in, the stamp-duty label gets Top 9.8 and the
            ' cursor moves to 9.761. The withholding label then gets Top 9.561, so the If order
            ' fixes the stack from the bottom up: stamp duty, withholding, VAT.
            Dim top As Single = .Detail1.Height


            If lblImpostaBolloDicitura.Visible Then
                With lblImpostaBolloDicitura
                    .Top = top - .Height
                    top -= .Height + ActiveReport3.CmToInch(0.1)
                    Me.FooterMaxHeight += .Height + ActiveReport3.CmToInch(0.1)
                End With
            End If
            If lblRitenutaDicitura.Visible Then
                With lblRitenutaDicitura
                    .Top = top - .Height
                    top -= .Height + ActiveReport3.CmToInch(0.1)
                    Me.FooterMaxHeight += .Height + ActiveReport3.CmToInch(0.1)
                End With
            End If
            If lblIvaDicitura.Visible Then
                With lblIvaDicitura
                    .Top = top - .Height
                    top -= .Height + ActiveReport3.CmToInch(0.1)
                    Me.FooterMaxHeight += .Height + ActiveReport3.CmToInch(0.1)
                End With
            End If

            ' This runs after the labels have added their heights, so both subreports share a Top
            ' at the upper edge of the footer area, above the label stack.
            If SubReportTotali.Visible Then
                ShapeTotali.Top = .Detail1.Height - Me.FooterMaxHeight
                SubReportTotali.Top = ShapeTotali.Top + ActiveReport3.CmToInch(0.1)
            End If

            If SubReportPagamenti.Visible Then
                shapePagamenti.Top = .Detail1.Height - Me.FooterMaxHeight
                SubReportPagamenti.Top = shapePagamenti.Top + ActiveReport3.CmToInch(0.1)
            End If

            ' The closing frame fills the gap between the bottom of the detail frame and the top
            ' of the footer area.
            With ShapeChiusura
                .Left = ShapeDettaglio.Left
                .Width = ShapeDettaglio.Width
                .Top = ShapeDettaglio.Top + ShapeDettaglio.Height
                .Height = Detail1.Height - .Top - Me.FooterMaxHeight
            End With

            ' Clearing the text for DDT documents sends them to the branch that hides the payment
            ' line and text.
            If chkIsDdt.Checked Then txtPagamento.Text = String.Empty

            Dim DH As Single = ShapeChiusura.Height

            If txtPagamento.Text Is Nothing OrElse txtPagamento.Text.Length = 0 Then
                LinePagamentoTop.Visible = False
                Me.txtPagamento.Visible = False
            Else
                Me.PageStd.Font = txtPagamento.Font
                ' MeasureParagraphHeight, with PageStd set to the field's font, gives the wrapped
                ' height at the field's width. The text's bottom ends 0.05 cm above
                ' ShapeChiusura.Height, and the line goes 0.1 cm above its top.
                txtPagamento.Top = ShapeChiusura.Height - PageStd.MeasureParagraphHeight(Me.txtPagamento.Text, Me.txtPagamento.Width).Height - ActiveReport3.CmToInch(0.05)
                LinePagamentoTop.Y1 = Me.txtPagamento.Top - ActiveReport3.CmToInch(0.1) : LinePagamentoTop.Y2 = LinePagamentoTop.Y1
                LinePagamentoTop.Visible = True : txtPagamento.Visible = True

                Dim Pm As Single = LinePagamentoTop.Y1 - ActiveReport3.CmToInch(0.05)
            End If

            ' Only one of the two body text boxes is laid out, chosen by whether the OLD box is
            ' visible. Either one starts 0.1 cm below the top of the closing frame.
            If txtCorpoDocumentoOLD.Visible Then
                txtCorpoDocumentoOLD.Top = ShapeChiusura.Top + ActiveReport3.CmToInch(0.1)
                PageStd.Font = txtCorpoDocumentoOLD.Font
                If LinePagamentoTop.Visible Then
                    txtCorpoDocumentoOLD.Height = ShapeChiusura.Height - txtCorpoDocumentoOLD.Top * 2 - (ShapeChiusura.Height - LinePagamentoTop.Top)
                Else
                    txtCorpoDocumentoOLD.Height = ShapeChiusura.Height - txtCorpoDocumentoOLD.Top
                End If
            Else
                txtCorpoDocumento.Top = ShapeChiusura.Top + ActiveReport3.CmToInch(0.1)
                PageStd.Font = txtCorpoDocumento.Font
                txtCorpoDocumento.Height = ShapeChiusura.Height - txtCorpoDocumento.Top
            End If


            txtDimensioningDetail.Visible = False
        End With
    End Sub

    ''' <summary>
    ''' Keyed by document ID; the value counts the pages seen after that document's first page. The
    ''' caller must assign a dictionary before the run, because PageHeader1_Format uses it without a
    ''' null check.
    ''' </summary>
    Public Property DocumentsToReprint As Collections.Generic.Dictionary(Of Integer, Integer)
        Get
            Return _DocumentsToReprint
        End Get
        Set(value As Collections.Generic.Dictionary(Of Integer, Integer))
            _DocumentsToReprint = value
        End Set
    End Property
    Private Sub PageHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader1.Format
        Me.picPiede.Top = 0 : Me.picPiede.Height = 0
        Me.lblPiede.Top = 0 : Me.lblPiede.Height = 0
        Me.PageFooter1.Height = 0

        ' A new document is detected when txtID differs from the previous page's ID. Quotes are
        ' never queued for removal, and Integer.Parse throws if the ID text is not an integer.
        If Me.txtID.Text <> Me.LastID Then
            Me.LastID = Me.txtID.Text : Me.DocumentPage = 1
        ElseIf Not Me.chkIsPreventivo.Checked Then
            Dim idDocumento As Integer = Integer.Parse(Me.LastID)
            If Not Me.DocumentsToReprint.ContainsKey(idDocumento) Then
                Me.DocumentsToReprint.Add(idDocumento, 0)
            End If
            Me.DocumentsToReprint(idDocumento) += 1
            ' Suppose document 42 fills pages 3–5. Page 3 sets lastPage to 3. On page 4 the count
            ' becomes 1, which queues indexes 2 and 3. On page 5 it queues 4, so every page of the
            ' document is flagged.
            If Me.DocumentsToReprint(idDocumento) = 1 Then
                Me.PagesToRemove.Add(Me.lastPage - 1)
            End If
            Me.PagesToRemove.Add(Me.lastPage)
            Me.DocumentPage += 1
        End If
        Me.lastPage = Me.PageNumber
    End Sub

    Private Sub Fatture_New_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportEnd
        ' chkIsPreventivo is read as it stands when ReportEnd fires, not per document.
        If Me.RemoveMultiPages AndAlso Not Me.chkIsPreventivo.Checked Then
            ' Entries are 0-based page indexes (lastPage is the previous page's number). Walking the list
            ' from the end removes later pages first, so earlier indexes still point at the right
            ' page.
            For i As Integer = Me.PagesToRemove.Count - 1 To 0 Step -1
                Me.Document.Pages.Remove(Me.Document.Pages(Me.PagesToRemove.Item(i)))
            Next
        End If
    End Sub

End Class
