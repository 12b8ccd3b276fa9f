Imports System.Drawing.Imaging
Imports Configurazioni

''' <summary>
''' Scansione di una pagina (dalla colonna SCANNER degli allegati): si sceglie l'origine, si
''' acquisisce la pagina, se ne vede l'anteprima e si conferma il nome del file. OK imposta
''' bSeleziona, FileName e ScannedImage; il chiamante salva la pagina con ScannedImage.Save.
''' </summary>
Public Class Scan
    Inherits MyForm

    ''' <summary>
    ''' Must be set before Load, which reads it for the layout factors and for DefinizioneObjStd.
    ''' </summary>
    Public Property ConfigurazioniSoftware As ConfigurazioniSoftware
    ''' <summary>
    ''' The caller supplies these four texts, and Load only copies them into the title, the labels
    ''' and the scan button.
    ''' </summary>
    Public Property TextForm As String = String.Empty
    Public Property TextSource As String = String.Empty
    Public Property TextScan As String = String.Empty
    Public Property FileNameLabel As String = String.Empty
    ''' <summary>
    ''' On input it is the name shown in the file name box. After OK it holds the box's text,
    ''' trimmed, and the caller then makes it valid and adds .jpg.
    ''' </summary>
    Public Property FileName As String = String.Empty
    ''' <summary>
    ''' Each successful scan sets this, replacing the previous page. It stays Nothing until one
    ''' succeeds and is not cleared on Annulla, so callers check bSeleziona first.
    ''' </summary>
    Public Property ScannedImage As PaginaScansionata
    ''' <summary>
    ''' True only after OK, and OK is enabled only once a scan has succeeded, so a True value means
    ''' ScannedImage is set.
    ''' </summary>
    Public bSeleziona As Boolean = False

    Private ReadOnly lblSource As New MyLabel
    Private ReadOnly cmbSource As New MyComboBox
    Private ReadOnly btnScan As New MyButton
    Private ReadOnly picPagina As New PictureBox
    Private ReadOnly lblFileName As New MyLabel
    Private ReadOnly txtFileName As New MyTextBox
    Private ReadOnly btnOK As New MyButton
    Private ReadOnly btnAnnulla As New MyButton

    Private Sub Scan_Load(sender As Object, e As EventArgs) Handles Me.Load
        AddHandler btnScan.Click, AddressOf btnScan_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler btnAnnulla.Click, Sub() Close()
        Visible = False
        ConfigurazioniSoftware.DefinizioneObjStd(Me, "")
        Text = TextForm

        With lblSource
            .Text = TextSource
            .PosizioneRiga = 1
            .PosizioneColonna = 1
        End With
        With cmbSource
            .PosizioneRiga = 1
            .PosizioneColonna = 2
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Definisci_MaxLenght(30)
            ' Selecting index 0 needs at least one source in the list; the chosen entry's text is
            ' what btnScan_Click passes to Acquisisci.
            .Items.AddRange(ScannerDevice.Dispositivo.Sorgenti())
            .SelectedIndex = 0
        End With
        With btnScan
            .Text = TextScan
            .PosizioneRiga = 1
            .PosizioneColonna = 3
        End With
        With lblFileName
            .Text = FileNameLabel
            .PosizioneRiga = 2
            .PosizioneColonna = 1
        End With
        With txtFileName
            .PosizioneRiga = 2
            .PosizioneColonna = 2
            .Text = FileName
        End With
        btnOK.IndiceDescrizione = 47
        btnOK.PosizioneRiga = 3
        ' Stays disabled until btnScan_Click gets a page.
        btnOK.Enabled = False
        btnAnnulla.IndiceDescrizione = 6
        btnAnnulla.PosizioneRiga = 3
        Controls.AddRange({lblSource, cmbSource, btnScan, lblFileName, txtFileName, btnOK, btnAnnulla, picPagina})

        With ConfigurazioniSoftware
            .ConfigurazioneStandardOggetti(Me, Nothing)
            Dim Margine As Integer = CInt(20 * .Constants.Screen.Width_FattoreMoltiplicativo)
            ' The file name box is stretched to end where the scan button ends.
            txtFileName.Width = btnScan.Right - txtFileName.Left
            ' L'anteprima occupa lo spazio tra il nome del file e i pulsanti (pagina A4 in verticale).
            picPagina.SizeMode = PictureBoxSizeMode.Zoom
            picPagina.BorderStyle = BorderStyle.FixedSingle
            ' The height is the width times 1.41, so a preview 500 pixels wide is 705 tall.
            picPagina.SetBounds(lblSource.Left, txtFileName.Bottom + Margine, btnScan.Right - lblSource.Left, CInt((btnScan.Right - lblSource.Left) * 1.41))
            btnOK.Top = picPagina.Bottom + Margine
            btnAnnulla.Top = btnOK.Top
            btnAnnulla.Left = picPagina.Right - btnAnnulla.Width
            btnOK.Left = btnAnnulla.Left - btnOK.Width - CInt(30 * .Constants.Screen.Width_FattoreMoltiplicativo)
            ' The form's size is taken from the buttons, which sit below the preview.
            Width = btnAnnulla.Right + Margine
            Height = btnAnnulla.Bottom + CInt(45 * .Constants.Screen.Height_FattoreMoltiplicativo)
        End With
        CenterToScreen()
        Visible = True
    End Sub

    Private Sub btnScan_Click(sender As Object, e As EventArgs)
        ' The wait cursor covers only the acquisition call.
        Cursor = Cursors.WaitCursor
        Dim Pagina As Image = ScannerDevice.Dispositivo.Acquisisci(cmbSource.Text)
        Cursor = Cursors.Default
        ' A Nothing result leaves the previous page, the preview and the OK button as they were.
        If Pagina Is Nothing Then Exit Sub
        ScannedImage = New PaginaScansionata(Pagina)
        ' The preview and ScannedImage share the same Image object.
        picPagina.Image = Pagina
        btnOK.Enabled = True
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        ' The box's text is taken as it is, only trimmed.
        FileName = txtFileName.Text.Trim
        bSeleziona = True
        Close()
    End Sub

End Class

''' <summary>
''' La pagina acquisita. Save la scrive in JPEG nel file indicato, aperto con IO.File come ogni
''' altro file del programma.
''' </summary>
Public Class PaginaScansionata
    Public ReadOnly Property Immagine As Image

    Public Sub New(ByVal Immagine As Image)
        Me.Immagine = Immagine
    End Sub

    Public Sub Save(ByVal NomeFile As String)
        ' File.Create replaces any existing file of that name, and Using closes the stream even if
        ' the JPEG encoding throws.
        Using Flusso As IO.Stream = IO.File.Create(NomeFile)
            Immagine.Save(Flusso, ImageFormat.Jpeg)
        End Using
    End Sub
End Class
