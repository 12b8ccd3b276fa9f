Imports System.Reflection

''' <summary>
''' Guida delle form di About, Appunti, Opzioni, CodiciIva e Amministratori: campi privati,
''' funzioni della barra, clic nelle celle e finestre modali aperte durante un'azione.
''' Le classi di test la importano (Imports Gestionale.Tests.ModuliGuida).
''' </summary>
Friend NotInheritable Class ModuliGuida

    Private Const Tutti As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>Campo privato della form (i campi WithEvents hanno il nome con "_").</summary>
    Shared Function Campo(Of T)(ByVal o As Object, ByVal Nome As String) As T
        Return CType(If(o.GetType.GetField(Nome, Tutti), o.GetType.GetField("_" & Nome, Tutti)).GetValue(o), T)
    End Function

    Shared Sub Toolbar(ByVal f As Object, ByVal Tag As String)
        f.GetType.GetMethod("FunzioniToolbar", Tutti).Invoke(f, {Tag})
    End Sub

    Shared Sub ClicCella(ByVal g As Configurazioni.MyDataGrid, ByVal Colonna As Object, ByVal Riga As Integer)
        Dim i As Integer = g.Columns.IndexOf(CType(Colonna, C1.Win.C1TrueDBGrid.C1DataColumn))
        g.CurrentCell = g.Rows(Riga).Cells(i)
        GetType(DataGridView).GetMethod("OnCellClick", Tutti).Invoke(g, {New DataGridViewCellEventArgs(i, Riga)})
    End Sub

    ''' <summary>
    ''' Esegue Azione: ogni finestra modale di tipo T che si apre passa ad Agisci (nel suo ciclo
    ''' modale); alle altre risponde Risposta. Ritorna i testi dei messaggi a cui ha risposto.
    ''' </summary>
    Shared Function ConFinestra(Of T As Form)(ByVal Agisci As Action(Of T), ByVal Azione As Action, Optional ByVal Risposta As DialogResult = DialogResult.Yes) As List(Of String)
        Return ConFinestre(Azione, Function(f)
                                       If Not TypeOf f Is T Then Return False
                                       f.BeginInvoke(Sub() Agisci(DirectCast(f, T)))
                                       Return True
                                   End Function, True, Risposta)
    End Function

    Private Class Nessuna : Inherits Form
    End Class

    ''' <summary>Come ConFinestra, senza finestre da guidare.</summary>
    Shared Function Messaggi(ByVal Risposta As DialogResult, ByVal Azione As Action) As List(Of String)
        Return ConFinestra(Of Nessuna)(Nothing, Azione, Risposta)
    End Function

End Class
