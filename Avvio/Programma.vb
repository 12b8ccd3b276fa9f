Imports Configurazioni

''' <summary>
''' Avvio del programma: prepara ConfigurazioniSoftware nell'ordine che il codice richiede,
''' controlla la licenza e apre il menu principale.
''' </summary>
Public Module Programma

    <STAThread>
    Public Sub Main()
        ' Il programma lavora nella propria cartella (MainDirectory è la cartella corrente).
        IO.Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Application.EnableVisualStyles()
        Dim ConfigurazioniSoftware As ConfigurazioniSoftware = Inizializza()
        ' Con la licenza disabilitata i moduli non si aprono.
        If ConfigurazioniSoftware.CurrentUser.Trial.Validita = ControlloTrialResult.Disabled Then Exit Sub
        Application.Run(ConfigurazioniSoftware.frmAvvio)
    End Sub

    Public Function Inizializza() As ConfigurazioniSoftware
        Dim FunzioniFiles As New FunzioniComuni.GestioneFiles
        Dim cs As New ConfigurazioniSoftware
        For Each Cartella As String In {cs.PercorsoFilesDB, cs.PercorsoFilesPdf, cs.PercorsoFilesDoc, cs.PercorsoFilesLoghi, cs.PercorsoFilesAllegati, cs.PercorsoFilesFoto, cs.PercorsoFilesFornitori, cs.PercorsoFilesMagazzino}
            FunzioniFiles.Directory.Create(Cartella)
        Next
        ' Cartella dei file di prova e di licenza (su Windows esiste sempre).
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData))

        cs.GestioneLog.ConfigurazioniSoftware = cs
        cs.GestioneLog.Open()
        cs.CurrentOptions.ConfigurazioniSoftware = cs
        cs.CurrentOptions.Load()
        cs.DescrizioniInLingua = New Lingue With {.ConfigurazioniSoftware = cs}.LoadDescrizioni()
        cs.RiempiCollectionGlobali()
        cs.CurrentUser.ConfigurazioniSoftware = cs
        cs.CurrentUser.Read()

        With New Licenza With {.ConfigurazioniSoftware = cs}
            .ControllaLicenza()
            .ControllaLicenzaExtended()
            .ControllaLicenzaDipendenti()
            .ControllaLicenzaMagazzino()
        End With

        cs.imlStandard = CreaImmagini(16, "ELIMINA", "APRI", "TROVA", "PAGAMENTIRED", "PAGAMENTIORANGE", "PAGAMENTIGREEN", "CANCELLA", "SCANNER", "PDF", "NUOVO", "EMAILSEND", "ATTACH",
                                      "HELP", "OPZIONI", "EXCEL", "SALVA", "ABBANDONA", "VIDEO", "STAMPA", "ATTACHWD", "PRIMO", "PRECEDENTE", "SUCCESSIVO", "ULTIMO", "WORD", "ROUTER", "CLONA", "HOME")
        cs.imlCheck = CreaImmagini(16, "ON", "OFF")
        cs.imlMenu = CreaImmagini(16)
        For Each Chiave As String In {"HELP", "NUOVO", "SALVA", "ABBANDONA", "ELIMINA", "HOME", "EXCEL", "VIDEO", "STAMPA", "PRIMO", "PRECEDENTE", "SUCCESSIVO", "ULTIMO", "TROVA"}
            cs.ToolbarImageList(Chiave) = cs.imlStandard.Images(Chiave)
        Next

        cs.frmAvvio = New MenuPrincipale With {.ConfigurazioniSoftware = cs}
        ' Controllo automatico degli aggiornamenti (prima del menu, con la licenza valida).
        If cs.CurrentUser.Trial.Validita <> ControlloTrialResult.Disabled Then Call New SoftwareUpdate With {.ConfigurazioniSoftware = cs}.CheckForNewUpdates()
        Return cs
    End Function

    ''' <summary>
    ''' Immagini segnaposto: un riquadro con il nome della chiave (ON/OFF: casella piena/vuota).
    ''' </summary>
    Private Function CreaImmagini(ByVal Lato As Integer, ByVal ParamArray Chiavi() As String) As ImageList
        CreaImmagini = New ImageList With {.ImageSize = New Size(Lato, Lato), .ColorDepth = ColorDepth.Depth32Bit}
        For Each Chiave As String In Chiavi
            Dim Immagine As New Bitmap(Lato, Lato)
            Using g As Graphics = Graphics.FromImage(Immagine), Carattere As New Font("Arial", 6)
                g.Clear(Color.WhiteSmoke)
                g.DrawRectangle(Pens.SteelBlue, 0, 0, Lato - 1, Lato - 1)
                If Chiave = "ON" Then g.FillRectangle(Brushes.SteelBlue, 3, 3, Lato - 6, Lato - 6)
                If Chiave <> "ON" AndAlso Chiave <> "OFF" Then g.DrawString(Chiave.Substring(0, 2), Carattere, Brushes.Black, 1, 2)
            End Using
            CreaImmagini.Images.Add(Chiave, Immagine)
        Next
    End Function

End Module
