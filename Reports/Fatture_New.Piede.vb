' Lays out the report's page footer from the software's current options. SetPiedeDocumento first
' hides the footer and its controls. It then picks one footer source by document kind, in the
' order proforma, DDT, quote, PDF output, and finally the invoice footer. Within that source a
' configured image path beats text. TestoPiede runs only on the text branches; it sets lblPiede's
' font and alignment before returning the text, so the later height measurement sees that font.
' The footer is shown only when an image loads or the chosen text is non-empty.
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
Imports DataDynamics.ActiveReports.Toc
Imports Configurazioni

Partial Public Class Fatture_New
    Inherits DataDynamics.ActiveReports.ActiveReport3

#Region " Sezione di codice generata da Progettazione Windows Form "

#End Region

#Region "groupBy"
    ''' <summary>
    ''' Puo transformarsi in property utilizzata per stabilire le impostazioni di pié di pagina in recordsource click.
    ''' </summary>
    Private Sub SetPiedeDocumento()
        ' Everything starts hidden, so the report prints with no footer when no image loads and no
        ' text is configured.
        Me.PageFooter1.Visible = False
        Me.picPiede.Visible = False
        Me.lblPiede.Visible = False
        Dim sPath As String = String.Empty
        Dim PiedeTesto As String = String.Empty
        Dim confOpzioni As Opzioni = Me.ConfigurazioniSoftware.CurrentOptions
        ' The branches are tested in order, so the first checked box wins. Setting a kind's footer
        ' text to "<<FATTURA>>" skips its branch and falls through to the PDF or invoice footer,
        ' even if that kind has an image configured.
        If Me.chkIsProForma.Checked AndAlso ConfigurazioniSoftware.CurrentOptions.PiedeProforma <> "<<FATTURA>>" Then
            If confOpzioni.ProformaPiedeImmagine.Length > 0 Then
                sPath = confOpzioni.ProformaPiedeImmagine
            Else
                sPath = String.Empty
                PiedeTesto = TestoPiede(confOpzioni.PiedeProforma, confOpzioni.PiedeProformaFontName, confOpzioni.PiedeProformaFontSize, confOpzioni.PiedeProformaAllineamento)
            End If
        ElseIf Me.chkIsDdt.Checked AndAlso ConfigurazioniSoftware.CurrentOptions.PiedeDdt <> "<<FATTURA>>" Then
            If confOpzioni.DdtPiedeImmagine.Length > 0 Then
                sPath = confOpzioni.DdtPiedeImmagine
            Else
                sPath = String.Empty
                PiedeTesto = TestoPiede(confOpzioni.PiedeDdt, confOpzioni.PiedeDdtFontName, confOpzioni.PiedeDdtFontSize, confOpzioni.PiedeDdtAllineamento)
            End If
        ElseIf Me.chkIsPreventivo.Checked AndAlso ConfigurazioniSoftware.CurrentOptions.PiedePreventivo <> "<<FATTURA>>" Then
            If confOpzioni.PreventivoPiedeImmagine.Length > 0 Then
                sPath = confOpzioni.PreventivoPiedeImmagine
            Else
                sPath = String.Empty
                PiedeTesto = TestoPiede(confOpzioni.PiedePreventivo, confOpzioni.PiedePreventivoFontName, confOpzioni.PiedePreventivoFontSize, confOpzioni.PiedePreventivoAllineamento)
            End If
        ElseIf TipoDiStampa = ReportConfig_New.valTipoDiStampa.Pdf AndAlso confOpzioni.FatturaPiedeImmaginePdf <> "<<FATTURA>>" AndAlso (confOpzioni.FatturaPiedeImmaginePdf.Length > 0 OrElse confOpzioni.PiedeFatturaPdf.Length > 0) Then
            ' The PDF footer replaces the invoice one only for PDF output and only when an image or
            ' a text is set; "<<FATTURA>>" in the image path keeps the invoice footer.
            If confOpzioni.FatturaPiedeImmaginePdf.Length > 0 Then
                sPath = confOpzioni.FatturaPiedeImmaginePdf
            Else
                sPath = String.Empty
                PiedeTesto = TestoPiede(confOpzioni.PiedeFatturaPdf, confOpzioni.PiedeFatturaPdfFontName, confOpzioni.PiedeFatturaPdfFontSize, confOpzioni.PiedeFatturaPdfAllineamento)
            End If
        Else
            If confOpzioni.FatturaPiedeImmagine.Length > 0 Then
                sPath = confOpzioni.FatturaPiedeImmagine
            Else
                sPath = String.Empty
                PiedeTesto = TestoPiede(confOpzioni.PiedeFattura, confOpzioni.PiedeFatturaFontName, confOpzioni.PiedeFatturaFontSize, confOpzioni.PiedeFatturaAllineamento)
            End If
        End If
        ' The image takes precedence over text. PiedeTesto stays empty whenever sPath is set, so
        ' if the image fails to load (Image is Nothing), neither image nor text is shown.
        If sPath.Length > 0 Then
            Dim Immagine As New ImageClass(sPath)
            If Immagine.Image IsNot Nothing Then
                'immagine piede
                If Immagine.Height > 250 Then
                    Me.PageFooter1.Height = ActiveReport3.CmToInch(1.5) '1.5 cm in inch
                Else
                    Me.PageFooter1.Height = ActiveReport3.CmToInch(1.5) * Immagine.Height / 250
                End If
                With Me.picPiede
                    .Top = ActiveReport3.CmToInch(0)
                    .SizeMode = SizeModes.Stretch
                    .Image = Immagine.Image
                    .Height = Me.PageFooter1.Height
                    ' .Height was just set equal to the footer height, so the ratio is 1. The
                    ' width becomes PageStdWidth, Left comes out as 0, and the stretched image
                    ' spans the full standard width.
                    .Width = PageStdWidth * .Height / Me.PageFooter1.Height
                    .Left = (PageStdWidth - .Width) / 2
                End With
                Me.picPiede.Visible = True
                Me.PageFooter1.Visible = True
            End If
        ElseIf PiedeTesto.Length > 0 Then
            With Me.lblPiede
                .Top = ActiveReport3.CmToInch(0.2)
                .Left = ActiveReport3.CmToInch(0.1)
                .Width = Me.PrintWidth - (.Left * 2)
                .Text = PiedeTesto
                .Visible = True
            End With
            ' PageStd measures with the label's font, which TestoPiede just set. The measured
            ' paragraph height is then raised by 30% to leave some margin.
            Me.PageStd.Font = Me.lblPiede.Font
            Me.lblPiede.Height = CSng(Me.PageStd.MeasureParagraphHeight(Me.lblPiede.Text, Me.lblPiede.Width).Height * 1.3)
            Me.PageFooter1.Height = Me.lblPiede.Height
            Me.PageFooter1.Visible = True
        End If
        confOpzioni = Nothing
    End Sub

    ''' <summary>
    ''' Sets the footer label's font and alignment and returns the footer text. Alignment values
    ''' other than 0, 1 or 2 leave the label's current alignment unchanged.
    ''' </summary>
    Private Function TestoPiede(ByVal Testo As String, ByVal FontName As String, ByVal FontSize As String, ByVal Allineamento As Integer) As String
        ' FontSize arrives as a string and is converted with CSng, which follows the current
        ' culture's decimal separator and throws on non-numeric text.
        lblPiede.Font = New System.Drawing.Font(FontName, CSng(FontSize), System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Select Case Allineamento
            Case 0
                lblPiede.Alignment = TextAlignment.Left
            Case 1
                lblPiede.Alignment = TextAlignment.Center
            Case 2
                lblPiede.Alignment = TextAlignment.Right
        End Select
        Return Testo
    End Function

#End Region

End Class
