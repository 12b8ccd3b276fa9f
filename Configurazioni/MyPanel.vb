' Group panel with the standard panel font, zero padding at top and bottom, and a zero initial
' size that layout code has to set. Scrolling it, by scrollbar or mouse wheel, moves focus out of
' the panel onto the first Button among its parent form's controls, so a control inside the panel
' does not keep focus while the page scrolls.
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls

Public Class MyPanel
    Inherits GroupPanel

#Region "Variabili"
    Private m_PosizioneRiga As Integer
#End Region

#Region "Stato Iniziale"
    Public Sub New()
        MyBase.New()

        Style.Font = MyObjDefinition.FontStd.Panel
        Cursor = System.Windows.Forms.Cursors.Default
        Width = 0
        Height = 0
        Tag = "WITHBORDER"
        Style.PaddingTop = 0
        Style.PaddingBottom = 0
    End Sub
#End Region

#Region "Proprietà"
    Public Property PosizioneRiga() As Integer
        Get
            PosizioneRiga = m_PosizioneRiga
        End Get

        Set(ByVal value As Integer)
            If value = m_PosizioneRiga Then Exit Property

            m_PosizioneRiga = value
        End Set
    End Property

#End Region

#Region "Gestione Eventi"
    Private Sub MyPanel_Scroll(ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Me.Scroll
        ' Evita che durante lo Scroll all'interno di una Pagina (tramite Mouse o Tastiera)
        ' rilasci Funzionalità di Stampa o di Ricerca. 
        If TypeOf Parent Is MyForm Then
            Dim Frm As MyForm
            Frm = Parent

            ' Only the form's direct children are searched, in collection order; if none of them
            ' is a Button, focus stays where it is.
            For Each c As System.Windows.Forms.Control In Frm.Controls
                If TypeOf c Is System.Windows.Forms.Button Then
                    CType(c, System.Windows.Forms.Button).Focus()
                    Exit Sub
                End If
            Next
        End If
    End Sub

    Private Sub MyPanel_MouseWheel(ByVal sender As Object, _
                               ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' The scroll handler reads neither argument, so Nothing can be passed for both.
        MyPanel_Scroll(Nothing, Nothing)
    End Sub
#End Region

End Class
