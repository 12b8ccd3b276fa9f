' Implements a modal editor for a client's list of standard materials. The caller sets
' ConfigurazioniSoftware, MaterialiList and optionally txtCodice/txtRagioneSociale before showing
' the form, because Form_Load reads them all. On load the form builds its controls, fills the
' description drop-down from GestioneMateriali and copies MaterialiList into dtMaterialiCliente,
' which is bound to the grid. Cell edits recompute total and net amounts in BeforeColUpdate, and a
' button column opens MaterialiStandard_Advanced to pick billing months. OK rebuilds MaterialiList
' from the table rows and sets bSeleziona; Annulla or closing the window leaves both untouched.
Imports System.Object
Imports Amministratori
Imports Configurazioni
Imports C1.Win.C1TrueDBGrid
Imports System.Windows.Forms
Imports System.Collections.Generic


Public Class MaterialiStandard
    Inherits MyForm

    ''' <summary>
    ''' Hidden field holding the client code; RiproponiMateriali reads its text, so it must be set
    ''' before the form loads for the drop-down to be filtered by client.
    ''' </summary>
    Public ReadOnly txtCodice As New MyNumericBox
    Public ReadOnly lblRagioneSociale As New MyLabel
    Public ReadOnly txtRagioneSociale As New MyLabel


    Private ReadOnly btnMateriali As New MyButton
    ''' <summary>
    ''' WithEvents is required by the Handles clauses of gridMateriali_BeforeColUpdate and
    ''' gridMateriali_ButtonClick.
    ''' </summary>
    Private WithEvents gridMateriali As New MyDataGrid
    Private ReadOnly gridMateriali_colCodice As New MyDataGridTextColumn
    Private ReadOnly gridMateriali_colDescrizione As New MyDataGridTextColumn
    Private ReadOnly gridMateriali_colIDMesiFatturazione As New MyDataGridTextColumn
    Private ReadOnly gridMateriali_colMesiFatturazione As New MyDataGridTextColumn
    ''' <summary>
    ''' Unbound column (no DataField) whose cell button opens the billing-months dialog for the
    ''' current row.
    ''' </summary>
    Private ReadOnly gridMateriali_colMesiFatturazioneOpen As New MyDataGridTextColumn
    Private ReadOnly gridMateriali_colDeleteRow As New MyDataGridDeleteRowColumn
    Private ReadOnly gridMateriali_colImportoUnitario As New MyDataGridNumericColumn
    Private ReadOnly gridMateriali_colQuantita As New MyDataGridNumericColumn
    Private ReadOnly gridMateriali_colImportoTotale As New MyDataGridNumericColumn
    Private ReadOnly gridMateriali_colSconto As New MyDataGridNumericColumn
    Private ReadOnly gridMateriali_colImportoNetto As New MyDataGridNumericColumn

    ''' <summary>
    ''' Rebuilt by LoadMaterialiStandard and bound to the grid; its column names must match the
    ''' DataField of each grid column, and btnOK_Click reads the edited rows back from it.
    ''' </summary>
    Dim dtMaterialiCliente As New DataTable

    Private ReadOnly tlbStandard As New MyToolBar(), _
        tlbBtnHelp As New MyToolBarButton()

    Private ReadOnly btnOK As New MyButton(), btnAnnulla As New MyButton()

    ''' <summary>
    ''' One instance serves the drop-down load, the description lookup in BeforeColUpdate and the
    ''' Materiali.Archivio dialog, which receives this same object.
    ''' </summary>
    Private ReadOnly GestioneMateriali As New Configurazioni.Materiali

    ''' <summary>
    ''' Becomes True only in btnOK_Click, so it tells whether MaterialiList was rewritten with the
    ''' grid contents.
    ''' </summary>
    Public bSeleziona As Boolean = False

    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware

    ''' <summary>
    ''' Input and output of the form: read when the grid is filled, cleared and refilled on OK; the
    ''' setter stores the caller's reference, so OK changes the caller's list in place.
    ''' </summary>
    Private _MaterialiList As New List(Of MaterialeStandardClass)

    Public Property MaterialiList As List(Of MaterialeStandardClass)
        Get
            Return _MaterialiList
        End Get
        Set(ByVal NewValue As List(Of MaterialeStandardClass))
            _MaterialiList = NewValue
        End Set
    End Property

