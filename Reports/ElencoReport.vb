' The plain list reports ReportConfig_New runs: RubricaClienti_New (address book), Visite_New (visits) and
' FatturatoClienti_New (turnover by customer). The page header holds the company, the date, the title and the column
' captions; one row per record of the DataSource (DataTable or DataView); amount columns are totalled at the end;
' the footer holds "page / pages".
Imports DataDynamics.ActiveReports

Public MustInherit Class ElencoReport
    Inherits ActiveReport3

    ''' <summary>Must be set before Run: texts, company and number format come from it.</summary>
    Public Property ConfigurazioniSoftware As Configurazioni.ConfigurazioniSoftware

    ''' <summary>Format of an amount column: the program's number format, right-aligned, totalled.</summary>
    Protected Const Importo As String = "IMPORTO"
    Private ReadOnly Titolo As Integer
    Private ReadOnly Colonne As New List(Of Tuple(Of String, Integer, Single, String))
    Private ReadOnly PageHeader1 As New PageHeader, Detail1 As New Detail, ReportFooter1 As New ReportFooter
    Private WithEvents PageFooter1 As New PageFooter
    Private ReadOnly txtPage As New TextBox With {.SummaryType = SummaryType.PageCount, .SummaryRunning = SummaryRunning.All, .Visible = False}
    Private ReadOnly txtPagesTotal As New TextBox With {.SummaryType = SummaryType.PageCount, .Visible = False}
    Private ReadOnly lblPage As New Label With {.Alignment = TextAlignment.Right}

    Protected Sub New(titolo As Integer)
        Me.Titolo = titolo
        Sections.AddRange(New Section() {PageHeader1, Detail1, ReportFooter1, PageFooter1})
    End Sub

    ''' <summary>A column: the record's field, the caption's text index, its share of the width, its format.</summary>
    Protected Sub Colonna(campo As String, testo As Integer, quota As Single, Optional formato As String = "")
        Colonne.Add(Tuple.Create(campo, testo, quota, formato))
    End Sub

    Private Sub ElencoReport_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        Dim cs = ConfigurazioniSoftware, riga = 0.22F, bold As New Font("Arial", 9, FontStyle.Bold), normale As New Font("Arial", 9)
        Document.Printer.PaperKind = Drawing.Printing.PaperKind.A4
        With PageSettings.Margins
            .Top = CmToInch(1.5) : .Bottom = .Top : .Left = .Top : .Right = .Top
        End With
        Dim larghezza = PageSettings.PaperWidth - PageSettings.Margins.Left - PageSettings.Margins.Right

        PageHeader1.Controls.AddRange(New ARControl() {
            New Label With {.Text = cs.CurrentUser.RagioneSociale, .Width = larghezza / 2, .Height = riga, .Font = normale},
            New Label With {.Text = Now.Date.ToShortDateString, .Left = larghezza / 2, .Width = larghezza / 2, .Height = riga, .Font = normale, .Alignment = TextAlignment.Right},
            New Label With {.Text = cs.DescrizioniInLingua(Titolo), .Top = riga * 1.5F, .Width = larghezza, .Height = riga, .Font = New Font("Arial", 11, FontStyle.Bold), .Alignment = TextAlignment.Center},
            New Line With {.X1 = 0, .X2 = larghezza, .Y1 = riga * 4.1F, .Y2 = riga * 4.1F}})
        PageHeader1.Height = riga * 4.3F

        Dim x = 0F, totali = False
        For Each c In Colonne
            Dim w = larghezza * c.Item3, allinea = If(c.Item4 = Importo, TextAlignment.Right, TextAlignment.Left)
            Dim formato = If(c.Item4 = Importo, cs.GetFormatoNumeri(), c.Item4)
            PageHeader1.Controls.Add(New Label With {.Text = cs.DescrizioniInLingua(c.Item2), .Left = x, .Top = riga * 3, .Width = w, .Height = riga, .Font = bold, .Alignment = allinea})
            Detail1.Controls.Add(New TextBox With {.DataField = c.Item1, .Left = x, .Width = w, .Height = riga, .Font = normale, .Alignment = allinea, .OutputFormat = formato})
            If c.Item4 = Importo Then
                ReportFooter1.Controls.Add(New TextBox With {.DataField = c.Item1, .SummaryType = SummaryType.GrandTotal, .Left = x, .Top = riga * 0.3F, .Width = w, .Height = riga, .Font = bold, .Alignment = allinea, .OutputFormat = formato})
                totali = True
            End If
            x += w
        Next
        Detail1.Height = riga
        ReportFooter1.Controls.AddRange(New ARControl() {
            New Line With {.X1 = 0, .X2 = larghezza, .Y1 = riga * 0.15F, .Y2 = riga * 0.15F},
            New Label With {.Text = cs.DescrizioniInLingua(723), .Top = riga * 0.3F, .Width = larghezza * Colonne(0).Item3, .Height = riga, .Font = bold}})
        ReportFooter1.Height = riga * 1.5F
        ReportFooter1.Visible = totali

        lblPage.Width = larghezza : lblPage.Height = riga : lblPage.Font = normale
        PageFooter1.Controls.AddRange(New ARControl() {txtPage, txtPagesTotal, lblPage})
        PageFooter1.Height = riga
    End Sub

    Private Sub PageFooter1_BeforePrint(sender As Object, e As EventArgs) Handles PageFooter1.BeforePrint
        lblPage.Text = txtPage.Text & " / " & txtPagesTotal.Text
    End Sub
End Class

''' <summary>"RUBRICA CLIENTI": the customers' (or suppliers') table of the search windows.</summary>
Public Class RubricaClienti_New
    Inherits ElencoReport
    Public Sub New()
        MyBase.New(161)
        Colonna("RagioneSociale", 702, 0.28F)
        Colonna("Indirizzo", 705, 0.22F)
        Colonna("Cap", 706, 0.07F)
        Colonna("Citta", 707, 0.13F)
        Colonna("Telefono", 709, 0.12F)
        Colonna("Mail", 712, 0.18F)
    End Sub
End Class

''' <summary>"GESTIONE VISITE": a view of visits with the fields of VisitaClass.</summary>
Public Class Visite_New
    Inherits ElencoReport
    Public Sub New()
        MyBase.New(92)
        Colonna("Data", 926, 0.12F, "Short Date")
        Colonna("ClienteRagioneSociale", 702, 0.38F)
        Colonna("OraDa", 901, 0.1F)
        Colonna("OraA", 902, 0.1F)
        Colonna("Promemoria", 713, 0.3F)
    End Sub
End Class

''' <summary>"FATTURATO CLIENTI": a view of customers' amounts with the fields of DocumentoClass.</summary>
Public Class FatturatoClienti_New
    Inherits ElencoReport
    Public Sub New()
        MyBase.New(800)
        Colonna("ClienteRagioneSociale", 702, 0.4F)
        Colonna("Imponibile", 721, 0.2F, Importo)
        Colonna("ImportoIVA", 722, 0.2F, Importo)
        Colonna("TotaleFattura", 723, 0.2F, Importo)
    End Sub
End Class
