' Formatting helpers for SpreadsheetGear. FormatCell applies one ExcelEnum.tFormat choice per
' call, so a cell needing text format, alignment and borders takes several calls. StringaColonna
' turns a zero-based column index into letters for A1-style range addresses. ShowWorkbook opens a
' workbook in a SpreadsheetGear WorkbookDesigner. ColoreBordi is read by every border case of
' FormatCell.
Imports C1.Win.C1TrueDBGrid
Imports C1.Win.C1TrueDBGrid.BaseGrid

Public Class FunzioniExcel

    ''' <summary>
    ''' 0 leaves border colours at their default; any other value is read as ARGB through
    ''' Color.FromArgb.
    ''' </summary>
    Public Property ColoreBordi() As Integer = 0

    ''' <summary>
    ''' Values not listed in the Select Case change nothing. Any exception during formatting is
    ''' caught and discarded, so the caller gets no sign of a formatting failure.
    ''' </summary>
    Public Sub FormatCell(ByVal CellaAttiva As SpreadsheetGear.IRange, ByVal Formato As ExcelEnum.tFormat)
        Try
            With CellaAttiva
                Select Case Formato
                    Case ExcelEnum.tFormat.AlineamentoVerticale_Centrato
                        .VerticalAlignment = SpreadsheetGear.VAlign.Center

                    Case ExcelEnum.tFormat.Font_Bold
                        .Font.Bold = True

                    Case ExcelEnum.tFormat.Format_Text
                        ' "@" is the Excel number format for text.
                        .NumberFormat = "@"

                    Case ExcelEnum.tFormat.ACapoAutomatico
                        .WrapText = True

                    Case ExcelEnum.tFormat.AlineamentoOrizzontale_Sinistra
                        .HorizontalAlignment = SpreadsheetGear.HAlign.Left

                    Case ExcelEnum.tFormat.AlineamentoOrizzontale_Centrato
                        .HorizontalAlignment = SpreadsheetGear.HAlign.Center

                    Case ExcelEnum.tFormat.AlineamentoOrizzontale_Destra
                        .HorizontalAlignment = SpreadsheetGear.HAlign.Right

                    ' The grey variant first fills the range with solid light grey, then both
                    ' variants set thin continuous outer edges. The inside vertical lines get only
                    ' weight and colour here.
                    Case ExcelEnum.tFormat.Format_Bordato, ExcelEnum.tFormat.Format_BordatoGrigio
                        If Formato = ExcelEnum.tFormat.Format_BordatoGrigio Then
                            .Interior.Color = Drawing.Color.LightGray
                            .Interior.Pattern = SpreadsheetGear.Pattern.Solid
                        End If
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeLeft)
                            .LineStyle = SpreadsheetGear.LineStyle.Continous
                            .Weight = SpreadsheetGear.BorderWeight.Thin
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeTop)
                            .LineStyle = SpreadsheetGear.LineStyle.Continous
                            .Weight = SpreadsheetGear.BorderWeight.Thin
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                            .LineStyle = SpreadsheetGear.LineStyle.Continous
                            .Weight = SpreadsheetGear.BorderWeight.Thin
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeRight)
                            .LineStyle = SpreadsheetGear.LineStyle.Continous
                            .Weight = SpreadsheetGear.BorderWeight.Thin
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                        With .Borders(SpreadsheetGear.BordersIndex.InsideVertical)
                            .Weight = SpreadsheetGear.BorderWeight.Thin
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With

                    ' Dotted hairline edges, including inside vertical lines, give a lighter grid
                    ' than the thin solid borders above.
                    Case ExcelEnum.tFormat.Format_BordatoLeggero
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeLeft)
                            .LineStyle = SpreadsheetGear.LineStyle.Dot
                            .Weight = SpreadsheetGear.BorderWeight.Hairline
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeTop)
                            .LineStyle = SpreadsheetGear.LineStyle.Dot
                            .Weight = SpreadsheetGear.BorderWeight.Hairline
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                            .LineStyle = SpreadsheetGear.LineStyle.Dot
                            .Weight = SpreadsheetGear.BorderWeight.Hairline
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeRight)
                            .LineStyle = SpreadsheetGear.LineStyle.Dot
                            .Weight = SpreadsheetGear.BorderWeight.Hairline
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                        With .Borders(SpreadsheetGear.BordersIndex.InsideVertical)
                            .LineStyle = SpreadsheetGear.LineStyle.Dot
                            .Weight = SpreadsheetGear.BorderWeight.Hairline
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With

                    ' Each Linea case draws one edge only; the Spessa variants make it thick
                    ' instead of thin.
                    Case ExcelEnum.tFormat.Linea_Alto, ExcelEnum.tFormat.Linea_Alto_Spessa 'ssLineTop
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeTop)
                            .LineStyle = SpreadsheetGear.LineStyle.Continous
                            If Formato = ExcelEnum.tFormat.Linea_Alto_Spessa Then
                                .Weight = SpreadsheetGear.BorderWeight.Thick
                            Else
                                .Weight = SpreadsheetGear.BorderWeight.Thin
                            End If
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                    Case ExcelEnum.tFormat.Linea_Basso, ExcelEnum.tFormat.Linea_Basso_Spessa 'ssLineBottom
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                            .LineStyle = SpreadsheetGear.LineStyle.Continous
                            If Formato = ExcelEnum.tFormat.Linea_Basso_Spessa Then
                                .Weight = SpreadsheetGear.BorderWeight.Thick
                            Else
                                .Weight = SpreadsheetGear.BorderWeight.Thin
                            End If
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                    Case ExcelEnum.tFormat.Linea_Destra, ExcelEnum.tFormat.Linea_Destra_Spessa 'ssLineRight
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeRight)
                            .LineStyle = SpreadsheetGear.LineStyle.Continous
                            If Formato = ExcelEnum.tFormat.Linea_Destra_Spessa Then
                                .Weight = SpreadsheetGear.BorderWeight.Thick
                            Else
                                .Weight = SpreadsheetGear.BorderWeight.Thin
                            End If
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With
                    Case ExcelEnum.tFormat.Linea_Sinistra, ExcelEnum.tFormat.Linea_Sinistra_Spessa 'ssLineLeft
                        With .Borders(SpreadsheetGear.BordersIndex.EdgeLeft)
                            .LineStyle = SpreadsheetGear.LineStyle.Continous
                            If Formato = ExcelEnum.tFormat.Linea_Sinistra_Spessa Then
                                .Weight = SpreadsheetGear.BorderWeight.Thick
                            Else
                                .Weight = SpreadsheetGear.BorderWeight.Thin
                            End If
                            If ColoreBordi <> 0 Then .Color = Drawing.Color.FromArgb(ColoreBordi)
                        End With

                    ' Colours the font, not the fill.
                    Case ExcelEnum.tFormat.Color_Verde
                        .Font.Color = Drawing.Color.Green

                    Case ExcelEnum.tFormat.Color_Rosso
                        .Font.Color = Drawing.Color.Red

                End Select
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Zero-based index to letters: 0 gives "A" and 25 gives "Z". Past that, 51 gives Int(51 / 26)
    ''' + 64 = 65 "A" and 65 + 51 Mod 26 = 90 "Z", so "AZ", while 26 gives "AA".
    ''' </summary>
    Public Function StringaColonna(ByVal nCol As Integer) As String
        If nCol <= 25 Then
            StringaColonna = ChrW(65 + nCol)
        Else
            StringaColonna = ChrW(Int(nCol / 26) + 64) & ChrW(65 + nCol Mod 26)
        End If
    End Function

    'Disegna il Foglio
    Public Sub ShowWorkbook(ByRef Workbook As SpreadsheetGear.IWorkbook, ByVal ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware)
        ' The view is created to hold the workbook and reach its workbook set, which the designer
        ' is built on.
        Dim Workbookview As New SpreadsheetGear.Windows.Forms.WorkbookView
        Workbookview.ActiveWorkbook = Workbook
        ' The lock is held while the designer is configured and shown. The Finally block releases
        ' it and disposes the view even if either step throws.
        Workbookview.GetLock()
        Try
            Dim WorkbookSet = Workbookview.ActiveWorkbookSet
            Dim Designer = New SpreadsheetGear.Windows.Forms.WorkbookDesigner(WorkbookSet)
            ConfigurazioniSoftware.DefinizioneObjStd(Designer, "")
            Designer.Show()

        Finally
            Workbookview.ReleaseLock()
            Workbookview.Dispose()
        End Try
    End Sub

End Class