#Region " Codice Generato dalla Progettazione Windows Form"

    ''' <summary>
    ''' Builds the whole form in code. The order matters: controls are created and positioned by
    ''' row/column first, ConfiguraOggetti then sizes the form from the grid's final bounds,
    ''' GestioneMateriali gets its configuration before RiproponiMateriali calls its Load, and the
    ''' drop-down is filled before the table is bound.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AddHandler tlbStandard.ButtonClick, AddressOf tlbStandard_ButtonClick

        AddHandler btnMateriali.Click, AddressOf btnMateriali_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, AddressOf btnAnnulla_Click

        ' Kept hidden while controls are added and resized, and shown again only at the end of
        ' this method.
        Me.Visible = False

        With ConfigurazioniSoftware
            Call .DefinizioneObjStd(Me, "")
            Me.Text = .DescrizioniInLingua.Item(963) + " (" + .DescrizioniInLingua.Item(.Constants.StandardDescriptions.Versione) + " " + .Constants.Application.Versione + ")"
        End With

        With tlbStandard
            .Buttons.Add(tlbBtnHelp)
            .ImageList = ConfigurazioniSoftware.imlStandard
            With tlbBtnHelp
                .ImageKey = "HELP"
                .IndiceDescrizione = 146
                .Tag = "HELP"
            End With
        End With
        Controls.Add(tlbStandard)

        With txtCodice
            .Visible = False
        End With
        Controls.Add(txtCodice)

        With lblRagioneSociale
            .IndiceDescrizione = 30
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        Controls.Add(lblRagioneSociale)

        With txtRagioneSociale
            .PosizioneRiga = lblRagioneSociale.PosizioneRiga
            .PosizioneColonna = lblRagioneSociale.PosizioneColonna + 1
            .BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.Solid
        End With
        Controls.Add(txtRagioneSociale)

        With btnMateriali
            .PosizioneRiga = txtRagioneSociale.PosizioneRiga + 1
        End With
        Controls.Add(btnMateriali)

        With gridMateriali_colCodice
            .DataField = "Codice"
            .Locked = True
            .Visibile = False
        End With

        With gridMateriali_colQuantita
            .IndiceDescrizione = 759
            .DataField = "Quantita"
            ' Quantity accepts 0 to 999999 with the decimal count configured for VAT rounding.
            .Definisci_Limiti(999999, 0, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            ' Column widths are fractions of the screen width, e.g. on a 1920-pixel screen 0.04
            ' gives about 77 pixels.
            .Width = My.Computer.Screen.Bounds.Width * 0.04
        End With

        With gridMateriali_colIDMesiFatturazione
            .DataField = "IDMesiFatturazione"
            .Visibile = False
        End With

        With gridMateriali_colMesiFatturazione
            .IndiceDescrizione = 1081
            .DataField = "MesiFatturazione"
            .Width = My.Computer.Screen.Bounds.Width * 0.15
            .Locked = True
        End With

        With gridMateriali_colMesiFatturazioneOpen
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .ButtonStyle = True
            .Locked = True
            .Width = My.Computer.Screen.Bounds.Width * 0.03
        End With

        With gridMateriali_colImportoUnitario
            .IndiceDescrizione = 760
            .DataField = "ImportoUnitario"
            ' Unit price may be negative, allowing credit lines; the total column below has a
            ' range ten times wider, since it holds price times quantity.
            .Definisci_Limiti(999999, -999999, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With

        With gridMateriali_colImportoTotale
            .IndiceDescrizione = 761
            .DataField = "ImportoTotale"
            .Definisci_Limiti(9999999, -9999999, ConfigurazioniSoftware.CurrentOptions.DecimaliArrotondamentoIVA)
            .Width = My.Computer.Screen.Bounds.Width * 0.07
        End With

        With gridMateriali_colSconto
            .IndiceDescrizione = 1242
            .DataField = "Sconto"
            ' Discount is a percentage from 0 to 99 with two decimals, used as total * (1 - Sconto
            ' / 100).
            .Definisci_Limiti(99, 0, 2)
            .Width = My.Computer.Screen.Bounds.Width * 0.05
        End With

        With gridMateriali_colImportoNetto
            .IndiceDescrizione = 1247
            .DataField = "ImportoNetto"
            .Width = My.Computer.Screen.Bounds.Width * 0.07
            ' Net amount is locked because BeforeColUpdate and LoadMaterialiStandard always
            ' compute it.
            .Locked = True
        End With

        With gridMateriali_colDeleteRow
            .Allineamento = MyDataGridTextColumn.valAllineamento.Centro
            .Width = My.Computer.Screen.Bounds.Width * 0.03
        End With

        With gridMateriali
            .PosizioneRiga = btnMateriali.PosizioneRiga + 1
            .PosizioneColonna = lblRagioneSociale.PosizioneColonna
            .AllowAddNew = True
            ' Built-in deletion is off; rows are removed only through the delete-button column
            ' handled in gridMateriali_ButtonClick.
            .AllowDelete = False
            .MaxRow = 14
            .Columns.Add(gridMateriali_colCodice)
            .Columns.Add(gridMateriali_colDescrizione)
            .Columns.Add(gridMateriali_colIDMesiFatturazione)
            .Columns.Add(gridMateriali_colMesiFatturazione)
            .Columns.Add(gridMateriali_colMesiFatturazioneOpen)
            .Columns.Add(gridMateriali_colQuantita)
            .Columns.Add(gridMateriali_colImportoUnitario)
            .Columns.Add(gridMateriali_colImportoTotale)
            .Columns.Add(gridMateriali_colSconto)
            .Columns.Add(gridMateriali_colImportoNetto)
            .Columns.Add(gridMateriali_colDeleteRow)
            With .Splits(0)
                .DisplayColumns(gridMateriali_colMesiFatturazioneOpen).ButtonAlways = True
                .DisplayColumns(gridMateriali_colMesiFatturazioneOpen).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("APRI")
                .DisplayColumns(gridMateriali_colDeleteRow).ButtonAlways = True
                .DisplayColumns(gridMateriali_colDeleteRow).Style.ForegroundImage = ConfigurazioniSoftware.imlStandard.Images("ELIMINA")
            End With
        End With
        Me.Controls.Add(gridMateriali)

        ' Configured after the grid has been added; its combo values come from RiproponiMateriali,
        ' and 500 characters lets full descriptions be stored even though the list shows at most
        ' 80.
        With gridMateriali_colDescrizione
            .IndiceDescrizione = 758
            .DataField = "Descrizione"
            .ValueItems.Presentation = PresentationEnum.SortedComboBox
            .MaxLength = 500
        End With
        Me.gridMateriali.Splits(0).DisplayColumns(gridMateriali_colDescrizione).AutoDropDown = True

        With btnOK
            .IndiceDescrizione = 47
            .PosizioneRiga = gridMateriali.PosizioneRiga + 1
        End With
        Controls.Add(btnOK)

        With btnAnnulla
            .IndiceDescrizione = 6
            .PosizioneRiga = btnOK.PosizioneRiga
        End With
        Controls.Add(btnAnnulla)

        Call ConfiguraOggetti()

        ' Must precede RiproponiMateriali, whose GestioneMateriali.Load call follows.
        GestioneMateriali.ConfigurazioniSoftware = ConfigurazioniSoftware

        Call RiproponiMateriali()

        Call LoadMaterialiStandard()

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Both language branches currently open help with the same empty topic.
    ''' </summary>
    Private Sub Form_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = ConfigurazioniSoftware.Constants.Key.Help Then
            If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                Call ConfigurazioniSoftware.Help_Avvia("")
            Else
                Call ConfigurazioniSoftware.Help_Avvia("")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter is turned into Tab so the user moves between fields with Enter.
    ''' </summary>
    Private Sub Form_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            System.Windows.Forms.SendKeys.Send(vbTab)
        End If
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lays out the form relative to the grid, so it runs only after the grid exists. For example,
    ''' with the grid at Left 10 and Width 800 and a button 400 wide, btnMateriali is centred at 10
    ''' + (800 - 400) / 2 = 210; Annulla aligns to the grid's right edge, OK sits a scaled 30 units
    ''' to its left, and the form size follows from Annulla's bounds plus scaled margins.
    ''' </summary>
    Private Sub ConfiguraOggetti()

        Call ConfigurazioniSoftware.ConfigurazioneStandardOggetti(Me, Nothing)
        tlbBtnHelp.ToolTipText = tlbBtnHelp.ToolTipText & " (" & ConfigurazioniSoftware.Constants.Key.Help.ToString & ")"

        btnMateriali.Text = ConfigurazioniSoftware.DescrizioniInLingua.Item(972)

        btnMateriali.Width = MyObjDefinition.WidthStd.Button * 4
        btnMateriali.Left = gridMateriali.Left + CInt((gridMateriali.Width - btnMateriali.Width) / 2)

        btnAnnulla.Left = gridMateriali.Left + gridMateriali.Width - btnAnnulla.Width

        btnOK.Left = btnAnnulla.Left - btnOK.Width - 30 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo

        Me.Width = btnAnnulla.Left + btnAnnulla.Width + 20 * ConfigurazioniSoftware.Constants.Screen.Width_FattoreMoltiplicativo
        Me.Height = btnAnnulla.Top + btnAnnulla.Height + 45 * ConfigurazioniSoftware.Constants.Screen.Height_FattoreMoltiplicativo

        ' Aligns the toolbar tooltip area with the right edge of the resized form.
        With tlbStandard.ToolTip
            .Left = Me.Width - .Width
            .Height = tlbStandard.Height
        End With

        Me.CenterToScreen()

    End Sub

    ''' <summary>
    ''' Refills the description drop-down with the materials returned for the client code, or for -1
    ''' when txtCodice is empty; CInt raises an error if the text is not numeric. Each item stores
    ''' the full description as its value but shows at most the first 80 characters, and Translate
    ''' makes the cell display that shortened text. Called at load and again after the archive
    ''' dialog, so newly added materials appear.
    ''' </summary>
    Private Sub RiproponiMateriali()

        gridMateriali_colDescrizione.ValueItems.Values.Clear()
        Dim CodiceCliente As Integer = -1
        If txtCodice.Text.Length > 0 Then
            CodiceCliente = CInt(txtCodice.Text)
        End If
        For Each Materiale As MaterialeClass In GestioneMateriali.Load(CodiceCliente)
            Dim vlueItem As New ValueItem
            vlueItem.Value = Materiale.Descrizione
            If Materiale.Descrizione.Length > 80 Then
                vlueItem.DisplayValue = Materiale.Descrizione.Substring(0, 80)
            Else
                vlueItem.DisplayValue = Materiale.Descrizione
            End If
            gridMateriali_colDescrizione.ValueItems.Values.Add(vlueItem)
        Next
        gridMateriali_colDescrizione.ValueItems.Translate = True

    End Sub

    ''' <summary>
    ''' Only the HELP tag is handled; other buttons are ignored.
    ''' </summary>
    Private Sub tlbStandard_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)

        Dim Selezione As String = e.Button.Tag.ToString

        Select Case Selezione
            Case "HELP"
                If ConfigurazioniSoftware.CurrentOptions.LinguaUtente = "ITALIANO" Then
                    Call ConfigurazioniSoftware.Help_Avvia("")
                Else
                    Call ConfigurazioniSoftware.Help_Avvia("")
                End If

        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Replaces dtMaterialiCliente with a new table holding one row per MaterialiList item and
    ''' rebinds the grid to it. Column names must match the grid DataField values.
    ''' </summary>
    Private Sub LoadMaterialiStandard()

        dtMaterialiCliente = New DataTable
        With dtMaterialiCliente.Columns
            .Add("Codice", GetType(Integer))
            .Add("Descrizione", GetType(String))
            .Add("IDMesiFatturazione", GetType(String))
            .Add("MesiFatturazione", GetType(String))
            .Add("ImportoUnitario", GetType(Double))
            .Add("Quantita", GetType(Double))
            .Add("ImportoTotale", GetType(Double))
            .Add("Sconto", GetType(Double))
            .Add("ImportoNetto", GetType(Double))
        End With

        For Each MaterialeObj As MaterialeStandardClass In MaterialiList
            Dim MaterialeRow As DataRow = dtMaterialiCliente.Rows.Add()
            MaterialeRow.Item("Codice") = MaterialeObj.MaterialeCodice
            MaterialeRow.Item("Descrizione") = MaterialeObj.MaterialeDescrizione
            ' IDMesiFatturazione keeps the raw comma-separated month numbers while
            ' MesiFatturazione holds the readable names shown in the grid.
            MaterialeRow.Item("IDMesiFatturazione") = MaterialeObj.MesiFatturazione
            MaterialeRow.Item("MesiFatturazione") = Me.GetStringaMesi(MaterialeObj.MesiFatturazione)
            MaterialeRow.Item("ImportoUnitario") = MaterialeObj.MaterialeImportoUnitario
            MaterialeRow.Item("Quantita") = MaterialeObj.MaterialeQuantita
            MaterialeRow.Item("ImportoTotale") = MaterialeObj.MaterialeImportoTotale
            MaterialeRow.Item("Sconto") = MaterialeObj.MaterialeSconto
            ' Net is not stored in the list item, so it is derived here: total 200 with Sconto 10
            ' gives 200 * (1 - 0.1) = 180.
            MaterialeRow.Item("ImportoNetto") = MaterialeObj.MaterialeImportoTotale * (1 - MaterialeObj.MaterialeSconto / 100)
        Next

        gridMateriali.SetDataBinding(dtMaterialiCliente, String.Empty, True)

    End Sub

    ''' <summary>
    ''' Turns a comma-separated list of month numbers into month names joined by ", ". An empty
    ''' string gives description 1082 instead. Blank pieces are skipped, so "1,3," splits into "1",
    ''' "3" and "" and yields the names of months 1 and 3; the trailing ", " is then cut off. A
    ''' piece that is not an integer makes Integer.Parse throw.
    ''' </summary>
    Private Function GetStringaMesi(ByVal MesiFatturazione As String) As String

        Dim StringaMesi As String = String.Empty

        If MesiFatturazione.Length = 0 Then
            StringaMesi = ConfigurazioniSoftware.DescrizioniInLingua.Item(1082)
        Else
            Dim Mesi As String() = MesiFatturazione.Split(","c)
            For Each strMese As String In Mesi
                If strMese.TrimEnd.Length > 0 Then
                    StringaMesi = StringaMesi + ConfigurazioniSoftware.FindMonthName(Integer.Parse(strMese)) + ", "
                End If
            Next
            StringaMesi = StringaMesi.Remove(StringaMesi.Length - 2, 2)
        End If

        GetStringaMesi = StringaMesi
    End Function

    ''' <summary>
    ''' Hides this form while the material archive is open, passing the shared GestioneMateriali,
    ''' then reloads the drop-down so changes made in the archive show up.
    ''' </summary>
    Private Sub btnMateriali_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.Visible = False

        Dim MaterialiForm As New Materiali.Archivio
        With MaterialiForm
            .ConfigurazioniSoftware = ConfigurazioniSoftware
            .GestioneMateriali = GestioneMateriali
            .ShowDialog()
        End With

        RiproponiMateriali()

        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Keeps the amounts of the current row consistent when a cell is committed. A description
    ''' found in the archive (Codice &gt; 0) sets the code and unit price and resets quantity,
    ''' total, discount and net to 0; an unknown description clears the code, leaving a free-text
    ''' line.
    ''' </summary>
    Private Sub gridMateriali_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles gridMateriali.BeforeColUpdate
        If e.Column.DataColumn Is gridMateriali_colDescrizione Then
            Dim objMateriale As MaterialeClass = GestioneMateriali.GetMateriale(gridMateriali_colDescrizione.Value.ToString)
            If objMateriale.Codice > 0 Then
                gridMateriali_colCodice.Text = objMateriale.Codice.ToString
                gridMateriali_colImportoUnitario.Value = objMateriale.ImportoUnitario
                gridMateriali_colQuantita.Value = 0
                gridMateriali_colImportoTotale.Value = 0
                gridMateriali_colSconto.Value = 0
                gridMateriali_colImportoNetto.Value = 0
            Else
                gridMateriali_colCodice.Value = DBNull.Value
            End If
        ElseIf e.Column.DataColumn Is gridMateriali_colImportoUnitario Then
            If gridMateriali_colQuantita.Value Is DBNull.Value Then
                gridMateriali_colQuantita.Value = 0
            End If
            If gridMateriali_colImportoUnitario.Value Is DBNull.Value Then
                gridMateriali_colImportoUnitario.Value = 0
            End If
            gridMateriali_colImportoTotale.Value = CDbl(gridMateriali_colImportoUnitario.Value) * CDbl(gridMateriali_colQuantita.Value)
            If gridMateriali_colSconto.Value Is DBNull.Value Then
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value)
            Else
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
            End If
        ElseIf e.Column.DataColumn Is gridMateriali_colQuantita Then
            If gridMateriali_colQuantita.Value Is DBNull.Value Then
                gridMateriali_colQuantita.Value = 0
            End If
            If gridMateriali_colImportoUnitario.Value Is DBNull.Value Then
                gridMateriali_colImportoUnitario.Value = 0
            End If
            gridMateriali_colImportoTotale.Value = CDbl(gridMateriali_colImportoUnitario.Value) * CDbl(gridMateriali_colQuantita.Value)
            If gridMateriali_colSconto.Value Is DBNull.Value Then
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value)
            Else
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
            End If
        ElseIf e.Column.DataColumn Is gridMateriali_colImportoTotale OrElse e.Column.DataColumn Is gridMateriali_colSconto Then
            If gridMateriali_colImportoTotale.Value Is DBNull.Value Then
                gridMateriali_colImportoTotale.Value = 0
            End If
            If gridMateriali_colSconto.Value Is DBNull.Value Then
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value)
            Else
                gridMateriali_colImportoNetto.Value = CDbl(gridMateriali_colImportoTotale.Value) * (1 - CDbl(gridMateriali_colSconto.Value) / 100)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dispatches clicks on the two button columns. Delete acts only when the grid has rows.
    ''' </summary>
    Private Sub gridMateriali_ButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles gridMateriali.ButtonClick
        If e.Column.DataColumn Is gridMateriali_colDeleteRow Then
            If gridMateriali.RowCount > 0 Then
                Call DeleteRowMateriali()
            End If
        ElseIf e.Column.DataColumn Is gridMateriali_colMesiFatturazioneOpen Then
            ' The months dialog is pre-filled with the row's description and current month
            ' numbers; only when it reports bSeleziona are the description, raw months and
            ' readable month names written back to the row. It is disposed in either case.
            Dim formMesi As New MaterialiStandard_Advanced
            formMesi.ConfigurazioniSoftware = ConfigurazioniSoftware
            formMesi.DescrizioneIntervento = gridMateriali_colDescrizione.Value.ToString
            If Not gridMateriali_colIDMesiFatturazione.Value Is Nothing Then
                formMesi.MesiFatturazione = gridMateriali_colIDMesiFatturazione.Value.ToString
            End If
            formMesi.ShowDialog()
            If formMesi.bSeleziona Then
                gridMateriali_colDescrizione.Value = formMesi.DescrizioneIntervento
                gridMateriali_colIDMesiFatturazione.Value = formMesi.MesiFatturazione
                gridMateriali_colMesiFatturazione.Value = Me.GetStringaMesi(formMesi.MesiFatturazione)
            End If
            formMesi.Dispose()
            formMesi = Nothing
        End If
    End Sub

    ''' <summary>
    ''' After DeleteRow the month-independent total column is read from the row that is current
    ''' after the deletion, and an empty total there is set to 0.
    ''' </summary>
    Private Sub DeleteRowMateriali()

        gridMateriali.DeleteRow(True)

        If gridMateriali_colImportoTotale.Value Is DBNull.Value Then
            gridMateriali_colImportoTotale.Value = 0
        End If

    End Sub

    ''' <summary>
    ''' UpdateData commits any cell still being edited into the table before it is read.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.gridMateriali.UpdateData()

        ' AcceptChanges drops rows marked as deleted from Rows; without it the loop below would
        ' meet deleted rows, whose fields cannot be read.
        dtMaterialiCliente.AcceptChanges()

        MaterialiList.Clear()

        For Each RowMateriale As DataRow In dtMaterialiCliente.Rows

            Dim Materiale As New MaterialeStandardClass
            With Materiale
                ' Fields left empty in the grid keep the default values of MaterialeStandardClass.
                ' ImportoNetto is not copied back because LoadMaterialiStandard derives it from
                ' total and discount.
                If RowMateriale("Codice") IsNot DBNull.Value Then .MaterialeCodice = CInt(RowMateriale("Codice"))
                If RowMateriale("Descrizione") IsNot DBNull.Value Then .MaterialeDescrizione = RowMateriale("Descrizione").ToString
                If RowMateriale("IDMesiFatturazione") IsNot DBNull.Value Then .MesiFatturazione = RowMateriale("IDMesiFatturazione").ToString
                If RowMateriale("ImportoUnitario") IsNot DBNull.Value Then .MaterialeImportoUnitario = CDbl(RowMateriale("ImportoUnitario"))
                If RowMateriale("Quantita") IsNot DBNull.Value Then .MaterialeQuantita = CDbl(RowMateriale("Quantita"))
                If RowMateriale("ImportoTotale") IsNot DBNull.Value Then .MaterialeImportoTotale = CDbl(RowMateriale("ImportoTotale"))
                If RowMateriale("Sconto") IsNot DBNull.Value Then .MaterialeSconto = CDbl(RowMateriale("Sconto"))
            End With

            ' aggiorno il preventivo
            MaterialiList.Add(Materiale)
        Next

        bSeleziona = True

        Me.Close()
    End Sub


End Class
